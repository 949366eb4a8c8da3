''' <summary>
''' Lets the user pick what goes into a set item, level by level, through thirty slots per page,
''' each a button paired with a quantity box, and then writes the chosen set into an order grid.
''' ShowForm builds an S1Set and fills the slot lists through InitForm. If there is nothing to
''' choose it outputs the set at once; otherwise it opens the dialog. The level and page handlers
''' move the S1Set's position and then call DisplayPage, which repaints every slot and stores each
''' item in its controls' Tags. The item and quantity-box click handlers read those Tags, so
''' DisplayPage must run before any slot is clicked.
''' </summary>
Public Class fmSetAuto
    ''' <summary>
    ''' Slot buttons in display order; index li here matches index li in mQtyTextList and in the
    ''' current level's Items.
    ''' </summary>
    Private mButtonList As New List(Of Button)
    ''' <summary>
    ''' Filled by InitForm in the same order as mButtonList, so a slot's button and its quantity box
    ''' share one index.
    ''' </summary>
    Private mQtyTextList As New List(Of TextBox)

    ''' <summary>
    ''' Created anew on each ShowForm call; every handler reads its current level and quantity, so
    ''' they all assume ShowForm has set it.
    ''' </summary>
    Private _SetItems As S1Set                'Set的物件
    ''' <summary>
    ''' Used by the item-click note lookup as a fallback type number when no note under type 1001
    ''' matches the item name.
    ''' </summary>
    Private msTypeNo As String = ""
    Private msItemName As String = ""

    ''' <summary>
    ''' Returns True when the set was written to pGrid, either directly or after OK; Cancel returns
    ''' False. After an error, ErrorProc runs and the function leaves with the False assigned at the
    ''' start.
    ''' </summary>
    Public Function ShowForm(ByVal psTypeNo As String, ByVal psItemName As String, ByVal piQty As Integer, ByRef pGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic) As Boolean                     'Set Form
        On Error GoTo L2
        ShowForm = False
        lblItemName.Text = psItemName            'SET的名稱

        Me.msTypeNo = psTypeNo
        Me.msItemName = psItemName

        ' InitForm must run before DisplayPage, because DisplayPage walks these lists by slot
        ' index.
        InitForm()
        ' Prev starts hidden because the dialog opens on the first level; Next is set from
        ' NextLevel further down.
        cmdPrev.Visible = False
        cmdNext.Visible = False

        _SetItems = New S1Set(psTypeNo, psItemName)
        ' This value replaces the "1" that InitForm put in the quantity box.
        _SetItems.Qty = piQty
        txtSetQty.Text = _SetItems.Qty
        ' When DisplayItems is 0 there is nothing to choose, so the set goes to the grid without
        ' the dialog ever showing.
        If _SetItems.DisplayItems = 0 Then           ' 已沒有次選項
            _SetItems.OutputOrder(pGrid)
            Return True                     'SET內容輸出到表單 物件.OrderGrid(表單)
        Else
            cmdNext.Visible = _SetItems.NextLevel     'SET的第二層是否有子選項，有繼續下一層
            ' Page Down follows GotoFirstPage's result and Page Up starts hidden; cmdPrev_Click
            ' and cmdNext_Click repeat these same steps.
            cmdPageDown.Visible = _SetItems.CurrentLevel.GotoFirstPage
            cmdPageUP.Visible = False
            Call DisplayPage()
            ' The dialog stays open until cmdOK or cmdCancel sets DialogResult; an item click can
            ' also reach OK through PerformClick when no Next level is shown.
            Select Case Me.ShowDialog()
                Case DialogResult.OK
                    _SetItems.OutputOrder(pGrid)              'SET內容輸出到表單 物件.OrderGrid(表單)
                    Return True
                Case Else
                    Return False
            End Select
        End If
        ShowForm = True
L1:
        On Error GoTo 0
        Exit Function
L2:
        ' ErrorProc gets the method name; Resume L1 then exits with the value assigned so far.
        Call ErrorProc("ShowForm")
        Resume L1
    End Function

    ''' <summary>
    ''' Repaints all thirty slots from CurrentLevel.Items. For example, if only Items 0 to 3 are
    ''' non-Nothing, slots 0 to 3 show and slots 4 to 29 stay hidden.
    ''' </summary>
    Private Sub DisplayPage()
        Dim levObj As S1LV = _SetItems.CurrentLevel

        ' A single page needs neither paging button, which overrides whatever the caller set.
        If levObj.Pages = 1 Then

            cmdPageDown.Visible = False
            cmdPageUP.Visible = False
        End If

        ' Hiding every slot first clears leftovers from the previous page or level.
        For li = 0 To mButtonList.Count - 1                             ' 先全部隱藏
            mButtonList(li).Visible = False
            mQtyTextList(li).Visible = False
        Next
        For li = 0 To mButtonList.Count - 1
            ' Items is read by slot index 0 to 29, and a Nothing entry leaves that slot hidden.
            Dim setItem As ISetItem = levObj.Items(li)
            If setItem Is Nothing Then Continue For

            mButtonList(li).Visible = True
            mQtyTextList(li).Visible = True             ' Qty and Set Qty
            mButtonList(li).BackColor = setItem.Color
            mButtonList(li).Text = setItem.ItemName
            ' A zero count shows as an empty box rather than "0".
            If setItem.Qty = 0 Then
                mQtyTextList(li).Text = ""
            Else
                mQtyTextList(li).Text = setItem.Qty
            End If
            ' Set Tag
            mButtonList(li).Tag = setItem
            mQtyTextList(li).Tag = setItem
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds both lists from scratch, so repeated calls never duplicate slots; it also blanks
    ''' and hides every slot and resets the set quantity box to 1.
    ''' </summary>
    Private Sub InitForm()
        mButtonList.Clear()
        mButtonList.Add(cmdItem01)
        mButtonList.Add(cmdItem02)
        mButtonList.Add(cmdItem03)
        mButtonList.Add(cmdItem04)
        mButtonList.Add(cmdItem05)
        mButtonList.Add(cmdItem06)
        mButtonList.Add(cmdItem07)
        mButtonList.Add(cmdItem08)
        mButtonList.Add(cmdItem09)
        mButtonList.Add(cmdItem10)
        mButtonList.Add(cmdItem11)
        mButtonList.Add(cmdItem12)
        mButtonList.Add(cmdItem13)
        mButtonList.Add(cmdItem14)
        mButtonList.Add(cmdItem15)
        mButtonList.Add(cmdItem16)
        mButtonList.Add(cmdItem17)
        mButtonList.Add(cmdItem18)
        mButtonList.Add(cmdItem19)
        mButtonList.Add(cmdItem20)
        mButtonList.Add(cmdItem21)
        mButtonList.Add(cmdItem22)
        mButtonList.Add(cmdItem23)
        mButtonList.Add(cmdItem24)
        mButtonList.Add(cmdItem25)
        mButtonList.Add(cmdItem26)
        mButtonList.Add(cmdItem27)
        mButtonList.Add(cmdItem28)
        mButtonList.Add(cmdItem29)
        mButtonList.Add(cmdItem30)

        mQtyTextList.Clear()
        mQtyTextList.Add(txtQty01)
        mQtyTextList.Add(txtQty02)
        mQtyTextList.Add(txtQty03)
        mQtyTextList.Add(txtQty04)
        mQtyTextList.Add(txtQty05)
        mQtyTextList.Add(txtQty06)
        mQtyTextList.Add(txtQty07)
        mQtyTextList.Add(txtQty08)
        mQtyTextList.Add(txtQty09)
        mQtyTextList.Add(txtQty10)
        mQtyTextList.Add(txtQty11)
        mQtyTextList.Add(txtQty12)
        mQtyTextList.Add(txtQty13)
        mQtyTextList.Add(txtQty14)
        mQtyTextList.Add(txtQty15)
        mQtyTextList.Add(txtQty16)
        mQtyTextList.Add(txtQty17)
        mQtyTextList.Add(txtQty18)
        mQtyTextList.Add(txtQty19)
        mQtyTextList.Add(txtQty20)
        mQtyTextList.Add(txtQty21)
        mQtyTextList.Add(txtQty22)
        mQtyTextList.Add(txtQty23)
        mQtyTextList.Add(txtQty24)
        mQtyTextList.Add(txtQty25)
        mQtyTextList.Add(txtQty26)
        mQtyTextList.Add(txtQty27)
        mQtyTextList.Add(txtQty28)
        mQtyTextList.Add(txtQty29)
        mQtyTextList.Add(txtQty30)

        For li = 0 To mButtonList.Count - 1
            mButtonList(li).Text = ""
            mButtonList(li).Visible = False
        Next

        For li = 0 To mQtyTextList.Count - 1
            mQtyTextList(li).Text = ""
            mQtyTextList(li).Visible = False
        Next
        txtSetQty.Text = "1"
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' OrderS2 is copied from the checkbox only on OK, before the dialog closes and ShowForm
        ' calls OutputOrder.
        _SetItems.OrderS2 = chkOrderS2.Checked
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub cmdPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrev.Click
        ' PrevLevel's result decides Prev visibility; Next is shown again because going back
        ' leaves a later level ahead.
        cmdPrev.Visible = _SetItems.PrevLevel
        cmdNext.Visible = True
        cmdPageDown.Visible = _SetItems.CurrentLevel.GotoFirstPage
        cmdPageUP.Visible = False
        Call DisplayPage()
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        cmdPrev.Visible = True
        ' NextLevel's result decides whether Next stays visible; Prev is shown because an earlier
        ' level now exists.
        cmdNext.Visible = _SetItems.NextLevel
        cmdPageDown.Visible = _SetItems.CurrentLevel.GotoFirstPage
        cmdPageUP.Visible = False
        Call DisplayPage()
    End Sub

    ''' <summary>
    ''' The first pick of an item (Qty 0) looks up notes under type 1001 whose Remark is the item
    ''' name, falling back to all notes for msTypeNo. If any exist, it opens fmItemNote to attach a
    ''' note. CheckQty(1) then decides whether the pick counts.
    ''' </summary>
    Private Sub cmdItem01_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles cmdItem01.Click, cmdItem02.Click, cmdItem03.Click, cmdItem04.Click, cmdItem05.Click, cmdItem06.Click, cmdItem07.Click, cmdItem08.Click, cmdItem09.Click, cmdItem10.Click, _
                    cmdItem11.Click, cmdItem12.Click, cmdItem13.Click, cmdItem14.Click, cmdItem15.Click, cmdItem16.Click, cmdItem17.Click, cmdItem18.Click, cmdItem19.Click, cmdItem20.Click, _
                    cmdItem21.Click, cmdItem22.Click, cmdItem23.Click, cmdItem24.Click, cmdItem25.Click, cmdItem26.Click, cmdItem27.Click, cmdItem28.Click, cmdItem29.Click, cmdItem30.Click
        On Error GoTo L1
        Dim butSet01 As Button = CType(sender, Button)
        Dim setItem As ISetItem = CType(butSet01.Tag, ISetItem)
        Dim sNote As String, rsR As FitsRS, iRows As Integer, sAddPrice As String
        If setItem.Qty = 0 Then
            vSQL = "SELECT ItemNote, '' as Remark "
            vSQL = vSQL & " From MENUNOTE"
            vSQL = vSQL & " Where TypeNo = 1001 "              'Type_No
            vSQL = vSQL & "   And Remark = " & QuotStr(setItem.ItemName, False)
            vSQL = vSQL & " ORDER BY ListNo"                            '計算項目數及第一項的Cursor
            ' Only the EOF flag of rsR is used, to decide whether any note exists; the rows
            ' themselves are not read here.
            rsR = goFC.Execute(vSQL, iRows)                                 '以Type_No分類，列出選項
            If rsR.EOF Then
                vSQL = "SELECT ItemNote, '' as Remark "
                vSQL = vSQL & " From MENUNOTE"
                vSQL = vSQL & " Where TypeNo = " & ValFS(Me.msTypeNo)         'Type_No
                vSQL = vSQL & " ORDER BY ListNo"                            '計算項目數及第一項的Cursor
                rsR = goFC.Execute(vSQL, iRows)
            End If
            If Not rsR.EOF Then
                ' The note is stored only when fmItemNote returns True; sAddPrice is received but
                ' not used further.
                If fmItemNote.ShowForm("1001", sNote, sAddPrice, setItem.ItemName) Then
                    setItem.ItemNote = sNote
                End If
            End If
        End If
        ' Only the equal and small results add one; any other result leaves the count and the
        ' display unchanged.
        Select Case setItem.LVITem.CheckQty(1)
            Case CompareResult.equal
                setItem.Qty += 1
                ' A pick that gives equal ends this level, moving to the next level if Next is
                ' visible or otherwise clicking OK so ShowForm writes the set to the grid.
                If cmdNext.Visible Then
                    cmdNext.PerformClick()
                Else
                    cmdOK.PerformClick()
                End If
            Case CompareResult.small
                setItem.Qty += 1
                ' This index also selects the right quantity box, because InitForm fills both lists
                ' in the same slot order.
                Dim index As Integer = mButtonList.IndexOf(butSet01)
                mQtyTextList(index).Text = setItem.Qty
        End Select
L0:
        On Error GoTo 0
        Exit Sub
L1:
        Call ErrorProc("cmdItem01_Click")
        Resume L0
    End Sub

    ''' <summary>
    ''' Each click on a quantity box removes one of that item, stopping at zero; here 0 is written
    ''' as "0", unlike DisplayPage, which leaves the box empty.
    ''' </summary>
    Private Sub txtQty01_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles txtQty25.Click, txtQty24.Click, txtQty23.Click, txtQty22.Click, txtQty21.Click, txtQty20.Click, txtQty19.Click, txtQty18.Click, txtQty17.Click, txtQty16.Click, txtQty15.Click, txtQty14.Click, txtQty13.Click, txtQty12.Click, txtQty11.Click, txtQty10.Click, txtQty09.Click, txtQty08.Click, txtQty07.Click, txtQty06.Click, txtQty05.Click, txtQty04.Click, txtQty03.Click, txtQty02.Click, txtQty01.Click, txtQty30.Click, txtQty29.Click, txtQty28.Click, txtQty27.Click, txtQty26.Click
        Dim txtSender As TextBox = TryCast(sender, TextBox)
        Dim setItem As ISetItem = TryCast(txtSender.Tag, ISetItem)

        If setItem.Qty > 0 Then
            setItem.Qty -= 1
            txtSender.Text = setItem.Qty
        End If
    End Sub

    Private Sub txtQty01_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles txtQty25.DoubleClick, txtQty24.DoubleClick, txtQty23.DoubleClick, txtQty22.DoubleClick, txtQty21.DoubleClick, txtQty20.DoubleClick, txtQty19.DoubleClick, txtQty18.DoubleClick, txtQty17.DoubleClick, txtQty16.DoubleClick, txtQty15.DoubleClick, txtQty14.DoubleClick, txtQty13.DoubleClick, txtQty12.DoubleClick, txtQty11.DoubleClick, txtQty10.DoubleClick, txtQty09.DoubleClick, txtQty08.DoubleClick, txtQty07.DoubleClick, txtQty06.DoubleClick, txtQty05.DoubleClick, txtQty04.DoubleClick, txtQty03.DoubleClick, txtQty02.DoubleClick, txtQty01.DoubleClick, txtQty30.DoubleClick, txtQty29.DoubleClick, txtQty28.DoubleClick, txtQty27.DoubleClick, txtQty26.DoubleClick
    End Sub

    Private Sub cmdPageUP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPageUP.Click
        ' PrevPage's result decides Page Up visibility; Page Down shows again because a later page
        ' now exists.
        cmdPageUP.Visible = _SetItems.CurrentLevel.PrevPage
        cmdPageDown.Visible = True
        Call DisplayPage()
    End Sub

    Private Sub cmdPageDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPageDown.Click
        ' NextPage's result decides Page Down visibility; Page Up shows because an earlier page
        ' now exists.
        cmdPageDown.Visible = _SetItems.CurrentLevel.NextPage
        cmdPageUP.Visible = True
        Call DisplayPage()
    End Sub

    Private Sub cmdQtyMinus1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdQtyMinus1.Click
        ' The set quantity never drops below 1; for example, at 1 the click does nothing.
        If _SetItems.Qty > 1 Then
            _SetItems.Qty -= 1
            txtSetQty.Text = _SetItems.Qty
            ' The slots are repainted after each set quantity change so their boxes show the item
            ' counts as they now stand.
            DisplayPage()
        End If
    End Sub

    Private Sub cmdQtyAdd1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdQtyAdd1.Click
        ' There is no upper bound here; each click adds one and repaints the slots.
        _SetItems.Qty += 1
        txtSetQty.Text = _SetItems.Qty
        DisplayPage()
    End Sub

    Private Sub cmdQty_Click(sender As System.Object, e As System.EventArgs) Handles cmdQty.Click
        Dim sQtyNum As String = ""
        If frmNumKey.ShowInput(sQtyNum, _T("請輸入主餐數量", ""), "") Then
            ' Val then CInt turns non-numeric or empty input into 0, which is rejected with a
            ' message; for example, "3" sets the quantity to 3. A cancelled input leaves the
            ' quantity unchanged.
            If CInt(Val(sQtyNum)) = 0 Then
                frmSure.ShowMsg(_T("主餐數量不可為零", ""), _T("請輸入主餐數量", ""), "N", "", "")
                Exit Sub
            End If
            _SetItems.Qty = CInt(Val(sQtyNum))
            txtSetQty.Text = _SetItems.Qty
            DisplayPage()
        End If

    End Sub
End Class
