''' <summary>
''' A message the customer answers. With pvAsk True (or "Y") it asks 是/否; with False or "N" it
''' only shows 確認. Returns True when 是 or 確認 is pressed.
''' </summary>
Public Class frmSure

    Public Function ShowMsg(ByVal psMsg As String, ByVal psTitle As String, ByVal pvAsk As Object, Optional ByVal psYes As String = "", Optional ByVal psNo As String = "") As Boolean
        Dim bAsk As Boolean = UCase(CStr(pvAsk)) <> "N" AndAlso UCase(CStr(pvAsk)) <> "FALSE"
        Me.Text = psTitle
        txtMsg.Text = psMsg
        cmdOK.Text = If(psYes <> "", psYes, If(bAsk, _T("是", ""), _T("確認", "")))
        cmdExit.Text = If(psNo <> "", psNo, _T("否", ""))
        cmdExit.Visible = bAsk
        Return Me.ShowDialog() = Windows.Forms.DialogResult.OK
    End Function

End Class
