Imports LanriVo
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class LanriVoTests

    ' Shows the keypad oKey through psMode and presses the named buttons once it is on screen.
    ' The kiosk keeps one keypad and shows it again for each entry, as oKey is here.
    Private Function RunKeypad(ByVal oKey As frmNumKey, ByVal psMode As String, ByRef psText As String, ByVal ParamArray psButtons() As String) As Boolean
        Dim oPress As EventHandler = Sub()
                                         If oKey.Visible Then oKey.BeginInvoke(Sub()
                                                                                   For Each sButton As String In psButtons
                                                                                       CType(oKey.Controls.Find(sButton, True)(0), Button).PerformClick()
                                                                                   Next
                                                                               End Sub)
                                     End Sub
        AddHandler oKey.VisibleChanged, oPress
        Try
            Select Case psMode
                Case "Num" : Return oKey.ShowInput(psText, "", "5")
                Case "Amt" : Return oKey.InputAmt(psText)
                Case "IP" : Return oKey.InputIPAddr(psText)
                Case Else : Return oKey.InputPassword(psText)
            End Select
        Finally
            RemoveHandler oKey.VisibleChanged, oPress
        End Try
    End Function

    <Fact>
    Public Sub KeypadReturnsTheTypedTextInEachMode()
        Dim sText As String = ""
        Dim oKey As New frmNumKey
        Assert.True(RunKeypad(oKey, "Num", sText, "cmdNum1", "cmdNum2", "cmdOK"))
        Assert.Equal("12", sText)
        Assert.True(RunKeypad(oKey, "Amt", sText, "cmdNum00", "cmdNum00", "cmdOK", "cmdClear", "cmdNum2", "cmdNum5", "cmdOK"))
        Assert.Equal("25", sText)
        Assert.True(RunKeypad(oKey, "IP", sText, "cmdNum1", "cmdNum00", "cmdNum2", "cmdOK", "cmdClear",
                              "cmdNum1", "cmdNum00", "cmdNum2", "cmdNum00", "cmdNum3", "cmdNum00", "cmdNum4", "cmdOK"))
        Assert.Equal("1.2.3.4", sText)
        Assert.True(RunKeypad(oKey, "PWD", sText, "cmdNum9", "cmdNum00", "cmdOK"))
        Assert.Equal("900", sText)
    End Sub

    <Fact>
    Public Sub KeypadExitLeavesTheText()
        Dim sText As String = "kept"
        Dim oKey As New frmNumKey
        Assert.False(RunKeypad(oKey, "Num", sText, "cmdNum3", "cmdExit"))
        Assert.False(RunKeypad(oKey, "IP", sText, "cmdNum0", "cmdNum00", "cmdNum1", "cmdOK", "cmdExit"))
        Assert.Equal("kept", sText)
        ' The next entry opens without the refused address's message.
        Assert.False(RunKeypad(oKey, "Amt", sText, "cmdExit"))
        Assert.Equal("", oKey.Controls.Find("lblMsg", True)(0).Text)
    End Sub

    ' The coin unit's fixed frames in bmRALVENEX were built with this checksum.
    <Fact>
    Public Sub CoinFrameChecksumMatchesTheFixedFrames()
        Dim oCRC As New CRC16CCITT(CRC16CCITT.InitialCRCValue.NonZero1)
        Assert.Equal(New Byte() {&H12, &H2}, oCRC.ComputeCheckSumBytes({&H80, &H1, &H7}))
        Assert.Equal(New Byte() {&H3F, &H82}, oCRC.ComputeCheckSumBytes({&H80, &H1, &HA}))
        Assert.Equal(New Byte() {&H35, &H82}, oCRC.ComputeCheckSumBytes({&H80, &H1, &H9}))
        Assert.Equal(New Byte() {&H6, &H2}, oCRC.ComputeCheckSumBytes({&H80, &H1, &H1}))
    End Sub

End Class
