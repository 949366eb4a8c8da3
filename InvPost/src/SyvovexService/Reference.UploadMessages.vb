Imports System.Xml.Serialization
Imports System.ServiceModel

Namespace SyvovexService
    
    ''' <summary>
    ''' Because IsWrapped is true, the body is one UploadAllowance element in the service namespace
    ''' that holds the four fields below. For example, New UploadAllowanceRequest(x, "A", "1", "2")
    ''' sends allowancexml, officeid, posno and posid as children in that sequence.
    ''' DebuggerStepThrough makes the debugger step over these members, and EditorBrowsable Advanced
    ''' can hide the class from IntelliSense.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="UploadAllowance", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true)>  _
    Public Class UploadAllowanceRequest
        
        ''' <summary>
        ''' Order 0 puts the XML payload first in the wrapper. Because it is typed as String, the
        ''' document is sent as escaped text inside the element, not as nested XML elements. The
        ''' Unqualified form means the element name carries no namespace under XmlSerializer, even
        ''' though the wrapper does.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public allowancexml As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public officeid As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posno As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posid As String
        
        ''' <summary>
        ''' The parameterless constructor leaves every field Nothing. The serializer needs it to
        ''' create the object before filling in the fields, so removing it breaks deserialization.
        ''' Under XmlSerializer, a string field still Nothing is left out of the body rather than
        ''' sent as an empty element.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The arguments follow the same sequence as the Order values, so positional calls line up
        ''' with the wire layout. The constructor only stores the values: it does not check them,
        ''' trim them or test them for Nothing.
        ''' </summary>
        Public Sub New(ByVal allowancexml As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String)
            MyBase.New
            Me.allowancexml = allowancexml
            Me.officeid = officeid
            Me.posno = posno
            Me.posid = posid
        End Sub
    End Class
    
    ''' <summary>
    ''' The reply is read from an UploadAllowanceResponse wrapper, and its one child becomes the
    ''' return field. If that element is absent, the field stays Nothing, because the parameterless
    ''' constructor sets nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="UploadAllowanceResponse", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true)>  _
    Public Class UploadAllowanceResponse
        
        ''' <summary>
        ''' The square brackets escape the Visual Basic keyword Return so that it can be a field
        ''' name. The element name on the wire is the lowercase word return.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' This constructor only copies the given string into the return field.
        ''' </summary>
        Public Sub New(ByVal [return] As String)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' This class has the same shape as the allowance upload, but its wrapper is
    ''' UploadCancelInvoice and its payload field is invoicexml. The wrapper name, not the class
    ''' name, selects the operation in the message body, so renaming the class alone does not change
    ''' what is sent.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="UploadCancelInvoice", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true)>  _
    Public Class UploadCancelInvoiceRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public invoicexml As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public officeid As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posno As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posid As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' As in the other upload requests, the payload comes first, followed by officeid, posno
        ''' and posid. Swapping two string arguments still compiles, but it would put the values in
        ''' the wrong elements.
        ''' </summary>
        Public Sub New(ByVal invoicexml As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String)
            MyBase.New
            Me.invoicexml = invoicexml
            Me.officeid = officeid
            Me.posno = posno
            Me.posid = posid
        End Sub
    End Class
    
    ''' <summary>
    ''' This class carries the string answer to UploadCancelInvoice in the single return element,
    ''' the same way every other response here does.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="UploadCancelInvoiceResponse", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true)>  _
    Public Class UploadCancelInvoiceResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As String)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
#If False Then ' The same class stands in SyvovexService\Reference.vb, the copy that is built.
    ''' <summary>
    ''' The #If False condition is a compile-time constant, so nothing between it and #End If is
    ''' compiled. Changes made to this class have no effect on the built program.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="QueryInvoiceStatusResponse", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true)>  _
    Public Class QueryInvoiceStatusResponse
        
        ''' <summary>
        ''' This field and the constructors below are inside the disabled region, so they take part
        ''' in no build.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As String)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
#End If
    
    ''' <summary>
    ''' This request has no XML payload, so its three fields occupy Order 0 to 2, starting at
    ''' officeid. The wrapper QueryLoveCode selects the operation, and the answer is expected as a
    ''' string.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="QueryLoveCode", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true)>  _
    Public Class QueryLoveCodeRequest
        
        ''' <summary>
        ''' Because this request has no payload, officeid takes Order 0 here, unlike the upload
        ''' requests, where it is at Order 1.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public officeid As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posno As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posid As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The arguments follow the sequence officeid, posno, posid, which matches Order 0, 1 and
        ''' 2.
        ''' </summary>
        Public Sub New(ByVal officeid As String, ByVal posno As String, ByVal posid As String)
            MyBase.New
            Me.officeid = officeid
            Me.posno = posno
            Me.posid = posid
        End Sub
    End Class
    
    ''' <summary>
    ''' This class mirrors UploadAllowanceRequest field for field, but it is wrapped as
    ''' UploadCancelAllowance. The two are told apart only by the wrapper name, so reusing one class
    ''' for the other operation would call the wrong service method.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="UploadCancelAllowance", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true)>  _
    Public Class UploadCancelAllowanceRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public allowancexml As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public officeid As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posno As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posid As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Values are stored as given. An XML string that is badly formed is sent unchanged, and
        ''' any failure would come only from the service's reply.
        ''' </summary>
        Public Sub New(ByVal allowancexml As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String)
            MyBase.New
            Me.allowancexml = allowancexml
            Me.officeid = officeid
            Me.posno = posno
            Me.posid = posid
        End Sub
    End Class
    
    ''' <summary>
    ''' The single return string from UploadCancelAllowance is bound from the
    ''' UploadCancelAllowanceResponse wrapper.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="UploadCancelAllowanceResponse", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true)>  _
    Public Class UploadCancelAllowanceResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As String)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' This is the response wrapper for UploadInvoice, with the same single return field as the
    ''' other responses. It is compiled, unlike the disabled classes in this file.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="UploadInvoiceResponse", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true)>  _
    Public Class UploadInvoiceResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As String)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
#If False Then ' The same class stands in SyvovexService\Reference.vb, the copy that is built.
    ''' <summary>
    ''' This class is also inside an #If False region, so it and the response class that follows are
    ''' not compiled.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="RegisterInvoiceNumber", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true)>  _
    Public Class RegisterInvoiceNumberRequest
        
        ''' <summary>
        ''' Year and month travel as strings, so no numeric or date check happens on the client
        ''' side. The text is sent exactly as passed.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public year As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public month As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public invoicetype As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public officeid As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posno As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=5),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posid As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal year As String, ByVal month As String, ByVal invoicetype As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String)
            MyBase.New
            Me.year = year
            Me.month = month
            Me.invoicetype = invoicetype
            Me.officeid = officeid
            Me.posno = posno
            Me.posid = posid
        End Sub
    End Class
    
    ''' <summary>
    ''' This response is disabled together with its request and stays inactive until the surrounding
    ''' condition changes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="RegisterInvoiceNumberResponse", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true)>  _
    Public Class RegisterInvoiceNumberResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As String)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
#End If
    
    ''' <summary>
    ''' DateTimeSync sends only the officeid, posno and posid trio at Order 0 to 2, with no payload.
    ''' Any time value would come back in the response, which is not declared in this file.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="DateTimeSync", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true)>  _
    Public Class DateTimeSyncRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public officeid As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posno As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://webservice.syvovex.com/", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posid As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The field sequence matches QueryLoveCodeRequest, so the two wrappers differ only in
        ''' name. A value swapped between posno and posid would still be accepted here and sent to
        ''' the service.
        ''' </summary>
        Public Sub New(ByVal officeid As String, ByVal posno As String, ByVal posid As String)
            MyBase.New
            Me.officeid = officeid
            Me.posno = posno
            Me.posid = posid
        End Sub
    End Class
End Namespace
