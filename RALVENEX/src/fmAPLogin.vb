''' <summary>
''' Staff login, checked against the staff table of the menu database (BK35MENU).
''' </summary>
Public Class fmAPLogin

    Private moFC As FitsConnection

    ''' <summary>
    ''' True once a staff id and its password match. pbSetUser makes the staff the current user
    ''' (gUserID); otherwise the kiosk's user stays.
    ''' </summary>
    Public Function ShowLoginDALBEZO(ByVal poFC As FitsConnection, ByVal pbSetUser As Boolean) As Boolean
        moFC = poFC
        txtUser.Text = ""
        txtPwd.Text = ""
        lblMsg.Text = ""
        If Me.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return False
        If pbSetUser Then gUserID = txtUser.Text.Trim
        Call WriteLog("Login:" & txtUser.Text.Trim)
        Return True
    End Function

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' The staff list is read whole and compared here, so no typed value goes into the SQL.
        Dim rs As FitsRS = moFC.Execute("Select UserID, Password From xxUser")
        Do While Not rs.EOF
            If rs("UserID") = txtUser.Text.Trim AndAlso rs("Password") = txtPwd.Text Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Exit Sub
            End If
            rs.MoveNext()
        Loop
        lblMsg.Text = _T("帳號或密碼錯誤", "")
    End Sub

    Private Sub txtUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUser.Click
        Dim sText As String = ""
        If frmANumKey.ShowInput2(sText, lblUser.Text) Then txtUser.Text = sText
    End Sub

    Private Sub txtPwd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPwd.Click
        Dim sText As String = ""
        If frmNumKey.InputPassword(sText, lblPwd.Text) Then txtPwd.Text = sText
    End Sub

End Class
