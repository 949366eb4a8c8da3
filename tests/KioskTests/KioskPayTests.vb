Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Cash payment from the welcome screen as a customer makes it: the order through the menu, the pay
''' button, the notes and coins of the device stand-in, then the saved order, the receipt, refund,
''' order, kitchen and pack slips as the printers got them; and the staff's system test.
''' </summary>
<Collection("Kiosk")>
Public Class KioskPayTests

    Private ReadOnly K As KioskFixture

    Public Sub New(ByVal poKiosk As KioskFixture)
        K = poKiosk
        Printout("COM2")
        Printout("COM3")
        Slips()
    End Sub

#Region " The customer's steps "

    ''' <summary>Dine-in or take-away, then each "category/item*qty" through the menu and the quantity dialog.</summary>
    Private Sub Order(ByVal pbTakeAway As Boolean, ByVal ParamArray psItems() As String)
        K.Click(K.Forms.fmWelcome, If(pbTakeAway, "cmdTblType2", "cmdTblType1"))
        K.WaitFor(Function() K.Forms.fmDALBEZO02.Visible)
        For Each sItem As String In psItems
            Dim sPart() As String = sItem.Split("/"c, "*"c)
            K.Post(Sub() MenuButton("pnlMenuType", Function(b) b.Text = sPart(0)).PerformClick())
            K.WaitFor(Function() MenuButton("pnlMenuItem", Function(b) b.Visible AndAlso CStr(b.Tag) = sPart(1)) IsNot Nothing)
            K.Post(Sub() MenuButton("pnlMenuItem", Function(b) b.Visible AndAlso CStr(b.Tag) = sPart(1)).PerformClick())
            Dim oInput As Form = K.OpenForm("fmDALBEZOInput")
            For i As Integer = 2 To CInt(sPart(2))
                K.Click(oInput, "cmdAdd")
            Next
            K.Click(oInput, "cmdOK")
            K.WaitFor(Function() Not oInput.Visible AndAlso K.Forms.fmDALBEZO02.Enabled)
        Next
        ' Back to the first category, where the next customer (and the other tests) start.
        K.Post(Sub() MenuButton("pnlMenuType", Function(b) b.Text = "主餐").PerformClick())
    End Sub

    Private Function MenuButton(ByVal psPanel As String, ByVal poTest As Func(Of Button, Boolean)) As Button
        Return K.Forms.fmDALBEZO02.Controls.Find(psPanel, True)(0).Controls.OfType(Of Button).FirstOrDefault(poTest)
    End Function

    ''' <summary>Presses the pay button and confirms the amount shown.</summary>
    Private Function PayCheck() As String
        K.Click(K.Forms.fmDALBEZO02, "cmdPayCheck")
        Dim oWait As Form = K.OpenForm("fmDalbezoMsg")
        K.WaitFor(Function() oWait.Controls.Find("cmdOK", True)(0).Visible)
        Dim sText As String = K.Read(Function() oWait.Controls.Find("txtMsg", True)(0).Text)
        K.Click(oWait, "cmdOK")
        Return sText
    End Function

    Private Sub WaitWelcome(Optional ByVal piSeconds As Integer = 40)
        K.WaitFor(Function() K.Forms.fmWelcome.Visible AndAlso Not K.Forms.fmList.Visible AndAlso K.Forms.fmList.fgTmp.Rows = 1, piSeconds)
    End Sub

    ''' <summary>The texts of the messages (frmMsg) shown so far, each closed as the customer does.</summary>
    Private Function Messages() As List(Of String)
        Return K.Read(Function()
                          Dim oMsg = Application.OpenForms.OfType(Of LanriVo.frmMsg).Where(Function(f) f.Visible).ToList
                          For Each oForm As LanriVo.frmMsg In oMsg
                              oForm.Close()
                          Next
                          Return oMsg.Select(Function(f) f.lblMsg.Text).ToList
                      End Function)
    End Function

    Private Sub SetGlobals(ByVal poAction As Action)
        K.Read(Function()
                   poAction()
                   Return True
               End Function)
    End Sub

#End Region

#Region " Devices, printers and data "

    Private Function CashLeft() As String
        Threading.Thread.Sleep(300)
        Return String.Join(" ; ", File.ReadAllLines("devices.txt").Where(Function(s) Not s.StartsWith("#")))
    End Function

    ''' <summary>
    ''' The lines a serial printer printed since the last call (its decoded COMn.txt), ESC/POS marks
    ''' and status queries left out, right-trimmed.
    ''' </summary>
    Private Function Printout(ByVal psPort As String) As List(Of String)
        Threading.Thread.Sleep(500)
        If Not File.Exists(psPort & ".txt") Then Return New List(Of String)
        Dim sText As String = File.ReadAllText(psPort & ".txt")
        File.Delete(psPort & ".txt")
        Return TextLines(sText)
    End Function

    Private Shared Function TextLines(ByVal psText As String) As List(Of String)
        psText = Regex.Replace(psText, "\[(init|status \d|(ESC|FS|GS|DLE) [^\]]*)\]", "")
        Return psText.Split({vbCrLf, vbLf}, StringSplitOptions.None).Select(Function(s) s.TrimEnd).Where(Function(s) s <> "").ToList
    End Function

    ''' <summary>The VSPrinter stand-in's documents since the last call, by device.</summary>
    Private Function Slips() As Dictionary(Of String, String)
        Dim oDocs As New Dictionary(Of String, String)
        Dim sDir As String = Path.Combine(K.TestDir, "VSP")
        If Not Directory.Exists(sDir) Then Return oDocs
        For Each sFile As String In Directory.GetFiles(sDir).OrderBy(Function(s) s)
            oDocs(Path.GetFileNameWithoutExtension(sFile).Split("_"c)(0)) = File.ReadAllText(sFile)
            File.Delete(sFile)
        Next
        Return oDocs
    End Function

    ''' <summary>The last check: OCHECK, ORDERH and ORDERI columns, "|"-joined.</summary>
    Private Function LastCheck(ByVal psTable As String, ByVal psColumns As String) As List(Of String)
        Dim sKey As String = If(psTable = "ORDERI", "RefCheckNo", "CheckNo")
        Return K.Query("SELECT " & psColumns & " FROM " & psTable & " WHERE " & sKey & " = (SELECT CheckNo FROM OCHECK ORDER BY RNo DESC LIMIT 1) ORDER BY RNo")
    End Function

    Private Function POSID() As String
        Return K.Read(Function() RALVENEX.bmBK3.gPOSID)
    End Function

    Private Function LastCheckNo() As String
        Return K.Query("SELECT CheckNo FROM OCHECK ORDER BY RNo DESC LIMIT 1").FirstOrDefault
    End Function

    Private Function DeviceLog() As String
        Threading.Thread.Sleep(300)
        Return File.ReadAllText("devices.log")
    End Function

    ''' <summary>A network printer on 127.0.0.1: what each connection sent, decoded from Big5.</summary>
    Private Class NetPrinter
        Implements IDisposable
        Private ReadOnly moListener As New TcpListener(IPAddress.Loopback, 0)
        Public ReadOnly Got As New List(Of String)

        Public Sub New()
            moListener.Start()
            Dim oThread As New Threading.Thread(Sub()
                                                    Try
                                                        Do
                                                            Using oClient As TcpClient = moListener.AcceptTcpClient(), oData As New MemoryStream
                                                                oClient.GetStream().CopyTo(oData)
                                                                SyncLock Got
                                                                    Got.Add(Text.Encoding.GetEncoding(950).GetString(oData.ToArray))
                                                                End SyncLock
                                                            End Using
                                                        Loop
                                                    Catch ex As Exception
                                                    End Try
                                                End Sub)
            oThread.IsBackground = True
            oThread.Start()
        End Sub

        Public ReadOnly Property Address As String
            Get
                Return "127.0.0.1:" & CType(moListener.LocalEndpoint, IPEndPoint).Port
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            moListener.Stop()
        End Sub
    End Class

    Private Sub SetIni(ByVal psKey As String, ByVal psValue As String)
        LanriVo.bmBase.putIni(Path.Combine(K.TestDir, "DAT", "AP7.ini"), "PARAM", psKey, psValue)
    End Sub

#End Region

    <Fact>
    Public Sub CashPaymentSavesTheOrderPaysChangeAndPrintsTheReceipt()
        DeviceFixture.SetCash("100 100", "10 50", 5, "50:5 10:5 5:5 1:5")
        Order(False, "主餐/牛肉麵*1", "飲料/咖啡*2")
        Assert.StartsWith("本次點單共計250元", PayCheck())
        WaitWelcome()
        Assert.Empty(Messages())

        ' 260 taken (two notes, then a 10 and a 50 coin), 10 paid back from the hopper.
        Assert.Equal("notes= ; coins= ; dispenser=5 ; hopper=50:6 10:5 5:5 1:5", CashLeft())
        ' The counters where fmList puts them: notes and coins in, notes and coins out (OCHECK),
        ' coins in by value (ORDERH), coins out by value (OCHECK).
        Assert.Equal({"250|0|250|250|200|60|0|10|0|0|1|0"}, LastCheck("OCHECK", "OrderAmt, Discount, CheckAmt, CashAmt, PrePayAmt, DOAmt, RoomAmt, MiscAmt, CustCount01, CustCount02, CustCount03, CustCount04"))
        Dim sSeq As String = LastCheck("ORDERH", "TblSeq")(0)
        Assert.Equal({"內用AM|內用AM-" & sSeq & "|250|0|0|1|1|DALBEZO"}, LastCheck("ORDERH", "TblName, OrderPID, OrderAmt, CustCount01, CustCount02, CustCount03, CustCount04, ServID"))
        Assert.Equal({"牛肉麵|1|150|150|PK1", "咖啡|2|50|100|PB1"}, LastCheck("ORDERI", "ItemName, Qty, Price, Amt, KPort"))

        Dim oReceipt As List(Of String) = Printout("COM2")
        Assert.Equal({"[帳單]內用AM-" & sSeq, "單號: " & LastCheckNo(), "機台: " & POSID()}, oReceipt.Take(3))
        Assert.Equal({"----------------------------",
                      " 品名 x 數量          金額",
                      "----------------------------",
                      "牛肉麵 x1                150",
                      "咖啡 x2                  100",
                      "----------------------------",
                      "          <計: 3份>",
                      "總計:250元",
                      "  [收現: 260, 找零: 10]",
                      "-------------------- cut --------------------"}, oReceipt.Skip(4))
    End Sub

    <Fact>
    Public Sub ChangeTheDevicesCannotPayIsRefundedBySlipAndTheHopperReset()
        ' 500 for 200: 300 change, of which the dispenser pays 2 notes, the hopper one 50 and two
        ' 10s; the 30 left is refunded by slip, and the order is still saved and receipted.
        DeviceFixture.SetCash("500", "", 2, "50:1 10:2 5:0 1:9")
        Dim iLog As Integer = DeviceLog().Length
        Order(True, "主餐/牛肉麵*1", "飲料/咖啡*1")
        PayCheck()
        WaitWelcome()
        Assert.Equal({"尊敬的客戶, 十分抱歉, " & vbCrLf & "因為找零錢幣機有問題, " & vbCrLf & "尚有金額:30" & vbCrLf & "需要退款給您!" & vbCrLf & "已印出退款憑單, 請速持單至櫃台處理"}, Messages())
        Assert.Equal("notes= ; coins= ; dispenser=0 ; hopper=50:0 10:0 5:0 1:9", CashLeft())
        Assert.Contains("COM6 > 5a 80 01 01 06 02", DeviceLog().Substring(iLog))
        Assert.Equal({"200|500|0|200|70|0|0|2|1"}, LastCheck("OCHECK", "CheckAmt, PrePayAmt, DOAmt, RoomAmt, MiscAmt, CustCount01, CustCount02, CustCount03, CustCount04"))

        Dim oPrinted As List(Of String) = Printout("COM2")
        Dim iCut As Integer = oPrinted.IndexOf("-------------------- cut --------------------")
        Dim oRefund As List(Of String) = oPrinted.Take(iCut + 1).ToList
        Assert.Equal("  ***[退款憑單]***", oRefund(0))
        Assert.Equal({"退款金額: 30", "----------------------------"}, oRefund.Skip(9).Take(2))
        Assert.Matches("^\[barcode \d{4}030\]$", oRefund(11))
        Dim oReceipt As List(Of String) = oPrinted.Skip(iCut + 1).ToList
        Assert.Equal({"牛肉麵 x1                150", "咖啡 x1                   50"}, oReceipt.Skip(7).Take(2))
        Assert.Equal({"總計:200元", "  [收現: 500, 找零: 300]"}, oReceipt.Skip(11).Take(2))
    End Sub

    <Fact>
    Public Sub NotesOnlyPaymentAndPaymentsThatTakeNoOrder()
        Dim iChecks As Integer = K.Query("SELECT CheckNo FROM OCHECK").Count
        SetGlobals(Sub()
                       RALVENEX.bmDALBEZO.gsDALBEZO_NO_COIN = "Y"
                       LanriVo.bmRALVENEX.giPayTimeOut = 20
                   End Sub)
        Try
            ' Notes only: the coin is not taken; 200 for 150 gives a 50 coin back.
            DeviceFixture.SetCash("200", "10", 5, "50:5 10:5 5:5 1:5")
            Order(False, "主餐/牛肉麵*1")
            Assert.Contains("本機不收硬幣", PayCheck())
            WaitWelcome()
            Assert.Empty(Messages())
            Assert.Equal("notes= ; coins=10 ; dispenser=5 ; hopper=50:4 10:5 5:5 1:5", CashLeft())
            Assert.Equal({"150|200|0|0|50"}, LastCheck("OCHECK", "CheckAmt, PrePayAmt, DOAmt, RoomAmt, MiscAmt"))
            Assert.Contains("  [收現: 200, 找零: 50]", Printout("COM2"))

            ' Short: 100 of 150 when the time is up; the 100 is refunded by slip and the order dropped.
            DeviceFixture.SetCash("100", "", 5, "50:5 10:5 5:5 1:5")
            Order(False, "主餐/牛肉麵*1")
            PayCheck()
            WaitWelcome(40)
            Assert.Equal({"尊敬的客戶, 十分抱歉, " & vbCrLf & "因為收款不足, 無法完成交易, " & vbCrLf & "已收金額:100" & vbCrLf & "需要退款給您!" & vbCrLf & "已印出退款憑單, 請速持單至櫃台處理"}, Messages())
            Dim oRefund As List(Of String) = Printout("COM2")
            Assert.Equal({"  ***[退款憑單]***", "機台: " & POSID()}, oRefund.Take(2))
            Assert.Equal({"尊敬的客戶, 十分抱歉,", "因為收款不足, 無法完成交易,", "已收金額:100", "需要退款給您!", "----------------------------", "退款金額: 100"}, oRefund.Skip(4).Take(6))
            Assert.Equal(iChecks + 1, K.Query("SELECT CheckNo FROM OCHECK").Count)

            ' Nothing inserted: a message only; the order stays on the screen, unsaved, unprinted.
            DeviceFixture.SetCash("", "", 5, "50:5 10:5 5:5 1:5")
            Order(False, "主餐/牛肉麵*1")
            PayCheck()
            K.WaitFor(Function() Application.OpenForms.OfType(Of LanriVo.frmMsg).Any(Function(f) f.Visible), 40)
            Assert.Equal({"尊敬的客戶, 十分抱歉, " & vbCrLf & "因為沒有完成收款, 無法進行交易, " & vbCrLf & "還麻煩重新進行交易"}, Messages())
            K.WaitFor(Function() K.Forms.fmDALBEZO02.cmdPayCheck.Visible AndAlso Not K.Forms.fmDalbezoMsg.Visible)
            Assert.True(K.Read(Function() K.Forms.fmList.Visible AndAlso K.Forms.fmList.fgTmp.Rows = 2))
            Assert.Empty(Printout("COM2"))

            ' The receipt printer down: a message before any money is taken, the order kept.
            SetGlobals(Sub() RALVENEX.bmDALBEZO.gsDALBEZO_PRN_PORT = "COM9")
            K.Click(K.Forms.fmDALBEZO02, "cmdPayCheck")
            K.WaitFor(Function() Application.OpenForms.OfType(Of LanriVo.frmMsg).Any(Function(f) f.Visible))
            Assert.Equal({"出單/發票機紙卷狀態錯誤" & vbCrLf & "無法進行作業"}, Messages())
            Assert.True(K.Read(Function() K.Forms.fmList.Visible AndAlso K.Forms.fmList.fgTmp.Rows = 2 AndAlso Not K.Forms.fmDalbezoMsg.Visible))
            Assert.Equal(iChecks + 1, K.Query("SELECT CheckNo FROM OCHECK").Count)
        Finally
            SetGlobals(Sub()
                           RALVENEX.bmDALBEZO.gsDALBEZO_NO_COIN = ""
                           RALVENEX.bmDALBEZO.gsDALBEZO_PRN_PORT = "COM2"
                           LanriVo.bmRALVENEX.giPayTimeOut = 90
                       End Sub)
            K.Click(K.Forms.fmDALBEZO02, "cmdClearAll")
            WaitWelcome()
        End Try
    End Sub

    <Fact>
    Public Sub TestModeTakesNoCashAndTheReceiptFollowsTheSettings()
        ' Test mode (LANRIVO=Y in AP7.ini, as the start reads it): no device is asked for money, the
        ' order is saved as paid with nothing received.
        DeviceFixture.SetCash("100 100", "", 5, "50:5 10:5 5:5 1:5")
        Dim iLog As Integer = DeviceLog().Length
        SetGlobals(Sub() RALVENEX.bmDALBEZO.gsLANRIVO = "Y")
        Try
            Order(False, "主餐/牛肉麵*1")
            PayCheck()
            WaitWelcome()
        Finally
            SetGlobals(Sub() RALVENEX.bmDALBEZO.gsLANRIVO = "")
        End Try
        Assert.Empty(Messages())
        ' No acceptor or validator is switched on (the status checks after the save still ask them).
        Assert.DoesNotContain("COM1 > 3e", DeviceLog().Substring(iLog))
        Assert.DoesNotContain("COM6 > 5a 80 01 0a", DeviceLog().Substring(iLog))
        Assert.Equal("notes=100 100 ; coins= ; dispenser=5 ; hopper=50:5 10:5 5:5 1:5", CashLeft())
        Assert.Equal({"150|150|0|0|0|0"}, LastCheck("OCHECK", "CheckAmt, CashAmt, PrePayAmt, DOAmt, RoomAmt, MiscAmt"))
        Dim oReceipt As List(Of String) = Printout("COM2")
        Assert.Equal({"牛肉麵 x1                150", "----------------------------", "          <計: 1份>", "總計:150元", "  [收現: 0, 找零: 0]"}, oReceipt.Skip(7).Take(5))

        ' BK3\IP\WP-K650=Y: PrintCheck_K650's layout on the same port.
        DeviceFixture.SetCash("100 100 100", "", 5, "50:5 10:5 5:5 1:5")
        SaveSetting("BK3", "IP", "WP-K650", "Y")
        Try
            Order(False, "主餐/牛肉麵*1", "飲料/咖啡*2")
            PayCheck()
            WaitWelcome()
        Finally
            DeleteSetting("BK3", "IP", "WP-K650")
        End Try
        Assert.Empty(Messages())
        Dim oReceipt650 As List(Of String) = Printout("COM2")
        Assert.Equal({"[帳單]內用AM-" & LastCheck("ORDERH", "TblSeq")(0), "單號: " & LastCheckNo()}, oReceipt650.Take(2))
        Assert.Equal({"------------------------------",
                      " 品名 x 數量            金額",
                      "------------------------------",
                      "牛肉麵 x 1               150",
                      "咖啡 x 2                 100",
                      "------------------------------",
                      "  <計: 3份>",
                      "總計:250元",
                      "[收現: 300, 找零: 50]",
                      "-------------------- cut --------------------"}, oReceipt650.Skip(4))

        ' AVMMODE=U: the bill goes to AP7\KP\BillPrinter by PrintCheck58mm (32 columns), none to COM2.
        DeviceFixture.SetCash("100 100 100", "", 5, "50:5 10:5 5:5 1:5")
        SaveSetting("AP7", "KP", "BillPrinter", "COM3")
        SetGlobals(Sub() RALVENEX.bmDALBEZO.gsAVMMODE = "U")
        Try
            Order(True, "主餐/牛肉麵*1", "飲料/咖啡*2")
            PayCheck()
            WaitWelcome()
        Finally
            SetGlobals(Sub() RALVENEX.bmDALBEZO.gsAVMMODE = "")
            DeleteSetting("AP7", "KP", "BillPrinter")
        End Try
        Assert.Empty(Messages())
        Assert.Empty(Printout("COM2"))
        Dim oBill As List(Of String) = Printout("COM3")
        Assert.Equal({"[帳單]外帶AM-" & LastCheck("ORDERH", "TblSeq")(0), "單號: " & LastCheckNo() & " (現收)"}, oBill.Take(2))
        Assert.Equal({"--------------------------------",
                      " 品名 x 數量                金額",
                      "--------------------------------",
                      "牛肉麵 x1                    150",
                      "咖啡 x2                      100",
                      "--------------------------------",
                      "          <計: 3份>",
                      "總計:250元",
                      "-------------------- cut --------------------"}, oBill.Skip(4))
    End Sub

    <Fact>
    Public Sub OrderKitchenAndPackSlipsGoToTheNamedPrinters()
        Dim sKeys() As String = {"OrderPrinter", "OK_Printer", "OB_Printer", "PackPrinter", "PrintOrderESC", "PrintOKESC", "PrintOBESC", "PrintPackESC"}
        Using oNet As New NetPrinter
            Try
                ' The pack slip reads the orders still open (OPDate not set), as the kiosk saves them
                ' into the POS's database (GCNTPOS=Y in AP7.ini).
                SetGlobals(Sub() RALVENEX.bmDALBEZO.gsGCNTPOS = "Y")
                Environment.SetEnvironmentVariable("VSPRINTER_DEVICES", "ORDER;KITCHEN;BAR;PACK")
                For i As Integer = 0 To 3
                    SaveSetting("AP7", "KP", sKeys(i), {"ORDER", "KITCHEN", "BAR", "PACK"}(i))
                Next
                DeviceFixture.SetCash("500", "", 5, "50:5 10:5 5:5 1:5")
                Order(True, "主餐/牛肉麵*2", "飲料/咖啡*1")
                PayCheck()
                WaitWelcome()
                Assert.Empty(Messages())
                Dim sTbl As String = "外帶AM-" & LastCheck("ORDERH", "TblSeq")(0)
                Dim oDoc As Dictionary(Of String, String) = Slips()
                Assert.Equal({"BAR", "KITCHEN", "ORDER", "PACK"}, oDoc.Keys.OrderBy(Function(k) k))
                Assert.Contains("桌次: " & sTbl & vbCrLf, oDoc("ORDER"))
                Assert.Contains("牛肉麵 | 2 | 300" & vbCrLf & "咖啡 | 1 | 50" & vbCrLf, oDoc("ORDER"))
                Assert.Contains("[菜口單] " & sTbl & vbCrLf, oDoc("KITCHEN"))
                Assert.Contains("牛肉麵 | 2" & vbCrLf, oDoc("KITCHEN"))
                Assert.DoesNotContain("咖啡", oDoc("KITCHEN"))
                Assert.Contains("[飲料單] " & sTbl & vbCrLf, oDoc("BAR"))
                Assert.Contains("咖啡 | 1" & vbCrLf, oDoc("BAR"))
                Assert.DoesNotContain("牛肉麵", oDoc("BAR"))
                Assert.Contains("  <打包單>" & vbCrLf & "{font Arial 18 bold}" & sTbl & vbCrLf, oDoc("PACK"))
                Assert.Contains("牛肉麵 | 2" & vbCrLf & "咖啡 | 1" & vbCrLf, oDoc("PACK"))
                Assert.Contains("份數:3>", oDoc("PACK"))

                ' The same slips by ESC/POS (the registry's ESC options "Y") to a serial printer and
                ' to a network printer, which CheckPrinterIP also checks after the save.
                For Each sKey As String In sKeys.Skip(4)
                    SaveSetting("AP7", "KP", sKey, "Y")
                Next
                SaveSetting("AP7", "KP", "OrderPrinter", "COM3")
                SaveSetting("AP7", "KP", "OK_Printer", oNet.Address)
                SaveSetting("AP7", "KP", "OB_Printer", "COM3")
                SaveSetting("AP7", "KP", "PackPrinter", oNet.Address)
                SetIni("CheckPrinterIP", oNet.Address)
                DeviceFixture.SetCash("500", "", 5, "50:5 10:5 5:5 1:5")
                Order(True, "主餐/牛肉麵*2", "飲料/咖啡*1")
                PayCheck()
                WaitWelcome()
                Assert.Empty(Messages())
                sTbl = "外帶AM-" & LastCheck("ORDERH", "TblSeq")(0)
                Dim oSerial As List(Of String) = Printout("COM3")
                Dim iCut As Integer = oSerial.IndexOf("-------------------- cut --------------------")
                Assert.Equal("點單* " & sTbl.Replace("-", " - "), oSerial(0))
                Assert.Equal({" 牛肉麵 x 2                        300", " 咖啡 x 1                           50"}, oSerial.Skip(3).Take(2))
                Assert.Equal({"  <飲料單>", sTbl}, oSerial.Skip(iCut + 1).Take(2))
                Assert.Equal({"咖啡 X 1", "---------------------------------------", "  <共計1項>"}, oSerial.Skip(iCut + 5).Take(3))
                Dim oNetGot As List(Of String) = Nothing
                K.WaitFor(Function()
                              SyncLock oNet.Got
                                  oNetGot = oNet.Got.ToList
                              End SyncLock
                              Return oNetGot.Count = 3
                          End Function)
                Assert.Contains("<菜口單>", oNetGot(0))
                Assert.Contains(sTbl & vbCrLf, oNetGot(0))
                Assert.Contains("牛肉麵 X 2" & vbCrLf, oNetGot(0))
                Assert.DoesNotContain("咖啡", oNetGot(0))
                Assert.Contains("<打包單>", oNetGot(1))
                Assert.Contains("牛肉麵                                   2" & vbCrLf & "咖啡                                     1" & vbCrLf, oNetGot(1))
                Assert.Contains("<共 3份>", oNetGot(1))
                Assert.Equal("", oNetGot(2))

                ' Sorted by type (KPSortByType "Y"), the tickets and the pack slip merge like lines
                ' and still print them.
                SetGlobals(Sub()
                               RALVENEX.FitsDB.goFC.SetParamValue("KPSortByType", "Y")
                               K.Forms.frmTM88 = Nothing
                           End Sub)
                DeviceFixture.SetCash("500", "", 5, "50:5 10:5 5:5 1:5")
                Order(True, "主餐/牛肉麵*2", "飲料/咖啡*1")
                PayCheck()
                WaitWelcome()
                oSerial = Printout("COM3")
                iCut = oSerial.IndexOf("-------------------- cut --------------------")
                Assert.Equal({"咖啡 X 1", "---------------------------------------", "  <共計1項>"}, oSerial.Skip(iCut + 5).Take(3))
                K.WaitFor(Function()
                              SyncLock oNet.Got
                                  oNetGot = oNet.Got.ToList
                              End SyncLock
                              Return oNetGot.Count = 6
                          End Function)
                Assert.Contains("牛肉麵 X 2" & vbCrLf, oNetGot(3))
                Assert.Contains("牛肉麵                                   2" & vbCrLf & "咖啡                                     1" & vbCrLf, oNetGot(4))
            Finally
                SetGlobals(Sub()
                               RALVENEX.FitsDB.goFC.Execute("DELETE FROM xxPARAM WHERE ParamID = 'KPSortByType'")
                               K.Forms.frmTM88 = Nothing
                           End Sub)
                SetGlobals(Sub() RALVENEX.bmDALBEZO.gsGCNTPOS = "")
                Environment.SetEnvironmentVariable("VSPRINTER_DEVICES", Nothing)
                For Each sKey As String In sKeys
                    DeleteSetting("AP7", "KP", sKey)
                Next
                SetIni("CheckPrinterIP", "")
            End Try
        End Using
    End Sub

    ''' <summary>The system test from the welcome screen, staff 001 / 1234 through the keypads; waits for its last step, the hopper reset.</summary>
    Private Sub SystemTest()
        Dim iLog As Integer = DeviceLog().Length
        K.Click(K.Forms.fmWelcome, "cmdSysTest")
        Dim oLogin As Form = K.OpenForm("fmAPLogin")
        K.Click(oLogin, "txtUser")
        Dim oKeys As Form = K.OpenForm("frmANumKey")
        For Each sKey As String In {"cmdKey0", "cmdKey0", "cmdKey1", "cmdOK"}
            K.Click(oKeys, sKey)
        Next
        K.WaitFor(Function() Not oKeys.Visible)
        K.Click(oLogin, "txtPwd")
        oKeys = K.OpenForm("frmNumKey")
        ' The password keypad keeps what was typed the time before: cleared first.
        For Each sKey As String In {"cmdClear", "cmdNum1", "cmdNum2", "cmdNum3", "cmdNum4", "cmdOK"}
            K.Click(oKeys, sKey)
        Next
        K.WaitFor(Function() Not oKeys.Visible)
        K.Click(oLogin, "cmdOK")
        Dim dEnd As DateTime = Now.AddSeconds(30)
        Do Until DeviceLog().Substring(iLog).Contains("COM6 > 5a 80 01 01 06 02")
            Assert.True(Now < dEnd, "no hopper reset")
        Loop
    End Sub

    <Fact>
    Public Sub SystemTestChecksPrintersAndDevicesAndResetsTheHopper()
        Using oNet As New NetPrinter
            Try
                SetIni("CheckPrinterIP", oNet.Address)
                DeviceFixture.SetCash("", "", 5, "50:5 10:5 5:5 1:5")
                SystemTest()
                ' All well: no message, a test refund slip of 0, the network printer reached.
                Assert.Empty(Messages())
                Dim oSlip As List(Of String) = Printout("COM2")
                Assert.Equal({"  ***[退款憑單]***", "機台: " & POSID()}, oSlip.Take(2))
                Assert.Equal({"系統測試", "----------------------------", "退款金額: 0"}, oSlip.Skip(4).Take(3))
                Assert.Matches("^\[barcode \d{4}000\]$", oSlip(8))
                Assert.Equal(1, oNet.Got.Count)

                ' The receipt printer gone, the dispenser empty, the network printer down: each
                ' check says so, and the test goes on to the hopper reset.
                DeviceFixture.SetCash("", "", 0, "50:5 10:5 5:5 1:5")
                SetGlobals(Sub() RALVENEX.bmDALBEZO.gsDALBEZO_PRN_PORT = "COM9")
                oNet.Dispose()
                SystemTest()
                Assert.Equal({"發票機無法連線" & vbCrLf & "紙卷位置不正常或其它狀態錯誤請把發票機關機重開",
                              "出單機狀態有問題:" & vbCrLf & "01連接出單機失敗:COM9",
                              "無法開啟出單機連接埠:COM9",
                              "系統錯誤:65H紙鈔不足,需補鈔",
                              "無法連線廚房出單, 請通知櫃台!!"}, Messages())
                Assert.Empty(Printout("COM2"))
            Finally
                SetGlobals(Sub() RALVENEX.bmDALBEZO.gsDALBEZO_PRN_PORT = "COM2")
                SetIni("CheckPrinterIP", "")
            End Try
        End Using
    End Sub

End Class
