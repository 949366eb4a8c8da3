' Prints one kitchen slip for the order line at the current row of a recordset, using the form's
' vsp printer control and the Y/N and size settings held in the fields below. The method reads the
' line's fields from pRST. It can replace the item name with a menu item code, then lays out a
' header, the item row, any add-on rows, a footer and a remark table before ending the document.
' For a main item it also walks forward over the add-on rows that follow, stamps each with the
' slip serial, and leaves pRST on the last row it used.
Partial Public Class frmTM88
    Inherits System.Windows.Forms.Form

#Region "本機參數"
    ''' <summary>
    ''' Font size for the item row; the footer line uses this value minus 2, so it must hold a
    ''' number.
    ''' </summary>
    Private mvKPItemFontSize As Object
    ''' <summary>
    ''' Top Y position, applied only when red printing is off.
    ''' </summary>
    Private mvSlipTopMargin As Object
    ''' <summary>
    ''' "Y" moves the price cap into the quantity column instead of appending it to the item name.
    ''' </summary>
    Private mvKPPriceCapTail As Object
    ''' <summary>
    ''' "Y" prints each add-on on its own line; otherwise add-ons are joined with "/".
    ''' </summary>
    Private mvKPSlipA1Line As Object
    ''' <summary>
    ''' Text printed in both cells of the closing remark table.
    ''' </summary>
    Private mvTKSlipRemark As Object
    ''' <summary>
    ''' "Y" shows order time in the header and user in the footer; otherwise user and print time in
    ''' the header and customer count in the footer.
    ''' </summary>
    Private mvChkKPortItemTime As Object
    ''' <summary>
    ''' "Y" starts the slip with a red-font "&lt;RED&gt;" paragraph and skips the top margin.
    ''' </summary>
    Private mvChkPrintKPItemRED As Object
    ''' <summary>
    ''' Minimum Y the slip is padded to before the footer.
    ''' </summary>
    Private mvKPSlipMinLen As Object
#End Region

    '===============================================
    '<說明>   出廚單
    '<傳入> 
    '      mvBELL_FLAG  : CONTROL 控制
    '===============================================
    ''' <summary>
    ''' 出廚單
    ''' </summary>
    Private Function PrintKPortTKSlip(ByRef pRST As FitsRS, ByVal pvPrintSNo As String, ByVal pvSplitCount As Integer, _
                                      ByVal pvCustTotal As Integer, ByVal pvKPName As String) As Object
        ' Any error jumps to ErrHand, which logs it and resumes at the next statement, so the
        ' function can still reach the line that sets True.
        On Error GoTo ErrHand
        PrintKPortTKSlip = False
        Dim rs As FitsRS
        Dim sPrintName As Object
        Dim RNo As Object
        Dim ItemRemark As Object
        Dim ItemName As Object
        Dim sTitle As String
        Dim Qty As Object
        Dim PriceCap As Object
        Dim Remark As Object
        Dim Amt As Object
        Dim TypeNo As Object
        Dim DelMark As Object
        Dim OrderTime As Object
        Dim ItemPhase As Object
        Dim ItemType As Object
        Dim ListNo As Object
        Dim Price As Object
        Dim OrderUserID As Object
        Dim ItemCode As Object
        Dim OrderPID As Object
        Dim TblName As Object

        Dim vAddOns, vAddOnRemark
        Dim c1, vTableFmt, vCapTail As Object

        RNo = pRST.Item("RNo")
        OrderPID = pRST.Item("OrderPID") & ""                           '送單單號(桌號+序號)
        TblName = pRST.Item("TblName") & ""                             '桌號(含區碼)
        OrderTime = pRST.Item("OrderTime") & ""                         '送單時間(hh:nn:ss)
        ListNo = pRST.Item("ListNo")                                    '桌號-序號
        ItemName = pRST.Item("ItemName")                                '中文品名
        ItemType = pRST.Item("ItemType")                                '品項總類(A-PHASE, T-TYPE)
        Qty = ValFS(pRST.Item("Qty") & "")                              '數量
        PriceCap = pRST.Item("PriceCap")                                '小頭/呎吋/時價
        Remark = pRST.Item("Remark")                                    '備註
        Amt = ValFS(pRST.Item("Amt") & "")                              '總額
        TypeNo = pRST.Item("TypeNo")                                    '段別/系列
        DelMark = pRST.Item("DelMark") & ""                             '刪除註記
        Price = ValFS(pRST.Item("Price") & "")                          '單價
        ' For items whose name ends in ")", a cap of 例 or 小 is cleared so nothing is appended to
        ' the name or the quantity column.
        If RightFS(ItemName, 1) = ")" Then  '是有價格的吋品項
            Select Case PriceCap
                Case _T("例"), _T("小") '小頭
                    PriceCap = ""
            End Select
        End If
        OrderUserID = pRST.Item("OrderUserID") & ""                     '送單人員
        ItemRemark = ""

        '新增菜色編號的抓取
        If gvKPPrintItemCode = "Y" Then
            ' Only the first MENUITEM row matching TypeNo and name is used; with no match or an
            ' empty code, the name is kept.
            vSQL = "Select * FROM MENUITEM"
            vSQL = vSQL & " WHERE TypeNo = " & TypeNo
            vSQL = vSQL & "   AND ItemName = " & QuotStr(ItemName)
            rs = goFC.Execute(vSQL)
            ItemCode = ""
            If Not rs.EOF Then
                ItemCode = rs.Item("ItemCode") & ""
                If ItemCode <> "" Then
                    ItemName = ItemCode
                End If
            End If
        End If

        With vsp
            .Preview = False                                            ' 設定是否在印表機或VSPrinter 顯示
            ' The name records device, department, table and slip number; it is written to the log
            ' and then reset at the end.
            .DocName = _T("[出單機_") & .Device & "]" & _T("[部門_") & pvKPName & "]" & _T("[桌次_") & OrderPID & "]" _
                     & _T(" 菜條號: ") & pvPrintSNo
            .StartDoc()

            .SpaceBefore = 30
            .LineSpacing = 110
            ' The two branches differ in font sequence and in where CurrentY starts, because only
            ' the non-red branch sets mvSlipTopMargin.
            If mvChkPrintKPItemRED = "Y" Then
                .TextAlign = VSPrinter8Lib.TextAlignSettings.taLeftTop      '置左處理
                .FontBold = False
                .FontName = "8 cpi (RED)"
                .FontSize = 7
                .Paragraph = "<RED>"
                .FontName = "Arial"
                .FontSize = 16
                .CurrentX = 0
            Else
                .FontName = "Arial"
                .TextAlign = VSPrinter8Lib.TextAlignSettings.taLeftTop      '置左處理
                .FontBold = False
                .FontSize = 16
                .CurrentX = 0
                .CurrentY = mvSlipTopMargin
            End If

            ' The table name is printed when gvHideTimeMark is Y or P, or when msPrintNoSeqNo is
            ' Y; otherwise the order number is printed.
            Select Case gvHideTimeMark
                Case "Y", "P" '20130417B
                    sPrintName = TblName
                Case Else
                    If msPrintNoSeqNo = "Y" Then
                        sPrintName = TblName
                    Else
                        sPrintName = OrderPID
                    End If
            End Select
            ' E.g. kitchen "HOT", serial "12", split 3, name "A5" gives "HOT-12-3  A5". Unsplit,
            ' it gives "HOT-12 " & mvTblPreFix & " A5".
            If pvSplitCount > 0 Then
                sTitle = pvKPName & "-" & pvPrintSNo & "-" & CStr(pvSplitCount) & "  " & sPrintName
            Else
                sTitle = pvKPName & "-" & pvPrintSNo & " " & mvTblPreFix & " " & sPrintName
            End If
            .Text = sTitle
            .FontBold = False
            .TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterMiddle
            .CurrentX = 0
            .CurrentY = .CurrentY + 420
            ' With red mode off, return (negative) and rush (zero) lines switch to the red font
            ' for the rest of the slip.
            If Qty <= 0 Then
                If mvChkPrintKPItemRED <> "Y" Then
                    .FontName = "8 cpi (RED)"
                End If
            End If
            If mvChkKPortItemTime = "Y" Then
                .FontSize = 14
                ' Only the first five characters of the order time (hh:nn) are shown, and the
                ' customer count only when it is above zero.
                c1 = _T("點單: ") & LeftFS(OrderTime, 5)
                If ValFS(pvCustTotal) > 0 Then
                    c1 = c1 & _T("           客數: ") & pvCustTotal
                End If
                .Text = c1 & vbCrLf
            Else
                .FontSize = 9
                ' The user part is padded to 20 characters so that the print time lines up.
                c1 = FixLenLeft(_T(" 點單: ") & OrderUserID, 20)
                c1 = c1 & _T("印單時間:") & FormatFS(Now(), "HH:mm:ss")
                .Text = c1 & vbCrLf
            End If

            If mvChkPrintKPremark = "Y" Then
                If mvHRemark <> "" Then
                    .FontSize = 10
                    .CurrentY = .CurrentY + 30
                    c1 = "   [" & mvHRemark & "]"
                    .Paragraph = c1
                End If
            End If
            ' In red mode, a positive quantity gets a blank 8 cpi line, then moves back up 200
            ' before returning to Arial.
            If mvChkPrintKPItemRED = "Y" Then
                If Qty > 0 Then
                    .FontName = "8 cpi"
                    .FontSize = 8
                    .Text = " " & vbCrLf
                    .CurrentY = .CurrentY - 200
                    .FontName = "Arial"
                End If
            End If
            .CurrentY = .CurrentY + 20
            If Remark <> "" Then
                Remark = " <" & Remark & ">"
            End If
            .FontBold = True
            .FontSize = mvKPItemFontSize
            .TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterMiddle
            ' Two columns: the item text left-aligned and the quantity centred. Tail mode moves 50
            ' of width from the name column to the quantity column so the cap fits after the
            ' number.
            vTableFmt = "<2800|^850;"
            .TableBorder = VSPrinter8Lib.TableBorderSettings.tbTopBottom
            .SpaceBefore = 30
            .LineSpacing = 110

            '價格放最後
            vCapTail = ""
            If mvKPPriceCapTail = "Y" Then
                vTableFmt = "<2750|^900;"
                If PriceCap <> "" Then
                    vCapTail = PriceCap
                End If
            Else
                If PriceCap <> "" Then
                    ItemName = ItemName & "-" & PriceCap
                End If
            End If
            ' E.g. item "Fish", cap 時價, price 350, tail mode off gives "Fish-時價(350)".
            If PriceCap = _T("時價") Or gvKPPrintPrice = "Y" Then
                ItemName = ItemName & "(" & Price & ")"
            End If
            ItemName = ItemName & ItemRemark & ""
            ' A zero amount with DelMark F (in either case) marks the item as 招待.
            If Amt = 0 And UCase(DelMark) = "F" Then
                ItemName = ItemName & _T("[招待]")
            End If
            ' Returns put the quantity in the text and 退 in the second column, zero quantity
            ' prints a rush row, and only positive rows carry vCapTail.
            Select Case Qty
                Case Is < 0
                    c1 = _T("[退]") & ItemName & " " & Remark & " " & CStr(Qty) & _T("|[退];")
                    .AddTable(vTableFmt, "", c1)
                Case 0
                    c1 = _T("[快]") & ItemName & Remark & _T("|快上;")
                    .AddTable(vTableFmt, "", c1)
                Case Is > 0
                    ' Each split slip stands for one unit, so the quantity column shows 1 whatever
                    ' Qty holds.
                    If pvSplitCount > 0 Then
                        '快品無單一數量
                        c1 = ItemName & Remark & "|" & "1" & vCapTail & ";"
                        .AddTable(vTableFmt, "", c1)
                        Exit Select
                    End If
                    c1 = ItemName & Remark & "|" & Qty & vCapTail & ";"
                    .AddTable(vTableFmt, "", c1)
            End Select

            ' An add-on printed on its own slip collects nothing. A main item absorbs every
            ' following A1/T1/AN/TN row until another type or the end of the recordset.
            Select Case ItemType
                Case "A1", "T1", "AN", "TN"
                Case Else
                    vAddOns = ""
                    Do While Not pRST.EOF
                        pRST.MoveNext()
                        ' At EOF the cursor goes back to the last row, so pRST is never left past
                        ' the end.
                        If pRST.EOF Then pRST.MoveLast() : Exit Do
                        ItemPhase = pRST.Item("ItemType") & "" 'SMPHASE -> ITEMPHASE
                        Select Case ItemPhase
                            Case "A1", "T1", "AN", "TN"
                                RNo = ValFS(pRST.Item("RNo") & "")
                                Qty = ValFS(pRST.Item("Qty") & "")
                                vAddOnRemark = pRST.Item("Remark") & ""            'ITEMRMK -> Remark (20160708)
                                If vAddOnRemark <> "" Then
                                    vAddOnRemark = "-" & vAddOnRemark
                                End If
                                If mvKPSlipA1Line = "Y" Then
                                    If Qty > 1 Then
                                        ' Qty becomes text here, so from this point it serves only
                                        ' for display.
                                        Qty = "*" & Qty
                                    Else
                                        Qty = ""
                                    End If
                                    If vAddOns = "" Then
                                        ' E.g. add-ons Rice (qty 2, remark "less") and Egg (qty 1)
                                        ' give "Rice*2 -less", a line break, then "Egg ". Slash
                                        ' mode gives "/Rice*2-less/Egg".
                                        vAddOns = pRST.Item("ItemName") & Qty & " " & vAddOnRemark
                                    Else
                                        vAddOns = vAddOns & vbCrLf & pRST.Item("ItemName") & Qty & " " & vAddOnRemark
                                    End If
                                Else
                                    If Qty > 1 Then
                                        vAddOns = vAddOns & "/" & pRST.Item("ItemName") & "*" & Qty & vAddOnRemark
                                    Else
                                        vAddOns = vAddOns & "/" & pRST.Item("ItemName") & vAddOnRemark
                                    End If
                                End If

                                '20120327: 加強列印次數控管
                                If LeftFS(pvPrintSNo, 1) <> _T("補") Then
                                    vSQL = "UPDATE ORDERI SET KSMark = " & QuotStr(pvPrintSNo)
                                    vSQL = vSQL & " WHERE RNo = " & ValFS(RNo)
                                    goFC.Execute(vSQL, vRecAffected)
                                End If
                                '(END)20120327( ----------------------------

                            Case Else
                                ' Stepping back leaves pRST on the last add-on row consumed rather
                                ' than on the next main item.
                                pRST.MovePrevious()
                                Exit Do
                        End Select
                    Loop
                    If vAddOns <> "" Then
                        ' The narrow first column indents the add-on text under the item row.
                        .AddTable("150|3500;", "", "|" & vAddOns & ";")
                    End If
            End Select

            .FontName = "Arial"
            .FontBold = False
            ' Short slips are padded down to mvKPSlipMinLen; longer ones keep their position.
            If .CurrentY <= mvKPSlipMinLen Then
                .CurrentY = mvKPSlipMinLen
            End If
            If mvChkKPortItemTime = "Y" Then
                .FontSize = 10
                c1 = " (" & gOPDate & _T(")  [人員: ") & OrderUserID & "]"
                .Text = c1
            Else
                .FontSize = 10
                c1 = " (" & gOPDate & _T(")  [客數: ") & pvCustTotal & "]"
                .Text = c1
            End If
            ' The font is set for the empty paragraph that ends the footer line; arithmetic on the
            ' Object field relies on late binding.
            .FontSize = mvKPItemFontSize - 2
            .Paragraph = ""

            .CurrentY = .CurrentY + 300
            ' The remark table is drawn 300 lower, with left, top and bottom borders.
            .TableBorder = tbLeft + tbTop + tbBottom

            .AddTable("^1900|^1900;", "", mvTKSlipRemark & "|" & mvTKSlipRemark & ";")
            ' The "C" in the "control" font is sent only while mvBELL_FLAG is False; setting it
            ' True keeps later slips from sending it again.
            If mvBELL_FLAG = False Then                              '只響一次
                .FontName = "control"
                .Text = "C"
                DoEvents()
                mvBELL_FLAG = True
            End If

            .EndDoc()

            ' The log file is named after the printer device, so each device keeps its own list of
            ' printed slip names.
            If mvLogMode = "Y" Then
                sMsg = .DocName
                Call WriteLog(sMsg, .Device & ".log")
            End If

            ' DocName is reset only after the log has used it.
            .DocName = App.EXEName
            PrintKPortTKSlip = True
        End With
        On Error Resume Next
        Exit Function
ErrHand:
        ' The error is recorded under this routine's name, and execution then continues after the
        ' failing statement.
        Call ErrorSave("frmTMSlip_PrintKPortTKSlip")
        Resume Next
    End Function

End Class
