''' <summary>
''' A modal numeric keypad dialog that collects a digit string, a password, an IP address or an
''' amount. Each public input function sets _inputType, prepares the title, message, default text
''' and masking, then calls ShowDialog and copies txtKey into its ByRef argument only when the
''' result is OK. _inputType is read by Load for placement, by the key filter and by OK validation,
''' so it must be set before ShowDialog.
''' </summary>
Public Class frmNumKey
    ''' <summary>
    ''' Holds "Num", "PWD", "IP" or "Amt"; every public input function overwrites it before showing
    ''' the form.
    ''' </summary>
    Private _inputType As String = "Num"
    Private Sub frmNumKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter goes through cmdOK so the same validation applies as a mouse click.
        If e.KeyCode = Keys.Enter Then
            cmdOK.PerformClick()
        End If
    End Sub
    Private Sub frmNumKey_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Password entry is centred; every other mode is placed by RBottomForm.
        Select Case _inputType
            Case "PWD"
                CCenterForm(Me)
            Case Else
                RBottomForm(Me)
        End Select
    End Sub
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        lblMsg.Text = ""
        txtKey.Text = ""
    End Sub
    Private Sub cmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBack.Click
        lblMsg.Text = ""
        ' Guards Left from being called with a length of -1 on empty text.
        If txtKey.Text = "" Then
            Exit Sub
        Else
            ' Drops the last character, e.g. "123" becomes "12".
            txtKey.Text = Microsoft.VisualBasic.Left(txtKey.Text, txtKey.Text.Length - 1)
        End If
    End Sub
    Private Sub cmdNum_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum9.Click, cmdNum5.Click, cmdNum4.Click, cmdNum8.Click, cmdNum3.Click, cmdNum2.Click, cmdNum1.Click, cmdNum00.Click, cmdNum0.Click, cmdNum7.Click, cmdNum6.Click
        Dim objButton = TryCast(sender, Button)
        lblMsg.Text = ""
        ' Any selection, such as a default chosen with SelectAll, is replaced by the pressed key
        ' instead of being appended to.
        If txtKey.SelectionLength > 0 Then
            txtKey.Text = objButton.Text
        Else
            txtKey.Text = txtKey.Text & objButton.Text
        End If
        txtKey.Focus()
        ' Moves the caret to the end so the next key appends.
        txtKey.SelectionStart = txtKey.Text.Length

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Only Amt and IP are checked; Num and PWD accept any text, including empty.
        Select Case _inputType
            Case "Amt"
                If Not IsNumeric(txtKey.Text.Trim) Then
                    lblMsg.Text = _T("請輸入正確的格式", "")
                    Exit Sub
                End If
            Case "IP"
                If Not IsIPAddr(txtKey.Text.Trim) Then
                    lblMsg.Text = _T("請輸入正確的IP位址", "")
                    Exit Sub
                End If
        End Select

        ' Setting DialogResult closes the modal form and ends ShowDialog.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Public Function ShowInput(ByRef psInputText As String, Optional ByVal psTitle As String = "", Optional ByVal psDefault As String = "") As Boolean
        _inputType = "Num"
        lblMsg.Text = ""
        If psTitle = "" Then
            Me.Text = _T("請輸入數字", "")
        Else
            Me.Text = psTitle
            lblMsg.Text = psTitle
        End If
        txtKey.Text = psDefault
        If psDefault <> "" Then txtKey.SelectAll()
        txtKey.PasswordChar = ""
        txtKey.Select()

        ' On Cancel, psInputText keeps its previous value and the function returns False.
        If Me.ShowDialog = Windows.Forms.DialogResult.OK Then
            psInputText = txtKey.Text
        Else
            Return False
        End If
        Return True
    End Function

    Public Function InputPassword(ByRef psInputText As String, Optional ByVal psTitle As String = "") As Boolean
        _inputType = "PWD"
        If psTitle = "" Then
            Me.Text = _T("請輸入密碼", "")
        Else
            Me.Text = psTitle
        End If
        ' The extra key types "00" here, while the IP and amount modes make it type ".".
        cmdNum00.Text = "00"
        txtKey.Text = ""
        lblMsg.Text = ""
        txtKey.PasswordChar = "*"
        If Me.ShowDialog = Windows.Forms.DialogResult.OK Then
            psInputText = txtKey.Text
        Else
            Return False
        End If
        Return True
    End Function

    Public Function InputIPAddr(ByRef psInputText As String, Optional ByVal psTitle As String = "", Optional ByVal psDefault As String = "") As Boolean
        _inputType = "IP"
        If psTitle = "" Then
            Me.Text = _T("請輸入IP位址", "")
        Else
            Me.Text = psTitle
        End If

        txtKey.Text = psDefault
        If psDefault <> "" Then txtKey.SelectAll()

        lblMsg.Text = ""
        ' Chr(46) turns the extra key into a decimal point for dotted addresses.
        cmdNum00.Text = Chr(46)

        txtKey.PasswordChar = ""
        If Me.ShowDialog = Windows.Forms.DialogResult.OK Then
            psInputText = txtKey.Text
        Else
            Return False
        End If
        Return True
    End Function

    Public Function InputAmt(ByRef psInputText As String, Optional ByVal psTitle As String = "", Optional ByVal psDefault As String = "") As Boolean
        _inputType = "Amt"
        If psTitle = "" Then
            Me.Text = _T("請輸入金額", "")
        Else
            Me.Text = psTitle
        End If
        cmdNum00.Text = Chr(46)
        lblMsg.Text = ""
        txtKey.Text = psDefault

        If psDefault <> "" Then txtKey.SelectAll()
        txtKey.PasswordChar = ""
        If Me.ShowDialog = Windows.Forms.DialogResult.OK Then
            psInputText = txtKey.Text
        Else
            Return False
        End If
        Return True
    End Function


    Private Sub txtKey_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtKey.KeyPress
        Select Case e.KeyChar
            ' Digits always pass; "." passes only in Num and IP modes, and every other key is
            ' suppressed.
            Case "0"c To "9"c, "."c
                If (_inputType = "Amt") Or (_inputType = "PWD") Then
                    If e.KeyChar = "." Then
                        '不能輸入金額格式
                        e.KeyChar = ""
                    End If
                End If
            Case Else
                e.KeyChar = ""
        End Select
    End Sub

    Private Function IsIPAddr(psIP As String) As Boolean
        Dim lsIP() As String = psIP.Split(".")
        Dim i As Integer
        If lsIP.Length <> 4 Then Return False
        For i = 0 To UBound(lsIP)
            If Val(lsIP(i)) > 255 Or Val(lsIP(i)) < 0 Then Return False
            If Trim(lsIP(i)) = "" Then Return False
            If (i = 3 Or i = 0) AndAlso Val(lsIP(i)) = 0 Then Return False
        Next
        Return True
    End Function
End Class
