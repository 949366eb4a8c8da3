''' <summary>
''' A keypad with digits and letters for free text and barcodes; a scanner types into the box and
''' its Enter presses 確認.
''' </summary>
Public Class frmANumKey

    Private Sub frmANumKey_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If pnlKeys.Controls.Count > 0 Then Exit Sub
        For Each cKey As Char In "1234567890ABCDEFGHIJKLMNOPQRSTUVWXYZ-"
            Dim oKey As New Button
            oKey.Name = "cmdKey" & cKey
            oKey.Text = cKey
            oKey.Size = New Size(60, 60)
            oKey.Font = cmdBack.Font
            AddHandler oKey.Click, AddressOf cmdKey_Click
            pnlKeys.Controls.Add(oKey)
        Next
    End Sub

    Private Sub cmdKey_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        txtKey.Text &= CType(sender, Button).Text
        txtKey.Focus()
        txtKey.SelectionStart = txtKey.Text.Length
    End Sub

    Private Sub cmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBack.Click
        If txtKey.Text <> "" Then txtKey.Text = txtKey.Text.Substring(0, txtKey.Text.Length - 1)
    End Sub

    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        txtKey.Text = ""
    End Sub

    ''' <summary>Asks for text; True with the text on 確認, False leaves psText as it was.</summary>
    Public Function ShowInput2(ByRef psText As String, Optional ByVal psTitle As String = "", Optional ByVal psMsg As String = "") As Boolean
        Me.Text = psTitle
        lblMsg.Text = If(psMsg <> "", psMsg, psTitle)
        txtKey.Text = ""
        txtKey.Select()
        If Me.ShowDialog() = Windows.Forms.DialogResult.OK Then
            psText = txtKey.Text
            Return True
        End If
        Return False
    End Function

End Class
