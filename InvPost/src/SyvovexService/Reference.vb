Option Strict Off
Option Explicit On

Imports System
Imports System.ServiceModel

Namespace SyvovexService
    
    ''' <summary>
    ''' Reply to the void upload. The body is wrapped in an UploadVoidInvoiceResponse element in the
    ''' service namespace and holds a single return element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="UploadVoidInvoiceResponse", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class UploadVoidInvoiceResponse
        
        ''' <summary>
        ''' Brackets are needed because Return is a Visual Basic keyword. The element on the wire is
        ''' still named return.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As String
        
        ''' <summary>
        ''' The serializer creates an instance through this parameterless constructor before filling
        ''' fields, so removing it breaks reading the reply.
        ''' </summary>
        Public Sub New()
            ' MyBase.New runs the Object constructor only, so every field of a new reply starts as
            ' Nothing until the serializer or a caller assigns it.
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Lets code build a filled reply without any service call; none of the client methods
        ''' below construct replies themselves, since their replies come back from the channel.
        ''' </summary>
        Public Sub New(ByVal [return] As String)
            MyBase.New
            ' Me. is required because the parameter has exactly the field's name and shadows it;
            ' without the qualifier the parameter would be assigned to itself and the field would
            ' stay Nothing.
            Me.[return] = [return]
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="QueryInvoiceStatus", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class QueryInvoiceStatusRequest
        
        ''' <summary>
        ''' Order values fix the sequence of body elements. Renumbering or reordering these fields
        ''' changes the message the service receives.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public invoicenumber As String
        
        ''' <summary>
        ''' invoicedate is the second body element, Order 1, right after invoicenumber; being a
        ''' plain string, the type imposes no date format of its own.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public invoicedate As String
        
        ''' <summary>
        ''' officeid, posno and posid are set on every request that the client methods below build,
        ''' and each method assigns them in that order after any operation-specific fields.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public officeid As String
        
        ''' <summary>
        ''' posno is Order 3 here but Order 4 in RegisterInvoiceNumberRequest and Order 2 in
        ''' CheckInvoiceNumberRequest, because Order values count positions within one message and
        ''' are not shared across messages.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posno As String
        
        ''' <summary>
        ''' posid closes the body with Order 4, so the five elements go out as invoicenumber,
        ''' invoicedate, officeid, posno, posid.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posid As String
        
        ''' <summary>
        ''' Leaves all five fields Nothing; the QueryInvoiceStatus client method starts from this
        ''' constructor and then assigns each field by name.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' All arguments are positional strings, so swapping officeid, posno and posid still
        ''' compiles but sends the wrong identifiers.
        ''' </summary>
        Public Sub New(ByVal invoicenumber As String, ByVal invoicedate As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String)
            MyBase.New
            ' Each assignment needs Me. because every parameter carries the same name as the field
            ' it fills.
            Me.invoicenumber = invoicenumber
            Me.invoicedate = invoicedate
            Me.officeid = officeid
            Me.posno = posno
            Me.posid = posid
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="QueryInvoiceStatusResponse", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class QueryInvoiceStatusResponse
        
        ''' <summary>
        ''' The whole reply is this single string; QueryInvoiceStatus in the client hands it back
        ''' unchanged, so any structure inside it is for the caller to read.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As String
        
        ''' <summary>
        ''' Plays the same role as the parameterless constructor on UploadVoidInvoiceResponse: the
        ''' reply object is created empty and then filled from the incoming message.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Convenience constructor for building a reply in code; the shown client never calls it.
        ''' </summary>
        Public Sub New(ByVal [return] As String)
            MyBase.New
            ' Me. distinguishes the field from the same-named parameter, exactly as in the other
            ' reply types.
            Me.[return] = [return]
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="RegisterInvoiceNumber", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class RegisterInvoiceNumberRequest
        
        ''' <summary>
        ''' year and month are strings, and no numeric range or format is enforced here.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public year As String
        
        ''' <summary>
        ''' month is Order 1, so with year at Order 0 the body opens with year then month.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public month As String
        
        ''' <summary>
        ''' No method in the client other than RegisterInvoiceNumber sets an invoicetype field, so
        ''' this is the one operation whose request carries it.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public invoicetype As String
        
        ''' <summary>
        ''' officeid is Order 3 here because three operation fields come before it; its element name
        ''' is the same as in the other requests, only its position differs.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public officeid As String
        
        ''' <summary>
        ''' posno follows officeid at Order 4, keeping the identifiers in the same relative order as
        ''' in every other request type.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posno As String
        
        ''' <summary>
        ''' posid is the sixth and last body element, Order 5.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=5),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posid As String
        
        ''' <summary>
        ''' Leaves all six fields Nothing; the RegisterInvoiceNumber client method builds from this
        ''' and assigns fields one by one.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Unlike ApplyInvoiceNumber, this request also carries invoicetype, placed between month
        ''' and officeid.
        ''' </summary>
        Public Sub New(ByVal year As String, ByVal month As String, ByVal invoicetype As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String)
            ' The base call runs before any field is set, so each field below is written once,
            ' from its parameter.
            MyBase.New
            Me.year = year
            Me.month = month
            ' invoicetype is the third parameter and the third element, matching its Order of 2.
            Me.invoicetype = invoicetype
            Me.officeid = officeid
            Me.posno = posno
            Me.posid = posid
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="RegisterInvoiceNumberResponse", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class RegisterInvoiceNumberResponse
        
        ''' <summary>
        ''' Holds the entire reply as one string, which RegisterInvoiceNumber in the client returns
        ''' directly to its caller.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As String
        
        ''' <summary>
        ''' Lets the reply object exist empty before the serializer fills the return field.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Builds a reply in code without a call; not used by the client methods shown.
        ''' </summary>
        Public Sub New(ByVal [return] As String)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="CheckInvoiceNumber", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class CheckInvoiceNumberRequest
        
        ''' <summary>
        ''' applyid is the first element, Order 0, ahead of the three identifiers; the
        ''' TakeInvoiceNumber client method sets fields with the same four names.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public applyid As String
        
        ''' <summary>
        ''' officeid is Order 1 here, one place earlier than in QueryInvoiceStatusRequest, since
        ''' only one operation field precedes it.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public officeid As String
        
        ''' <summary>
        ''' posno keeps its place directly after officeid, at Order 2.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posno As String
        
        ''' <summary>
        ''' posid is the fourth and last element, Order 3.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posid As String
        
        ''' <summary>
        ''' All four fields start as Nothing; the CheckInvoiceNumber client method fills them after
        ''' using this constructor.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Takes the same four strings in the same order as the CheckInvoiceNumber client method,
        ''' although that method assigns fields by name instead of calling this constructor.
        ''' </summary>
        Public Sub New(ByVal applyid As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String)
            MyBase.New
            Me.applyid = applyid
            Me.officeid = officeid
            Me.posno = posno
            Me.posid = posid
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="CheckInvoiceNumberResponse", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class CheckInvoiceNumberResponse
        
        ''' <summary>
        ''' Reply for CheckInvoiceNumber; the client returns this string without reading it.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As String
        
        ''' <summary>
        ''' Lets the serializer create the reply before setting return.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Fills return directly, for code that needs a reply object without calling the service.
        ''' </summary>
        Public Sub New(ByVal [return] As String)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class InvoiceAPIClient
        Inherits System.ServiceModel.ClientBase(Of InvPost.SyvovexService.InvoiceAPI)
        Implements InvPost.SyvovexService.InvoiceAPI
        
        ''' <summary>
        ''' Uses the one endpoint configured for the InvoiceAPI contract. If none or more than one
        ''' is configured, the client fails with InvalidOperationException.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Selects the named endpoint element from configuration, which lets several endpoints for
        ''' the same contract coexist.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            ' A name that matches no endpoint element for the InvoiceAPI contract fails with
            ' InvalidOperationException, just as an ambiguous default does for the parameterless
            ' constructor.
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' The address string replaces the configured address, while binding and behaviors still
        ''' come from the named endpoint.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            ' The string is turned into an EndpointAddress, so text that is not a valid absolute
            ' URI fails with UriFormatException instead of reaching the service.
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string overload, except that the caller builds the EndpointAddress, which
        ''' can also carry an identity or address headers that a plain string cannot.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Needs no configuration file, because both binding and address are supplied in code.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            ' Because binding and address both come from code, timeouts and message size limits
            ' are changed on the Binding object passed here, not in configuration.
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' EditorBrowsable hides this overload from IntelliSense, but without an access modifier it
        ''' is still Public. Callers normally use the string overload below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function UploadCancelInvoice(ByVal request As InvPost.SyvovexService.UploadCancelInvoiceRequest) As InvPost.SyvovexService.UploadCancelInvoiceResponse Implements InvPost.SyvovexService.InvoiceAPI.UploadCancelInvoice
            ' MyBase.Channel opens the channel on first use. Once a call faults, the channel stays
            ' faulted and this client must be replaced rather than reused.
            Return MyBase.Channel.UploadCancelInvoice(request)
        End Function
        
        ''' <summary>
        ''' This blocks the calling thread until the reply arrives or the binding's send timeout
        ''' expires. When called from a form's UI thread, the window stops responding meanwhile.
        ''' </summary>
        Public Function UploadCancelInvoice(ByVal invoicexml As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            ' The request is built with its parameterless constructor and filled field by field,
            ' so each value lands in the field of its own name whatever the request constructor's
            ' parameter order.
            Dim inValue As InvPost.SyvovexService.UploadCancelInvoiceRequest = New InvPost.SyvovexService.UploadCancelInvoiceRequest()
            ' invoicexml is copied untouched; nothing here checks that it is well-formed before it
            ' is sent.
            inValue.invoicexml = invoicexml
            inValue.officeid = officeid
            inValue.posno = posno
            ' posid is the last field assigned, matching the identifier order used by every other
            ' method in this client.
            inValue.posid = posid
            ' The cast routes through the InvoiceAPI interface to the request-message overload
            ' above, which is the one that sends over the channel.
            Dim retVal As InvPost.SyvovexService.UploadCancelInvoiceResponse = CType(Me,InvPost.SyvovexService.InvoiceAPI).UploadCancelInvoice(inValue)
            ' The reply string is returned unparsed and unchecked. Service faults, timeouts and
            ' transport errors surface as exceptions from the call above, never as a value here.
            Return retVal.[return]
        End Function
        
        ''' <summary>
        ''' Advanced only hides this overload from IntelliSense; it is the interface implementation
        ''' that the string overload below dispatches to.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function UploadCancelAllowance(ByVal request As InvPost.SyvovexService.UploadCancelAllowanceRequest) As InvPost.SyvovexService.UploadCancelAllowanceResponse Implements InvPost.SyvovexService.InvoiceAPI.UploadCancelAllowance
            ' Hands the request to the channel and returns the channel's reply object as is, with
            ' no inspection.
            Return MyBase.Channel.UploadCancelAllowance(request)
        End Function
        
        ''' <summary>
        ''' allowancexml travels as escaped text in one element, just as invoicexml does for
        ''' invoices.
        ''' </summary>
        Public Function UploadCancelAllowance(ByVal allowancexml As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            ' Same building steps as UploadCancelInvoice, with allowancexml in place of
            ' invoicexml.
            Dim inValue As InvPost.SyvovexService.UploadCancelAllowanceRequest = New InvPost.SyvovexService.UploadCancelAllowanceRequest()
            inValue.allowancexml = allowancexml
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            ' Dispatches through the InvoiceAPI interface, as in UploadCancelInvoice, so the
            ' request-message overload does the sending.
            Dim retVal As InvPost.SyvovexService.UploadCancelAllowanceResponse = CType(Me,InvPost.SyvovexService.InvoiceAPI).UploadCancelAllowance(inValue)
            ' If the reply carries no return element, the field keeps its default of Nothing and
            ' that is what the caller receives.
            Return retVal.[return]
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function ApplyInvoiceNumber(ByVal request As InvPost.SyvovexService.ApplyInvoiceNumberRequest) As InvPost.SyvovexService.ApplyInvoiceNumberResponse Implements InvPost.SyvovexService.InvoiceAPI.ApplyInvoiceNumber
            ' Passes the request straight through; the string overload below is the usual entry
            ' point.
            Return MyBase.Channel.ApplyInvoiceNumber(request)
        End Function
        
        ''' <summary>
        ''' year and month go out exactly as passed. Nothing here checks their range or padding.
        ''' </summary>
        Public Function ApplyInvoiceNumber(ByVal year As String, ByVal month As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            ' This method sets only year, month and the three identifiers, while
            ' RegisterInvoiceNumber also sends an invoicetype.
            Dim inValue As InvPost.SyvovexService.ApplyInvoiceNumberRequest = New InvPost.SyvovexService.ApplyInvoiceNumberRequest()
            inValue.year = year
            inValue.month = month
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            ' The interface cast selects the request-message overload, which sends over the
            ' channel.
            Dim retVal As InvPost.SyvovexService.ApplyInvoiceNumberResponse = CType(Me,InvPost.SyvovexService.InvoiceAPI).ApplyInvoiceNumber(inValue)
            ' The reply text is returned as received; any number or status inside it is for the
            ' caller to parse.
            Return retVal.[return]
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function DateTimeSync(ByVal request As InvPost.SyvovexService.DateTimeSyncRequest) As InvPost.SyvovexService.DateTimeSyncResponse Implements InvPost.SyvovexService.InvoiceAPI.DateTimeSync
            ' One call sends one request message and blocks until its reply or a failure.
            Return MyBase.Channel.DateTimeSync(request)
        End Function
        
        ''' <summary>
        ''' Only the three identifiers are sent, and the reply is a raw string left to the caller to
        ''' interpret.
        ''' </summary>
        Public Function DateTimeSync(ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            ' The request is a local object built fresh for each call and never stored, so
            ' concurrent calls on this client share no request state.
            Dim inValue As InvPost.SyvovexService.DateTimeSyncRequest = New InvPost.SyvovexService.DateTimeSyncRequest()
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            ' Goes through the interface to the channel-backed overload, like every other string
            ' method here.
            Dim retVal As InvPost.SyvovexService.DateTimeSyncResponse = CType(Me,InvPost.SyvovexService.InvoiceAPI).DateTimeSync(inValue)
            ' The reply is returned as a raw string, so turning it into a time value is left
            ' entirely to the caller.
            Return retVal.[return]
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function TakeInvoiceNumber(ByVal request As InvPost.SyvovexService.TakeInvoiceNumberRequest) As InvPost.SyvovexService.TakeInvoiceNumberResponse Implements InvPost.SyvovexService.InvoiceAPI.TakeInvoiceNumber
            ' Forwards the request to the channel unchanged.
            Return MyBase.Channel.TakeInvoiceNumber(request)
        End Function
        
        ''' <summary>
        ''' applyid is sent as given. TakeInvoiceNumber and CheckInvoiceNumber share this exact
        ''' parameter list, so calling the wrong one still compiles.
        ''' </summary>
        Public Function TakeInvoiceNumber(ByVal applyid As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            ' Builds its request exactly as CheckInvoiceNumber does; only the request and response
            ' types decide which operation the service runs.
            Dim inValue As InvPost.SyvovexService.TakeInvoiceNumberRequest = New InvPost.SyvovexService.TakeInvoiceNumberRequest()
            inValue.applyid = applyid
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            ' Sends through the interface implementation, which forwards to the channel.
            Dim retVal As InvPost.SyvovexService.TakeInvoiceNumberResponse = CType(Me,InvPost.SyvovexService.InvoiceAPI).TakeInvoiceNumber(inValue)
            Return retVal.[return]
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function UploadInvoice(ByVal request As InvPost.SyvovexService.UploadInvoiceRequest) As InvPost.SyvovexService.UploadInvoiceResponse Implements InvPost.SyvovexService.InvoiceAPI.UploadInvoice
            ' Forwards the upload to the channel; the reply object comes back untouched.
            Return MyBase.Channel.UploadInvoice(request)
        End Function
        
        ''' <summary>
        ''' invoicexml is a single string element. The serializer escapes its markup, so the
        ''' document travels as text rather than as child nodes.
        ''' </summary>
        Public Function UploadInvoice(ByVal invoicexml As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            ' One call builds one request and makes one service call; nothing here retries, so a
            ' failed upload reaches the caller once as an exception.
            Dim inValue As InvPost.SyvovexService.UploadInvoiceRequest = New InvPost.SyvovexService.UploadInvoiceRequest()
            inValue.invoicexml = invoicexml
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            ' Sends through the interface implementation above.
            Dim retVal As InvPost.SyvovexService.UploadInvoiceResponse = CType(Me,InvPost.SyvovexService.InvoiceAPI).UploadInvoice(inValue)
            Return retVal.[return]
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function QueryLoveCode(ByVal request As InvPost.SyvovexService.QueryLoveCodeRequest) As InvPost.SyvovexService.QueryLoveCodeResponse Implements InvPost.SyvovexService.InvoiceAPI.QueryLoveCode
            ' Forwards the request to the channel unchanged.
            Return MyBase.Channel.QueryLoveCode(request)
        End Function
        
        ''' <summary>
        ''' Takes only the three identifiers and returns the reply text unparsed; any list or value
        ''' inside it must be parsed by the caller.
        ''' </summary>
        Public Function QueryLoveCode(ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            Dim inValue As InvPost.SyvovexService.QueryLoveCodeRequest = New InvPost.SyvovexService.QueryLoveCodeRequest()
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            ' Dispatches through the interface, like the other string methods.
            Dim retVal As InvPost.SyvovexService.QueryLoveCodeResponse = CType(Me,InvPost.SyvovexService.InvoiceAPI).QueryLoveCode(inValue)
            Return retVal.[return]
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function QueryOfficeInfo(ByVal request As InvPost.SyvovexService.QueryOfficeInfoRequest) As InvPost.SyvovexService.QueryOfficeInfoResponse Implements InvPost.SyvovexService.InvoiceAPI.QueryOfficeInfo
            ' Forwards the request to the channel unchanged.
            Return MyBase.Channel.QueryOfficeInfo(request)
        End Function
        
        ''' <summary>
        ''' Same shape as DateTimeSync and QueryLoveCode, with three identifiers in and one string
        ''' out, so swapping any two of the identifier arguments still compiles.
        ''' </summary>
        Public Function QueryOfficeInfo(ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            Dim inValue As InvPost.SyvovexService.QueryOfficeInfoRequest = New InvPost.SyvovexService.QueryOfficeInfoRequest()
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            ' The request-message overload does the actual send.
            Dim retVal As InvPost.SyvovexService.QueryOfficeInfoResponse = CType(Me,InvPost.SyvovexService.InvoiceAPI).QueryOfficeInfo(inValue)
            Return retVal.[return]
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function UploadAllowance(ByVal request As InvPost.SyvovexService.UploadAllowanceRequest) As InvPost.SyvovexService.UploadAllowanceResponse Implements InvPost.SyvovexService.InvoiceAPI.UploadAllowance
            ' Forwards the allowance upload to the channel.
            Return MyBase.Channel.UploadAllowance(request)
        End Function
        
        ''' <summary>
        ''' UploadAllowance and UploadCancelAllowance share this parameter list; only the operation
        ''' sent differs.
        ''' </summary>
        Public Function UploadAllowance(ByVal allowancexml As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            Dim inValue As InvPost.SyvovexService.UploadAllowanceRequest = New InvPost.SyvovexService.UploadAllowanceRequest()
            inValue.allowancexml = allowancexml
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            ' Sends through the interface implementation, which forwards to the channel.
            Dim retVal As InvPost.SyvovexService.UploadAllowanceResponse = CType(Me,InvPost.SyvovexService.InvoiceAPI).UploadAllowance(inValue)
            Return retVal.[return]
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function UploadVoidInvoice(ByVal request As InvPost.SyvovexService.UploadVoidInvoiceRequest) As InvPost.SyvovexService.UploadVoidInvoiceResponse Implements InvPost.SyvovexService.InvoiceAPI.UploadVoidInvoice
            ' Forwards the void request to the channel; the reply's wrapper element is
            ' UploadVoidInvoiceResponse.
            Return MyBase.Channel.UploadVoidInvoice(request)
        End Function
        
        ''' <summary>
        ''' This has the same parameters as UploadInvoice and UploadCancelInvoice, and only the
        ''' operation name differs, so choosing the wrong method still compiles.
        ''' </summary>
        Public Function UploadVoidInvoice(ByVal invoicexml As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            ' Built field by field like UploadInvoice, so the three invoice methods produce
            ' requests that differ only in their type.
            Dim inValue As InvPost.SyvovexService.UploadVoidInvoiceRequest = New InvPost.SyvovexService.UploadVoidInvoiceRequest()
            inValue.invoicexml = invoicexml
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            Dim retVal As InvPost.SyvovexService.UploadVoidInvoiceResponse = CType(Me,InvPost.SyvovexService.InvoiceAPI).UploadVoidInvoice(inValue)
            ' Returns the single return element of UploadVoidInvoiceResponse as received.
            Return retVal.[return]
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function QueryInvoiceStatus(ByVal request As InvPost.SyvovexService.QueryInvoiceStatusRequest) As InvPost.SyvovexService.QueryInvoiceStatusResponse Implements InvPost.SyvovexService.InvoiceAPI.QueryInvoiceStatus
            ' Forwards the query to the channel unchanged.
            Return MyBase.Channel.QueryInvoiceStatus(request)
        End Function
        
        ''' <summary>
        ''' invoicedate is passed unchanged, so its format is whatever the caller supplies.
        ''' </summary>
        Public Function QueryInvoiceStatus(ByVal invoicenumber As String, ByVal invoicedate As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            ' Fields are set by name, so the argument-swap risk of the QueryInvoiceStatusRequest
            ' constructor does not arise here, though this method's own five string parameters are
            ' just as easy to swap.
            Dim inValue As InvPost.SyvovexService.QueryInvoiceStatusRequest = New InvPost.SyvovexService.QueryInvoiceStatusRequest()
            inValue.invoicenumber = invoicenumber
            inValue.invoicedate = invoicedate
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            Dim retVal As InvPost.SyvovexService.QueryInvoiceStatusResponse = CType(Me,InvPost.SyvovexService.InvoiceAPI).QueryInvoiceStatus(inValue)
            ' Returns the reply text without interpreting it as any particular status.
            Return retVal.[return]
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function RegisterInvoiceNumber(ByVal request As InvPost.SyvovexService.RegisterInvoiceNumberRequest) As InvPost.SyvovexService.RegisterInvoiceNumberResponse Implements InvPost.SyvovexService.InvoiceAPI.RegisterInvoiceNumber
            ' Forwards the registration request to the channel unchanged.
            Return MyBase.Channel.RegisterInvoiceNumber(request)
        End Function
        
        ''' <summary>
        ''' The parameter order year, month, invoicetype, officeid, posno, posid mirrors the Order
        ''' values on RegisterInvoiceNumberRequest.
        ''' </summary>
        Public Function RegisterInvoiceNumber(ByVal year As String, ByVal month As String, ByVal invoicetype As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            ' Six assignments fill all six fields of RegisterInvoiceNumberRequest; any field left
            ' unassigned would go out as Nothing.
            Dim inValue As InvPost.SyvovexService.RegisterInvoiceNumberRequest = New InvPost.SyvovexService.RegisterInvoiceNumberRequest()
            inValue.year = year
            inValue.month = month
            inValue.invoicetype = invoicetype
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            ' The interface cast routes to the overload that sends over the channel.
            Dim retVal As InvPost.SyvovexService.RegisterInvoiceNumberResponse = CType(Me,InvPost.SyvovexService.InvoiceAPI).RegisterInvoiceNumber(inValue)
            Return retVal.[return]
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function CheckInvoiceNumber(ByVal request As InvPost.SyvovexService.CheckInvoiceNumberRequest) As InvPost.SyvovexService.CheckInvoiceNumberResponse Implements InvPost.SyvovexService.InvoiceAPI.CheckInvoiceNumber
            ' Forwards the check to the channel unchanged.
            Return MyBase.Channel.CheckInvoiceNumber(request)
        End Function
        
        ''' <summary>
        ''' No validation happens here; an empty or Nothing applyid is sent as is.
        ''' </summary>
        Public Function CheckInvoiceNumber(ByVal applyid As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            ' Built like TakeInvoiceNumber's request, with applyid first and then the three
            ' identifiers.
            Dim inValue As InvPost.SyvovexService.CheckInvoiceNumberRequest = New InvPost.SyvovexService.CheckInvoiceNumberRequest()
            inValue.applyid = applyid
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            Dim retVal As InvPost.SyvovexService.CheckInvoiceNumberResponse = CType(Me,InvPost.SyvovexService.InvoiceAPI).CheckInvoiceNumber(inValue)
            ' The reply string is the only result; any pass or fail meaning in it is left for the
            ' caller to read.
            Return retVal.[return]
        End Function
    End Class
    
End Namespace
