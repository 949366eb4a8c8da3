''' <summary>
''' A message for the customer. ShowMsg is Shared so that RALVENEX, which has no default instance
''' of a LanriVo form, calls it the same way as LanriVo does.
''' </summary>
Public Class frmMsg

    ''' <summary>
    ''' Shows psMsg. pvSeconds is a title or "" (the message stays until 確認 is pressed) or a
    ''' number of seconds after which it closes by itself. pbModal waits until it is closed.
    ''' </summary>
    Public Shared Sub ShowMsg(ByVal psMsg As String, Optional ByVal pvSeconds As Object = "", Optional ByVal pbModal As Boolean = False)
        Dim oForm As New frmMsg
        oForm.lblMsg.Text = _T(psMsg, "")
        If IsNumeric(pvSeconds) Then
            oForm.tmrClose.Interval = CInt(pvSeconds) * 1000
            oForm.tmrClose.Enabled = True
        ElseIf CStr(pvSeconds) <> "" Then
            oForm.Text = CStr(pvSeconds)
        End If
        If pbModal Then
            oForm.ShowDialog()
            oForm.Dispose()
        Else
            oForm.Show()
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click, tmrClose.Tick
        tmrClose.Enabled = False
        Me.Close()
    End Sub

End Class
