Partial Public Class frmTM88
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent, so initForm can use the designer's controls.
        initForm()
    End Sub

    Private Sub cmdExit_Click(sender As System.Object, e As System.EventArgs) Handles cmdExit.Click
        ' Hide keeps the form instance and its state for later reuse instead of disposing it.
        Hide()
    End Sub

    Private Sub frmTM88II_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        On Error GoTo errProc_Renamed
        Exit Sub
errProc_Renamed:
        ' Load errors are passed to ErrorProc with the procedure name.
        Call ErrorProc(FullProcName)
        Exit Sub
        Resume Next
    End Sub
End Class
