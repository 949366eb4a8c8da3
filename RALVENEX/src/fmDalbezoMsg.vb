''' <summary>
''' Shows a message in a window laid exactly over fmDALBEZO02, either modeless with no buttons
''' (ShowForm, ShowMsg) or modal with buttons (ShowWait). ShowForm clears and shows the window, and
''' ShowMsg then only swaps its text and beeps. ShowWait blocks and returns True only when the
''' dialog ends with OK. Each routine sends errors to ErrorProc or ErrorSave and leaves through L0.
''' </summary>
Public Class fmDalbezoMsg
    Public Sub ShowForm()
        On Error GoTo L1

        cmdOK.Visible = False
        cmdExit.Visible = False
        txtMsg.Text = ""
        Me.Show()

L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("fmDalbezoMsg_ShowForm")
        Resume L0
    End Sub

    Public Function ShowWait(ByVal psMsg As String, Optional pbNoCancel As Boolean = False) As Boolean

        On Error GoTo L1

        txtMsg.Text = psMsg
        cmdOK.Visible = True
        If pbNoCancel Then
            cmdExit.Visible = False
        Else
            cmdExit.Visible = True
        End If


        ' Any result other than OK, including closing the window, gives False.
        If Me.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Return True
        Else
            Return False
        End If
L0:
        On Error Resume Next
        Exit Function
L1:
        ' After an error the function exits through L0, still holding its default False.
        ErrorSave("ShowWait", "")
        Resume L0

    End Function

    Public Sub ShowMsg(ByVal psMsg As String, Optional piCount As Integer = 0)
        On Error GoTo L1

        ' This does not show the form, so the text is seen only if ShowForm already showed it.
        cmdOK.Visible = False
        cmdExit.Visible = False
        txtMsg.Text = psMsg

        ' A piCount of 0 or less gives no beep, while 3 gives three beeps.
        If piCount > 0 Then
            For i As Integer = 1 To piCount
                Beep()
            Next
        End If

L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorSave("ShowMsg", "")
        Resume L0
    End Sub

    ' Mono's ShowDialog disables every open form, this one too once ShowForm has shown it (Hide
    ' keeps it open), so the dialog would take no answer: it enables itself when shown modal.
    Private Sub fmDalbezoMsg_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        If Me.Modal AndAlso Me.Visible Then Me.Enabled = True
    End Sub

    Public Sub New()
        InitializeComponent()
        InitForm()
    End Sub

    Private Sub InitForm()
        On Error GoTo L1

        Me.Top = fmDALBEZO02.Top
        Me.Left = fmDALBEZO02.Left
        Me.Height = fmDALBEZO02.Height
        Me.Width = fmDALBEZO02.Width
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("fmDalbezoMsg_InitForm")
        Resume L0
    End Sub
End Class
