''' <summary>
''' Runs a self-service ordering screen: it builds grids of category and item buttons from MENUTYPE
''' and MENUITEM, sends tapped items to fmList's pending order, and takes payment either in cash
''' through the bill and coin handlers or by LINE Pay, printing refund slips when money cannot be
''' kept. The constructor calls initForm, which must run initParamReg before initMenuDisp, because
''' the grid buttons take their font sizes from values initParamReg sets. initMenuDisp then sizes
''' the panels, creates the buttons and fills the category row, and Load clicks the first category.
''' Item slots live in three parallel lists filled in the same order, so one index names one grid
''' cell across the plain button, the picture and the caption button. miTypeNo, cmdPrevPage.Tag and
''' cmdNextPage.Tag carry the current category and page between handlers, and each tap refreshes
''' gsTime, which Timer2_Tick compares with giTimeOut to reset an idle screen.
''' </summary>
Public Class fmDALBEZO02
    ''' <summary>
    ''' Shows the form and stamps gsTime, so the idle timeout counts from this moment.
    ''' </summary>
    Public Sub ShowForm()
        On Error GoTo L1
        gsTime = Now
        Me.Show()
L0:
        On Error Resume Next
        Exit Sub
' Every routine here follows this shape: an error jumps to L1, is reported through ErrorProc with
' the routine's name, and then goes to L0 so the routine leaves by its normal exit.
L1:
        ErrorProc("fmRALVENEX_ShowForm")
        GoTo L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Builds the screen once, from the constructor. Parameters are read before the menu is built
    ''' because AddButtonToPanel creates its fonts from mvMenuTypeFontSize and mvMenuItemFontSize,
    ''' which initParamReg assigns.
    ''' </summary>
    Private Sub initForm()
        On Error GoTo L1


        ' The sizer stays off while the panels are filled and is switched back on only at the end,
        ' after the generated buttons are in place.
        C1SizerLight1.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        DoEvents()
        ' The designer buttons cmdMenuItem and cmdMenuType never serve as grid cells; the
        ' generated buttons copy their BackColor and reuse their Click handlers.
        cmdMenuItem.Visible = False
        cmdMenuType.Visible = False

        Dim f As New ToolTip
        initCaption(Me)

        initParamReg()

        initMenuDisp()

        Me.Cursor = Cursors.Default
        ' The LINE Pay button is shown only when gsDALBEZO_LINEPAY is exactly "Y".
        If gsDALBEZO_LINEPAY = "Y" Then
            cmdLinePay.Visible = True
        End If
        DoEvents()
        C1SizerLight1.Enabled = True

L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("initForm")
        GoTo L0
        Resume Next
    End Sub
    ''' <summary>
    ''' These three lists are filled in lockstep for the item panel, one entry per grid cell, so
    ''' index i is the same cell in each. The picture and caption click handlers map back to the
    ''' plain button through IndexOf.
    ''' </summary>
    Dim mItemButtonList As New List(Of Button)
    Dim mItemImageList As New List(Of PictureBox)
    Dim mItemNameList As New List(Of Button)
    ''' <summary>
    ''' Category buttons, filled row by row in a six-column grid.
    ''' </summary>
    Dim mTypeButtonList As New List(Of Button)

    ''' <summary>
    ''' Clicking the first category button shows that category's items at start. SetTypeRow never
    ''' returns fewer than two rows, so the category grid is asked for at least twelve buttons.
    ''' </summary>
    Private Sub fmDALBEZO02_Load(sender As Object, e As EventArgs) Handles Me.Load
        mTypeButtonList(0).PerformClick()
    End Sub
    ''' <summary>
    ''' initForm runs here, right after InitializeComponent, so the grids exist and are filled
    ''' before Load fires.
    ''' </summary>
    Public Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        initForm()
    End Sub
    ''' <summary>
    ''' Counts the categories that can be shown and turns the count into a number of six-button
    ''' rows. More than 18 gives 4 rows (24 buttons), 13 to 18 gives 3 (18), and anything else gives
    ''' 2 (12), so 15 categories give 3 rows. The WHERE clause is the same one DispMENUTYPE uses, so
    ''' a change to the filter must be made in both places.
    ''' </summary>
    Private Function SetTypeRow() As Integer
        On Error GoTo L1
        Dim vSQL As String
        Dim vCnt As Integer
        Dim rs As FitsRS
        Dim piCountType As Integer
        ' 5 remains the answer when the count query returns no row or fails before the count is
        ' read.
        vCnt = 5
        vSQL = ""
        vSQL = "SELECT Count(TypeName) as CountType FROM MENUTYPE"
        vSQL &= " WHERE TypeNo < 900 "
        vSQL &= " and not ( remark like '%POS%'  ) "
        vSQL &= "  and not ( remark = 'IX' ) "
        vSQL &= " and TypeName <> " & QuotStr(_T("非折扣類", ""), False)
        vSQL &= " and TypeName <> " & QuotStr(_T("券類", ""), False)

        rs = goFC.Execute(vSQL, 0)
        If rs.EOF Then

        Else
            piCountType = (rs("CountType"))
            If piCountType > 18 Then
                vCnt = 4
            ElseIf piCountType > 12 Then
                vCnt = 3
            Else
                vCnt = 2
            End If
        End If
L0:
        On Error Resume Next
        Return vCnt

L1:
        ErrorProc("SetTypeRow")
        GoTo L0
        Resume Next
        Return vCnt
    End Function
    ''' <summary>
    ''' Font family for generated buttons, read from the MenuFontName parameter; when it is empty,
    ''' AddButtonToPanel falls back to Arial.
    ''' </summary>
    Dim msMenuFontName As String = ""
    ''' <summary>
    ''' Lays out the two panels, creates both button grids and fills the category row. The category
    ''' panel gets a row height of 55 for up to 3 rows, 50 for 4 and 45 for 5, so 3 rows make it 165
    ''' pixels high.
    ''' </summary>
    Public Sub initMenuDisp()
        On Error GoTo L1
        Dim piCol As Integer
        Dim piRow, piTypeRows As Integer
        Dim vSQL As String = ""
        Dim vDispItemByNo As String = ""
        Dim rs As FitsRS
        piTypeRows = SetTypeRow()
        msMenuFontName = FitsDB.goFC.Param("MenuFontName", "")


        If piTypeRows < 4 Then
            pnlMenuType.Height = piTypeRows * 55
        ElseIf piTypeRows < 5 Then
            pnlMenuType.Height = piTypeRows * 50
        Else
            pnlMenuType.Height = piTypeRows * 45
        End If

        ' Panels stack top to bottom as pnlFunc, pnlMenuType, pnlMenuItem. The item panel takes
        ' whatever form height is left, so it must be sized after the category panel.
        pnlMenuItem.Height = Me.Height - pnlFunc.Height - pnlMenuType.Height
        pnlMenuType.Top = pnlFunc.Height
        pnlMenuItem.Top = pnlFunc.Height + pnlMenuType.Height

        ' The item grid defaults to 6 columns by 5 rows (30 slots). An ini value such as 5X4 means
        ' 5 columns and 4 rows. It is upper-cased so a lower-case x also splits, a missing second
        ' part keeps 5 rows, and each figure is clamped to 3..6, so 8X2 becomes 6 columns by 3
        ' rows.
        piCol = 6
        piRow = 5
        Dim sMenuItemXY() As String
        Dim vMenuItemXY As String
        vMenuItemXY = getIni("MenuItemXY")

        If vMenuItemXY <> "" Then
            vMenuItemXY = UCase(vMenuItemXY)
            sMenuItemXY = Split(vMenuItemXY, "X")
            piCol = ValFS(sMenuItemXY(0))
            If sMenuItemXY.Length > 1 Then
                piRow = ValFS(sMenuItemXY(1))
            End If
            If piCol < 3 Then
                piCol = 3
            End If
            If piCol > 6 Then
                piCol = 6
            End If
            If piRow < 3 Then
                piRow = 3
            End If
            If piRow > 6 Then
                piRow = 6
            End If

        End If

        ' The category grid always uses six columns, while the item grid uses the clamped size.
        ' DispMENUTYPE with an empty start shows categories from the lowest TypeNo.
        AddButtonToPanel(pnlMenuType, piTypeRows, 6, mTypeButtonList)
        AddButtonToPanel(pnlMenuItem, piRow, piCol, mItemButtonList)
        DispMENUTYPE("")

L0:
        On Error Resume Next
        Exit Sub

L1:
        ErrorProc("initMenuDisp")
        GoTo L0
        Resume Next
    End Sub
    ''' <summary>
    ''' Fills the category buttons in TypeNo order, starting at psTypeNo, or at the first category
    ''' when it is empty. The total count bounds the loop. If more categories exist than buttons,
    ''' the last button becomes a next-page button whose Tag is the TypeNo that would have sat
    ''' there, so clicking it restarts the list at that category. With 30 categories and 24 buttons,
    ''' buttons 0 to 22 show the first 23 and button 23 leads to the 24th.
    ''' </summary>
    Private Sub DispMENUTYPE(psTypeNo As String)
        On Error GoTo L1
        Dim piCol As Integer
        Dim piTypeBtnCount, piCountType As Integer
        Dim i, j As Integer
        Dim vDispItemByNo As String = ""
        Dim vTypeNo, vTypeName, vTypeDesc As Object
        Dim btn, btn2 As Button
        Dim rs As FitsRS
        piTypeBtnCount = mTypeButtonList.Count
        vSQL = "SELECT Count(TypeName) as CountType FROM MENUTYPE"
        vSQL &= " WHERE TypeNo < 900 "
        vSQL &= " and not ( remark like '%POS%'  ) "
        vSQL &= "  and not ( remark = 'IX' ) "
        vSQL &= " and TypeName <> " & QuotStr(_T("非折扣類", ""), False)
        vSQL &= " and TypeName <> " & QuotStr(_T("券類", ""), False)
        rs = goFC.Execute(vSQL, 0)
        If rs.EOF Then

        Else
            piCountType = (rs("CountType"))
            vSQL = "SELECT TypeNo, TypeName, Remark FROM MENUTYPE"
            vSQL &= " WHERE TypeNo < 900 "
            vSQL &= " and not ( remark like '%POS%'  ) "
            vSQL &= "  and not ( remark = 'IX' ) "
            vSQL &= " and TypeName <> " & QuotStr(_T("非折扣類", ""), False)
            vSQL &= " and TypeName <> " & QuotStr(_T("券類", ""), False)
            If psTypeNo <> "" Then
                vSQL &= " and TypeNo >= " & psTypeNo
            End If
            vSQL &= " ORDER By TypeNo"
            rs = goFC.Execute(vSQL, 0)
            ' Starting at -1 leaves i equal to the index of the last button used when the loop
            ' ends, which the clean-up loop below relies on.
            i = -1
            While Not rs.EOF
                i = i + 1
                If i >= piCountType Then
                    Exit While
                End If
                btn = mTypeButtonList(i)
                btn.Visible = True
                If i = piTypeBtnCount - 1 Then
                    If piCountType > piTypeBtnCount Then
                        btn.Tag = rs("TypeNo")
                        btn.Text = "下一頁"
                        Exit While
                    End If
                End If
                btn.Tag = rs("TypeNo")
                btn.Text = rs("TypeName")
                vTypeDesc = rs("Remark")
                ' A Remark beginning with &H is taken as a colour for the button, with Cyan as
                ' TranslateColor's fallback.
                If LeftFS(vTypeDesc, 2) = "&H" Then
                    btn.BackColor = TranslateColor(vTypeDesc, Color.Cyan, True)
                End If
                rs.MoveNext()
            End While
            ' Hides the unused buttons. On a page opened through next-page, the last button keeps
            ' a next-page caption with an empty Tag. Val of an empty Tag is 0 in
            ' cmdMenuType_Click, so its next click lists from TypeNo 0, which is back at the first
            ' page.
            For j = i + 1 To mTypeButtonList.Count - 1
                btn = mTypeButtonList(j)

                If psTypeNo <> "" Then
                    If j = mTypeButtonList.Count - 1 Then
                        btn.Tag = ""
                        btn.Text = "下一頁"
                    Else
                        btn.Text = ""
                        btn.Visible = False
                    End If
                Else
                    btn.Text = ""
                    btn.Visible = False
                End If
            Next
        End If

L0:
        On Error Resume Next
        Exit Sub

L1:
        ErrorProc("DispMENUTYPE")
        GoTo L0
        Resume Next
    End Sub
    ''' <summary>
    ''' Clears a panel and fills it with a piRows by piCols grid of flat buttons separated by
    ''' 3-pixel gaps, adding each to pList. Cell size is the panel size less all the gaps, divided
    ''' evenly and truncated. A 165-pixel panel with 3 rows gives (165 - 12) / 3 = 51, and a
    ''' 600-pixel width with 6 columns gives (600 - 21) / 6 = 96.5, cut to 96, with cells at Left 3,
    ''' 102, 201 and so on. A row count of zero or less leaves the panel untouched.
    ''' </summary>
    Private Sub AddButtonToPanel(ByRef pPanel As Panel, _
                                      ByVal piRows As Integer, _
                                      ByVal piCols As Integer, _
                                      ByRef pList As List(Of Button))
        On Error GoTo L1
        Dim j, i As Integer
        Dim btn As Button
        Dim piGap As Integer
        Dim piWidth, piHeight As Integer
        Dim font As Drawing.Font
        Dim pic As PictureBox
        Dim btnName As Button

        If piRows <= 0 Then
            GoTo L0
        End If
        pPanel.Controls.Clear()
        piGap = 3

        i = 0
        i = (piRows + 1) * piGap
        piHeight = Int((pPanel.Height - i) / piRows)

        i = (piCols + 1) * piGap
        piWidth = Int((pPanel.Width - i) / piCols)

        Dim sfontName As String
        If msMenuFontName = "" Then
            sfontName = "Arial"
        Else
            sfontName = msMenuFontName
        End If

        For i = 0 To piRows - 1
            For j = 0 To piCols - 1
                btn = New Button
                btn.Width = piWidth
                btn.Height = piHeight
                btn.Left = piGap + j * (piGap + piWidth)
                btn.Top = piGap + i * (piGap + piHeight)
                font = btn.Font
                btn.FlatStyle = FlatStyle.Flat
                btn.FlatAppearance.BorderSize = 0
                pPanel.Controls.Add(btn)
                ' The panel's Name decides the wiring. The category panel gets cmdMenuType_Click;
                ' the item panel gets cmdMenuItem_Click plus a hidden picture and caption button
                ' for each cell; a panel with any other name gets buttons with no handler.
                If pPanel.Name = "pnlMenuType" Then
                    btn.Font = New Drawing.Font(sfontName, mvMenuTypeFontSize)
                    btn.BackColor = cmdMenuType.BackColor
                    AddHandler btn.Click, AddressOf Me.cmdMenuType_Click
                ElseIf pPanel.Name = "pnlMenuItem" Then
                    btn.Font = New Drawing.Font(sfontName, mvMenuItemFontSize)
                    btn.BackColor = cmdMenuItem.BackColor
                    AddHandler btn.Click, AddressOf Me.cmdMenuItem_Click
                    ' The picture covers the top two thirds of the cell and the caption button the
                    ' rest. With a 100-pixel cell, the picture is 66 high and the caption starts
                    ' 66 below the cell top and is 34 high. Both start hidden and are shown only
                    ' when an item has an image.
                    pic = New PictureBox
                    pic.Width = btn.Width
                    pic.Top = btn.Top
                    pic.Left = btn.Left
                    pic.Height = btn.Height * 0.66
                    pic.Visible = False
                    pic.SizeMode = PictureBoxSizeMode.StretchImage
                    AddHandler pic.Click, AddressOf Me.picItemImg_Click
                    pPanel.Controls.Add(pic)
                    ' Added in the same pass as the plain button appended below, which keeps the
                    ' three item lists index-aligned.
                    mItemImageList.Add(pic)
                    btnName = New Button
                    btnName.Width = btn.Width
                    btnName.Top = pic.Top + pic.Height
                    btnName.Left = btn.Left
                    btnName.Height = btn.Height - pic.Height
                    btnName.Visible = False
                    btnName.Font = New Drawing.Font(sfontName, mvMenuItemFontSize)
                    btnName.BackColor = cmdMenuItem.BackColor
                    btnName.FlatStyle = FlatStyle.Standard
                    AddHandler btnName.Click, AddressOf Me.cmdItemName_Click
                    pPanel.Controls.Add(btnName)
                    mItemNameList.Add(btnName)
                End If

                pList.Add(btn)
            Next
        Next

L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("AddButtonToPanel")
        GoTo L0
        Resume Next
    End Sub
    ''' <summary>
    ''' Category of the items on screen. DispItemRank sets it to -1, and each item click handler
    ''' then returns without adding anything.
    ''' </summary>
    Dim miTypeNo As Integer = 0
    Dim msTypeName As String = ""
    ''' <summary>
    ''' Adds the tapped item to the pending order: the button's Tag holds the ItemName that the
    ''' display routines stored, and it is passed with miTypeNo to fmList.AddOrderTmp. The button is
    ''' hidden and the form disabled while the call runs. Both are restored at L0 whether the call
    ''' succeeded or failed, and then the pay button flashes.
    ''' </summary>
    Private Sub cmdMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdMenuItem.Click
        On Error GoTo L1
        gsTime = Now
        If miTypeNo < 0 Then
            GoTo L0
        End If
        Dim btn As Button
        btn = TryCast(sender, Button)
        Dim vTag As String
        vTag = btn.Tag
        btn.Visible = False
        Me.Enabled = False
        DoEvents()
        fmList.AddOrderTmp(miTypeNo, vTag)
L0:
        On Error Resume Next
        DoEvents()
        btn.Visible = True
        Me.Enabled = True
        fmList.BringToFront()
        FlashControl(cmdPayCheck, 4)
        Exit Sub
L1:
        ErrorProc("cmdMenuItem_Click")
        GoTo L0
        Resume Next
    End Sub

    ''' <summary>
    ''' A category button's Tag holds its TypeNo. The next-page caption pages the category row, the
    ''' ranking caption switches to DispItemRank, and any other button shows page 1 of that
    ''' category.
    ''' </summary>
    Private Sub cmdMenuType_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdMenuType.Click
        On Error GoTo L1
        gsTime = Now
        Dim btn As Button
        btn = TryCast(sender, Button)
        miTypeNo = Val(btn.Tag)
        msTypeName = btn.Text
        If btn.Text = _T("下一頁", "") Or btn.Text = _T("下頁", "") Then
            DispMENUTYPE(miTypeNo)
        ElseIf btn.Text = _T("排行榜", "") Then
            miTypeNo = -1
            DispItemRank("")
        Else
            DispMenuItem(miTypeNo, "", 1)
            ' The paging buttons carry their state in their Tags: cmdPrevPage.Tag holds the
            ' category and cmdNextPage.Tag holds the current page number.
            cmdPrevPage.Tag = miTypeNo
            cmdNextPage.Tag = 1
            cmdPrevPage.Visible = False
        End If

L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdMenuType_Click")
        GoTo L0
        Resume Next
    End Sub
    ''' <summary>
    ''' Shows one page of a category's items, one per slot, in ItemNo order. Each slot shows either
    ''' the plain button or, when the MenuJPG folder holds ItemCode.jpg, the picture with its
    ''' caption button. The caption is the item name, a line break, then NT$ followed by Price1.
    ''' </summary>
    Private Sub DispMenuItem(psTypeNo As String, psColor As String, piPage As Integer)
        On Error GoTo L1
        Dim piItemNoFrom, piSlot, piCount As Integer
        Dim qty As String
        Dim vRec, vItemName, vTypeDesc, vPrice1 As Object
        Dim btn As Button
        Dim file As String
        Dim vItemCode As String
        Dim rs As FitsRS

        ' An image folder that does not exist counts as no folder, so every slot uses its plain
        ' button.
        file = getIni("MenuJPG")
        If Not DirExists(file) Then
            file = ""
        End If
        piCount = mItemButtonList.Count
        vSQL = "SELECT RNo, ItemNo, ItemName, Remark, Price1, ItemCode FROM MENUITEM"
        vSQL &= " WHERE TypeNo = " & psTypeNo
        vSQL &= "   AND ItemNo < 900  "
        vSQL &= " ORDER BY ItemNo"
        rs = goFC.Execute(vSQL, 0)
        piSlot = -1
        ' Skips the rows of earlier pages by moving the cursor once for each slot of each earlier
        ' page, so with 30 slots page 2 begins on the 31st row.
        If piPage > 1 Then
            While Not rs.EOF
                piSlot = piSlot + 1
                If piSlot >= (piPage - 1) * piCount Then
                    Exit While
                End If
                rs.MoveNext()
            End While
        End If

        ' Fills slots from 0 and stops once every slot holds an item, without moving past the last
        ' row used.
        piSlot = 0
        Dim vImgFile As String = ""
        While Not rs.EOF
            mItemButtonList(piSlot).Tag = rs("ItemName")
            mItemNameList(piSlot).Tag = rs("ItemName")
            vItemCode = rs("ItemCode")
            If file <> "" Then
                vImgFile = AddBackslash(file, "\") & vItemCode & ".jpg"
            End If
            vItemName = rs("ItemName") & vbCrLf & "NT$" & rs("Price1")
            mItemButtonList(piSlot).Text = vItemName
            mItemNameList(piSlot).Text = vItemName
            If vImgFile <> "" AndAlso FileExists(vImgFile) Then
                mItemImageList(piSlot).Load(vImgFile)
                mItemButtonList(piSlot).Visible = False
                mItemImageList(piSlot).Visible = True
                mItemNameList(piSlot).Visible = True
            Else
                mItemButtonList(piSlot).Visible = True
                mItemImageList(piSlot).Visible = False
                mItemNameList(piSlot).Visible = False
            End If
            piSlot = piSlot + 1
            If piSlot >= piCount Then
                Exit While
            End If
            rs.MoveNext()
        End While
        ' Slots left over on a short page are hidden in all three lists.
        While piSlot < piCount
            mItemButtonList(piSlot).Visible = False
            mItemImageList(piSlot).Visible = False
            mItemNameList(piSlot).Visible = False
            piSlot = piSlot + 1
        End While
        ' The next-page button shows while the cursor is not at EOF after filling.
        If rs.EOF Then
            cmdNextPage.Visible = False
        Else
            cmdNextPage.Visible = True
        End If
L0:
        On Error Resume Next
        Exit Sub

L1:
        ErrorProc("DispMenuItem")
        GoTo L0
        Resume Next
    End Sub
    ''' <summary>
    ''' Places items by their ItemNo rather than by row order. Page p covers ItemNo (p-1)*n+1 to p*n
    ''' for n slots, and item k goes to slot k minus the first number. With 30 slots, page 2 covers
    ''' 31 to 60 and ItemNo 35 lands in slot 4. Slots with no matching ItemNo stay hidden.
    ''' </summary>
    Private Sub DispItemByNo(psTypeNo As String, psColor As String, piPage As Integer)
        On Error GoTo L1
        Dim i, piItemNoFrom, piItemNoTo, piCount, piItemNoRow As Integer
        Dim qty As String
        Dim vItemNo As Object
        Dim vItemName As Object
        Dim vTypeDesc As Object
        Dim btn As Button
        Dim file As String
        Dim vItemCode As String
        Dim piItemNo As Integer
        Dim rs As FitsRS

        file = getIni("MenuJPG")
        If Not DirExists(file) Then
            file = ""
        End If
        piCount = mItemButtonList.Count

        piItemNoFrom = (piPage - 1) * piCount + 1
        piItemNoTo = piPage * piCount
        vSQL = "SELECT RNo, ItemNo, ItemName, Remark,ItemCode, ImgFile, Price1 FROM MENUITEM"
        vSQL &= " WHERE TypeNo = " & psTypeNo
        vSQL &= "   AND ItemNo < 900  "
        vSQL &= "   AND ItemNo >= " & piItemNoFrom
        ' The query reaches one page further than shown. The first row above p*n stops the loop
        ' before EOF, which makes the next-page button appear when the following page has items.
        vSQL &= "   AND ItemNo <= " & piItemNoTo + piCount
        vSQL &= " ORDER BY ItemNo"

        rs = goFC.Execute(vSQL, 0)
        cmdNextPage.Visible = False
        cmdPrevPage.Visible = False
        ' Every slot is cleared first, with Tag -1, because only slots whose ItemNo is present are
        ' filled below.
        For i = 0 To piCount - 1
            mItemButtonList(i).Tag = -1
            mItemButtonList(i).Visible = False
            mItemImageList(i).Visible = False
            mItemNameList(i).Visible = False
        Next
        piItemNoRow = 0
        Dim vImgFile As String = ""
        While Not rs.EOF
            piItemNo = Val(rs("ItemNo"))
            vItemCode = rs("ItemCode")
            If file <> "" And vItemCode <> "" Then
                vImgFile = AddBackslash(file, "\") & vItemCode & ".jpg"
            End If
            vItemName = rs("ImgFile") & ""
            If piItemNo > piItemNoTo Then
                Exit While
            Else
                piItemNoRow = piItemNo - piItemNoFrom
                ' Here the ImgFile column, when it begins with &H, is a colour applied to the
                ' plain and caption buttons, with AliceBlue as the fallback.
                If Mid(vItemName, 1, 2) = "&H" Then
                    mItemButtonList(piItemNoRow).BackColor = TranslateColor(vItemName, Color.AliceBlue, True)
                    mItemButtonList(piItemNoRow).FlatStyle = Windows.Forms.FlatStyle.Standard

                    mItemNameList(piItemNoRow).BackColor = TranslateColor(vItemName, Color.AliceBlue, True)
                    mItemNameList(piItemNoRow).FlatStyle = Windows.Forms.FlatStyle.Standard

                End If
                mItemButtonList(piItemNoRow).Tag = rs("ItemName")
                mItemNameList(piItemNoRow).Tag = rs("ItemName")
                vItemName = rs("ItemName") & vbCrLf & "NT$" & rs("Price1")
                mItemButtonList(piItemNoRow).Text = vItemName
                mItemNameList(piItemNoRow).Text = vItemName
                mItemButtonList(piItemNoRow).Visible = True
                If vImgFile <> "" AndAlso FileExists(vImgFile) Then
                    mItemImageList(piItemNoRow).Load(vImgFile)
                    mItemImageList(piItemNoRow).Visible = True
                    mItemNameList(piItemNoRow).Visible = True
                    mItemButtonList(piItemNoRow).Visible = False
                End If
            End If
            rs.MoveNext()
        End While
        If rs.EOF Then
            cmdNextPage.Visible = False
        Else
            cmdNextPage.Visible = True
        End If

L0:
        On Error Resume Next
        Exit Sub

L1:
        ErrorProc("DispItemByNo")
        GoTo L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Shows the best sellers. ORDERI lines with a positive Price are summed by category, name and
    ''' code, then listed by total quantity, most first, until the slots are full. For each one, the
    ''' price is looked up in MenuItem by TypeNo and name; without a match, the caption is only the
    ''' name. The picture's Tag keeps the TypeNo, and paging is not offered here.
    ''' </summary>
    Private Sub DispItemRank(psColor As String)
        On Error GoTo L1
        Me.Cursor = Cursors.WaitCursor
        DoEvents()

        Dim i, piItemNoFrom, piItemNoTo, piCount As Integer
        Dim qty As String
        Dim vItemNo As Object
        Dim vItemName As Object
        Dim vTypeDesc As Object
        Dim btn As Button
        Dim file As String
        Dim vItemCode As String
        Dim piSlot As Integer
        Dim rs2, rs As FitsRS

        Const giTOP As Integer = 5

        file = getIni("MenuJPG")
        If Not DirExists(file) Then
            file = ""
        End If
        piCount = mItemButtonList.Count

        vSQL = "SELECT Typeno, ItemName, ItemCode, Sum(Qty) as SumQty "
        vSQL &= "  FROM(ORDERI)"
        vSQL &= "  Where (Price > 0)"
        vSQL &= "  Group By Typeno, ItemName, ItemCode"
        vSQL &= "  Order By Sum(Qty) Desc"
        rs = goFC.Execute(vSQL, 0)

        piSlot = 0
        Dim vImgFile As String = ""
        Dim vItemNamePrice As String
        Dim vTypeNo As String
        Dim vItemName2 As String
        While Not rs.EOF
            vTypeNo = rs("TypeNo")
            mItemImageList(piSlot).Tag = vTypeNo
            vItemName = rs("ItemName")
            mItemButtonList(piSlot).Tag = vItemName
            mItemNameList(piSlot).Tag = rs("ItemName")
            vItemCode = rs("ItemCode")
            If file <> "" Then
                vImgFile = AddBackslash(file, "\") & vItemCode & ".jpg"
            End If

            ' A separate query for each ranked item supplies Price1 for the caption.
            vSQL = "Select * From MenuItem"
            vSQL &= " Where TypeNo = " & vTypeNo
            vSQL &= " And ItemName = " & QuotStr(vItemName, False)
            rs2 = goFC.Execute(vSQL, 0)
            If rs2.EOF Then
                vItemNamePrice = vItemName
            Else
                vItemNamePrice = vItemName & vbCrLf & "NT$" & rs2("Price1")
            End If


            mItemButtonList(piSlot).Text = vItemNamePrice
            mItemNameList(piSlot).Text = vItemNamePrice
            If vImgFile <> "" AndAlso FileExists(vImgFile) Then
                mItemImageList(piSlot).Load(vImgFile)
                mItemButtonList(piSlot).Visible = False
                mItemImageList(piSlot).Visible = True
                mItemNameList(piSlot).Visible = True
            Else
                mItemButtonList(piSlot).Visible = True
                mItemImageList(piSlot).Visible = False
                mItemNameList(piSlot).Visible = False
            End If
            piSlot = piSlot + 1
            If piSlot >= piCount Then
                Exit While
            End If
            rs.MoveNext()
        End While
        While piSlot < piCount
            mItemButtonList(piSlot).Visible = False
            mItemImageList(piSlot).Visible = False
            mItemNameList(piSlot).Visible = False
            piSlot = piSlot + 1
        End While
        cmdNextPage.Visible = False
L0:
        On Error Resume Next
        Me.Cursor = Cursors.Default
        Exit Sub

L1:
        ErrorProc("DispItemRank")
        GoTo L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Settings are held as Object. The two font sizes are fixed at 13 and 14 by initParamReg and
    ''' read by AddButtonToPanel.
    ''' </summary>
    Dim mvDispItemByNo, mvMenuTypeFontSize, mvMenuItemFontSize As Object
    Dim mvDiscountRound, msCalcService, msServiceNoAdjust, mvServiceRate, msDiscountNoService As Object
    ''' <summary>
    ''' Stores PrintCheck58mm as Y in the VB registry settings under application AP7, section KP. It
    ''' then reads DispItemByNo and DiscountRound from the database parameters, upper-cased,
    ''' defaulting to N and to empty when a parameter is missing.
    ''' </summary>
    Public Sub initParamReg()
        On Error GoTo L1
        SaveSetting("AP7", "KP", "PrintCheck58mm", "Y")
        If Not goFC.GetParamValue("DispItemByNo", mvDispItemByNo) Then
            mvDispItemByNo = "N"
        Else
            mvDispItemByNo = UCase(mvDispItemByNo)
        End If
        mvMenuTypeFontSize = 13
        mvMenuItemFontSize = 14

        If Not goFC.GetParamValue("DiscountRound", mvDiscountRound) Then
            mvDiscountRound = ""
        Else
            mvDiscountRound = UCase(mvDiscountRound)
        End If

L0:
        On Error Resume Next
        Exit Sub

L1:
        ErrorProc("initParamReg")
        GoTo L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Reports whether the database's primary data file is below a size limit given in gigabytes.
    ''' sysfiles counts size in 8 KB pages, so size * 8 / 1024 is megabytes, and the limit is turned
    ''' into megabytes by * 1024. With the default 1.2, the limit is 1228.8 MB, and a file of 160000
    ''' pages (1250 MB) makes it return False. No row counts as size 0 and returns True, and only
    ''' the first returned file is read. After an error, it logs through ErrorSave and returns
    ''' Nothing.
    ''' </summary>
    Public Function CheckDBSize(Optional piMaxDBSize As Decimal = 1.2, Optional pCnt As ADODB.Connection = Nothing) As Object
        On Error GoTo L1
        Dim f As ADODB.Field
        Dim pConn As ADODB.Connection
        Dim piDbSize, piMaxSize As Decimal
        Dim rs As ADODB.Recordset
        piMaxSize = piMaxDBSize * 1024
        pConn = Nothing

        If pCnt Is Nothing Then
            pConn = FitsDB.goFC
        Else
            pConn = pCnt
        End If

        vSQL = " select (size * 8 / 1024 ) as dbsize from dbo.sysfiles where groupid = 1"
        rs = pConn.Execute(vSQL)
        If rs.EOF Then
            piDbSize = 0
        Else
            piDbSize = Val(rs.Fields(0).Value & "")
        End If
        If piDbSize >= piMaxSize Then
            Return False
        End If
        Return True
L0:
        On Error Resume Next
        Exit Function

L1:
        ErrorSave("CheckDBSize", "")
        GoTo L0
        Resume Next
    End Function


    ''' <summary>
    ''' Runs a cash sale from confirmation to saved order. It checks the receipt printer, works out
    ''' the total, asks the customer to confirm, collects money, pays change, stores the cash
    ''' breakdown in fmList and saves the order. Each failure ends at L0, which shows the pay button
    ''' again, hides the payment message and brings fmList forward.
    ''' </summary>
    Private Sub cmdPayCheck_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPayCheck.Click
        On Error GoTo L1
        Dim vMsg As String
        Dim vPayMsg As String
        ' A printer paper fault stops the sale before any money is taken.
        If Not CheckPrinterStatus("T70E2", gsDALBEZO_PRN_PORT) Then
            WriteLog("CheckPrinterStatus:Error")
            vMsg = "出單/發票機紙卷狀態錯誤" & vbCrLf
            vMsg &= "無法進行作業"
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo L0
        End If

        Dim piTotAmt As Integer
        Dim piDisc As Decimal = 0
        piTotAmt = fmList.getTotal
        Dim pAutoDiscount As Decimal
        Dim vNDEErr As String
        ' For customer code S11, the tableware question picks which of two remarks goes on the
        ' order header, and an automatic discount is applied. piDisc is subtracted from the total,
        ' so it stays 0 unless AddAutoDiscount changes it.
        If gsDALBEZO_CUST = "S11" Then
            vMsg = "是否需要餐具?"
            If frmSure.ShowMsg(vMsg, "", True) Then
                fmList.ORDERH_REMARK = "不要餐具"
            Else
                fmList.ORDERH_REMARK = "附餐具"
            End If
            fmList.AddAutoDiscount(piDisc)
            piTotAmt = piTotAmt - piDisc
        End If


        ' A CheckNDEERR result starting with 65H adds a warning to the confirmation that change
        ' may come partly in coins.
        vNDEErr = CheckNDEERR()

        vMsg = "本次點單共計" & piTotAmt & "元" & vbCrLf
        If piDisc > 0 Then
            vMsg &= "  (已自動折扣" & piDisc & "元)" & vbCrLf
        End If
        If gsDALBEZO_NO_COIN = "Y" Then
            vMsg &= "本機不收硬幣, 請準備好紙鈔後" & vbCrLf & "按[確定], 進行付款"
        Else
            vMsg &= "請準備好現金後" & vbCrLf & "按[確定], 進行付款"
        End If
        If LeftFS(vNDEErr, 3) = "65H" Then
            vMsg &= vbCrLf & vbCrLf & "**目前紙鈔不足, 可能會用硬幣找零**"
        End If

        If Not fmDalbezoMsg.ShowWait(vMsg, False) Then
            GoTo L0
        End If
        cmdPayCheck.Visible = False
        ' The idle timer is turned off so Timer2_Tick does not clear the order while payment is
        ' under way.
        gTimeEnable = False
        DoEvents()
        If gbPrintInv Then
            If Not fmSetInvoice.ShowForm(gsBNo) Then
                GoTo L0
            End If
        End If
        fmDalbezoMsg.ShowForm()

        Dim piPAY_BILL, piPAY_COIN As Integer
        Dim piACCEPT_PAY, piACCEPT_COIN As Integer
        Dim piIN_ANOUNT, piOutAmount, piRefundAmt As Integer
        Dim IN_Unit, OUT_Unit As bmRALVENEX.COIN_BOX
        Dim piRemainPAY As Integer
        piACCEPT_PAY = 0
        piRemainPAY = 0
        ' A total below 1 skips collection and saving entirely, and only the L0 clean-up runs.
        If piTotAmt >= 1 Then

            If gsDALBEZO_NO_COIN = "Y" Then
                vMsg = "應付金額:" & piTotAmt & vbCrLf & "請投入紙鈔"
                vMsg &= vbCrLf & "(本機不收硬幣)"
            Else
                vMsg = "應付金額:" & piTotAmt & vbCrLf & "請投入紙鈔/硬幣"
            End If
            fmList.ShowMsg(vMsg)
            fmDalbezoMsg.ShowMsg(vMsg, 0)
            DoEvents()
            ' With gsLANRIVO set to Y, no money device is driven and only a 9-second pause is
            ' made. The outcome checks below are skipped, so the order goes on to be saved with
            ' nothing received.
            If gsLANRIVO = "Y" Then
                Pause(9)
            Else
                Dim onec50, onec10, onec05, onec01 As Integer
                If gsDALBEZO_NO_COIN = "Y" Then
                    L70Accept(piTotAmt, piACCEPT_PAY)
                Else
                    ' AcceptPay fills the coin counts by denomination, and the coin share is
                    ' computed from them: two 50 coins and three 10 coins make 130. The bill share
                    ' is later taken as the total received less this figure.
                    AcceptPay(piTotAmt, piACCEPT_PAY, IN_Unit.C50, IN_Unit.C10, IN_Unit.C05, IN_Unit.C01, fmDalbezoMsg.txtMsg)
                    piACCEPT_COIN = IN_Unit.C50 * 50 + IN_Unit.C10 * 10 + IN_Unit.C05 * 5 + IN_Unit.C01
                End If

                vMsg = "應收  : " & piTotAmt & "  已收:" & piACCEPT_PAY
                fmDalbezoMsg.ShowMsg(vMsg, 0)
                ' There are three outcomes. Nothing received ends the sale with the order kept.
                ' Less than the total prints a refund slip for what was received and clears the
                ' order. Otherwise change is the excess, so a total of 85 paid with 100 gives 15.
                If piACCEPT_PAY <= 0 Then
                    vMsg = "尊敬的客戶, 十分抱歉, "
                    vMsg &= vbCrLf & "因為沒有完成收款, 無法進行交易, "
                    vMsg &= vbCrLf & "還麻煩重新進行交易"
                    frmMsg.ShowMsg(vMsg, "", False)
                    GoTo L0
                ElseIf piACCEPT_PAY < piTotAmt Then
                    vMsg = "尊敬的客戶, 十分抱歉, "
                    vMsg &= vbCrLf & "因為收款不足, 無法完成交易, "
                    vMsg &= vbCrLf & "已收金額:" & piACCEPT_PAY
                    vMsg &= vbCrLf & "需要退款給您!"
                    frmTM88.DALBEZO_RefundNote(piACCEPT_PAY, vMsg, gsDALBEZO_PRN_PORT)
                    vMsg &= vbCrLf & "已印出退款憑單, 請速持單至櫃台處理"
                    frmMsg.ShowMsg(vMsg, "", False)
                    fmList.ClearWorkData()
                    GoTo L0
                Else
                    piRemainPAY = piACCEPT_PAY - piTotAmt
                    If piRemainPAY > 0 Then
                        vMsg = vMsg & "   找零：" & piRemainPAY
                    End If

                    fmList.ShowMsg(vMsg)
                    fmDalbezoMsg.ShowMsg(vMsg, 0)
                    DoEvents()
                    piRefundAmt = 0
                    If piRemainPAY > 0 Then
                        vMsg = "找零退幣中..."
                        vMsg &= vbCrLf & "請收取您的找零"
                        fmList.ShowMsg(vMsg)
                        fmDalbezoMsg.ShowMsg(vMsg, 0)
                        DoEvents()
                        ' CashDP pays out the change and reports in piRefundAmt any part it could
                        ' not pay. It also reports the bill and coin amounts and the coins of each
                        ' denomination it did pay.
                        CashDP(piRemainPAY, piRefundAmt, piPAY_BILL, piPAY_COIN, OUT_Unit.C50, OUT_Unit.C10, OUT_Unit.C05, OUT_Unit.C01)
                    End If
                    ' The money breakdown is copied into fmList before SaveOrderCheck so it is
                    ' stored with the order. In bills-only mode, the coin counts stay zero and all
                    ' money counts as bills.
                    fmList.ACCEPT_BILL = piACCEPT_PAY - piACCEPT_COIN
                    fmList.ACCEPT_COIN = piACCEPT_COIN
                    fmList.PAY_BILL = piPAY_BILL
                    fmList.PAY_COIN = piPAY_COIN
                    fmList.IN_01 = IN_Unit.C01
                    fmList.IN_05 = IN_Unit.C05
                    fmList.IN_10 = IN_Unit.C10
                    fmList.IN_50 = IN_Unit.C50

                    fmList.OUT_01 = OUT_Unit.C01
                    fmList.OUT_05 = OUT_Unit.C05
                    fmList.OUT_10 = OUT_Unit.C10
                    fmList.OUT_50 = OUT_Unit.C50
                End If
            End If
            vPayMsg = "收現: " & piACCEPT_PAY & ", 找零: " & piRemainPAY
            fmList.ShowMsg(vPayMsg)
            fmDalbezoMsg.ShowMsg(vMsg, 0)
            DoEvents()
            ' piRefundAmt is the change CashDP could not pay out. It is refunded by slip, and the
            ' order is still saved below.
            If piRefundAmt > 0 Then
                vMsg = "尊敬的客戶, 十分抱歉, "
                vMsg &= vbCrLf & "因為找零錢幣機有問題, "
                vMsg &= vbCrLf & "尚有金額:" & piRefundAmt
                vMsg &= vbCrLf & "需要退款給您!"
                frmTM88.DALBEZO_RefundNote(piRefundAmt, vMsg, gsDALBEZO_PRN_PORT)
                vMsg &= vbCrLf & "已印出退款憑單, 請速持單至櫃台處理"
                frmMsg.ShowMsg(vMsg, "", False)
                ResetCoin()
            End If
            ' A failed save prints a refund slip for the whole total. A successful save queries
            ' the machine status and only logs a failure.
            If Not fmList.SaveOrderCheck(vPayMsg) Then
                vMsg = "尊敬的客戶, 十分抱歉, "
                vMsg &= vbCrLf & "因為資料處理有問題, 交易無法完成"
                vMsg &= vbCrLf & "已收金額:" & piTotAmt
                vMsg &= vbCrLf & "需要退款給您!"
                frmTM88.DALBEZO_RefundNote(piTotAmt, vMsg, gsDALBEZO_PRN_PORT)
                vMsg &= vbCrLf & "已印出退款憑單, 請速持單至櫃台處理"
                frmMsg.ShowMsg(vMsg, "", False)
            Else
                If Not QryDALBEZOStatus(vMsg) Then
                    WriteLog("QryDALBEZOStatus:" & vMsg)
                End If
            End If
            ' The pending order is cleared after each attempt that reaches this point, whether
            ' saved or refunded.
            fmList.ClearWorkData()
        End If
L0:
        On Error Resume Next
        cmdPayCheck.Visible = True
        fmDalbezoMsg.Hide()
        fmList.BringToFront()
        Exit Sub

L1:
        ErrorProc("cmdPayCheck_Click")
        GoTo L0
        Resume Next
    End Sub
    ''' <summary>
    ''' Steps one page back in the current category using the Tags set by cmdMenuType_Click, so page
    ''' 3 becomes 2. The next-page button is forced visible afterwards, and the previous-page button
    ''' hides on page 1.
    ''' </summary>
    Private Sub cmdPrevPage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPrevPage.Click
        gsTime = Now
        On Error GoTo L1
        Dim vTypeNo As String
        Dim piPage As Integer

        vTypeNo = cmdPrevPage.Tag
        piPage = Val(cmdNextPage.Tag)
        piPage = piPage - 1
        DispMenuItem(vTypeNo, "", piPage)
        cmdNextPage.Tag = piPage
        cmdNextPage.Visible = True
        If piPage = 1 Then
            cmdPrevPage.Visible = False
        Else
            cmdPrevPage.Visible = True
        End If
L0:
        On Error Resume Next
        Exit Sub

L1:
        ErrorProc("cmdPrevPage_Click")
        GoTo L0
        Resume Next
    End Sub
    ''' <summary>
    ''' Steps one page forward. DispMenuItem decides whether next-page stays visible, while
    ''' previous-page is shown.
    ''' </summary>
    Private Sub cmdNextPage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNextPage.Click
        gsTime = Now
        On Error GoTo L1
        Dim vTypeNo As String
        Dim piPage As Integer

        vTypeNo = cmdPrevPage.Tag
        piPage = Val(cmdNextPage.Tag)
        piPage = piPage + 1
        DispMenuItem(vTypeNo, "", piPage)
        cmdNextPage.Tag = piPage
        cmdPrevPage.Visible = True

L0:
        On Error Resume Next
        Exit Sub

L1:
        ErrorProc("cmdNextPage_Click")
        GoTo L0
        Resume Next
    End Sub
    ''' <summary>
    ''' Runs when the idle timer is on and more than giTimeOut seconds have passed since gsTime. It
    ''' then closes each open form other than the menu, fmList and fmWelcome, and clears the pending
    ''' order. Both payment handlers switch gTimeEnable off, which makes this return at once during
    ''' a sale.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer2.Tick
        On Error GoTo L1
        If Not gTimeEnable Then
            Exit Sub
        End If


        If DateDiff("s", gsTime, Now) > giTimeOut Then
            Dim frm As System.Windows.Forms.Form
            Dim vFormName As String
            For Each frm In Application.OpenForms
                vFormName = frm.Name.ToLower()
                Select Case vFormName
                    ' The designer sets this form's Name to "fmRALVENEX", so this case keeps the menu
                    ' form open along with fmList and fmWelcome.
                    Case "fmralvenex"

                    Case "fmlist"

                    Case "fmwelcome"

                    Case Else
                        frm.Close()
                End Select
            Next
            fmList.ClearWorkData()
        End If

L0:
        On Error Resume Next
        Exit Sub

L1:
        ErrorSave("Timer2_Tick", "")
        GoTo L0
        Resume Next
    End Sub
    ''' <summary>
    ''' Empties the whole pending order; unlike the other taps, it does not refresh gsTime.
    ''' </summary>
    Private Sub cmdClearAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClearAll.Click
        On Error GoTo L1

        fmList.ClearWorkData()
L0:
        On Error Resume Next
        Exit Sub

L1:
        ErrorProc("cmdClearAll_Click")
        GoTo L0
        Resume Next
    End Sub
    ''' <summary>
    ''' Removes one line from the pending order through fmList.
    ''' </summary>
    Private Sub cmdClearItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClearItem.Click
        On Error GoTo L1

        gsTime = Now

        fmList.ClearOrderItem()
L0:
        On Error Resume Next
        Exit Sub

L1:
        ErrorProc("cmdClearItem_Click")
        GoTo L0
        Resume Next
    End Sub
    ''' <summary>
    ''' Attaches a note to an order line through fmList. Nothing happens when fmList.getFGTmpRow is
    ''' below 1 or when the note form is cancelled. The note form is given the current category.
    ''' </summary>
    Private Sub cmdItemNote_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdItemNote.Click
        On Error GoTo L1
        Dim vNote, vImgFile As String
        Dim rec As Integer
        vNote = ""
        gsTime = Now
        rec = fmList.getFGTmpRow

        If rec < 1 Then
            GoTo L0
        End If
        If Not fmItemNote.ShowForm(miTypeNo, vNote, "", "") Then
            GoTo L0
        End If
        fmList.SetItemNote(vNote)
L0:
        On Error Resume Next
        fmList.BringToFront()
        Exit Sub

L1:
        ErrorProc("cmdItemNote_Click")
        GoTo L0
        Resume Next
    End Sub
    ''' <summary>
    ''' Image-mode counterpart of cmdMenuItem_Click. The picture's index in mItemImageList finds the
    ''' slot, whose plain button Tag supplies the ItemName. Only the picture and caption are shown
    ''' again afterwards, because in image mode the plain button stays hidden.
    ''' </summary>
    Private Sub picItemImg_Click(ByVal sender As Object, ByVal e As EventArgs) Handles picItemImg.Click
        On Error GoTo L1
        gsTime = Now
        If miTypeNo < 0 Then
            GoTo L0
        End If
        Dim btn As Button
        Dim pic As PictureBox
        Dim piBtnNo As Integer
        pic = TryCast(sender, PictureBox)
        piBtnNo = mItemImageList.IndexOf(pic)
        btn = mItemButtonList(piBtnNo)

        Dim vTag As String
        vTag = btn.Tag
        Dim btnName As Button
        btnName = mItemNameList(piBtnNo)
        btn.Visible = False
        pic.Visible = False
        btnName.Visible = False
        Me.Enabled = False
        DoEvents()
        fmList.AddOrderTmp(miTypeNo, vTag)
L0:
        On Error Resume Next
        DoEvents()
        pic.Visible = True
        btnName.Visible = True
        Me.Enabled = True
        fmList.BringToFront()
        FlashControl(cmdPayCheck, 4)
        Exit Sub
L1:
        ErrorProc("picItemImg_Click")
        GoTo L0
        Resume Next
    End Sub
    ''' <summary>
    ''' Caption-button counterpart of picItemImg_Click, finding the slot through mItemNameList. It
    ''' sets no error handler before L0, so an exception before that point is not passed to
    ''' ErrorProc.
    ''' </summary>
    Private Sub cmdItemName_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdItemName.Click
        gsTime = Now
        Dim btn, btn2 As Button
        Dim piBtnNo As Integer
        Dim pic As PictureBox
        If miTypeNo < 0 Then
            GoTo L0
        End If
        btn2 = TryCast(sender, Button)
        piBtnNo = mItemNameList.IndexOf(btn2)
        btn = mItemButtonList(piBtnNo)
        pic = mItemImageList(piBtnNo)
        Dim vTag As String
        vTag = btn.Tag
        btn.Visible = False
        btn2.Visible = False
        pic.Visible = False
        Me.Enabled = False
        DoEvents()
        fmList.AddOrderTmp(miTypeNo, vTag)
L0:
        On Error Resume Next
        DoEvents()
        pic.Visible = True
        btn2.Visible = True
        Me.Enabled = True
        fmList.BringToFront()
        FlashControl(cmdPayCheck, 4)
        Exit Sub
L1:
        ErrorProc("cmdItemName_Click")
        GoTo L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Takes payment by LINE Pay. After the invoice and confirmation steps, the customer's payment
    ''' code is scanned in and sent through ProcCTK as a PAYMENT request carrying the total and the
    ''' code. A declined payment is logged and shown, and the order is kept so the customer can
    ''' retry or pay cash. An approved payment zeroes every cash field, marks PAY_TYPE 2, saves the
    ''' order with the code in its note, prints a refund slip if saving fails, and clears the order.
    ''' </summary>
    Private Sub cmdLinePay_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdLinePay.Click
        On Error GoTo L1
        Dim piTotAmt As Integer
        Dim vMsg, vPass As String
        Dim udtCTK As UDT_CTK
        piTotAmt = fmList.getTotal
        If piTotAmt < 1 Then
            GoTo L0
        End If

        cmdLinePay.Visible = False
        cmdPayCheck.Visible = False
        gTimeEnable = False
        DoEvents()
        If gbPrintInv Then
            If Not fmSetInvoice.ShowForm(gsBNo) Then
                GoTo L0
            End If
        End If

        vMsg = "本次點單共計" & piTotAmt & "元" & vbCrLf
        vMsg &= "請使用手機準備好LINE付款條碼後" & vbCrLf & "按[確定], 進行LinePay付款"
        If Not fmDalbezoMsg.ShowWait(vMsg, False) Then
            GoTo L0
        End If

        Dim vPayCode As String = ""
        If frmANumKey.ShowInput2(vPayCode, "請掃瞄輸入LinePay付款條碼", "") = False Then
            GoTo L0
        End If
        udtCTK.TKAPID = "LPAY"
        udtCTK.TxnType = "PAYMENT"
        ' The request text holds three comma-separated fields: a fixed description, the amount and
        ' the scanned code.
        udtCTK.CTK_Request = "餐飲費," & piTotAmt & "," & vPayCode
        udtCTK.TxnAmt = piTotAmt
        udtCTK.TKNo = vPayCode
        If Not ProcCTK(udtCTK, False) Then
            vMsg = "LINEPAY付款失敗:" & udtCTK.ErrorMsg & vbCrLf & "請重試或以現金付款!"
            WriteLog("ProcCTK失敗:" & vMsg, gLOGFile)
            fmList.ShowMsg(vMsg)
            fmDalbezoMsg.ShowWait(vMsg, True)
        Else
            vMsg = "扣款完成, 請取帳單"
            fmList.ShowMsg(vMsg)
            fmDalbezoMsg.ShowMsg(vMsg, 0)
            DoEvents()

            fmList.ACCEPT_BILL = 0
            fmList.ACCEPT_COIN = 0
            fmList.PAY_BILL = 0
            fmList.PAY_COIN = 0
            fmList.IN_01 = 0
            fmList.IN_05 = 0
            fmList.IN_10 = 0
            fmList.IN_50 = 0
            fmList.OUT_01 = 0
            fmList.OUT_05 = 0
            fmList.OUT_10 = 0
            fmList.OUT_50 = 0
            fmList.PAY_TYPE = "2"
            vMsg = "LINEPAY CODE:" & vPayCode

            If Not fmList.SaveOrderCheck(vMsg) Then
                vMsg = "尊敬的客戶, 十分抱歉, "
                vMsg &= vbCrLf & "因為資料處理有問題, 交易無法完成"
                vMsg &= vbCrLf & "已收金額:" & piTotAmt
                vMsg &= vbCrLf & "需要退款給您!"
                frmTM88.DALBEZO_RefundNote(piTotAmt, vMsg, gsDALBEZO_PRN_PORT)
                vMsg &= vbCrLf & "已印出退款憑單, 請速持單至櫃台處理"
                frmMsg.ShowMsg(vMsg, "", False)
            End If

            fmList.ClearWorkData()
        End If

' Both pay buttons are shown again here, whatever the outcome.
L0:
        On Error Resume Next
        cmdLinePay.Visible = True
        cmdPayCheck.Visible = True
        fmDalbezoMsg.Hide()
        fmList.BringToFront()
        Exit Sub

L1:
        ErrorProc("cmdLinePay_Click")
        GoTo L0
        Resume Next
    End Sub

End Class
