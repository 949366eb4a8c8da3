' Shows a dialog of checkbox choices built from the MENUNOTE rows of one type, and lets the user
' build a note string and an extra price from them. ShowForm reads the rows, InitForm lays them
' out as checkboxes, and chkNote_CheckedChanged adds or removes each caption in txtMenuNote,
' joined by ".", while keeping mvAddPrice as the sum of the ticked items' Tag values. The seat,
' keyboard and "-" buttons edit the same text directly. On OK, ShowForm hands back the text and
' the price, and the shared msReserve can carry the text into the next dialog.
Imports ADODB

Public Class fmItemNote
    ''' <summary>
    ''' Shared by every instance, so text kept on OK with chkReserve ticked prefills the next
    ''' InitForm; Cancel, or OK with chkReserve unticked, clears it.
    ''' </summary>
    Private Shared msReserve As String = ""
    Private mItemNoteList As List(Of MENUNOTE)
    Private mCheckBoxList As New List(Of CheckBox)
    Private mButtonList As New List(Of Button)
    Private mFormHeight As Integer
    ''' <summary>
    ''' Set to "Y" by cmdSeat_Click, after which chkNote_CheckedChanged appends Tag values instead
    ''' of captions; nothing in this class sets it back.
    ''' </summary>
    Private msSeat As String = ""
    ''' <summary>
    ''' Running extra price, the sum of the Tag values of the ticked items, returned through
    ''' psAddPrice on OK.
    ''' </summary>
    Private mvAddPrice As Decimal = 0

    '    ps_ITEM_AN:
    '        '    MenuNote_ItemNo有值表示要select MenuNote.Remark like < [ ps_ITEM_AN ] >
    '        '    MenuNote_ItemNo沒有值 select  < [ 把Remark like "%POS%" 資料過濾掉 ]
    Public Function ShowForm(ByVal psTypeNo As String, ByRef psItemNote As String, ByRef psAddPrice As String,
                    Optional psITEM_AN As String = "") As Boolean

        ' Reset on each call so the list and the price start empty.
        mItemNoteList = New List(Of MENUNOTE)
        mvAddPrice = 0

        ' With no item code, every note of the type is read except those whose Remark contains
        ' POS, and Remark is later parsed as each item's price.
        If psITEM_AN = "" Then
            vSQL = "Select * from menunote"
            vSQL = vSQL & " where TypeNo = " & Val(psTypeNo)
            vSQL = vSQL & " and not ( remark like '%POS%'  ) "
            vSQL = vSQL & " order by listno"
            goFC.SQL = vSQL

        Else

            ' With an item code, only rows whose Remark equals it are read, and Remark comes back
            ' blank, so every checkbox gets Tag 0 and adds no price.
            vSQL = "SELECT RNo, TypeNo, ListNo, ItemNote, FileDate, UpdDate, '' as Remark "
            vSQL = vSQL & " From MENUNOTE"
            vSQL = vSQL & " Where TypeNo = " & Val(psTypeNo)
            vSQL = vSQL & "   And Remark = " & QuotStr(psITEM_AN, False)
            vSQL = vSQL & " ORDER BY ListNo"

            goFC.SQL = vSQL
        End If
        '        '    MenuNote_ItemNo有值表示要select MenuNote.Remark like < [ ps_ITEM_AN ] >
        '        '    MenuNote_ItemNo沒有值 select  < [ 把Remark like "%POS%" 資料過濾掉 ]

        Dim rs As FitsRS = goFC.Execute("", 0)
        ' No rows means there is nothing to choose, so the dialog isn't shown and the ByRef
        ' arguments stay unchanged.
        If rs.EOF Then
            Return False
        End If
        Do While Not rs.EOF
            mItemNoteList.Add(New MENUNOTE(rs))
            rs.MoveNext()
        Loop
        InitForm()
        If ShowDialog() = Windows.Forms.DialogResult.OK Then
            psItemNote = txtMenuNote.Text
            ' Both ByRef values are written only on OK; on Cancel the caller keeps its own.
            psAddPrice = CStr(mvAddPrice)
            Return True
        End If
        Return False
    End Function

    Private Sub InitForm()

        If Not (msReserve = "") Then
            txtMenuNote.Text = msReserve
            chkReserve.Checked = True
        Else
            txtMenuNote.Text = ""
            chkReserve.Checked = False
        End If

        ' Setting Checked here can raise chkShowSeatNo_CheckedChanged, which resizes the form and
        ' shows plSeat; the next step hides plSeat again either way.
        If GetSetting("AP7", "WS", "chkShowSeatNo", "") = "Y" Then
            chkShowSeatNo.Checked = True
        Else
            chkShowSeatNo.Checked = False
        End If

        plSeat.Visible = False

        Dim vItemFontSize As Integer
        Dim sFontSize As String = ""
        Dim itemHeight As Integer
        If goFC.GetParamValue("ItemNoteFontSize", sFontSize) = False Then
            vItemFontSize = 14
        Else
            vItemFontSize = CType(ValFS(sFontSize), Integer)
        End If

        ' A missing parameter and a size under 7 both fall back to 14 points.
        If vItemFontSize < 7 Then vItemFontSize = 14

        plItem.Controls.Clear()
        plSeat.Controls.Clear()
        Refresh()
        ' Sixty boxes go in 6 columns, each row spaced by a ninth of the panel height. Example:
        ' with plItem 608 wide, w = 100, and item 13 sits in column 1 (Left 108) and row 2 (Top 20
        ' + 2 * itemHeight).
        itemHeight = Int((plItem.Height - 4) / 9)
        Dim w As Integer = Int((plItem.Width - 8) / 6)
        Dim f As String = "Arial"
        For i As Integer = 0 To 59
            Dim b As New CheckBox
            b.Width = w
            b.Height = 30
            b.Text = "ItemNote:" & i
            b.Font = New Drawing.Font(f, vItemFontSize)
            b.Left = 8 + w * (i Mod 6)
            b.Top = 20 + itemHeight * Int(i / 6)
            AddHandler b.CheckedChanged, AddressOf chkNote_CheckedChanged
            ' Only the first mItemNoteList.Count boxes are shown, and rows past 60 get no box; Tag
            ' holds Val(Remark), the item's extra price.
            If i < mItemNoteList.Count Then
                b.Visible = True
                b.Tag = Val(mItemNoteList(i).Remark)
                b.Text = mItemNoteList(i).ItemNote
            Else
                b.Visible = False
            End If
            mCheckBoxList.Add(b)
            plItem.Controls.Add(b)
        Next

    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        If chkReserve.Checked Then
            msReserve = txtMenuNote.Text
        Else
            msReserve = ""
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        msReserve = ""
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' The choice is saved with SaveSetting and read back in InitForm, so it carries over between
    ''' runs.
    ''' </summary>
    Private Sub chkShowSeatNo_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowSeatNo.CheckedChanged
        If chkShowSeatNo.Checked Then
            SaveSetting("AP7", "WS", "chkShowSeatNo", "Y")
            plSeat.Visible = True
            ' The taller height makes room for the seat panel.
            Me.Height = 590
        Else
            SaveSetting("AP7", "WS", "chkShowSeatNo", "N")
            plSeat.Visible = False
            Me.Height = 442
        End If
    End Sub

    Private Sub chkNote_CheckedChanged(sender As Object, e As EventArgs) Handles chkNote.CheckedChanged

        On Error GoTo L1

        Dim cb As CheckBox = TryCast(sender, CheckBox)

        ' After a seat button, every check change, ticked or not, appends the Tag value; only an
        ' empty note takes the caption instead.
        If msSeat = "Y" Then
            If txtMenuNote.Text = "" Then
                txtMenuNote.Text = cb.Text
                mvAddPrice = Val(cb.Tag)
            Else
                mvAddPrice = mvAddPrice + Val(cb.Tag)
                If txtMenuNote.Text = "-" Then
                    txtMenuNote.Text = txtMenuNote.Text & Val(cb.Tag)
                Else
                    txtMenuNote.Text = txtMenuNote.Text & "." & Val(cb.Tag)
                End If
            End If
        Else
            ' A tick appends the caption joined by ".", with no dot right after a lone "-", and
            ' adds the item's price.
            If cb.Checked Then
                If txtMenuNote.Text = "" Then
                    txtMenuNote.Text = cb.Text
                    mvAddPrice = Val(cb.Tag)
                Else
                    mvAddPrice = mvAddPrice + Val(cb.Tag)
                    If txtMenuNote.Text = "-" Then
                        txtMenuNote.Text = txtMenuNote.Text & cb.Text
                    Else
                        txtMenuNote.Text = txtMenuNote.Text & "." & cb.Text
                    End If
                End If
            Else
                Dim vAmt, vNoteKey As Object
                vAmt = Val(cb.Tag)
                If txtMenuNote.Text = "" Then
                    GoTo L0
                End If
                ' To untick, a "." is put in front (after the "-" if there is one) so every item,
                ' the first one too, reads as ".caption". The match is cut out, the price is taken
                ' off and the helper dot is removed. Example: unticking "No salt" from "-Less
                ' ice.No salt" gives "-.Less ice" and then "-Less ice".
                Dim sTxt As String = ""
                If Strings.Left(txtMenuNote.Text, 1) = "-" Then
                    sTxt = "-." & Mid(txtMenuNote.Text, 2)
                Else
                    sTxt = "." & txtMenuNote.Text
                End If

                vNoteKey = "." & cb.Text
                Dim vPos As Integer
                vPos = InStr(1, sTxt, vNoteKey)
                ' If the caption isn't in the text, the price is left unchanged.
                If vPos < 1 Then GoTo L0
                sTxt = Replace(sTxt, vNoteKey, "")
                mvAddPrice = mvAddPrice - vAmt
                If Strings.Left(sTxt, 1) = "-" Then
                    txtMenuNote.Text = "-" & Mid(sTxt, 3)
                Else
                    txtMenuNote.Text = Mid(sTxt, 2)
                End If
            End If
        End If

L0:
        On Error Resume Next
        ' The caret goes to the end so typed text is appended; after an error, ErrorProc reports
        ' it and control also ends here.
        txtMenuNote.Select(txtMenuNote.TextLength, 0)
        txtMenuNote.Focus()

        Exit Sub
L1:
        ErrorProc("fmItemNote_chkNote_Click")
        GoTo L0
        Resume Next

    End Sub

    Private Sub cmdSeat_Click(sender As Object, e As EventArgs) Handles cmdSeat.Click
        On Error Resume Next
        Dim b As Button = TryCast(sender, Button)
        ' Appends the seat button's Tag in brackets.
        txtMenuNote.Text = txtMenuNote.Text & "(" & b.Tag & ")"

        msSeat = "Y"
    End Sub


    Private Sub cmdCopy_Click(sender As Object, e As EventArgs) Handles cmdCopy.Click
        On Error Resume Next
        ' Toggles the leading "-", which the check handlers keep in front.
        If Strings.Left(txtMenuNote.Text, 1) = "-" Then
            txtMenuNote.Text = Mid(txtMenuNote.Text, 2)
        Else
            txtMenuNote.Text = "-" & txtMenuNote.Text
        End If
    End Sub

    Private Sub cmdKB_Click(sender As Object, e As EventArgs) Handles cmdKB.Click

        On Error GoTo L1

        Dim sNote As String = ""

        ' The prompt says X3 means three portions and S2 means seat 2, with a limit of 20
        ' characters.
        vMsg = _T("附加說明, 一般X3代表3份. S2代表座位第2(不要超過20碼)", "")

        If frmANumKey.ShowInput2(sNote, "", vMsg) = True Then

            ' Input longer than 20 characters is refused with a message, and empty input changes
            ' nothing; otherwise it is appended with no separator.
            If Len(sNote) > 20 Then
                vMsg = _T("備註說明不能超過20碼", "")
                frmSure.ShowMsg(vMsg, "", "N", "", "")
            Else
                If Len(sNote) > 0 Then
                    txtMenuNote.Text = txtMenuNote.Text & sNote
                    txtMenuNote.Select(txtMenuNote.TextLength, 0)
                End If
            End If

        End If

L0:
        On Error Resume Next

        Exit Sub
L1:
        ErrorProc("fmItemNote_cmdKB_Click")
        GoTo L0
        Resume Next

    End Sub

    Private Sub chkReserve_CheckedChanged(sender As Object, e As EventArgs) Handles chkReserve.CheckedChanged
    End Sub
End Class
