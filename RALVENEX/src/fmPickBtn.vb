' Shows a modal picker that lays out note strings on a grid of buttons and returns the text of the
' button clicked. The constructor builds a 5-by-6 grid once. ShowPick fills buttons in order with
' the given notes, hides the rest and blocks in ShowDialog. A note button stores its text and sets
' the OK flag before hiding the form, so ShowPick overwrites the caller's string only after a
' pick.
Imports C1.Win.C1FlexGrid
Imports System.Drawing.Printing
Public Class fmPickBtn

    ''' <summary>
    ''' Grid buttons in row-major order; ShowPick puts note i on button i.
    ''' </summary>
    Private mNoteButtonList As New List(Of Button)
    Private msPickNote As String
    Private mbOK As Boolean

    Public Function ShowPick(ByRef psNote As String, ByVal psTitle As String, ByVal plNote As List(Of String)) As Boolean
        On Error GoTo L1
        Dim iIndex As Integer
        Dim sNote As String
        Dim oNoteBtn As Button
        ShowPick = False
        ' Reset on every call because the same form instance is shown again, so an earlier pick
        ' cannot count as OK.
        mbOK = False
        Me.lblTitle.Text = psTitle
        iIndex = -1
        For Each sNote In plNote
            iIndex = iIndex + 1
            ' Notes past the last button (the 31st onward with a 5x6 grid) are dropped.
            If iIndex >= mNoteButtonList.Count Then Exit For
            oNoteBtn = mNoteButtonList.Item(iIndex)
            oNoteBtn.Visible = True
            oNoteBtn.Text = sNote
        Next

        ' With 3 notes iIndex ends at 2, so buttons 3 to 29 are hidden; an empty list leaves
        ' iIndex at -1 and hides every button.
        For i As Integer = iIndex + 1 To mNoteButtonList.Count - 1
            oNoteBtn = mNoteButtonList.Item(i)
            oNoteBtn.Visible = False
        Next
        Me.ShowDialog()
        ' On cancel psNote keeps the caller's value and the result is False.
        If Not mbOK Then Exit Function
        psNote = msPickNote
        ShowPick = True
L0:
        On Error Resume Next
        Exit Function
L1: ErrorProc("ShowPick")
        Resume L0
    End Function

    Private Sub AddButtonToPanel(ByRef pPanel As Panel, ByVal piRows As Integer, piCols As Integer, ByRef pList As List(Of Button))
        On Error GoTo L1
        Dim oBtn As Button
        Dim iGap As Integer
        Dim iGapTotal As Integer
        Dim iCellHeight As Integer
        Dim iCellWidth As Integer
        Dim sFont As String
        Dim oFont As Font

        If piRows <= 0 Then Exit Sub
        pPanel.Controls.Clear()
        iGap = 3
        iGapTotal = 3
        ' Gaps sit before, between and after cells, so the count is n+1; a 300-pixel-high panel
        ' with 5 rows gives (300-18)/5 = 56.4, floored by Int to 56.
        iGapTotal = (piRows + 1) * iGap
        iCellHeight = Int((pPanel.Height - iGapTotal) / piRows)
        iGapTotal = (piCols + 1) * iGap
        iCellWidth = Int((pPanel.Width - iGapTotal) / piCols)

        sFont = "Arial"
        For i As Integer = 0 To piRows - 1
            For j As Integer = 0 To piCols - 1
                oBtn = New Button
                oBtn.Width = iCellWidth
                oBtn.Height = iCellHeight
                ' Each cell starts one gap after the previous cell plus its gap, so column 2 with
                ' 50-pixel cells starts at 3 + 2*53 = 109.
                oBtn.Left = iGap + j * (iGap + iCellWidth)
                oBtn.Top = iGap + i * (iGap + iCellHeight)
                oFont = oBtn.Font
                oBtn.FlatStyle = FlatStyle.Standard
                oBtn.FlatAppearance.BorderSize = 0

                oBtn.Font = New Font(sFont, 11)
                oBtn.BackColor = cmdItemNote.BackColor
                pPanel.Controls.Add(oBtn)
                ' Every grid button shares the designer button's handler, which reads the text
                ' from the sender.
                AddHandler oBtn.Click, AddressOf Me.cmdItemNote_Click
                pList.Add(oBtn)
            Next
        Next
L0:
        On Error Resume Next
        Exit Sub
L1:     ErrorProc("AddButtonToPanel")
        Resume L0
    End Sub
    Private Sub initForm()
        On Error GoTo L1
        C1SizerLight1.Enabled = False
        ' The timer writes the clock into lblMode once a second.
        Timer1.Interval = 1000
        Timer1.Enabled = True
        initCaption(Me)
        AddButtonToPanel(pnlMain, 5, 6, mNoteButtonList)
        Me.Text = ""
        lblMode.Text = ""

        C1SizerLight1.Enabled = True
        Me.Cursor = System.Windows.Forms.Cursors.Default
L0:
        On Error Resume Next
        Exit Sub
L1:     ErrorProc("InitForm:")
        Resume L0
    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        lblMode.Text = Format(Now(), "HH:mm:ss")


    End Sub

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        On Error Resume Next
        ' Hiding ends ShowDialog with mbOK still False, and the form can be shown again. Under Mono a
        ' dialog ended by Hide alone leaves the other forms disabled.
        Me.DialogResult = DialogResult.Cancel
        Me.Hide()


    End Sub



    Public Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        initForm()
    End Sub

    Private Sub cmdItemNote_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdItemNote.Click
        On Error GoTo L1
        Dim objBtn As Button
        objBtn = TryCast(sender, Button)
        msPickNote = objBtn.Text
        mbOK = True
        Me.DialogResult = DialogResult.OK
        Me.Hide()
L0:
        On Error Resume Next
        Exit Sub
L1: ErrorProc("cmdItemNote_Click")
        Resume L0
    End Sub

End Class
