Option Strict Off
Option Explicit On

Imports System.ServiceModel
Imports System.Xml.Schema
Imports System.Xml.Serialization

Namespace SyvovexService

    ''' <summary>
    ''' The service contract InvoiceAPIClient calls: document/literal operations in the service
    ''' namespace with an empty SOAPAction; the request and response classes lay out each message.
    ''' </summary>
    <ServiceContract([Namespace]:="http://webservice.syvovex.com/", ConfigurationName:="SyvovexService.InvoiceAPI")>
    Public Interface InvoiceAPI
        <OperationContract(Action:="", ReplyAction:="*"), XmlSerializerFormat()>
        Function UploadCancelInvoice(ByVal request As UploadCancelInvoiceRequest) As UploadCancelInvoiceResponse
        <OperationContract(Action:="", ReplyAction:="*"), XmlSerializerFormat()>
        Function UploadCancelAllowance(ByVal request As UploadCancelAllowanceRequest) As UploadCancelAllowanceResponse
        <OperationContract(Action:="", ReplyAction:="*"), XmlSerializerFormat()>
        Function ApplyInvoiceNumber(ByVal request As ApplyInvoiceNumberRequest) As ApplyInvoiceNumberResponse
        <OperationContract(Action:="", ReplyAction:="*"), XmlSerializerFormat()>
        Function DateTimeSync(ByVal request As DateTimeSyncRequest) As DateTimeSyncResponse
        <OperationContract(Action:="", ReplyAction:="*"), XmlSerializerFormat()>
        Function TakeInvoiceNumber(ByVal request As TakeInvoiceNumberRequest) As TakeInvoiceNumberResponse
        <OperationContract(Action:="", ReplyAction:="*"), XmlSerializerFormat()>
        Function UploadInvoice(ByVal request As UploadInvoiceRequest) As UploadInvoiceResponse
        <OperationContract(Action:="", ReplyAction:="*"), XmlSerializerFormat()>
        Function QueryLoveCode(ByVal request As QueryLoveCodeRequest) As QueryLoveCodeResponse
        <OperationContract(Action:="", ReplyAction:="*"), XmlSerializerFormat()>
        Function QueryOfficeInfo(ByVal request As QueryOfficeInfoRequest) As QueryOfficeInfoResponse
        <OperationContract(Action:="", ReplyAction:="*"), XmlSerializerFormat()>
        Function UploadAllowance(ByVal request As UploadAllowanceRequest) As UploadAllowanceResponse
        <OperationContract(Action:="", ReplyAction:="*"), XmlSerializerFormat()>
        Function UploadVoidInvoice(ByVal request As UploadVoidInvoiceRequest) As UploadVoidInvoiceResponse
        <OperationContract(Action:="", ReplyAction:="*"), XmlSerializerFormat()>
        Function QueryInvoiceStatus(ByVal request As QueryInvoiceStatusRequest) As QueryInvoiceStatusResponse
        <OperationContract(Action:="", ReplyAction:="*"), XmlSerializerFormat()>
        Function RegisterInvoiceNumber(ByVal request As RegisterInvoiceNumberRequest) As RegisterInvoiceNumberResponse
        <OperationContract(Action:="", ReplyAction:="*"), XmlSerializerFormat()>
        Function CheckInvoiceNumber(ByVal request As CheckInvoiceNumberRequest) As CheckInvoiceNumberResponse
    End Interface

    ''' <summary>The invoice document (escaped text in one element) and who sends it.</summary>
    <MessageContract(WrapperName:="UploadInvoice", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=True)>
    Public Class UploadInvoiceRequest
        <MessageBodyMember([Namespace]:="http://webservice.syvovex.com/", Order:=0), XmlElement(Form:=XmlSchemaForm.Unqualified)>
        Public invoicexml As String
        <MessageBodyMember([Namespace]:="http://webservice.syvovex.com/", Order:=1), XmlElement(Form:=XmlSchemaForm.Unqualified)>
        Public officeid As String
        <MessageBodyMember([Namespace]:="http://webservice.syvovex.com/", Order:=2), XmlElement(Form:=XmlSchemaForm.Unqualified)>
        Public posno As String
        <MessageBodyMember([Namespace]:="http://webservice.syvovex.com/", Order:=3), XmlElement(Form:=XmlSchemaForm.Unqualified)>
        Public posid As String
    End Class

    ''' <summary>The office (business number) and register whose settings are asked for.</summary>
    <MessageContract(WrapperName:="QueryOfficeInfo", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=True)>
    Public Class QueryOfficeInfoRequest
        <MessageBodyMember([Namespace]:="http://webservice.syvovex.com/", Order:=0), XmlElement(Form:=XmlSchemaForm.Unqualified)>
        Public officeid As String
        <MessageBodyMember([Namespace]:="http://webservice.syvovex.com/", Order:=1), XmlElement(Form:=XmlSchemaForm.Unqualified)>
        Public posno As String
        <MessageBodyMember([Namespace]:="http://webservice.syvovex.com/", Order:=2), XmlElement(Form:=XmlSchemaForm.Unqualified)>
        Public posid As String
    End Class

    ''' <summary>A reply code, or the office's settings as tagged text (&lt;QRCode&gt;…).</summary>
    <MessageContract(WrapperName:="QueryOfficeInfoResponse", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=True)>
    Public Class QueryOfficeInfoResponse
        <MessageBodyMember([Namespace]:="http://webservice.syvovex.com/", Order:=0), XmlElement(Form:=XmlSchemaForm.Unqualified)>
        Public [return] As String
    End Class

    <MessageContract(WrapperName:="QueryLoveCodeResponse", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=True)>
    Public Class QueryLoveCodeResponse
        <MessageBodyMember([Namespace]:="http://webservice.syvovex.com/", Order:=0), XmlElement(Form:=XmlSchemaForm.Unqualified)>
        Public [return] As String
    End Class

    <MessageContract(WrapperName:="DateTimeSyncResponse", WrapperNamespace:="http://webservice.syvovex.com/", IsWrapped:=True)>
    Public Class DateTimeSyncResponse
        <MessageBodyMember([Namespace]:="http://webservice.syvovex.com/", Order:=0), XmlElement(Form:=XmlSchemaForm.Unqualified)>
        Public [return] As String
    End Class

End Namespace
