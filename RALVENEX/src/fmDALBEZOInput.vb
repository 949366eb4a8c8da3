Option Explicit On
Public Class fmDALBEZOInput
    Dim msDefault As String = ""
    ''' <summary>
    ''' Becomes True only in cmdOK_Click or cmd10_Click, and ShowInput reads it after ShowDialog
    ''' returns, so closing the dialog any other way makes ShowInput return False.
    ''' </summary>
    Dim mbInputOK As Boolean = False
    Dim msQty As String
    Dim miTypeNo As Integer
    Dim msImagePath As String

    ''' <summary>
    ''' Runs once, from the constructor, so the image folder read from the MenuJPG ini key is reused
    ''' by every later ShowInput call on this instance; the sizer stays disabled until setup ends.
    ''' </summary>
    Private Sub initForm()
        ' Any error jumps to L1, which reports through ErrorProc and resumes at the next
        ' statement, so one failed step does not stop the rest; the other handlers in this form
        ' follow the same pattern.
        On Error GoTo L1
        C1SizerLight1.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        Call DoEvents()
        Timer1.Interval = 1000
        Timer1.Enabled = True
        bmBase.initCaption(Me)
        msImagePath = bmBase.getIni("MenuJPG")

        Me.Cursor = Cursors.Default
        Call DoEvents()
        C1SizerLight1.Enabled = True

L0:
        On Error Resume Next
        Exit Sub
L1:
        Call ErrorProc("initForm")
        Resume Next
    End Sub
    ''' <summary>
    ''' Set by ShowInput and read by cmdItemNote_Click to choose how the note list is built.
    ''' </summary>
    Dim msCtrlFlag As String = ""
    Dim msItemName As String = ""
    ''' <summary>
    ''' Fits the form over fmDALBEZO02, shows it modally and blocks until a button hides it; returns
    ''' True with psQty and psNote filled only when the input was accepted, otherwise both are left
    ''' as the caller passed them.
    ''' </summary>
    Public Function ShowInput(ByRef psQty As String, ByRef psNote As String, ByVal piTypeNo As Integer, _
                              ByVal psItemName As String, psItemCode As String, ByVal psCtrlFlag As String) As Boolean
        On Error GoTo L1
        Dim sItem As String = ""
        Dim sArea As String = ""
        Dim sImgFileName As String

        miTypeNo = piTypeNo
        msItemName = psItemName
        msCtrlFlag = psCtrlFlag

        ' Reset on every call because the buttons only hide the form, so the same instance is
        ' shown again and an earlier accept would otherwise carry over.
        mbInputOK = False
        ShowInput = False

        ' Takes the bounds of fmDALBEZO02 so it covers that form exactly; StartPosition is Manual, so
        ' these values are kept.
        Me.Top = fmDALBEZO02.Top
        Me.Left = fmDALBEZO02.Left
        Me.Height = fmDALBEZO02.Height
        Me.Width = fmDALBEZO02.Width

        txtItemNote.Text = ""
        txtItemDscp.Text = msItemName

        picItemImg.Visible = False
        If bmBase.dirExists(msImagePath) Then
            ' The image is looked up as the item code plus .jpg inside the MenuJPG folder, e.g.
            ' code A01 gives A01.jpg there; if the folder or the file is missing, the picture
            ' stays hidden.
            sImgFileName = bmBase.AddBackslash(msImagePath, "\") & psItemCode & ".jpg"
            If bmBase.fileExists(sImgFileName) Then
                picItemImg.Load(sImgFileName)
                picItemImg.Visible = True
            End If
        End If

        ' Each call starts the quantity at 1, whatever was left from the previous item.
        txtQty.Text = "1"
        Me.ShowDialog()

        If mbInputOK = False Then
            Exit Function
        End If

        psNote = txtItemNote.Text
        psQty = msQty
        picItemImg.Visible = False

        ShowInput = True

        Exit Function

L0:
        On Error Resume Next
        Exit Function
L1:
        Call ErrorProc("psInputText")
        Resume Next


    End Function

    Private Sub writeFG(ByVal psType As String, ByVal psMessage As String)
        On Error GoTo L1
        WriteLog(psType & ":" & psMessage)
L0:
        On Error Resume Next
        Exit Sub
L1:
        Call ErrorProc("writeFG")
        Resume Next

    End Sub
    Private Sub fmDALBEZOInput_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim sTime As String = Format(Now(), "HH:mm:ss")
    End Sub

  
    Private Sub cmdViewLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error GoTo L1
        Dim sPath As String = Application.StartupPath()

L0:
        On Error Resume Next
        Exit Sub
L1:
        Call ErrorProc("cmdViewLog_Click")
        Resume Next

    End Sub

    Private Sub cmdExec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
  
    Private Sub cmdViewLog_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub


    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Call initForm()
    End Sub

    Private Sub cmd10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sQty As String
        ' Takes the quantity from the numeric keypad form instead of the text box; a cancelled
        ' keypad leaves this dialog open and unchanged.
        Dim bRet As Boolean = frmNumKey.ShowInput(sQty, "", "")

        If bRet = False Then
            Exit Sub
        End If

        msQty = sQty
        mbInputOK = True
        Call Me.Hide()
    End Sub

    Private Sub cmdMinus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMinus.Click
        On Error GoTo L1
        Dim iQty As Integer

        iQty = ValFS(txtQty.Text)
        ' Keeps the quantity at 1 or more: 2 becomes 1, while 1, or any text ValFS reads as 0 or
        ' less, leaves the box untouched.
        If iQty <= 1 Then Exit Sub
        txtQty.Text = CStr(iQty - 1)
L0:
        On Error Resume Next
        Exit Sub
L1:
        Call ErrorProc("cmdMinus_Click")
        Resume Next
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        On Error GoTo L1

        Dim iQty As Integer

        ' No upper limit is applied here, so repeated presses keep adding one.
        iQty = ValFS(txtQty.Text)
        txtQty.Text = CStr(iQty + 1)

L0:
        On Error Resume Next
        Exit Sub
L1:
        Call ErrorProc("cmdAdd_Click")
        Resume Next

    End Sub

    Private Sub cmdItemNote_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdItemNote.Click
        On Error GoTo L1
        Dim sArea As String = ""
        Dim sItem As String

        ' The AN lookup first takes notes with TypeNo above 1000 whose remark equals the item
        ' name; only when none exist does it fall back to the notes of this item's type, skipping
        ' remarks containing POS, ordered by listno.
        If msCtrlFlag = "AN" Then '一般剩食選口味
            Dim oRS As FitsRS
            vSQL = "Select * from menunote"
            vSQL = vSQL & " where TypeNo > 1000 and remark = " & QuotStr(msItemName, False)
            vSQL = vSQL & " order by typeno, listno"
            oRS = goFC.Execute(vSQL, 0)
            If oRS.EOF Then  ''如查不到, 就以所屬menucode類別查尋
                '準備SQL
                vSQL = "Select * from menunote"
                vSQL = vSQL & " where TypeNo = " & miTypeNo
                vSQL = vSQL & " and not ( remark like " & "'%POS%'  " & ") "
                vSQL = vSQL & " order by listno"
                oRS = goFC.Execute(vSQL, 0)
            End If

            '讀取資料集, 設到清單
            Dim aryItemNote As List(Of String) = New List(Of String)
            Do Until oRS.EOF
                aryItemNote.Add(oRS("ItemNote") & "")
                oRS.MoveNext()
            Loop

            ' When no notes were found, the picker is skipped and sItem was never set, so the note
            ' box is cleared.
            If aryItemNote.Count > 0 Then
                sItem = ""
                Dim bRet As Boolean = fmPickBtn.ShowPick(sItem, _T("請指定口味(必選)", ""), aryItemNote)
                If bRet = False Then Exit Sub
            End If

        Else
            ' Any other flag lets fmItemNote pick the note for this type number; cancelling it
            ' leaves the current note in place.
            If Not fmItemNote.ShowForm(miTypeNo, sItem, "", "") Then Exit Sub
        End If

        txtItemNote.Text = sItem

L0:
        On Error Resume Next
        Exit Sub
L1:
        Call ErrorProc("cmdItemNote_Click")
        Resume Next

    End Sub
  
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        On Error Resume Next

        mbInputOK = False
        ' Setting DialogResult lets ShowDialog return to ShowInput, which then sees mbInputOK
        ' False and keeps the caller's values.
        Me.DialogResult = DialogResult.Cancel
        Call Me.Hide()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        On Error GoTo L1

        ' The box text is taken as it stands; the plus and minus buttons keep it numeric, but
        ' typed text is not checked here.
        msQty = txtQty.Text
        mbInputOK = True
        ' Under Mono a dialog ended by Hide alone leaves the other forms disabled.
        Me.DialogResult = DialogResult.OK
        Call Me.Hide()

L0:
        On Error Resume Next
        Exit Sub
L1:
        Call ErrorProc("cmdOK_Click")
        Resume Next

    End Sub

End Class
