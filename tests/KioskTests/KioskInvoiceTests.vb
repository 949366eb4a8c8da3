Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Xml
Imports Xunit

''' <summary>
''' E-invoices from the kiosk's start: the BK3\IP settings, then the welcome screen built again as
''' the start builds it (initBK3, then fmWelcome), with InvPost.exe beside RALVENEX.exe pointed at
''' the invoice service stand-in and the invoice printer on the device stand-in's COM3.
''' </summary>
<Collection("Kiosk")>
Public Class KioskInvoiceTests
    Implements IDisposable

    Private ReadOnly K As KioskFixture
    Private ReadOnly msTemp As String = Path.Combine(Path.GetTempPath(), "kioskinv-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly msInv As String = Path.Combine(msTemp, "inv")
    Private ReadOnly msBak As String = Path.Combine(msTemp, "bak")
    Private ReadOnly msPOSID As String = GetSetting("BK3", "SYS", "POSID", "")
    Private ReadOnly moService As Process
    ' The term of today as the kiosk keeps it ("114,05") and as InvPost's files end ("...,114,05").
    Private ReadOnly msTerm As String = (Today.Year - 1911) & "," & (((Today.Month - 1) \ 2) * 2 + 1).ToString("00")

    Public Sub New(ByVal poKiosk As KioskFixture)
        K = poKiosk
        For Each sDir As String In {"Void", "Unvoid"}
            Directory.CreateDirectory(Path.Combine(msInv, sDir))
        Next
        Directory.CreateDirectory(Path.Combine(msTemp, "state"))
        File.WriteAllText(Path.Combine(msTemp, "state", "settings.ini"), "[12345678]" & vbLf & "posid = YOUR_POS_IDsecret" & vbLf & "prefix = XY" & vbLf)
        Dim oListener As New TcpListener(IPAddress.Loopback, 0)
        oListener.Start()
        Dim iPort As Integer = CType(oListener.LocalEndpoint, IPEndPoint).Port
        oListener.Stop()
        Dim oInfo As New ProcessStartInfo("python3", """" & Path.Combine(K.RootDir, "stubs", "invoice-service", "invoice_service.py") & """ " & iPort & " """ & Path.Combine(msTemp, "state") & """")
        oInfo.UseShellExecute = False
        oInfo.RedirectStandardOutput = True
        moService = Process.Start(oInfo)
        moService.StandardOutput.ReadLine()
        File.WriteAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "InvPost.ini"),
                          "[PARAM]" & vbCrLf & "EndPoint=http://127.0.0.1:" & iPort & "/InvoiceEntitySync/InvoiceAPI" & vbCrLf)
        SaveSetting("BK3", "SYS", "POSID", "K01")
        SaveSetting("BK35", "IP", "ApplyNo", "")
        For Each sKey As String() In {({"InvPrintType", "T70"}), ({"InvPrintPort", "COM3"}), ({"InvE", "Y"}), ({"InvE_Dir", msInv}),
                                      ({"InvE_BakDir", msBak}), ({"BNO", "12345678"}), ({"APIPassword", "secret"}),
                                      ({"NextInvNo", "AB00000010"}), ({"MaxInvNo", "AB00000049"}), ({"InvTerm", msTerm})}
            SaveSetting("BK3", "IP", sKey(0), sKey(1))
        Next
    End Sub

    ''' <summary>Waits for the InvPost runs, then clears the settings and builds the welcome screen again without invoicing.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        WaitInvPost()
        CloseMessages()
        DeleteSetting("BK3", "IP")
        If msPOSID = "" Then DeleteSetting("BK3", "SYS", "POSID") Else SaveSetting("BK3", "SYS", "POSID", msPOSID)
        StartWelcome()
        moService.Kill()
        moService.WaitForExit()
        Directory.Delete(msTemp, True)
    End Sub

    ''' <summary>As the start does it: the settings read (initBK3), then a new welcome screen; gbPrintInv after it.</summary>
    Private Function StartWelcome() As Boolean
        Return K.Read(Function()
                          RALVENEX.bmBK3.initBK3()
                          K.Forms.fmWelcome.Dispose()
                          K.Forms.fmWelcome.ShowForm()
                          Return RALVENEX.bmDALBEZO.gbPrintInv
                      End Function)
    End Function

    ''' <summary>Waits until no InvPost.exe the kiosk started is running.</summary>
    Private Sub WaitInvPost()
        Dim dEnd As DateTime = Now.AddSeconds(60)
        Do While Now < dEnd AndAlso Directory.GetDirectories("/proc").Any(
            Function(d) Char.IsDigit(Path.GetFileName(d)(0)) AndAlso ReadCmdLine(d).Contains("InvPost.exe"))
            Threading.Thread.Sleep(200)
        Loop
    End Sub

    Private Function ReadCmdLine(ByVal psDir As String) As String
        Try
            Return File.ReadAllText(Path.Combine(psDir, "cmdline"))
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>The texts of the open message forms, which are then closed.</summary>
    Private Function CloseMessages() As List(Of String)
        Return K.Read(Function()
                          Dim oTexts As New List(Of String)
                          For Each oForm As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) TypeOf f Is LanriVo.frmMsg).ToList
                              oTexts.Add(oForm.Controls.Find("lblMsg", True)(0).Text)
                              oForm.Close()
                          Next
                          Return oTexts
                      End Function)
    End Function

    ''' <summary>What the service stand-in holds of an invoice number, as XPath below its invoice element.</summary>
    Private Function Held(ByVal psNumber As String, ByVal psPath As String) As String
        Dim sFile As String = Path.Combine(msTemp, "state", "state.xml")
        If Not File.Exists(sFile) Then Return Nothing
        Dim oDoc As New XmlDocument
        oDoc.Load(sFile)
        Dim oNode As XmlNode = oDoc.SelectSingleNode("/state/invoice[@number='" & psNumber & "']" & psPath)
        Return If(oNode Is Nothing, Nothing, oNode.InnerText)
    End Function

    Private Function InvFile(ByVal psName As String) As String
        Return Path.Combine(msInv, psName)
    End Function

    ''' <summary>An invoice file as the kiosk writes it, in a folder of InvE_Dir.</summary>
    Private Function PutInv(ByVal psDir As String, ByVal psNo As String) As String
        Directory.CreateDirectory(InvFile(psDir))
        PutInv = Path.Combine(InvFile(psDir), "12345678_" & psNo & ".txt")
        File.WriteAllText(PutInv, Today.ToString("yyyy-MM-dd") & ",09:00:00,A1,,,,1234,50,0,50,1,,,0" & vbCrLf & "紅茶:1:50", Text.Encoding.Default)
    End Function

    ''' <summary>
    ''' A customer's dine-in order of one 排骨飯 (120), paid with a 100-note and two 10-coins, the
    ''' tax id typed into the invoice form (or none); on to where the payment leaves the kiosk.
    ''' </summary>
    Private Sub OrderAndPay(ByVal psBNo As String)
        DeviceFixture.SetCash("100", "10 10", 50, "50:50 10:50 5:50 1:50")
        K.Click(K.Forms.fmWelcome, "cmdTblType1")
        K.WaitFor(Function() K.Forms.fmDALBEZO02.Visible)
        K.Post(Sub() K.Forms.fmDALBEZO02.Controls.Find("pnlMenuItem", True)(0).Controls.OfType(Of Button).First(Function(b) CStr(b.Tag) = "排骨飯").PerformClick())
        Dim oInput As Form = K.OpenForm("fmDALBEZOInput")
        K.Click(oInput, "cmdOK")
        K.WaitFor(Function() Not oInput.Visible AndAlso K.Forms.fmDALBEZO02.Enabled AndAlso K.Forms.fmList.getTotal = 120)
        K.Click(K.Forms.fmDALBEZO02, "cmdPayCheck")
        K.Click(K.OpenForm("fmDalbezoMsg"), "cmdOK")
        Dim oSetInv As Form = K.OpenForm("fmSetInvoice")
        If psBNo = "" Then
            K.Click(oSetInv, "cmdNoBNo")
        Else
            For Each cDigit As Char In psBNo
                K.Click(oSetInv, "cmdNum" & cDigit)
            Next
            K.Click(oSetInv, "cmdBNo")
        End If
    End Sub

    <Fact>
    Public Sub WelcomeSetupChecksTheRangeSendsWhatWaitsAndAsksForTheNextRange()
        K.Query("DROP TABLE InvE")
        SaveSetting("BK3", "IP", "NextInvNo", "AB00000030")
        Dim sOld As String = PutInv("ADD", "AB00000003")
        File.SetLastWriteTime(sOld, Now.AddDays(-3))
        PutInv("ERR", "AB00000004")
        File.WriteAllText(InvFile("Void/AB00000003.DEL"), Today.ToString("yyyy-MM-dd") & "," & Today.ToString("yyyy-MM-dd") & ",10:00:00,")
        Assert.True(StartWelcome())
        Assert.True(K.Read(Function() RALVENEX.FitsDB.goFC.TableExists("InvE")))
        Assert.True(File.Exists(Path.Combine(msBak, "12345678_AB00000003.txt")))
        Assert.Contains(CloseMessages(), Function(s) s.StartsWith("發票超過48小時未上傳:1張"))
        ' InvPost "DU" sends both, the one from ERR put back into ADD, then the cancellation; "getnext"
        ' brings the next range.
        WaitInvPost()
        Assert.Equal({"50", "50"}, {Held("AB00000003", "/upload/Invoice/TotalAmount"), Held("AB00000004", "/upload/Invoice/TotalAmount")})
        Assert.Equal("cancelled", Held("AB00000003", "/@status"))
        Assert.Matches("^XY00000000,XY00000049,\d+," & msTerm & "$", File.ReadAllText(InvFile("invNOBENext.txt")))
        Assert.Empty(Directory.GetFiles(InvFile("ADD")))
        Assert.Equal("AB00000030", GetSetting("BK3", "IP", "NextInvNo"))
    End Sub

    <Fact>
    Public Sub CashPaymentIssuesTheNextInvoiceUploadsAndPrintsIt()
        ' The next range is held, so the kiosk starts InvPost to send the invoice.
        File.WriteAllText(InvFile("invNOBENext.txt"), "XY00000000,XY00000049,1," & msTerm)
        Assert.True(StartWelcome())
        WaitInvPost()
        File.Delete("COM3.txt")
        OrderAndPay("12345675")
        K.WaitFor(Function() K.Forms.fmWelcome.Visible AndAlso Not K.Forms.fmList.Visible AndAlso K.Forms.fmList.fgTmp.Rows = 1, 60)
        Dim sCheckNo As String = K.Query("SELECT CheckNo FROM OCHECK ORDER BY RNo DESC").First
        Assert.Equal({"AB00000010|" & sCheckNo & "|12345675|120|K01|DALBEZO"},
                     K.Query("SELECT InvNo, CheckNo, BNo, InvAmt, POSID, UserID FROM INVOICE WHERE CheckNo = '" & sCheckNo & "'"))
        Assert.Equal({"AB00000010|12345675|114|6|120"}, K.Query("SELECT InvNo, BuyerID, SaleAmt, TaxAmt, TotalAmt FROM InvE WHERE CheckNo = '" & sCheckNo & "'"))
        Assert.Equal("AB00000011", GetSetting("BK3", "IP", "NextInvNo"))
        K.WaitFor(Function() Held("AB00000010", "/upload/Invoice/TotalAmount") = "120", 60)
        Assert.Equal("12345675", Held("AB00000010", "/upload/Invoice/BuyerIdentifier"))
        Assert.Equal("排骨飯", Held("AB00000010", "/upload/Invoice/Details/ProductItem/Description"))
        Assert.True(File.Exists(Path.Combine(msBak, "12345678_AB00000010.txt")))
        Dim sPrint As String = File.ReadAllText("COM3.txt")
        For Each sLine As String In {"電子發票證明聯", "AB-00000010", "賣方:12345678  買方:12345675", "排骨飯 x1                120", "稅額:       6"}
            Assert.Contains(sLine, sPrint)
        Next
    End Sub

    <Fact>
    Public Sub LastNumberOfTheRangeGetsTheNextRangeForTheNextStart()
        SaveSetting("BK3", "IP", "NextInvNo", "AB00000049")
        Assert.True(StartWelcome())
        WaitInvPost()
        File.Delete(InvFile("invNOBENext.txt"))
        SaveSetting("BK3", "IP", "NextBatch", "")
        OrderAndPay("")
        Dim oMsg As Form = K.OpenForm("frmMsg", 60)
        Assert.StartsWith("發票號碼用完了", K.Read(Function() oMsg.Controls.Find("lblMsg", True)(0).Text))
        K.Click(oMsg, "cmdOK")
        K.WaitFor(Function() K.Forms.fmWelcome.Visible AndAlso Not K.Forms.fmList.Visible AndAlso K.Forms.fmList.fgTmp.Rows = 1, 60)
        Assert.Equal({"AB00000049"}, K.Query("SELECT InvNo FROM INVOICE WHERE InvNo LIKE 'AB%' AND InvNo > 'AB00000040'"))
        Assert.Equal("", GetSetting("BK3", "IP", "NextInvNo"))
        ' InvPost sends the invoice and, with "getnext", brings the next range, which the next start takes.
        K.WaitFor(Function() File.Exists(InvFile("invNOBENext.txt")), 60)
        WaitInvPost()
        Assert.Equal("120", Held("AB00000049", "/upload/Invoice/TotalAmount"))
        Dim sNext() As String = File.ReadAllText(InvFile("invNOBENext.txt")).Split(","c)
        Assert.Matches("^XY\d{8}$", sNext(0))
        Assert.True(StartWelcome())
        Assert.Equal({sNext(0), sNext(1), msTerm}, {GetSetting("BK3", "IP", "NextInvNo"), GetSetting("BK3", "IP", "MaxInvNo"), GetSetting("BK3", "IP", "InvTerm")})
    End Sub

    <Fact>
    Public Sub SetupStopsInvoicingOnAMissingFolderARangeOverrunOrAUsedNumber()
        Directory.Delete(msInv, True)
        Assert.False(StartWelcome())
        Assert.Equal({"發票資料路徑不存在,無法開立發票"}, CloseMessages())
        Directory.CreateDirectory(msInv)
        SaveSetting("BK3", "IP", "NextInvNo", "AB00000050")
        Assert.False(StartWelcome())
        Assert.Equal({"下一張發票號碼:AB00000050" & vbCrLf & "超出取號最大號:AB00000049"}, CloseMessages())
        SaveSetting("BK3", "IP", "NextInvNo", "AB00000020")
        K.Query("INSERT INTO INVOICE (InvNo, InvDate, OPDate, CheckNo) VALUES ('AB00000020', '2025/01/02', '2025/01/02', 'X1')")
        Try
            Assert.False(StartWelcome())
            Assert.Equal({"下一張發票號碼重覆!! 無法開立發票!!" & vbCrLf & "號碼:AB00000020, 開立日期:2025/01/02"}, CloseMessages())
        Finally
            K.Query("DELETE FROM INVOICE WHERE CheckNo = 'X1'")
        End Try
    End Sub

End Class
