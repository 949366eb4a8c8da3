Imports System.IO
Imports LanriVo
Imports Xunit

''' <summary>
''' Runs the device stand-in (stubs/devices/devices.py) with its COM links in the tests' working
''' folder, where SerialPort looks for COM1; closing its input stops it.
''' </summary>
Public Class DeviceFixture
    Implements IDisposable

    Private ReadOnly moProc As Process

    Public Sub New()
        Dim sRoot As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", ".."))
        Dim oInfo As New ProcessStartInfo("/usr/bin/python3", """" & Path.Combine(sRoot, "stubs", "devices", "devices.py") & """ """ & Directory.GetCurrentDirectory() & """")
        oInfo.UseShellExecute = False
        oInfo.RedirectStandardInput = True
        File.Delete("COM6")
        moProc = Process.Start(oInfo)
        Dim dEnd As DateTime = Now.AddSeconds(10)
        Do Until File.Exists("COM6") OrElse Now > dEnd
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    ' What the customer inserts and what the dispenser and hopper hold (see devices.py). The
    ' stand-in answers on its own time: give it a moment to finish with the last call first.
    Public Shared Sub SetCash(ByVal psNotes As String, ByVal psCoins As String, ByVal piDispenser As Integer, ByVal psHopper As String)
        Threading.Thread.Sleep(300)
        File.WriteAllLines("devices.txt", {"notes=" & psNotes, "coins=" & psCoins, "dispenser=" & piDispenser, "hopper=" & psHopper})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moProc.StandardInput.Close()
        If Not moProc.WaitForExit(5000) Then moProc.Kill()
    End Sub

End Class

''' <summary>LanriVo's payment, change, status and hopper jobs against the device stand-in.</summary>
Public Class CashDeviceTests
    Implements IClassFixture(Of DeviceFixture)

    Private Function CashLeft(ByVal psKey As String) As String
        Threading.Thread.Sleep(300)
        For Each sLine As String In File.ReadAllLines("devices.txt")
            If sLine.StartsWith(psKey & "=") Then Return sLine.Substring(psKey.Length + 1)
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub AcceptPayTakesNotesAndCoinsUntilPaid()
        DeviceFixture.SetCash("100", "50 10 5 1 10", 5, "50:5 10:5 5:5 1:5")
        Dim iPaid As Integer, iC50 As Integer = 2, iC10, iC05, iC01 As Integer
        Dim oLabel As New Label
        Assert.True(AcceptPay(166, iPaid, iC50, iC10, iC05, iC01, oLabel))
        Assert.Equal(166, iPaid)
        Assert.Equal({3, 1, 1, 1}, {iC50, iC10, iC05, iC01})
        Assert.Equal("收到硬幣:1" & vbCrLf & "已收金額:166", oLabel.Text)
        ' The validator is shut once the amount is paid: the last coin is not taken.
        Assert.Equal("10", CashLeft("coins"))
    End Sub

    <Fact>
    Public Sub L70AcceptReturnsTrueOnlyWhenPaid()
        DeviceFixture.SetCash("500 200 100", "50", 5, "50:5 10:5 5:5 1:5")
        Dim iPaid As Integer
        Assert.True(L70Accept(600, iPaid))
        Assert.Equal(700, iPaid)
        Assert.Equal("100", CashLeft("notes"))
        Assert.Equal("50", CashLeft("coins"))

        DeviceFixture.SetCash("", "", 5, "50:5 10:5 5:5 1:5")
        giPayTimeOut = 1
        Try
            Assert.False(L70Accept(100, iPaid))
            Assert.Equal(0, iPaid)
        Finally
            giPayTimeOut = 90
        End Try
    End Sub

    <Fact>
    Public Sub CashDPPaysNotesThenCoins()
        DeviceFixture.SetCash("", "", 5, "50:5 10:5 5:5 1:5")
        Dim iRefund As Integer = -1, iBill, iCoin, iC50, iC10, iC05, iC01 As Integer
        Assert.True(CashDP(385, iRefund, iBill, iCoin, iC50, iC10, iC05, iC01))
        Assert.Equal({-1, 300, 85}, {iRefund, iBill, iCoin})
        Assert.Equal({1, 3, 1, 0}, {iC50, iC10, iC05, iC01})
    End Sub

    ' No notes in the dispenser and one coin each of 50 and 10: the rest becomes a refund.
    <Fact>
    Public Sub CashDPGivesARefundForWhatTheHopperCannotPay()
        DeviceFixture.SetCash("", "", 0, "50:1 10:1 5:0 1:5")
        Dim iRefund, iBill, iCoin, iC50, iC10, iC05, iC01 As Integer
        Assert.False(CashDP(185, iRefund, iBill, iCoin, iC50, iC10, iC05, iC01))
        Assert.Equal({125, 0, 60}, {iRefund, iBill, iCoin})
        Assert.Equal({1, 1, 0, 0}, {iC50, iC10, iC05, iC01})
    End Sub

    <Fact>
    Public Sub StatusChecksPassAndNameTheFailingDevice()
        DeviceFixture.SetCash("", "", 5, "50:5 10:5 5:5 1:5")
        Dim sMsg As String = "x"
        Assert.True(QryDALBEZOStatus(sMsg))
        Assert.Equal("", sMsg)
        Assert.Equal({"", "", "", "", ""}, {CheckL70ERR(), CheckNDEERR(), CheckCoinERR(), CheckEpsonERR(), CheckEpsonERR("COM2")})
        Assert.Equal({True, True, True, False}, {CheckL70(), CheckNDE(), CheckEpson(), CheckNDELow()})
        Assert.True(bmBase.CheckPrinterStatus("Receipt", "COM2"))

        DeviceFixture.SetCash("", "", 0, "50:5 10:5 5:5 1:5")
        Assert.Equal("65H紙鈔不足,需補鈔", CheckNDEERR())
        File.Move("COM6", "COM6.off")
        Try
            Assert.False(QryDALBEZOStatus(sMsg))
            Assert.Equal("65H紙鈔不足,需補鈔" & vbCrLf & "01連接硬幣機失敗:COM6", sMsg)
        Finally
            File.Move("COM6.off", "COM6")
        End Try

        ' A dispenser that doesn't answer (COM5 leads to a printer): CheckNDE gives up.
        File.Move("COM5", "COM5.off")
        Try
            Process.Start(New ProcessStartInfo("/bin/ln", "-s COM3 COM5") With {.UseShellExecute = False}).WaitForExit()
            Dim oCheck As Task(Of Boolean) = Task.Run(Function() CheckNDE())
            Assert.True(oCheck.Wait(15000) AndAlso Not oCheck.Result)
        Finally
            File.Delete("COM5")
            File.Move("COM5.off", "COM5")
        End Try
    End Sub

    ' Both only log what the hopper answers; emptying shows in what the hopper holds.
    <Fact>
    Public Sub ResetCoinAndDumpCoinDriveTheHopper()
        DeviceFixture.SetCash("", "", 5, "50:7 10:5 5:5 1:5")
        gLOGFile = Path.GetFullPath("hopper.log")
        File.Delete(gLOGFile)
        Try
            ResetCoin()
            DumpCoin("50")
            Dim sLog As String = File.ReadAllText(gLOGFile)
            Assert.Contains("重置退幣機OK", sLog)
            Assert.Contains("退幣完成", sLog)
            Assert.Equal("50:0 10:5 5:5 1:5", CashLeft("hopper"))

            ' Without the hopper the port neither opens nor closes: DumpCoin says so and returns.
            File.Move("COM6", "COM6.off")
            Dim oDump As Task = Task.Run(Sub()
                                             DumpCoin("50")
                                             For Each oForm As Form In Application.OpenForms.OfType(Of frmMsg).ToList
                                                 oForm.Dispose()
                                             Next
                                         End Sub)
            Assert.True(oDump.Wait(10000))
        Finally
            If File.Exists("COM6.off") Then File.Move("COM6.off", "COM6")
            gLOGFile = ""
        End Try
    End Sub

End Class
