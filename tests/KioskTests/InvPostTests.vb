Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Xml
Imports Xunit

''' <summary>
''' Runs InvPost.exe as RALVENEX starts it, a process with its arguments, after its registry settings
''' and InvPost.ini are set, against the stand-in invoice service (stubs/invoice-service).
''' </summary>
Public Class InvPostTests
    Implements IDisposable

    Private ReadOnly msBin As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly msTemp As String = Path.Combine(Path.GetTempPath(), "invpost-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly msInv As String = Path.Combine(msTemp, "inv")
    Private ReadOnly msWork As String = Path.Combine(msTemp, "work")
    Private moService As Process

    Public Sub New()
        ' A Form opens this process's X connection and keeps it: Xvfb resets whenever its last client
        ' leaves, and an InvPost started during the reset can't open the display.
        Using oForm As New Form
        End Using
        For Each sDir As String In {"ADD", "Void", "Unvoid"}
            Directory.CreateDirectory(Path.Combine(msInv, sDir))
        Next
        Directory.CreateDirectory(Path.Combine(msTemp, "state"))
        File.WriteAllText(Path.Combine(msTemp, "state", "settings.ini"),
                          "[12345678]" & vbLf & "posid = YOUR_POS_IDsecret" & vbLf & "qrcode = QR0123" & vbLf & "prefix = XY" & vbLf)
        SaveSetting("SYS", "AP7", "WorkDir", msWork)
        SaveSetting("BK3", "IP", "InvE_Dir", msInv)
        SaveSetting("BK3", "SYS", "POSID", "K01")
        SaveSetting("BK3", "IP", "BNO", "12345678")
        SaveSetting("BK3", "IP", "APIPassword", "secret")
        SaveSetting("BK35", "IP", "ApplyNo", "")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If moService IsNot Nothing Then
            moService.Kill()
            moService.WaitForExit()
        End If
        Directory.Delete(msTemp, True)
    End Sub

    Private Function FreePort() As Integer
        Dim oListener As New TcpListener(IPAddress.Loopback, 0)
        oListener.Start()
        FreePort = CType(oListener.LocalEndpoint, IPEndPoint).Port
        oListener.Stop()
    End Function

    ''' <summary>Points InvPost.ini's EndPoint at 127.0.0.1 on the port given.</summary>
    Private Sub SetEndPoint(ByVal piPort As Integer)
        File.WriteAllText(Path.Combine(msBin, "InvPost.ini"),
                          "[PARAM]" & vbCrLf & "EndPoint=http://127.0.0.1:" & piPort & "/InvoiceEntitySync/InvoiceAPI" & vbCrLf)
    End Sub

    Private Sub StartService()
        Dim iPort As Integer = FreePort()
        Dim sScript As String = Path.GetFullPath(Path.Combine(msBin, "..", "..", "..", "stubs", "invoice-service", "invoice_service.py"))
        Dim oInfo As New ProcessStartInfo("python3", """" & sScript & """ " & iPort & " """ & Path.Combine(msTemp, "state") & """")
        oInfo.UseShellExecute = False
        oInfo.RedirectStandardOutput = True
        moService = Process.Start(oInfo)
        Assert.StartsWith("listening", moService.StandardOutput.ReadLine())
        SetEndPoint(iPort)
    End Sub

    Private Sub RunInvPost(ByVal psArgs As String)
        Dim oInfo As New ProcessStartInfo("mono", """" & Path.Combine(msBin, "InvPost.exe") & """ " & psArgs)
        oInfo.UseShellExecute = False
        oInfo.EnvironmentVariables("MONO_IOMAP") = "all"
        Using oProc As Process = Process.Start(oInfo)
            If Not oProc.WaitForExit(60000) Then oProc.Kill() : oProc.WaitForExit()
            Assert.True(oProc.HasExited AndAlso oProc.ExitCode = 0, "InvPost " & psArgs & " did not end by itself")
        End Using
    End Sub

    ''' <summary>An ADD, Void or Unvoid file as the kiosk leaves it (the system code page).</summary>
    Private Function PutFile(ByVal psDir As String, ByVal psName As String, ByVal psText As String) As String
        PutFile = Path.Combine(msInv, psDir, psName)
        File.WriteAllText(PutFile, psText, Encoding.Default)
    End Function

    ''' <summary>What the stand-in holds of an invoice number, as XPath below its invoice element.</summary>
    Private Function Held(ByVal psNumber As String, ByVal psPath As String) As String
        Dim oDoc As New XmlDocument
        If Not File.Exists(Path.Combine(msTemp, "state", "state.xml")) Then Return Nothing
        oDoc.Load(Path.Combine(msTemp, "state", "state.xml"))
        Dim oNode As XmlNode = oDoc.SelectSingleNode("/state/invoice[@number='" & psNumber & "']" & psPath)
        Return If(oNode Is Nothing, Nothing, oNode.InnerText)
    End Function

    Private Function LogText() As String
        Return File.ReadAllText(Path.Combine(msWork, "InvPost.log"))
    End Function

    <Fact>
    Public Sub InitSavesTheOfficeQRCodeAndBNO()
        SaveSetting("BK3", "IP", "BNO", "")
        SaveSetting("BK3", "IP", "QRCode", "")
        StartService()
        RunInvPost("init 12345678")
        Assert.Equal("QR0123", GetSetting("BK3", "IP", "QRCode"))
        Assert.Equal("12345678", GetSetting("BK3", "IP", "BNO"))
        Assert.Equal("12345678,K01,QR0123,,,,,secret", File.ReadAllText(Path.Combine(msInv, "invData.txt")))
    End Sub

    <Fact>
    Public Sub GetNextAndGetTermTakeTheTermsNextRange()
        StartService()
        RunInvPost("getnext 2025,05")
        Dim sNext As String = File.ReadAllText(Path.Combine(msInv, "invNOBENext.txt"))
        Assert.Matches("^XY00000000,XY00000049,\d+,114,05$", sNext)
        Assert.Equal(sNext, GetSetting("BK3", "IP", "NextBatch"))
        Assert.Equal("", GetSetting("BK35", "IP", "ApplyNo"))
        RunInvPost("getterm 2025,05")
        Assert.Matches("^XY00000050,XY00000099,\d+,114,05$", File.ReadAllText(Path.Combine(msInv, "invNextTerm.txt")))
        ' A take that the service refuses keeps the saved apply number for the next run.
        SaveSetting("BK35", "IP", "ApplyNo", "12345678114070009")
        RunInvPost("getnext 2025,07")
        Assert.Equal("12345678114070009", GetSetting("BK35", "IP", "ApplyNo"))
    End Sub

    <Fact>
    Public Sub UploadSendsEachAddFileAsInvoiceXmlAndRemovesIt()
        StartService()
        Dim sItems As String = PutFile("ADD", "XY00000001.txt", "2025-05-02,12:30:00,A001,,,,5678,105,5,110,,,,0" & vbCrLf & "可樂:2:30" & vbCrLf & "漢堡:1:50" & vbCrLf)
        Dim sTotal As String = PutFile("ADD", "12345678_XY00000002.txt", "2025-05-02,12:31:00,A002,,,,,100,0,100,,,,0" & vbCrLf)
        RunInvPost("")
        Assert.False(File.Exists(sItems) OrElse File.Exists(sTotal))
        Assert.Equal("2025/05/02", Held("XY00000001", "/upload/Invoice/InvoiceDate"))
        Assert.Equal("110", Held("XY00000001", "/upload/Invoice/TotalAmount"))
        Assert.Equal("可樂", Held("XY00000001", "/upload/Invoice/Details/ProductItem[1]/Description"))
        Assert.Equal("60", Held("XY00000001", "/upload/Invoice/Details/ProductItem[1]/Amount"))
        Assert.Equal("餐飲費", Held("XY00000002", "/upload/Invoice/Details/ProductItem/Description"))
        Assert.Contains("上傳成功,發票號碼:XY00000002", LogText())
    End Sub

    <Fact>
    Public Sub DuUploadsThenCancelsAndVoidsRemovingOnlyWhatSucceeded()
        StartService()
        Dim sAdd As String = PutFile("ADD", "XY00000003.txt", "2025-05-02,12:40:00,A003,,,,,50,0,50,,,,0" & vbCrLf)
        Dim sCancel As String = PutFile("Void", "XY00000003.DEL", "2025-05-02,2025-05-03,10:00:00,")
        Dim sVoid As String = PutFile("Unvoid", "XY00000003.RTN", "XY00000003,2025-05-02,,2025-05-04,11:00:00,開錯")
        Dim sUnknown As String = PutFile("Unvoid", "XY00000008.RTN", "XY00000008,2025-05-02,,2025-05-04,11:00:00,開錯")
        RunInvPost("DU")
        Assert.False(File.Exists(sAdd) OrElse File.Exists(sCancel) OrElse File.Exists(sVoid))
        Assert.True(File.Exists(sUnknown))
        Assert.Equal("2025/05/03", Held("XY00000003", "/cancel/Invoice/CancelDate"))
        Assert.Equal("2025/05/04", Held("XY00000003", "/void/Invoice/VoidDate"))
        Assert.Contains("沒有該發票號碼可取消作廢:XY00000008", LogText())
    End Sub

    <Fact>
    Public Sub ServiceDownOrRefusingKeepsTheFilesAndLogsTheError()
        Dim sAdd As String = PutFile("ADD", "XY00000004.txt", "2025-05-02,12:50:00,A004,,,,,50,0,50,,,,0" & vbCrLf)
        SetEndPoint(FreePort())
        RunInvPost("")
        Assert.True(File.Exists(sAdd))
        Assert.Contains("IO錯誤", LogText())
        StartService()
        SaveSetting("BK3", "IP", "APIPassword", "wrong")
        RunInvPost("")
        Assert.True(File.Exists(sAdd))
        Assert.Contains("認證錯誤,發票號碼/上傳參數:XY00000004", LogText())
        Assert.Null(Held("XY00000004", ""))
    End Sub

End Class
