Option Strict On
Option Explicit On


Namespace SyvovexServiceTest
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class InvoiceAPIClient
        Inherits System.ServiceModel.ClientBase(Of InvoiceAPI)
        Implements InvoiceAPI
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ApplyInvoiceNumber(ByVal request As ApplyInvoiceNumberRequest) As ApplyInvoiceNumberResponse Implements InvoiceAPI.ApplyInvoiceNumber
            Return MyBase.Channel.ApplyInvoiceNumber(request)
        End Function
        
        Public Function ApplyInvoiceNumber(ByVal year As String, ByVal month As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            Dim inValue As ApplyInvoiceNumberRequest = New ApplyInvoiceNumberRequest()
            inValue.year = year
            inValue.month = month
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            Dim retVal As ApplyInvoiceNumberResponse = CType(Me,InvoiceAPI).ApplyInvoiceNumber(inValue)
            Return retVal.[return]
        End Function
        
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UploadVoidInvoice(ByVal request As UploadVoidInvoiceRequest) As UploadVoidInvoiceResponse Implements InvoiceAPI.UploadVoidInvoice
            Return MyBase.Channel.UploadVoidInvoice(request)
        End Function
        
        Public Function UploadVoidInvoice(ByVal invoicexml As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            Dim inValue As UploadVoidInvoiceRequest = New UploadVoidInvoiceRequest()
            inValue.invoicexml = invoicexml
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            Dim retVal As UploadVoidInvoiceResponse = CType(Me,InvoiceAPI).UploadVoidInvoice(inValue)
            Return retVal.[return]
        End Function
        
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function TakeInvoiceNumber(ByVal request As TakeInvoiceNumberRequest) As TakeInvoiceNumberResponse Implements InvoiceAPI.TakeInvoiceNumber
            Return MyBase.Channel.TakeInvoiceNumber(request)
        End Function
        
        Public Function TakeInvoiceNumber(ByVal applyid As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            Dim inValue As TakeInvoiceNumberRequest = New TakeInvoiceNumberRequest()
            inValue.applyid = applyid
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            Dim retVal As TakeInvoiceNumberResponse = CType(Me,InvoiceAPI).TakeInvoiceNumber(inValue)
            Return retVal.[return]
        End Function
        
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UploadAllowance(ByVal request As UploadAllowanceRequest) As UploadAllowanceResponse Implements InvoiceAPI.UploadAllowance
            Return MyBase.Channel.UploadAllowance(request)
        End Function
        
        Public Function UploadAllowance(ByVal allowancexml As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            Dim inValue As UploadAllowanceRequest = New UploadAllowanceRequest()
            inValue.allowancexml = allowancexml
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            Dim retVal As UploadAllowanceResponse = CType(Me,InvoiceAPI).UploadAllowance(inValue)
            Return retVal.[return]
        End Function
        
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UploadCancelInvoice(ByVal request As UploadCancelInvoiceRequest) As UploadCancelInvoiceResponse Implements InvoiceAPI.UploadCancelInvoice
            Return MyBase.Channel.UploadCancelInvoice(request)
        End Function
        
        Public Function UploadCancelInvoice(ByVal invoicexml As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            Dim inValue As UploadCancelInvoiceRequest = New UploadCancelInvoiceRequest()
            inValue.invoicexml = invoicexml
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            Dim retVal As UploadCancelInvoiceResponse = CType(Me,InvoiceAPI).UploadCancelInvoice(inValue)
            Return retVal.[return]
        End Function
        
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function QueryInvoiceStatus(ByVal request As QueryInvoiceStatusRequest) As QueryInvoiceStatusResponse Implements InvoiceAPI.QueryInvoiceStatus
            Return MyBase.Channel.QueryInvoiceStatus(request)
        End Function
        
        Public Function QueryInvoiceStatus(ByVal invoicenumber As String, ByVal invoicedate As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            Dim inValue As QueryInvoiceStatusRequest = New QueryInvoiceStatusRequest()
            inValue.invoicenumber = invoicenumber
            inValue.invoicedate = invoicedate
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            Dim retVal As QueryInvoiceStatusResponse = CType(Me,InvoiceAPI).QueryInvoiceStatus(inValue)
            Return retVal.[return]
        End Function
        
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function QueryOfficeInfo(ByVal request As QueryOfficeInfoRequest) As QueryOfficeInfoResponse Implements InvoiceAPI.QueryOfficeInfo
            Return MyBase.Channel.QueryOfficeInfo(request)
        End Function
        
        Public Function QueryOfficeInfo(ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            Dim inValue As QueryOfficeInfoRequest = New QueryOfficeInfoRequest()
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            Dim retVal As QueryOfficeInfoResponse = CType(Me,InvoiceAPI).QueryOfficeInfo(inValue)
            Return retVal.[return]
        End Function
        
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CheckInvoiceNumber(ByVal request As CheckInvoiceNumberRequest) As CheckInvoiceNumberResponse Implements InvoiceAPI.CheckInvoiceNumber
            Return MyBase.Channel.CheckInvoiceNumber(request)
        End Function
        
        Public Function CheckInvoiceNumber(ByVal applyid As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            Dim inValue As CheckInvoiceNumberRequest = New CheckInvoiceNumberRequest()
            inValue.applyid = applyid
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            Dim retVal As CheckInvoiceNumberResponse = CType(Me,InvoiceAPI).CheckInvoiceNumber(inValue)
            Return retVal.[return]
        End Function
        
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function QueryLoveCode(ByVal request As QueryLoveCodeRequest) As QueryLoveCodeResponse Implements InvoiceAPI.QueryLoveCode
            Return MyBase.Channel.QueryLoveCode(request)
        End Function
        
        Public Function QueryLoveCode(ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            Dim inValue As QueryLoveCodeRequest = New QueryLoveCodeRequest()
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            Dim retVal As QueryLoveCodeResponse = CType(Me,InvoiceAPI).QueryLoveCode(inValue)
            Return retVal.[return]
        End Function
        
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UploadCancelAllowance(ByVal request As UploadCancelAllowanceRequest) As UploadCancelAllowanceResponse Implements InvoiceAPI.UploadCancelAllowance
            Return MyBase.Channel.UploadCancelAllowance(request)
        End Function
        
        Public Function UploadCancelAllowance(ByVal allowancexml As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            Dim inValue As UploadCancelAllowanceRequest = New UploadCancelAllowanceRequest()
            inValue.allowancexml = allowancexml
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            Dim retVal As UploadCancelAllowanceResponse = CType(Me,InvoiceAPI).UploadCancelAllowance(inValue)
            Return retVal.[return]
        End Function
        
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UploadInvoice(ByVal request As UploadInvoiceRequest) As UploadInvoiceResponse Implements InvoiceAPI.UploadInvoice
            Return MyBase.Channel.UploadInvoice(request)
        End Function
        
        Public Function UploadInvoice(ByVal invoicexml As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            Dim inValue As UploadInvoiceRequest = New UploadInvoiceRequest()
            inValue.invoicexml = invoicexml
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            Dim retVal As UploadInvoiceResponse = CType(Me,InvoiceAPI).UploadInvoice(inValue)
            Return retVal.[return]
        End Function
        
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function RegisterInvoiceNumber(ByVal request As RegisterInvoiceNumberRequest) As RegisterInvoiceNumberResponse Implements InvoiceAPI.RegisterInvoiceNumber
            Return MyBase.Channel.RegisterInvoiceNumber(request)
        End Function
        
        Public Function RegisterInvoiceNumber(ByVal year As String, ByVal month As String, ByVal invoicetype As String, ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            Dim inValue As RegisterInvoiceNumberRequest = New RegisterInvoiceNumberRequest()
            inValue.year = year
            inValue.month = month
            inValue.invoicetype = invoicetype
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            Dim retVal As RegisterInvoiceNumberResponse = CType(Me,InvoiceAPI).RegisterInvoiceNumber(inValue)
            Return retVal.[return]
        End Function
        
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function DateTimeSync(ByVal request As DateTimeSyncRequest) As DateTimeSyncResponse Implements InvoiceAPI.DateTimeSync
            Return MyBase.Channel.DateTimeSync(request)
        End Function
        
        Public Function DateTimeSync(ByVal officeid As String, ByVal posno As String, ByVal posid As String) As String
            Dim inValue As DateTimeSyncRequest = New DateTimeSyncRequest()
            inValue.officeid = officeid
            inValue.posno = posno
            inValue.posid = posid
            Dim retVal As DateTimeSyncResponse = CType(Me,InvoiceAPI).DateTimeSync(inValue)
            Return retVal.[return]
        End Function
    End Class
    
End Namespace
