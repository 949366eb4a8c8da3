''' <summary>
''' Modal keypad dialog that collects an eight-character number. ShowForm resets the state, waits
''' for the dialog to close and passes the number back only when a confirm button has set mbOK. The
''' digit buttons build the text, and the two confirm buttons decide whether it may be empty.
''' </summary>
Public Class fmSetInvoice
    ''' <summary>
    ''' Set only by the two confirm buttons, so cancelling or closing the window leaves it False.
    ''' </summary>
    Dim mbOK As Boolean = False
    Public Function ShowForm(ByRef psBNo As String) As Boolean
        On Error GoTo L1
        Dim lbRc As Boolean = False
        txtBNo.Text = ""
        mbOK = False
        Me.ShowDialog()
        If mbOK = False Then Exit Function
        ' On cancel the function has already returned False and psBNo keeps the caller's value.
        ' After the no-number button, psBNo receives an empty string.
        psBNo = txtBNo.Text
        lbRc = True
L0:
        On Error Resume Next
        Return lbRc
L1:
        ErrorProc(System.Reflection.MethodInfo.GetCurrentMethod.Name)
        ' After logging, execution carries on at the statement after the one that failed.
        Resume Next
        Return lbRc
    End Function
    Private Sub cmdNum0_Click(sender As System.Object, e As System.EventArgs) Handles cmdNum1.Click, cmdNum2.Click, cmdNum3.Click, cmdNum4.Click, cmdNum5.Click, cmdNum6.Click, cmdNum7.Click, cmdNum8.Click, cmdNum9.Click, cmdNum0.Click
        On Error GoTo L1
        Dim lsBNo As String = txtBNo.Text
        Dim lbt As Button = TryCast(sender, Button)
        lsBNo &= lbt.Text
        ' Only the last eight characters are kept, so "12345678" followed by 9 becomes "23456789".
        If lsBNo.Length > 8 Then
            lsBNo = RightFS(lsBNo, 8)
        End If
        txtBNo.Text = lsBNo
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdNum0_Click_1")
        Resume Next
    End Sub

    Private Sub cmdClear_Click(sender As System.Object, e As System.EventArgs) Handles cmdClear.Click
        txtBNo.Text = ""
    End Sub

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        ' Under Mono a dialog ended by Hide alone leaves the other forms disabled.
        Me.DialogResult = DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub cmdNoBNo_Click(sender As System.Object, e As System.EventArgs) Handles cmdNoBNo.Click
        mbOK = True
        txtBNo.Text = ""
        ' Confirms with an empty number, skipping the length check that cmdBNo applies.
        Me.DialogResult = DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub cmdBNo_Click(sender As System.Object, e As System.EventArgs) Handles cmdBNo.Click
        On Error GoTo L1
        Dim lsMsg As String = ""
        If txtBNo.Text = "" Then
            lsMsg = _T("請輸入統一編號", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            Exit Sub
        End If
        ' Only the length is checked, not the content; digits normally come from the keypad
        ' buttons.
        If txtBNo.Text.Length <> 8 Then
            lsMsg = _T("統一編號一定是八碼數字", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            Exit Sub
        End If
        mbOK = True
        Me.DialogResult = DialogResult.OK
        Me.Hide()
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc(System.Reflection.MethodInfo.GetCurrentMethod.Name)
        Resume Next
    End Sub
End Class
