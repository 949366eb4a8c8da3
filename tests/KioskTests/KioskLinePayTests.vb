Imports System.IO
Imports Xunit

''' <summary>
''' LINE Pay from the menu screen through the CTK bridge (its stand-in, C:\CTK\CTK.EXE): declined,
''' and approved once the test has set the stand-in to approve.
''' </summary>
<Collection("Kiosk")>
Public Class KioskLinePayTests

    Private ReadOnly K As KioskFixture

    Public Sub New(ByVal poKiosk As KioskFixture)
        K = poKiosk
    End Sub

    ''' <summary>Dine-in, one 排骨飯 (120), then LINE Pay through to the payment code screen's 確認.</summary>
    Private Function PayWithLinePay(ByVal psCode As String) As Form
        K.Click(K.OpenForm("fmWelcome"), "cmdTblType1")
        Dim oMenu As Form = K.OpenForm("fmDALBEZO02")
        K.Post(Sub() oMenu.Controls.Find("pnlMenuItem", True)(0).Controls.OfType(Of Button) _
                   .First(Function(b) CStr(b.Tag) = "排骨飯").PerformClick())
        K.Click(K.OpenForm("fmDALBEZOInput"), "cmdOK")
        K.WaitFor(Function() K.Forms.fmList.getTotal = 120)
        K.Click(oMenu, "cmdLinePay")
        If K.Read(Function() RALVENEX.bmDALBEZO.gbPrintInv) Then
            K.Click(K.OpenForm("fmSetInvoice"), "cmdNoBNo")
        End If
        Dim oWait As Form = K.OpenForm("fmDalbezoMsg")
        Assert.Contains("本次點單共計120元", K.Read(Function() oWait.Controls.Find("txtMsg", True)(0).Text))
        K.Click(oWait, "cmdOK")
        Dim oKey As Form = K.OpenForm("frmANumKey")
        K.Post(Sub() oKey.Controls.Find("txtKey", True)(0).Text = psCode)
        K.Click(oKey, "cmdOK")
        Return oMenu
    End Function

    <Fact>
    Public Sub LinePayDeclinedKeepsTheOrderAndShowsWhy()
        Dim sCounts As String = "SELECT (SELECT Count(*) FROM VCardLog) || '|' || (SELECT Count(*) FROM OCHECK)"
        Dim sBefore As String = K.Query(sCounts)(0)
        Dim oMenu As Form = PayWithLinePay("281234567890123456")
        Dim oMsg As Form = K.OpenForm("fmDalbezoMsg", 40)
        Assert.Contains("LINEPAY付款失敗:HOST_ERROR:1142,付款未核准", K.Read(Function() oMsg.Controls.Find("txtMsg", True)(0).Text))
        K.Click(oMsg, "cmdOK")
        ' Back on the menu with the order kept, for another try or cash; nothing booked.
        K.WaitFor(Function() oMenu.Visible AndAlso oMenu.Controls.Find("cmdLinePay", True)(0).Visible AndAlso Not oMsg.Visible)
        Assert.Equal(120, K.Read(Function() K.Forms.fmList.getTotal))
        Assert.Equal(sBefore, K.Query(sCounts)(0))
        K.Click(oMenu, "cmdClearAll")
        K.WaitFor(Function() K.Forms.fmWelcome.Visible AndAlso K.Forms.fmList.getTotal = 0)
    End Sub

    <Fact>
    Public Sub LinePayApprovedSavesPrintsAndLogsThePayment()
        Dim sCOM2 As String = Path.Combine(K.TestDir, "bin", "COM2.txt")
        Dim lPrinted As Long = If(File.Exists(sCOM2), New FileInfo(sCOM2).Length, 0)
        Dim sPaid As String = "SELECT TxnType, CardNo, TxnAmt, Remark FROM VCardLog ORDER BY RNo"
        Dim sChecks As String = "SELECT PayType, CheckAmt, PayAmt2, CashAmt FROM OCHECK ORDER BY RNo"
        Dim iPaid As Integer = K.Query(sPaid).Count, iChecks As Integer = K.Query(sChecks).Count
        Try
            ' The test's own call: the stand-in approves the next request.
            File.WriteAllText("C:/CTK/APPROVE", "")
            PayWithLinePay("281234567890123456")
            K.WaitFor(Function() K.Forms.fmWelcome.Visible AndAlso K.Forms.fmList.getTotal = 0, 40)
        Finally
            File.Delete("C:/CTK/APPROVE")
        End Try
        ' The service's transaction id (the amount and the payment code's end) is logged.
        Assert.Equal({"PAYMENT|0000120567890123456|120|LPAY:BALANCE"}, K.Query(sPaid).Skip(iPaid))
        Assert.Equal({"2|120|120|0"}, K.Query(sChecks).Skip(iChecks))
        Dim sReceipt As String = ""
        For i As Integer = 1 To 50
            Using oFile As New FileStream(sCOM2, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                oFile.Seek(lPrinted, SeekOrigin.Begin)
                sReceipt = New StreamReader(oFile).ReadToEnd
            End Using
            If sReceipt.Contains("cut") Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Contains("排骨飯 x1", sReceipt)
        Assert.Contains("[LINEPAY CODE:281234567890123456]", sReceipt)
    End Sub

End Class
