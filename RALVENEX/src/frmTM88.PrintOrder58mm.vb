' Prints a kitchen order slip for one order on a 58 mm receipt printer by sending ESC/POS control
' codes and text through the EP_Open, EP_Put and EP_Close handle. It reads the ORDERH header row
' and then the ORDERI item rows, either grouped and summed or in saved list order, for one order
' round or for all rounds. It builds the slip in a fixed order: header with slip number, table and
' staff lines, one line per item with optional remark and amount, an item count, remark lines from
' xxCode, and a cut. Form-level flags such as mvChkOrderSort, mvPrintOrderListAll and
' msPrintOrderNoAmt choose the layout, and the grid fgTmp supplies split lines in sorted mode. The
' function returns True only when the cut command has been sent, and the printer handle is closed
' on every exit path.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.VisualBasic.FileIO.FileSystem

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic

Partial Public Class frmTM88
    Inherits System.Windows.Forms.Form

    '------------------------------------------------------------------------------------------------------------
    Function PrintOrder58mm( _
          ByVal pvOrderPID As String _
        , ByVal pvOrderTime As String _
        , ByVal pvPrinter As String _
        , Optional ByVal pvCopy As String = "" _
        , Optional ByVal pvOrderDate As String = "" _
        , Optional ByVal poFC As FitsConnection = Nothing _
        ) As Boolean
        '------------------------------------------------------------------------------------------------------------
        On Error GoTo ErrHand
        Dim rs As FitsRS
        Dim hTM88 As IntPtr
        Dim sErrMsg As String = ""
        Dim sCmd As String
        Dim sValue As String
        Dim sNo As String = ""
        PrintOrder58mm = False

        ' The handle filled in here is used by every later EP_Put call and released at ExitProc,
        ' so each early exit jumps there rather than returning directly.
        If EP_Open(pvPrinter, hTM88, 9600, 0) = False Then
            sErrMsg = _T("無法連接出單機", "") & ":" & pvPrinter
            frmMsg.ShowMsg(sErrMsg, "", False)
            GoTo ExitProc
        End If
        Dim sOPDate As Object = ""
        ' An empty pvOrderDate keeps sOPDate empty, which makes each query below select rows whose
        ' OPDate is null; a given date matches OrderDate instead.
        If pvOrderDate <> "" Then sOPDate = pvOrderDate

        Dim oOrderH As New ORDERH
        Dim sListAllFlag As Object
        Dim sOrderH_Remark As Object
        Dim sItemName As Object
        Dim sItemType As Object
        Dim iQty As Object
        Dim sItemAmt As Object
        Dim sPriceCap As Object
        Dim sRemark As Object
        Dim sRemarkHead As Object
        Dim sOrderTime As Object
        Dim sOrderH_OrderUserID As Object
        Dim sServType As Object
        Dim sTakeOut As Object
        Dim sItemLine As Object
        Dim iCnt As Object
        Dim iListNo As Object
        Dim sNoSvcAmt As Object
        Dim sSumAmt As Object
        Dim sTotalAmt As Object
        Dim sTotalQty As Object
        Dim lRow As Object

        '---------------------------------------------------------------------------------------------------
        vSQL = " SELECT *"
        vSQL = vSQL & " From ORDERH"
        ' Only the first header row is read, and later code reads its table, area and sequence
        ' fields from oOrderH.
        vSQL = vSQL & " Where OrderPID = " & QuotStr(pvOrderPID, False)
        If sOPDate = "" Then
            vSQL = vSQL & "   AND OPDate Is Null"
        Else
            vSQL = vSQL & "   AND OrderDate = " & QuotDate(sOPDate)
        End If
        rs = FitsDB.goFC.Execute(vSQL, 0)
        If rs.EOF Then
            sErrMsg = _T("無法讀取點單資料", "")
            frmMsg.ShowMsg(sErrMsg, "", False)
            GoTo ExitProc
        End If
        oOrderH.AreaNo = rs("AreaNo")
        oOrderH.CheckNo = rs("CheckNo")
        oOrderH.CustTotal = rs("CustTotal")
        oOrderH.OPDate = rs("OPDate")
        oOrderH.OrderDate = rs("OrderDate")
        oOrderH.OrderPID = rs("OrderPID")
        oOrderH.TblName = rs("TblName")
        oOrderH.TblNo = rs("TblNo")
        oOrderH.TblSeq = rs("TblSeq")
        oOrderH.UserID = rs("UserID")
        sOrderH_Remark = rs("Remark") & ""
        ' The first three characters are compared with a translated label followed by a colon; a
        ' match means the order spans several tables, so the tables of linked orders are appended
        ' to the header remark.
        If Mid(sOrderH_Remark, 1, 3) = _T("桌數", "") & ":" Then
            vSQL = "SELECT TblName, OrderPID, OrderAmt "
            vSQL = vSQL & " From OrderH "
            If sOPDate = "" Then
                vSQL = vSQL & " WHERE OPDate is NULL "
            Else
                vSQL = vSQL & " WHERE OrderDate = " & QuotDate(sOPDate)
            End If
            vSQL = vSQL & "   AND Remark = " & QuotStr(_T("主:", "") & oOrderH.TblName, False)
            vSQL = vSQL & " order by areano , tblno "
            rs = FitsDB.goFC.Execute(vSQL, 0)
            ' Each linked order adds " /" plus its table name, in area then table number order, so
            ' two linked tables A2 and A3 give a remark ending " /A2 /A3".
            Do Until rs.EOF
                sOrderH_Remark = sOrderH_Remark & " /" & rs("TblName")
                rs.MoveNext()
            Loop
        End If

        '20151026 (明細加上ORDERTIME，可以單一時間的點單)-----
        If mvChkOrderSort = "Y" Then
            '格式化品項順序，在印ORDERI之前，需要增加品項順序
            vSQL = "Select i.OrderTime, i.StoreID, i.TypeNo, mi.ItemNo, i.ItemName , i.ItemType ,  i.Price , i.PriceCap, i.ServType, i.RefKPType "
            vSQL = vSQL & " , i.OrderUserID , i.Remark , Sum(Qty) as Qty , sum(Amt) as Amt "
            ' MenuItem is left-joined on TypeNo and ItemName so that ItemNo can take part in the
            ' grouping and sort order; items with no menu match still appear.
            vSQL = vSQL & " From ORDERI i Left Join MenuItem mi "
            vSQL = vSQL & "   On i.TypeNo = mi.TypeNo and i.Itemname = mi.ItemName "
            vSQL = vSQL & " WHERE i.OrderPID = " & QuotStr(pvOrderPID, False)
            If sOPDate = "" Then
                vSQL = vSQL & "   AND i.OPDate Is Null"
            Else
                vSQL = vSQL & "   AND i.OrderDate = " & QuotStr(sOPDate, False)
            End If
            '20150717
            vSQL = vSQL & "   AND not ( itemname like '%..' ) "
            '判斷顯示點餐時間，如果時間欄位空白表示列出所有點單資料
            If mvPrintOrderListAll = "Y" Or pvOrderTime = "" Then
                '顯示所有時間的點餐資料，不處理時間欄位
            Else
                ' With a time given and list-all off, only the round placed at pvOrderTime is
                ' printed; otherwise every round of the order is included.
                vSQL = vSQL & "   AND i.OrderTime = " & QuotStr(pvOrderTime, False)
            End If
            '加總同一筆品項的相同時間，查詢之點餐資料
            vSQL = vSQL & " Group by i.OrderTime, i.TypeNO, i.StoreID, mi.ItemNo, i.ItemName , i.ItemType , i.Price , i.PriceCap, i.ServType, i.RefKPType, i.OrderUserID  , i.Remark"
            ' Rows with the same time, type, item, price, service type, user and remark are
            ' merged, with Qty and Amt summed, so a repeated item prints once.
            vSQL = vSQL & " Order By i.OrderTime, i.TypeNO, i.StoreID, mi.ItemNo, i.ItemName , i.ItemType , i.Price , i.PriceCap, i.ServType, i.RefKPType, i.OrderUserID  , i.Remark"

        Else
            vSQL = " SELECT *"
            vSQL = vSQL & " From ORDERI"
            vSQL = vSQL & " Where OrderPID = " & QuotStr(pvOrderPID, False)
            If sOPDate = "" Then
                vSQL = vSQL & "   AND OPDate Is Null"
            Else
                vSQL = vSQL & "   AND OrderDate = " & QuotStr(sOPDate, False)
            End If
            '20150721
            vSQL = vSQL & "   AND not ( itemname like '%..' )  "
            '判斷顯示點餐時間，如果時間欄位空白表示列出所有點單資料
            If mvPrintOrderListAll = "Y" Or pvOrderTime = "" Then
                ' When every round is printed, FileDate is sorted first so the rounds come out in
                ' the order they were saved.
                vSQL = vSQL & "   ORDER BY FileDate, ListNo "
            Else
                vSQL = vSQL & "   AND OrderTime = " & QuotStr(pvOrderTime, False)
                vSQL = vSQL & "   ORDER BY ListNO"
            End If
        End If

        rs = FitsDB.goFC.Execute(vSQL, 0)

        ' No item rows means nothing is printed and the function returns False after the handle is
        ' closed.
        If rs.EOF Then
            PrintOrder58mm = False
            GoTo ExitProc
        End If

        '---------------------------------------------------------------------------------------------------
        sCmd = Chr(27) & "@"
        ' ESC @ resets the printer to its defaults; the half-second pause and DoEvents let it
        ' finish before the next commands arrive.
        EP_Put(pvPrinter, hTM88, sCmd)
        Pause(0.5)
        DoEvents()

        sCmd = Chr(27) & "a" & Chr(0)
        EP_Put(pvPrinter, hTM88, sCmd)

        ' The ordering user is taken from the first item row before the loop moves the recordset,
        ' because it is printed in the header.
        sOrderH_OrderUserID = rs("OrderUserID") & ""
        If pvCopy <> "" Then
            ' A copy jumps straight to the header, so no new slip number is taken and mvPrintSNo
            ' keeps its earlier value.
            If pvCopy = "Y" Then GoTo PrintM1
        End If

        ' A missing order time or an explicit order date marks the slip as a reprint; only a live
        ' print of today's round takes a new number from GetNextXXNo.
        If pvOrderTime = "" Then
            mvPrintSNo = _T("補印明細", "")
        ElseIf sOPDate <> "" Then
            mvPrintSNo = _T("補印明細", "")
        Else
            If GetNextXXNo("O", gvNoByDate, mvPrintSNo, sNo, Nothing) = False Then
                sErrMsg = _T("點單編號錯誤", "") & ":" & gvNoByDate
                WriteAPLog(App.EXEName, "GetNextXXNo", sErrMsg, Nothing)
                ' On numbering failure the error is logged and the number becomes 0, which the
                ' formatting below turns into "0000".
                mvPrintSNo = 0
            End If
            Select Case gvHideTimeMark
                Case "Y"
                    ' The number is padded to four digits and its last two are kept, so 123
                    ' becomes "0123" and then "ON23".
                    mvPrintSNo = "ON" & _
                        Mid(Format(mvPrintSNo, "0000"), 3, 2)
                Case Else
                    mvPrintSNo = Format(mvPrintSNo, "0000")
            End Select
        End If

' Both the new-slip path and the copy path continue from here.
PrintM1:
        '編號
        sSumAmt = 0
        ' ESC ! with the character "0" (value 48) turns on double height and double width for
        ' single-byte text in the header.
        sCmd = Chr(27) & "!" & "0"
        EP_Put(pvPrinter, hTM88, sCmd)
        ' FS ! with 1*8+1*4 = 12 turns on double height and double width for multibyte characters,
        ' so mixed header text is enlarged evenly.
        sCmd = Chr(28) & "!" & Chr(1 * 8 + 1 * 4)
        EP_Put(pvPrinter, hTM88, sCmd)
        sCmd = Chr(27) & "a" & Chr(0) '靠左列印
        EP_Put(pvPrinter, hTM88, sCmd)
        sTakeOut = ""

        ' An area number of 90 or more, a table number of 0, or a table name starting with one of
        ' the three takeout labels marks the order as takeout.
        If Val(oOrderH.AreaNo) >= 90 Or oOrderH.TblNo = 0 Then
            sTakeOut = _T("外帶", "")
        Else
            '判斷桌號欄位，若為「外帶」即給予「外帶」區號
            Select Case Mid(oOrderH.TblName, 1, 2)
                Case _T("外帶", ""), _T("外賣", ""), _T("外送", "")
                    sTakeOut = _T("外帶", "")
            End Select
        End If
        ' This checks only two of those three prefixes, so a table name with the third prefix gets
        ' no pickup number line.
        If mvPrintTakeOutNo = "Y" Then
            Select Case Mid(oOrderH.TblName, 1, 2)
                Case _T("外帶", ""), _T("外賣", "")
                    sValue = "      " + _T("號碼", "") & ": " & oOrderH.TblSeq & ""
                    EP_Put(pvPrinter, hTM88, sValue + vbCrLf)
            End Select
        End If
        ' msPrintNoSeqNo drops the table sequence; otherwise the table name and sequence print,
        ' unless gvHideTimeMark replaces the sequence with the slip number.
        If msPrintNoSeqNo = "Y" Then
            sValue = _T("點單", "") & "> " & oOrderH.TblName
        Else
            sValue = "[" & _T("點單", "") & "] " & oOrderH.TblName & " - " & oOrderH.TblSeq & ""
            If gvHideTimeMark = "Y" Then
                sValue = _T("點單", "") & "> " & oOrderH.TblName & " " & mvPrintSNo
            End If
        End If

        ' An empty order time is the reprint case, so a reprint tag is placed before the header
        ' text.
        If pvOrderTime = "" Then
            '表示補印
            sValue = "[" & _T("補印", "") & "]" & sValue
        End If
        EP_Put(pvPrinter, hTM88, sValue + vbCrLf)
        '編號結束

        sCmd = Chr(27) & "!" & Chr(0 * 8 + 0 * 4)
        ' Both print modes go back to normal size before the body, so only the header is enlarged.
        EP_Put(pvPrinter, hTM88, sCmd)
        sCmd = Chr(28) & "!" & Chr(0 * 8 + 0 * 4)
        EP_Put(pvPrinter, hTM88, sCmd)
        EP_Put(pvPrinter, hTM88, vbCrLf)

        sCmd = Chr(27) & "a" & Chr(0) '靠左列印
        EP_Put(pvPrinter, hTM88, sCmd)

        ' The header remark, including any appended linked tables, prints indented under the
        ' header.
        If sOrderH_Remark <> "" Then
            sValue = "    " & sOrderH_Remark
            EP_Put(pvPrinter, hTM88, sValue + vbCrLf)
        End If

        ' Without a current user the slip shows the POS ID and print time; with one it shows the
        ' ordering user and customer count.
        If mvUserID = "" Then
            sValue = _T("機台", "") & ": " & gPOSID
            EP_Put(pvPrinter, hTM88, sValue + vbCrLf)
            sValue = _T("印單", "") & ": " & gOPDate & "  " & Format(Now, "HH:mm")
            EP_Put(pvPrinter, hTM88, sValue + vbCrLf)
        Else
            sValue = _T("人員", "") & ": " & FixLenLeft(sOrderH_OrderUserID, 8) & "  " & _T("客數", "") & ": " & FixLenLeft(oOrderH.CustTotal, 2)
            '20150131 (為應客戶要求，點單明細不列印下單時間，如果需要列印可以增加一組SetUp來開啟)-----
            If mvPrintOrderNoTime = "Y" Then
            Else
                ' Only the first five characters of the order time print, so "12:34:56" shows as
                ' "12:34".
                sValue = sValue & vbCrLf & _T("時間", "") & ": " & Mid(pvOrderTime, 1, 5)
            End If
            EP_Put(pvPrinter, hTM88, sValue + vbCrLf)
        End If

        sValue = "------------------------------"
        EP_Put(pvPrinter, hTM88, sValue + vbCrLf)
        ' sNo is reused here to hold a saved setting; "Y" enlarges the item lines to double height
        ' in both modes and sets a wider line spacing with ESC 3.
        sNo = GetSetting("AP7", "KP", "EscP_DH", "")
        If sNo = "Y" Then
            sCmd = Chr(27) & "!" & Chr(1 * 16)
            EP_Put(pvPrinter, hTM88, sCmd)
            sCmd = Chr(28) & "!" & Chr(1 * 8)
            EP_Put(pvPrinter, hTM88, sCmd)
            sCmd = Chr(27) & "3" & "F"
            EP_Put(pvPrinter, hTM88, sCmd)
        End If
        '列印OrderI

        sTotalAmt = 0
        ' iCnt counts printed items, excluding add-ons and toppings, and sTotalQty adds their
        ' quantities; both start at zero for each slip.
        iCnt = 0
        sTotalQty = 0
        sOrderTime = ""
        ' The list-all flag is copied into sListAllFlag and cleared at the first row whose OrderTime
        ' equals pvOrderTime. This means the divider between earlier rounds and the current round
        ' prints at most once.
        sListAllFlag = mvPrintOrderListAll
        sNoSvcAmt = 0
        iListNo = 0
        Do Until rs.EOF

            '---------------------------------------------------------------------------------------
            If mvChkOrderSort = "Y" Then '用指定排序的順序
                ' Sorted mode numbers rows by their position, because grouped rows carry no saved
                ' ListNo.
                iListNo = iListNo + 1
            Else '用存檔的ListNo當排序
                iListNo = Val(rs("ListNo") & "")
            End If
            '---------------------------------------------------------------------------------------

            sItemName = rs("ItemName") & ""
            sItemType = rs("ItemType") & ""
            iQty = Val(rs("Qty") & "")
            sItemAmt = Val(rs("Amt") & "")
            sPriceCap = rs("PriceCap") & ""
            sRemark = rs("Remark") & ""
            sOrderTime = rs("OrderTime") & ""
            sServType = rs("ServType") & ""
            ' The first two characters of the remark are checked below for a takeout label that
            ' overrides the row's service type.
            sRemarkHead = Mid(rs("Remark") & "", 1, 2)

            '20150729
            If Mid(sItemName, Len(sItemName), 1) = ")" Then
                ' For item names ending in ")", a price cap equal to either of the two listed
                ' labels is dropped so it does not print after the name.
                Select Case sPriceCap
                    Case _T("例", ""), _T("小", "")
                        sPriceCap = ""
                End Select
            End If

            If sRemarkHead = _T("外帶", "") Then
                sServType = _T("外帶", "")
            End If

            ' When the matching row comes before any item has been counted, iCnt is 0 and no
            ' divider prints, so a slip holding only the current round has no divider.
            If sListAllFlag = "Y" Then
                If sOrderTime = pvOrderTime Then
                    If iCnt = 0 Then
                        '不動作
                    Else
                        sValue = " ~~~~~~~~~~~~~~~~~~~~~~~~~~~~ "
                        EP_Put(pvPrinter, hTM88, sValue + vbCrLf)
                    End If
                    sListAllFlag = ""
                End If
            End If

            ' Names ending in "-." print nothing, and the name "------" prints a divider instead
            ' of an item line.
            If Len(sItemName) >= 2 AndAlso Mid(sItemName, Len(sItemName) - 1, 2) = "-." Then
            ElseIf sItemName = "------" Then
                sValue = "------------------------------"
                EP_Put(pvPrinter, hTM88, sValue + vbCrLf)
            Else
                ' S2/SX items are indented with " -", and A1/AN and T1/TN items are wrapped in
                ' parentheses and left out of iCnt and sTotalQty.
                Select Case sItemType
                    Case "S1", "SN"
                        iCnt = iCnt + 1
                        sTotalQty = sTotalQty + iQty
                    Case "S2", "SX"
                        iCnt = iCnt + 1
                        sItemName = " -" & sItemName
                        sTotalQty = sTotalQty + iQty
                    Case "A1", "AN"
                        sItemName = " " & "(" & sItemName & ")"
                    Case "T1", "TN"
                        sItemName = " " & "(" & sItemName & ")"
                    Case Else
                        sTotalQty = sTotalQty + iQty
                        iCnt = iCnt + 1
                End Select
                Select Case sItemType
                    ' Amounts of these item types always go to sNoSvcAmt; other types are added
                    ' only when mvTakeOutNS is "Y" and the order or the row is takeout.
                    Case "NS", "NI", "SN", "SX", "AN", "TN", "IA"
                        '20160711 (處理飲料加冰飲料項外帶金額的點單，不可列印_未漂白，未包裝等Itemno，價格加到飲料項的)-----
                        sNoSvcAmt = sNoSvcAmt + sItemAmt
                    Case Else
                        '20150615 (取消NO_SELL_ITEM這個ITEMCLASS判斷)-----
                        If mvTakeOutNS = "Y" Then
                            If Val(oOrderH.AreaNo) >= 90 Or oOrderH.TblNo = 0 Then '外帶
                                sNoSvcAmt = sNoSvcAmt + sItemAmt
                            ElseIf sServType = _T("外帶", "") Then
                                sNoSvcAmt = sNoSvcAmt + sItemAmt
                            End If
                        End If
                End Select

                ' The line starts with one space, then the name, then "-" and the price cap when
                ' one is set.
                sItemLine = " "

                If sPriceCap = "" Then
                    sItemLine = sItemLine & sItemName
                Else
                    sItemLine = sItemLine & sItemName & "-" & sPriceCap
                End If

                'Group By 的時候，Print By OrderType
                If mvChkOrderSort = "Y" Then
                    ' In sorted mode, grid rows whose column 0 matches the item name are printed
                    ' as separate lines before the item line, each with its own quantity, amount
                    ' and remark.
                    If fgTmp.Rows <> 1 Then
                        lRow = fgTmp.FindRow(sItemName, 1, 0)
                        ' FindRow returns a value below 1 when no further row matches, which ends
                        ' the loop.
                        Do Until lRow < 1
                            '-----------------------------------------------------------
                            Dim sGridLine As Object
                            Dim sGridQty As Object
                            Dim sGridAmt As Object
                            Dim sGridRemark As Object
                            Dim sGridTotAmt As Object

                            sGridLine = fgTmp.Item(lRow, 0)
                            sGridQty = fgTmp.Item(lRow, 1)
                            sGridAmt = fgTmp.Item(lRow, 2)
                            sGridRemark = fgTmp.Item(lRow, 3)
                            sGridTotAmt = fgTmp.Item(lRow, 4)

                            '-----------------------------------------------------------
                            iQty = iQty - sGridQty
                            ' Each grid line takes its quantity and amount away from the row, so
                            ' an item of qty 3 with one grid line of qty 1 prints that line, then
                            ' the item with "x 2".
                            sItemAmt = sItemAmt - sGridAmt

                            sGridLine = sItemLine & "  x " & sGridQty
                            ' Both branches give the text to FixLenLeft with width 24, then add a
                            ' space and the amount with FixLenRight width 5 unless amounts are
                            ' hidden.
                            If LenB(sGridLine) > 24 Then
                                sCmd = FixLenLeft(sGridLine, 24)
                                If msPrintOrderNoAmt <> "Y" Then
                                    sCmd = sCmd & " " & FixLenRight(sGridTotAmt, 5)
                                Else
                                End If
                                EP_Put(pvPrinter, hTM88, sCmd + vbCrLf)
                            Else
                                sCmd = FixLenLeft(sGridLine, 24)
                                If msPrintOrderNoAmt <> "Y" Then
                                    sCmd = sCmd & " " & FixLenRight(sGridTotAmt, 5)
                                Else
                                End If
                                EP_Put(pvPrinter, hTM88, sCmd + vbCrLf)
                            End If
                            '訂單備註的
                            sValue = "  -> " & sGridRemark
                            ' The grid remark line prints even when the remark is empty.
                            EP_Put(pvPrinter, hTM88, sValue + vbCrLf)
                            '20151019 (LPT印表,列印下標為銷帳TmpFG的lrow會不對)-----
                            fgTmp.Item(lRow, 0) = ""
                            ' Column 0 of the matched row was cleared just above, so this search
                            ' moves on to the next match; without the clear the same row would be
                            ' found again forever.
                            lRow = fgTmp.FindRow(sItemName, 1, 0)
                        Loop
                    End If
                End If
                ' The quantity shown is what remains after any grid lines were taken off.
                sItemLine = sItemLine & " x " & iQty
                If LenB(sItemLine) > 24 Then
                    sCmd = FixLenLeft(sItemLine, 24)
                    If msPrintOrderNoAmt <> "Y" Then
                        sCmd = sCmd & " " & FixLenRight(sItemAmt, 5)
                    Else
                    End If
                    EP_Put(pvPrinter, hTM88, sCmd + vbCrLf)
                Else
                    sCmd = FixLenLeft(sItemLine, 24)
                    If msPrintOrderNoAmt <> "Y" Then
                        sCmd = sCmd & " " & FixLenRight(sItemAmt, 5)
                    Else
                    End If
                    EP_Put(pvPrinter, hTM88, sCmd + vbCrLf)
                End If
                '訂單備註的
                If sRemark <> "" Then
                    sValue = "  -> " & sRemark
                    EP_Put(pvPrinter, hTM88, sValue + vbCrLf)
                End If
                ' The item amount is added after grid amounts have been taken off, so split
                ' amounts are not included in sTotalAmt.
                sTotalAmt = sTotalAmt + sItemAmt '20150603
            End If
            rs.MoveNext()
        Loop
        ' Print modes are reset here so the closing lines print at normal size even when the item
        ' lines were enlarged.
        sCmd = Chr(27) & "!" & Chr(0 * 8 + 0 * 4)
        EP_Put(pvPrinter, hTM88, sCmd)
        sCmd = Chr(28) & "!" & Chr(0 * 8 + 0 * 4)
        EP_Put(pvPrinter, hTM88, sCmd)
        sValue = "------------------------------"
        EP_Put(pvPrinter, hTM88, sValue + vbCrLf)
        ' The count line shows iCnt between the two labels, so seven counted items show 7, and the
        ' text is given to FixLenLeft with width 22.
        sValue = "  [" & _T("共計", "") & iCnt & _T("項", "") & "] "
        sValue = FixLenLeft(sValue, 22)
        EP_Put(pvPrinter, hTM88, sValue + vbCrLf)
        sTotalAmt = TrimAmtFS(sTotalAmt)

        ' Every OrderRemark code row prints as an indented line in Code order; none print when the
        ' table has no such rows.
        vSQL = "Select * From xxCode Where CodeType = 'OrderRemark' Order By Code"
        rs = FitsDB.goFC.Execute(vSQL, 0)
        If Not rs.EOF Then
            Do Until rs.EOF
                sValue = "    " & rs("Dscp") & ""
                EP_Put(pvPrinter, hTM88, sValue + vbCrLf)
                rs.MoveNext()
            Loop
        End If
        ' With the flag set, the slip remark and the business date gOPDate print enlarged;
        ' otherwise the order date prints first, then the remark at normal size.
        If mvChkLPTRemarkDW = "Y" Then
            sCmd = Chr(27) & "!" & Chr(1 * 8 + 1 * 4)
            EP_Put(pvPrinter, hTM88, sCmd)
            sCmd = Chr(28) & "!" & Chr(0 * 8 + 1 * 4)
            EP_Put(pvPrinter, hTM88, sCmd)
            EP_Put(pvPrinter, hTM88, vbCrLf)
            sValue = "" & mvSlipRemark & ""
            EP_Put(pvPrinter, hTM88, sValue + vbCrLf)
            sValue = "[" & gOPDate & "]"
            EP_Put(pvPrinter, hTM88, sValue + vbCrLf)
        Else
            EP_Put(pvPrinter, hTM88, vbCrLf)
            sValue = "[" & oOrderH.OrderDate & "]"
            sValue = sValue + vbCrLf & "" & mvSlipRemark & ""
            EP_Put(pvPrinter, hTM88, sValue + vbCrLf)
        End If
        '---------------------------------------------------------------------------------------------------
        '20140715(改印表機機制) 使用印表機模組
        sCmd = Chr(27) & "!" & Chr(0)
        EP_Put(pvPrinter, hTM88, sCmd)
        sCmd = Chr(28) & "!" & Chr(0)
        EP_Put(pvPrinter, hTM88, sCmd)
        ' After a final reset to normal size, GS V B 0 feeds the paper and cuts it.
        sCmd = "" & Chr(29) & "VB" & Chr(0)
        EP_Put(pvPrinter, hTM88, sCmd)
        '---------------------------------------------------------------------------------------------------
        DoEvents()
        ' This is the only place the result becomes True, so any early exit or error leaves it
        ' False.
        PrintOrder58mm = True
' Each exit path arrives here; On Error Resume Next stops a failing close from entering the error
' handler again.
ExitProc:
        On Error Resume Next
        EP_Close(pvPrinter, hTM88)
        Exit Function
ErrHand:
        ' Errors are reported through ErrorProc, then control resumes at ExitProc so the printer
        ' handle is still closed.
        ErrorProc("PrintOrder58mm")
        Resume ExitProc
        Resume Next
    End Function

End Class
