' Request and response wrappers for three SOAP operations (ApplyInvoiceNumber, TakeInvoiceNumber
' and UploadVoidInvoice) sit beside two fault data types that each hold only a message. Each
' request is serialized as an element named after its operation. That element holds the public
' fields in the sequence set by MessageBodyMember Order. Each response carries one string element
' named return. The fault types have the same XML shape as those in InvPosService, but they raise
' PropertyChanged with RaiseEvent. The UploadVoidInvoice response wrapper sits in a disabled
' conditional block, so this file compiles only its request.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Xml.Serialization
Imports System.ServiceModel

Namespace SyvovexService
    
    ''' <summary>
    ''' This type has the same XML type name and namespace as InvPosService.IOException, but it is a
    ''' separate .NET type. A value of one cannot be passed where the other is expected unless
    ''' message is copied across.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2046.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://webservice.syvovex.com/")>  _
    Public Class IOException
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Backing field. A direct write bypasses the PropertyChanged notification that the setter
        ''' raises.
        ''' </summary>
        Private messageField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property message() As String
            Get
                Return Me.messageField
            End Get
            Set
                Me.messageField = value
                ' This fires on every assignment, whether or not the text changed.
                Me.RaisePropertyChanged("message")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' RaiseEvent checks the hidden event delegate for Nothing itself, so this method needs
            ' no local copy or explicit null test.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2046.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://webservice.syvovex.com/")>  _
    Public Class [Exception]
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' As in IOException above, writing this field directly skips the notification.
        ''' </summary>
        Private messageField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property message() As String
            Get
                Return Me.messageField
            End Get
            Set
                Me.messageField = value
                ' This raises on every set, including a set to the same value.
                Me.RaisePropertyChanged("message")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' RaiseEvent does nothing when no handler is attached.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ApplyInvoiceNumber", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class ApplyInvoiceNumberRequest
        
        ''' <summary>
        ''' Orders 0 to 4 fix the element sequence inside the ApplyInvoiceNumber wrapper. For
        ''' example, New(a, b, c, d, e) is sent as year=a, month=b, officeid=c, posno=d, posid=e, in
        ''' that order. Renumbering an Order or moving a field changes the XML the service receives.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public year As String
        
        ''' <summary>
        ''' Month and year are plain strings, so the caller decides any formatting such as zero
        ''' padding; nothing here checks or converts them.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public month As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public officeid As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posno As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posid As String
        
        ''' <summary>
        ''' This parameterless constructor lets the serializer create an empty instance and then
        ''' fill the fields. Each field stays Nothing until it is assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Each argument is assigned to the field of the same name without validation, so a Nothing
        ''' argument stays Nothing.
        ''' </summary>
        Public Sub New(ByVal year As String, ByVal month As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String)
            MyBase.New
            Me.year = year
            Me.month = month
            Me.officeid = officeid
            Me.posno = posno
            Me.posid = posid
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ApplyInvoiceNumberResponse", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class ApplyInvoiceNumberResponse
        
        ''' <summary>
        ''' Return is a VB keyword, so the field name is bracketed; the XML element name is still
        ''' return. This single string is the whole body inside the ApplyInvoiceNumberResponse
        ''' wrapper, and any structure inside it must be parsed by the caller.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As String
        
        ''' <summary>
        ''' This is the empty instance the serializer fills when it reads a reply.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' This sets the single result field directly and does not check it.
        ''' </summary>
        Public Sub New(ByVal [return] As String)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="UploadVoidInvoice", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class UploadVoidInvoiceRequest
        
        ''' <summary>
        ''' Invoicexml carries a whole XML document as one string. It is sent as escaped text inside
        ''' the invoicexml element, not as child elements, so the caller must turn the document into
        ''' text before assigning it.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public invoicexml As String
        
        ''' <summary>
        ''' Officeid, posno and posid take Orders 1 to 3 here. They are the same trio that follows
        ''' month in ApplyInvoiceNumberRequest, but their numbers are lower because only one field
        ''' comes before them.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public officeid As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posno As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posid As String
        
        ''' <summary>
        ''' The serializer uses this constructor and leaves every field Nothing until it is set.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The parameters follow element order: the document text first, then the three
        ''' identifiers.
        ''' </summary>
        Public Sub New(ByVal invoicexml As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String)
            MyBase.New
            Me.invoicexml = invoicexml
            Me.officeid = officeid
            Me.posno = posno
            Me.posid = posid
        End Sub
    End Class
    
#If False Then ' The same class stands in SyvovexService\Reference.vb, the copy that is built.
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="UploadVoidInvoiceResponse", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class UploadVoidInvoiceResponse
        
        ''' <summary>
        ''' This keeps the shape of the other response wrappers: one unqualified string element
        ''' named return at Order 0.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Like the other response constructors, this only copies the argument into [return].
        ''' </summary>
        Public Sub New(ByVal [return] As String)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
#End If
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="TakeInvoiceNumber", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class TakeInvoiceNumberRequest
        
        ''' <summary>
        ''' Applyid leads the TakeInvoiceNumber wrapper at Order 0, and the officeid, posno, posid
        ''' trio follows at Orders 1 to 3. This file applies no format rule to applyid.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public applyid As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public officeid As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posno As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public posid As String
        
        ''' <summary>
        ''' This gives the serializer an empty instance to fill; every field starts as Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Arguments are assigned in element order with no checks, so an empty or Nothing applyid
        ''' is sent as given.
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
     System.ServiceModel.MessageContractAttribute(WrapperName:="TakeInvoiceNumberResponse", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class TakeInvoiceNumberResponse
        
        ''' <summary>
        ''' This string is the reply body inside the TakeInvoiceNumberResponse wrapper, named return
        ''' in XML. Callers read the service's result only from this field.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://webservice.syvovex.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' This copies the given string into [return] and does nothing else.
        ''' </summary>
        Public Sub New(ByVal [return] As String)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
End Namespace
