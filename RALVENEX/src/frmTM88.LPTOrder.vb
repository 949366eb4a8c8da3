' Prints a kitchen or table order slip for one order to a serial or parallel receipt printer, as
' text mixed with printer control sequences. TM_LPTorder opens the port, reads the order header
' from ORDERH and its item rows from ORDERI, and prints a header, one line per item with its
' remarks, then optional totals and footer remarks. Many form-level "Y" flags (mv…, ms…, gv…)
' choose layout and content. mvPrintSNo, mvSlipRemark and the fgTmp grid are shared form state
' that this method reads and, for mvPrintSNo, rewrites. The port is closed on every exit after the
' open attempt.
Partial Public Class frmTM88
    Inherits Form

    ''' <summary>
    ''' Returns True only after the whole slip has been sent; every early exit and every runtime
    ''' error leaves it False. An empty pvOrderDate selects rows whose OPDate Is Null, and a given
    ''' date selects rows by OrderDate instead. An empty pvOrderTime means a reprint of the whole
    ''' order, and pvCopy = "Y" reuses the current mvPrintSNo instead of taking a new slip number.
    ''' </summary>
    Function TM_LPTorder(ByVal pvOrderPID, ByVal pvOrderTime, ByVal pvLPTport, Optional ByVal pvCopy = "", Optional ByVal pvOrderDate = "") As Object
        'Local
        Dim dbOrderH As ORDERH
        Dim TM_Data As FitsRS
        Dim vErr As String
        Dim vTOTALAMT, vDisAMT As Integer
        Dim vCountAMT, vNoSvcAMT As Object
        Dim vItemType As Object
        Dim vListNo, vItemName, vItemText As Object
        Dim vQty, vAmt, vRemark As Object
        Dim vPriceCap, vServType As Object
        Dim vOrderUserID, vOrderDate As Object
        Dim vTblRemark
        Dim vpTmp, vRow, vAmtTmp, vQtyTmp, vTotAmtTmp As Object
        Dim vToNo As Object
        Dim vRecordCount
        Dim vRemark2A As Object
        Dim vOrderTime, vOrderTimeFlag As Object
        Dim vTakeOut As Object
        Dim mvPrintTotalAmt
        Dim ServAmt
        Dim vp
        Dim LPTport As IntPtr
        Dim vNoByDate As String
        Dim vRemarkTmp As Object
        Dim vOrderPID

        ' Any runtime error jumps to L4, which calls ErrorProc and then falls into L3, so the port
        ' is still closed.
        On Error GoTo L4

        'LPT
        TM_LPTorder = False
        If PortOpen(pvLPTport, LPTport, 9600, 0, 1000, 8) = False Then
            vErr = _T("無法開啟通訊埠") & ":" & pvLPTport
            frmMsg.ShowMsg(vErr)
            WriteLog(vErr)
            GoTo L3
        End If
        DoEvents()
        ' vOrderDate is used in every later query, so it is cleared first to keep "" as the
        ' open-order case unless a date was passed.
        vOrderDate = ""
        If pvOrderDate <> "" Then vOrderDate = pvOrderDate
        dbOrderH = New ORDERH
        vOrderPID = CStr(pvOrderPID)
        vSQL = " SELECT *"
        vSQL = vSQL & " From ORDERH"
        vSQL = vSQL & " Where OrderPID = " & QuotStr(vOrderPID)
        If vOrderDate = "" Then
            vSQL = vSQL & "   AND OPDate Is Null"
        Else
            vSQL = vSQL & "   AND OrderDate = " & QuotDate(vOrderDate)
        End If
        TM_Data = goFC.Execute(vSQL)
        If TM_Data.EOF Then
            vErr = _T("無法讀取點單資料")
            frmMsg.ShowMsg(vErr)
            GoTo L3
        End If

        ' The header fields are copied out before TM_Data is reused for the linked-table query
        ' below, which overwrites the recordset.
        dbOrderH.AreaNo = TM_Data("AreaNo")
        dbOrderH.CheckNo = TM_Data("CheckNo")
        dbOrderH.CustTotal = TM_Data("CustTotal")
        dbOrderH.OPDate = TM_Data("OPDate")
        dbOrderH.OrderDate = TM_Data("OrderDate")
        dbOrderH.OrderPID = TM_Data("OrderPID")
        dbOrderH.TblName = TM_Data("TblName")
        dbOrderH.TblNo = TM_Data("TblNo")
        dbOrderH.TblSeq = TM_Data("TblSeq")
        dbOrderH.UserID = TM_Data("UserID")

        vTblRemark = TM_Data("Remark") & ""
        ' A remark starting with "桌數:" marks a multi-table order. Each other open (or same-date)
        ' order whose Remark is "主:" plus this table's name has its TblName appended as " /name",
        ' in area and table order.
        If Mid(vTblRemark, 1, 3) = _T("桌數") & ":" Then
            vSQL = "SELECT TblName, OrderPID, OrderAmt "        '2016.9.21
            vSQL = vSQL & " From OrderH "
            If vOrderDate = "" Then
                vSQL = vSQL & " WHERE OPDate is NULL "
            Else
                vSQL = vSQL & " WHERE OrderDate = " & QuotDate(vOrderDate)
            End If
            vSQL = vSQL & "   AND Remark = " & QuotStr("主:" & dbOrderH.TblName)
            vSQL = vSQL & " order by areano , tblno "
            TM_Data = goFC.Execute(vSQL)
            Do While Not TM_Data.EOF
                vTblRemark = vTblRemark & " /" & TM_Data("TblName")
                TM_Data.MoveNext()
            Loop
        End If

        ' In sorted mode the items are grouped with summed Qty and Amt, A1 and T1 rows are left
        ' out, and list numbers are assigned in print order. With gvCustApp = "TEA", ItemCode is
        ' added to the select, the grouping and the order.
        If mvChkOrderSort = "Y" Then
            GetA1T1Remark(vOrderPID, vOrderDate, pvOrderTime)
            If gvCustApp = "TEA" Then
                vSQL = "SELECT i.OrderUserID, i.OrderTime, i.TypeNo , i.ItemCode "
            Else
                vSQL = "SELECT i.OrderUserID, i.OrderTime, i.TypeNo "
            End If
            vSQL = vSQL & "   , i.ItemType, i.ItemName "
            vSQL = vSQL & "   , i.PriceCap, i.ServType, i.Price, i.Remark "
            vSQL = vSQL & "   , Sum(i.Qty) as Qty, Sum(i.Amt) as Amt "
            vSQL = vSQL & " FROM ORDERI i "
            vSQL = vSQL & " Where OrderPID = " & QuotStr(vOrderPID)
            If vOrderDate = "" Then
                vSQL = vSQL & "   AND OPDate Is Null"
            Else
                vSQL = vSQL & "   AND OrderDate = " & QuotDate(vOrderDate)
            End If
            ' In both query forms only item rows whose name ends in two periods are selected,
            ' because "." is literal in LIKE.
            vSQL = vSQL & "   AND itemname like '%..' "
            vSQL = vSQL & "   AND i.ItemType <> 'A1' "
            vSQL = vSQL & "   AND i.ItemType <> 'T1' "
            ' A full reprint (mvPrintOrderListAll = "Y" or no order time) takes every round of the
            ' order, and otherwise only the rows of pvOrderTime are taken.
            If mvPrintOrderListAll = "Y" Or pvOrderTime = "" Then
                '全版重印
            Else
                vSQL = vSQL & "   AND OrderTime = " & QuotStr(pvOrderTime)
            End If
            If gvCustApp = "TEA" Then
                vSQL = vSQL & " GROUP BY i.OrderUserID, i.OrderTime, i.TypeNo , i.ItemCode "
            Else
                vSQL = vSQL & " GROUP BY i.OrderUserID, i.OrderTime, i.TypeNo "
            End If
            vSQL = vSQL & "   , i.ItemType, i.ItemName"
            vSQL = vSQL & "   , i.PriceCap, i.ServType, i.Price, i.Remark "
            If gvCustApp = "TEA" Then
                vSQL = vSQL & " ORDER BY i.OrderUserID, i.OrderTime, i.ItemCode , i.TypeNo , i.ItemName, i.PriceCap, i.Remark "
            Else
                vSQL = vSQL & " ORDER BY i.OrderUserID, i.OrderTime, i.TypeNo , i.ItemName, i.PriceCap, i.Remark "
            End If
        Else
            vSQL = " SELECT *"
            vSQL = vSQL & " From ORDERI"
            vSQL = vSQL & " Where OrderPID = " & QuotStr(vOrderPID)
            If vOrderDate = "" Then
                vSQL = vSQL & "   AND OPDate Is Null"
            Else
                vSQL = vSQL & "   AND OrderDate = " & QuotDate(vOrderDate)
            End If
            vSQL = vSQL & "   AND itemname like '%..' "
            If mvPrintOrderListAll = "Y" Or pvOrderTime = "" Then
                '全版重印
                vSQL = vSQL & "   ORDER BY FileDate, ListNo "
            Else
                vSQL = vSQL & "   AND OrderTime = " & QuotStr(pvOrderTime)
                vSQL = vSQL & "   ORDER BY ListNO"
            End If
        End If
        TM_Data = goFC.Execute(vSQL)
        ' With no item rows the function exits False before anything has been sent to the printer.
        If TM_Data.EOF Then GoTo L3
        'Reset
        vp = Chr(27) & "@"
        ' The printer is reset and a short pause is taken before the next sequence.
        PortPut(LPTport, vp)
        Pause(0.5)
        DoEvents()
        vp = Chr(27) & "a" & Chr(0)
        PortPut(LPTport, vp)

        ' The staff ID shown in the header comes from the first item row only.
        vOrderUserID = TM_Data("OrderUserID") & ""
        ' A new slip number is drawn only for a live order (no date) printed for one order time.
        ' Reprints by date or without a time are labelled 補印明細, and a copy keeps the previous
        ' mvPrintSNo.
        If pvCopy <> "" AndAlso pvCopy = "Y" Then
        Else
            If pvOrderTime = "" Then '補印明細
                mvPrintSNo = _T("補印明細")
            Else
                If vOrderDate <> "" Then '補印明細
                    mvPrintSNo = _T("補印明細")
                Else
                    '2022.2.11 Start
                    vNoByDate = ""
                    ' If GetNextXXNo fails, the error is logged and the number falls back to 0,
                    ' which prints as "0000" or "ON00".
                    If GetNextXXNo("O", gvNoByDate, mvPrintSNo, vNoByDate) = False Then
                        vErr = _T("點單編號錯誤") & ":" & gvNoByDate
                        WriteAPLog(App.EXEName, "GetNextXXNo", vErr)
                        mvPrintSNo = 0
                    End If
                    '2022.2.11 End
                    Select Case gvHideTimeMark
                        Case "Y"
                            ' With the time mark hidden, only the last two digits are kept: 37
                            ' formats to "0037" and becomes "ON37", while 1234 becomes "ON34".
                            mvPrintSNo = "ON" & Mid(Format(mvPrintSNo, "0000"), 3, 2)
                        Case Else
                            mvPrintSNo = Format(mvPrintSNo, "0000")
                    End Select
                End If
            End If
        End If
        ServAmt = 0
        vp = Chr(27) & "!" & Chr(48)
        PortPut(LPTport, vp)
        vp = Chr(28) & "!" & Chr(12)
        PortPut(LPTport, vp)
        vTakeOut = ""
        ' An order counts as takeout when AreaNo is 90 or more, when TblNo is 0, or when the table
        ' name starts with one of the three takeout or delivery words. Here the takeout marker
        ' only changes the header's ">" to "*".
        If Val(dbOrderH.AreaNo) >= 90 Or dbOrderH.TblNo = 0 Then
            vTakeOut = _T("外帶") '"Y"
        Else
            Select Case Mid(dbOrderH.TblName, 1, 2)
                Case _T("外帶"), _T("外賣"), _T("外送")
                    vTakeOut = _T("外帶") '"Y"
            End Select
        End If
        ' The extra number line is printed only for the first two of those words, so delivery
        ' ("外送") orders get no number line.
        If mvPrintTakeOutNo = "Y" Then
            '外帶號碼,另一行印外賣的號碼,方便外賣配送員辨識
            '20190104 將外帶外賣共用一個號碼的方式,改成須分開
            Select Case Mid(dbOrderH.TblName, 1, 2)
                Case _T("外帶"), _T("外賣")
                    vp = "      " & _T("號碼") & ": " & dbOrderH.TblSeq & ""
                    PortPut(LPTport, vp & vbCrLf)
            End Select
        End If

        If msPrintNoSeqNo = "Y" Then
            vp = _T("點單") & "> " & dbOrderH.TblName
        Else
            If vTakeOut = "" Then
                vp = _T("點單") & "> " & dbOrderH.TblName & " - " & dbOrderH.TblSeq
            Else
                vp = _T("點單") & "* " & dbOrderH.TblName & " - " & dbOrderH.TblSeq & ""
            End If
            ' When gvHideTimeMark = "Y", this replaces the table-sequence header built just above
            ' with the slip number.
            If gvHideTimeMark = "Y" Then
                vp = _T("點單") & "> " & dbOrderH.TblName & " " & mvPrintSNo
            End If
        End If

        ' An empty order time always prefixes the header with a reprint tag, even when
        ' msPrintNoSeqNo is set.
        If pvOrderTime = "" Then vp = "[" & _T("補印") & "]" & vp
        PortPut(LPTport, vp & vbCrLf)

        vp = Chr(27) & "!" & Chr(0)
        PortPut(LPTport, vp)

        vp = Chr(28) & "!" & Chr(0)
        PortPut(LPTport, vp)
        PortPut(LPTport, vbCrLf)
        vp = ""
        PortPut(LPTport, vp)
        vp = Chr(27) & " " & Chr(1)
        PortPut(LPTport, vp)
        vp = Chr(27) & "3" & Chr(85)
        PortPut(LPTport, vp)
        If vTblRemark <> "" Then
            vp = "    " & vTblRemark
            PortPut(LPTport, vp & vbCrLf)
        End If

        vp = ""
        ' Staff ID is padded to 10 and guest count to 2. The time shows only the first five
        ' characters of pvOrderTime.
        vp = vp & _T("員") & ": " & FixLenLeft(vOrderUserID, 10)
        vp = vp & "  " & _T("客數") & ": " & FixLenLeft(dbOrderH.CustTotal, 2)
        If mvPrintOrderNoTime = "Y" Then
            '不要列印下單時間
        Else
            vp = vp & "   " & _T("時間") & ": " & Mid(pvOrderTime, 1, 5)
        End If

        PortPut(LPTport, vp & vbCrLf)
        ' The dashed rule is printed under one control setting, then the Chr(70) setting is
        ' restored for the item lines. The same bracket is repeated after the item loop.
        vp = Chr(27) & "3" & Chr(20)
        PortPut(LPTport, vp)
        vp = "---------------------------------------"
        PortPut(LPTport, vp & vbCrLf)
        vp = Chr(27) & "3" & Chr(70)
        PortPut(LPTport, vp)

        ' vCountAMT is the printed subtotal, vRecordCount is the item count, vNoSvcAMT is the
        ' amount excluded from the service charge, and vToNo accumulates quantity.
        vCountAMT = 0
        vRecordCount = 0
        vToNo = 0
        vOrderTime = ""
        ' vOrderTimeFlag lets the round divider below be printed at most once per slip, and only
        ' in full-list mode.
        vOrderTimeFlag = mvPrintOrderListAll
        vNoSvcAMT = 0
        vListNo = 0
        Do While Not TM_Data.EOF
            If mvChkOrderSort = "Y" Then
                vListNo = vListNo + 1
            Else
                vListNo = Val(TM_Data("ListNo") & "")
            End If
            vItemName = TM_Data("ItemName") & ""
            vItemType = TM_Data("ItemType") & ""
            vQty = Val(TM_Data("Qty") & "")
            vAmt = Val(TM_Data("Amt") & "")
            vPriceCap = TM_Data("PriceCap") & ""
            vRemark = TM_Data("Remark") & ""
            vOrderTime = TM_Data("OrderTime") & ""
            vServType = TM_Data("ServType") & ""
            vRemark2A = Mid(TM_Data("Remark") & "", 1, 2)

            ' For names ending in ")", the price caps 例 and 小 are dropped so that no size suffix
            ' is printed.
            If Mid(vItemName, Len(vItemName), 1) = ")" Then
                Select Case vPriceCap
                    Case _T("例"), _T("小")
                        vPriceCap = ""
                End Select
            End If
            ' An item remark starting with 外帶 marks that item as takeout, which the service-charge
            ' split below uses.
            If vRemark2A = _T("外帶") Then
                vServType = _T("外帶")
            End If
            ' At the first row of the current order time, a "~" divider is printed if earlier
            ' rounds were already listed. If none were listed, the flag is cleared silently.
            If vOrderTimeFlag = "Y" Then
                If vOrderTime = pvOrderTime Then
                    If vRecordCount = 0 Then
                        vOrderTimeFlag = ""
                    Else
                        vp = " ~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~ "
                        PortPut(LPTport, vp & vbCrLf)
                        vOrderTimeFlag = ""
                    End If
                End If
            End If
            '主單不印
            If Mid(vItemName, Len(vItemName) - 1, 2) = "-." Then
                GoTo NextRow
            End If
            ' A row named "------" prints as a short rule and adds nothing to the count or the
            ' subtotal.
            If vItemName = "------" Then
                vp = " ------------------------------"
                PortPut(LPTport, vp & vbCrLf)
                GoTo NextRow
            End If
            ' Option rows (A1/AN, T1/TN) are shown in parentheses and add to neither vRecordCount
            ' nor vToNo. S2/SX rows get a " -" prefix, and all other types are counted with their
            ' quantity.
            Select Case vItemType
                Case "S1", "SN" '燒臘;套餐
                    vRecordCount = vRecordCount + 1
                    vToNo = vToNo + vQty
                Case "S2", "SX" '燒臘a
                    vRecordCount = vRecordCount + 1
                    vItemName = " -" & vItemName
                    vToNo = vToNo + vQty
                Case "A1", "AN" '單點;選項
                    vItemName = " (" & vItemName & ")"
                Case "T1", "TN" '套餐;套餐選項
                    vItemName = " (" & vItemName & ")"
                Case Else
                    vToNo = vToNo + vQty
                    vRecordCount = vRecordCount + 1
            End Select

            ' These types are always excluded from the service base. Other items are excluded only
            ' when mvTakeOutNS = "Y" and the order is takeout by area or table number, or the item
            ' itself is takeout. The table-name test used for vTakeOut is not applied here.
            Select Case vItemType
                Case "NS", "NI", "SN", "SX", "AN", "TN", "IA"
                    vNoSvcAMT = vNoSvcAMT + vAmt
                Case Else
                    If mvTakeOutNS = "Y" Then
                        If Val(dbOrderH.AreaNo) >= 90 Or dbOrderH.TblNo = 0 Then
                            vNoSvcAMT = vNoSvcAMT + vAmt
                        ElseIf vServType = _T("外帶") Then
                            vNoSvcAMT = vNoSvcAMT + vAmt
                        End If
                    End If
            End Select

            vItemText = " "
            If vPriceCap = "" Then
                vItemText = vItemText & vItemName
            Else
                vItemText = vItemText & vItemName & "-" & vPriceCap
            End If

            ' FindRow is given the decorated name (with " -" or " (…)" already added), so fgTmp
            ' entries must match that form.
            If mvChkOrderSort = "Y" Then
                If fgTmp.Rows <> 1 Then
                    vRow = fgTmp.FindRow(vItemName, 1, 0)
                    Do While vRow >= 1
                        vpTmp = fgTmp(vRow, 0)
                        vQtyTmp = fgTmp(vRow, 1)
                        vAmtTmp = fgTmp(vRow, 2)
                        vRemarkTmp = fgTmp(vRow, 3)
                        vTotAmtTmp = fgTmp(vRow, 4)
                        vQty = vQty - vQtyTmp
                        vAmt = vAmt - vAmtTmp
                        vpTmp = vItemText & "  x " & vQtyTmp
                        If LenB(vpTmp) > 30 Then
                            vp = FixLenLeft(vpTmp, 30)
                            If msPrintOrderNoAmt <> "Y" Then
                                vp = vp & " " & FixLenRight(vTotAmtTmp, 7)
                            End If
                            PortPut(LPTport, vp & vbCrLf)
                        Else
                            vp = FixLenLeft(vpTmp, 30)
                            If msPrintOrderNoAmt <> "Y" Then
                                vp = vp & " " & FixLenRight(vTotAmtTmp, 7)
                            End If
                            PortPut(LPTport, vp & vbCrLf)
                        End If
                        vp = "  -> " & vRemarkTmp
                        PortPut(LPTport, vp & vbCrLf)
                        fgTmp(vRow, 0) = ""
                        vRow = fgTmp.FindRow(vItemName, 1, 0)
                    Loop
                End If
            End If

            ' The item line is padded or cut to 30 columns by FixLenLeft, and the amount is
            ' right-aligned in 7 unless msPrintOrderNoAmt = "Y".
            vItemText = vItemText & "  x " & vQty
            If LenB(vItemText) > 30 Then
                vp = FixLenLeft(vItemText, 30)
                If msPrintOrderNoAmt <> "Y" Then
                    vp = vp & " " & FixLenRight(vAmt, 7)
                End If
                PortPut(LPTport, vp & vbCrLf)
            Else
                vp = FixLenLeft(vItemText, 30)
                If msPrintOrderNoAmt <> "Y" Then
                    vp = vp & " " & FixLenRight(vAmt, 7)
                End If
                PortPut(LPTport, vp & vbCrLf)
            End If

            If vRemark <> "" Then
                vp = "  -> " & vRemark
                PortPut(LPTport, vp & vbCrLf)
            End If


            ' The subtotal adds this row's amount after any fgTmp amounts have been subtracted
            ' from it.
            vCountAMT = vCountAMT + vAmt
NextRow:
            TM_Data.MoveNext()
        Loop

        vp = Chr(27) & "3" & Chr(20)
        PortPut(LPTport, vp)
        vp = "---------------------------------------"
        PortPut(LPTport, vp & vbCrLf)
        vp = Chr(27) & "3" & Chr(70)
        PortPut(LPTport, vp)

        vp = "  [" & _T("共計") & vRecordCount & _T("項") & "] "
        vp = FixLenLeft(vp, 22)
        vCountAMT = TrimAmtFS(vCountAMT)
        ' Nothing from the totals block is printed unless msPrintOrderTotal = "Y".
        If msPrintOrderTotal <> "Y" Then
            '不要列印總計.抵扣.小計品項.合計.ServAmt
        Else
            If msPrintOrderSVC = "Y" Then
                vp = "    " & _T("小計") & ": " & Format(vCountAMT, gAmtFmt) & _T("元")
                PortPut(LPTport, vp & vbCrLf)

                '加印服務費
                If mvPrintOrderListAll = "Y" Then
                    ' The service charge is 10% of the subtotal minus the excluded amount, rounded
                    ' half up. For example, (1234 − 200) × 10 / 100 = 103.4, plus 0.5 gives 103.9,
                    ' so Int gives 103; with 1035 the result is 104.
                    ServAmt = Int((vCountAMT - vNoSvcAMT) * 10 / 100 + 0.5)
                    vp = "  " & _T("服務費") & ": " & Format(ServAmt, gAmtFmt) & _T("元")
                    PortPut(LPTport, vp & vbCrLf)

                    vp = Chr(27) & "!" & Chr(48)
                    PortPut(LPTport, vp)
                    vp = Chr(28) & "!" & Chr(12)
                    PortPut(LPTport, vp)
                    vp = "    " & _T("合計") & ": " & Format(vCountAMT + ServAmt, gAmtFmt) & _T("元")
                    PortPut(LPTport, vp & vbCrLf)
                    vp = Chr(27) & "!" & Chr(0)
                    PortPut(LPTport, vp)
                    vp = Chr(28) & "!" & Chr(0)
                    PortPut(LPTport, vp)
                Else
                    vTOTALAMT = 0
                    vDisAMT = 0
                    ' For a single-round slip the totals come from CalcOrderService, and the
                    ' values it leaves in ServAmt, vTOTALAMT and vDisAMT are printed.
                    Call CalcOrderService(vOrderDate, dbOrderH.OrderPID, dbOrderH.AreaNo, dbOrderH.TblNo, dbOrderH.TblName, ServAmt, vTOTALAMT, vDisAMT)
                    vp = "  " & _T("總消費") & ": " & Format(vTOTALAMT, gAmtFmt) & _T("元")
                    PortPut(LPTport, vp & vbCrLf)

                    vp = "  " & _T("服務費") & ": " & Format(ServAmt, gAmtFmt) & _T("元 ")
                    PortPut(LPTport, (vp & vbCrLf))
                    If vDisAMT <> 0 Then '抵扣額
                        vp = "  " & _T("抵扣額") & ": " & Format(vDisAMT, gAmtFmt) & _T("元 ")
                        PortPut(LPTport, (vp & vbCrLf))
                    End If

                    vp = Chr(27) & "!" & Chr(48)
                    PortPut(LPTport, vp)
                    vp = Chr(28) & "!" & Chr(12)
                    PortPut(LPTport, vp)
                    ' The grand total adds the deduction as it is returned: total + service +
                    ' vDisAMT.
                    mvPrintTotalAmt = vTOTALAMT + ServAmt + vDisAMT
                    vp = "    " & _T("合計") & ": " & Format(mvPrintTotalAmt, gAmtFmt) & _T("元")
                    PortPut(LPTport, vp & vbCrLf)
                    vp = Chr(27) & "!" & Chr(0)
                    PortPut(LPTport, vp)
                    vp = Chr(28) & "!" & Chr(0)
                    PortPut(LPTport, vp)
                End If
            Else
                vp = Chr(27) & "!" & Chr(48)
                PortPut(LPTport, vp)
                vp = Chr(28) & "!" & Chr(12)
                PortPut(LPTport, vp)
                ' Without service-charge printing, the subtotal is truncated and right-aligned to
                ' gPrintLen in enlarged print.
                vCountAMT = Int(vCountAMT)  '2019.11.15 ADD
                vp = FixLenRight(_T("小計") & ":" & Format(vCountAMT, gAmtFmt) & _T("元"), gPrintLen)
                PortPut(LPTport, vp & vbCrLf)
                vp = Chr(27) & "!" & Chr(0)
                PortPut(LPTport, vp)
                vp = Chr(28) & "!" & Chr(0)
                PortPut(LPTport, vp)
            End If
        End If
        '列印其他備註與建議
        vSQL = "Select * From xxCode Where CodeType = 'OrderRemark' Order By Code"
        ' Every xxCode row of type OrderRemark is printed in Code order as a footer line.
        TM_Data = goFC.Execute(vSQL)
        If TM_Data.EOF = False Then
            Do While Not TM_Data.EOF
                vp = "    " & TM_Data("Dscp") & ""
                PortPut(LPTport, vp & vbCrLf)
                TM_Data.MoveNext()
            Loop
        End If
        ' With mvChkLPTRemarkDW = "Y", the slip remark is printed under its own size setting,
        ' followed by gOPDate on a separate line. Otherwise the order's OrderDate is printed in
        ' brackets before the remark.
        If mvChkLPTRemarkDW = "Y" Then
            vp = Chr(27) & "!" & Chr(12)
            PortPut(LPTport, vp)
            vp = Chr(28) & "!" & Chr(4)
            PortPut(LPTport, vp)

            PortPut(LPTport, vbCrLf)
            vp = "" & mvSlipRemark
            PortPut(LPTport, vp & vbCrLf)

            vp = "[" & gOPDate & "]"
            PortPut(LPTport, vp & vbCrLf)
        Else
            PortPut(LPTport, vbCrLf)
            vp = "[" & dbOrderH.OrderDate & "]" & mvSlipRemark
            PortPut(LPTport, vp & vbCrLf)
        End If
        vp = Chr(27) & "!" & Chr(0)
        PortPut(LPTport, vp)
        vp = Chr(28) & "!" & Chr(0)
        PortPut(LPTport, vp)

        ' A final pair of control sequences is sent to end the slip.
        vp = Chr(27) & "d" & Chr(4)
        PortPut(LPTport, vp)
        '暫時修改20191128
        vp = Chr(27) & "i" & Chr(1)
        PortPut(LPTport, vp)
        ' This point is reached only when every step above ran without a jump or an error.
        TM_LPTorder = True
L3:
        ' Errors are ignored from here on, so a failing PortClose cannot re-enter the L4 handler.
        On Error Resume Next
        PortClose(LPTport)
        Exit Function
L4:
        ' The error is reported under the name "frmTM88II_TM_LPTorder", and control goes back to
        ' L3 to close the port.
        ErrorProc("frmTM88II_TM_LPTorder")
        GoTo L3
        Resume Next
    End Function


End Class
