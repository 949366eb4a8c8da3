' Prints one kitchen order slip for an order to an ESC/POS receipt printer and returns True only
' when the whole slip, up to the paper cut, was sent. It reads the order header from ORDERH, then
' its item rows from ORDERI (grouped or in list order), and streams text and control codes to the
' printer handle opened at the start. The header block, the item lines, the totals and the footer
' are written in that fixed order. The totals depend on the running sums built in the item loop.
' Any runtime error jumps to ERR_PROC, and every exit path goes through EXIT_PROC so the printer
' handle is closed.
Imports C1.Win.C1FlexGrid
Imports ADODB
Partial Public Class frmTM88
	Inherits System.Windows.Forms.Form

    Public Function PrintOrderESC(ByVal pvOrderPID As String, ByVal pvOrderTime As String, _
                               ByVal pvPrinter As String, Optional ByVal pvCopy As String = "", _
                               Optional ByVal pvOrderDate As String = "", _
                               Optional ByVal poFC As FitsConnection = Nothing) As Boolean
        Dim lPrinter As IntPtr
        On Error GoTo ERR_PROC
        Dim rs As FitsRS
        Dim oOH As ORDERH, sErr As String = ""
        Dim sBuf As String, sKPType As String = ""
        Dim dAmt As Object, dCheckAmt As Object, sCap As Object, sRemark As Object
        Dim dSC As Object, sOrderDate As Object, sRemarkHead As Object
        Dim sOrderTime As Object, iCount As Object, sItemType As Object, sServType As Object, sTakeOut As Object
        Dim dQty As Object, dNoSvcAmt As Object, dAmt1 As Object, sMemo1 As Object
        Dim iTmp As Object, sItemName As Object, sPrintAll As Object, sBf As Object
        Dim dOrderAmt As Integer, dDeductAmt As Integer, iTotalCount As Object
        Dim idr As Object, strTmp As Object, dbTmpQty As Object, dbTmpAmt As Object, strTmpRemark As Object, dbTmpTotAmt As Object
        Const sZero As String = "0000"
        ' The result stays False on every early exit and on errors; it is set True only after the
        ' cut command has been sent.
        PrintOrderESC = False
        ' Without a printer handle nothing can be sent, so the failure is shown to the user and
        ' the function ends before any database read.
        If Not bmBase.EP_Open(pvPrinter, lPrinter) Then
            sErr = _T("無法連接出單機") & ":" & pvPrinter
            frmMsg.ShowMsg(sErr)
            GoTo EXIT_PROC
        End If
        sOrderDate = ""
        If pvOrderDate <> "" Then sOrderDate = pvOrderDate
        oOH = New ORDERH
        ' 空白是以null比對
        vSQL = " SELECT *"
        vSQL = vSQL & " From ORDERH"
        vSQL = vSQL & " Where OrderPID = " & QuotStr(pvOrderPID)
        If sOrderDate = "" Then
            vSQL = vSQL & "   AND OPDate Is Null"
        Else
            vSQL = vSQL & "   AND OrderDate = " & QuotDate(sOrderDate)
        End If
        ' Only the first matching header row is used; with no row the user is told the order could
        ' not be read.
        rs = FitsDB.goFC.Execute(vSQL, 0)
        If rs.EOF = True Then
            sErr = _T("無法讀取點單資料")
            frmMsg.ShowMsg(sErr)
            GoTo EXIT_PROC
        End If
        oOH.AreaNo = rs.Item("AreaNo")
        oOH.CheckNo = rs.Item("CheckNo")
        oOH.CustTotal = rs.Item("CustTotal")
        oOH.OPDate = rs.Item("OPDate")
        oOH.OrderDate = rs.Item("OrderDate")
        oOH.OrderPID = rs.Item("OrderPID")
        oOH.TblName = rs.Item("TblName")
        oOH.TblNo = rs.Item("TblNo")
        oOH.TblSeq = rs.Item("TblSeq")
        oOH.UserID = rs.Item("UserID")
        ' Appending an empty string turns a null Remark into "", so the prefix test and the later
        ' empty check work on a string.
        sMemo1 = rs.Item("Remark") & ""
        ' A memo that starts with the three characters of the tables-count marker belongs to a
        ' merged-table order. Each table whose Remark equals the main-table marker followed by
        ' this order's TblName is appended, so "桌數:3" might become "桌數:3 /A2 /A3".
        If Mid(sMemo1, 1, 3) = _T("桌數") & ":" Then
            vSQL = "SELECT TblName, OrderPID, OrderAmt "
            vSQL = vSQL & " From OrderH "
            If sOrderDate = "" Then
                vSQL = vSQL & " WHERE OPDate is NULL "
            Else
                vSQL = vSQL & " WHERE OrderDate = " & QuotDate(sOrderDate)
            End If
            vSQL = vSQL & "   AND Remark = " & QuotStr(_T("主:") & oOH.TblName)
            vSQL = vSQL & " order by areano , tblno "
            rs = FitsDB.goFC.Execute(vSQL, 0)
            While Not rs.EOF
                sMemo1 = sMemo1 & " /" & rs.Item("TblName")
                rs.MoveNext()
            End While
        End If
        ' In sort mode, rows with the same round, item and remark are merged by summing Qty and
        ' Amt. ItemNo from the left-joined MenuItem drives the order, and ListNo is not selected,
        ' so the loop numbers rows itself.
        If mvChkOrderSort = "Y" Then
            vSQL = "Select i.OrderTime, i.StoreID, i.TypeNo, mi.ItemNo, i.ItemName , i.ItemType ,  i.Price , i.PriceCap, i.ServType, i.RefKPType "
            vSQL = vSQL & " , i.OrderUserID , i.Remark , Sum(Qty) as Qty , sum(Amt) as Amt "
            vSQL = vSQL & " From ORDERI i Left Join MenuItem mi "
            vSQL = vSQL & "   On i.TypeNo = mi.TypeNo and i.Itemname = mi.ItemName "
            vSQL = vSQL & " WHERE i.OrderPID = " & QuotStr(pvOrderPID)
            If sOrderDate = "" Then
                vSQL = vSQL & "   AND i.OPDate Is Null"
            Else
                vSQL = vSQL & "   AND i.OrderDate = " & QuotStr(sOrderDate)
            End If
            ' Item names ending in ".." are left out of both queries, so they never print or count
            ' toward totals.
            vSQL = vSQL & "   AND not ( itemname like '%..' ) "
            ' An empty time or the print-all setting drops the OrderTime filter, so every round of
            ' the order is listed.
            If (mvPrintOrderListAll = "Y" Or pvOrderTime = "") Then
            Else
                vSQL = vSQL & "   AND i.OrderTime = " & QuotStr(pvOrderTime)
            End If
            vSQL = vSQL & " Group by i.OrderTime, i.TypeNO, i.StoreID, mi.ItemNo, i.ItemName , i.ItemType , i.Price , i.PriceCap, i.ServType, i.RefKPType, i.OrderUserID  , i.Remark"
            vSQL = vSQL & " Order By i.OrderTime, i.TypeNO, i.StoreID, mi.ItemNo, i.ItemName , i.ItemType , i.Price , i.PriceCap, i.ServType, i.RefKPType, i.OrderUserID  , i.Remark"
        Else
            vSQL = " SELECT *"
            vSQL = vSQL & " From ORDERI"
            vSQL = vSQL & " Where OrderPID = " & QuotStr(pvOrderPID)
            If sOrderDate = "" Then
                vSQL = vSQL & "   AND OPDate Is Null"
            Else
                vSQL = vSQL & "   AND OrderDate = " & QuotStr(sOrderDate)
            End If
            vSQL = vSQL & "   AND not ( itemname like '%..' )  "
            If (mvPrintOrderListAll = "Y" Or pvOrderTime = "") Then
                ' Without a time filter the rows are ordered by FileDate and then ListNo, which
                ' keeps earlier rounds ahead of later ones.
                vSQL = vSQL & "   ORDER BY FileDate, ListNo "  '非正常點單
            Else
                vSQL = vSQL & "   AND OrderTime = " & QuotStr(pvOrderTime)
                vSQL = vSQL & "   ORDER BY ListNO"
            End If
        End If
        rs = FitsDB.goFC.Execute(vSQL, 0)
        ' An order with no printable items yields no output at all: the function returns False
        ' after closing the printer.
        If (rs.EOF = True) Then
            GoTo EXIT_PROC
        End If
        ' ESC @ resets the printer to its defaults before anything is printed. The short pause and
        ' DoEvents give the device time to settle before the next command.
        sBuf = Chr(27) & "@"
        bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
        bmBase.Pause(0.5)
        bmBase.DoEvents()
        sBuf = Chr(27) & "a" & Chr(0)
        bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
        Dim sUser As Object
        ' The staff ID printed in the header comes from the first item row, not from the header's
        ' UserID.
        sUser = rs.Item("OrderUserID") & ""
        ' A copy ("Y") keeps whatever slip number is already set. An empty time or an explicit
        ' date labels the slip as a reprint. Only a live, timed print takes a new number from
        ' GetNextXXNo, and that number falls back to 0 after the failure is logged.
        If (pvCopy <> "" AndAlso pvCopy = "Y") Then
        ElseIf pvOrderTime = "" Then
            mvPrintSNo = _T("補印明細")
        ElseIf (sOrderDate <> "") Then
            mvPrintSNo = _T("補印明細")
        Else
            If bmADODB.GetNextXXNo("O", bmBK3.gvNoByDate, mvPrintSNo, sKPType, Nothing) = False Then
                sErr = _T("點單編號錯誤") & ":" & bmBK3.gvNoByDate
                bmADODB.WriteAPLog(App.EXEName, "GetNextXXNo", sErr)
                mvPrintSNo = 0
            End If
            ' The number is zero-padded to four digits. With the hide-time setting only its last
            ' two digits follow "ON": 7 becomes "0007" and then "ON07", and 1234 becomes "ON34".
            Select Case bmBK3.gvHideTimeMark
                Case "Y"
                    mvPrintSNo = "ON" & Mid(Format(mvPrintSNo, sZero), 3, 2)
                Case Else
                    mvPrintSNo = Format(mvPrintSNo, sZero)
            End Select
        End If

        dSC = 0
        ' The enlarged ESC ! and FS ! modes plus centred alignment apply only to the table header
        ' line; both modes are reset to 0 right after it.
        sBuf = Chr(27) & "!" & Chr(48)
        bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
        sBuf = Chr(28) & "!" & Chr(12) 'font hight.
        bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
        sBuf = Chr(27) & "a" & Chr(1) 'center,left
        bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
        sTakeOut = ""
        ' An order counts as take-out when its AreaNo is 90 or more, its TblNo is 0, or its table
        ' name starts with one of the take-out or delivery prefixes.
        If Val(oOH.AreaNo) >= 90 Or oOH.TblNo = 0 Then sTakeOut = _T("外帶")
        Select Case Mid(oOH.TblName, 1, 2)
            Case _T("外帶"), _T("外賣"), _T("外送") : sTakeOut = _T("外帶")
        End Select

        ' The pickup number line is printed only for the two take-out prefixes, not for delivery
        ' names.
        If mvPrintTakeOutNo = "Y" Then
            Select Case Mid(oOH.TblName, 1, 2)
                Case _T("外帶"), _T("外賣")
                    sBuf = "      " & _T("號碼") & ": " & CStr(oOH.TblSeq) & ""
                    bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
            End Select
        End If
        '桌號, 編號
        If msPrintNoSeqNo = "Y" Then
            sBuf = _T("點單") & "> " & oOH.TblName  '桌號不訂要印編號
        Else
            If sTakeOut = "" Then
                sBuf = _T("點單") & "> " & oOH.TblName & " - " & CStr(oOH.TblSeq)
            Else
                sBuf = _T("點單") & "* " & oOH.TblName & " - " & CStr(oOH.TblSeq) & ""
            End If
            If bmBK3.gvHideTimeMark = "Y" Then
                sBuf = _T("點單") & "> " & oOH.TblName & " " & mvPrintSNo
            End If
        End If

        ' An empty order time marks any header variant as a reprint by prefixing it.
        If pvOrderTime = "" Then
            sBuf = "[" & _T("補印") & "]" & sBuf
        End If
        bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
        sBuf = Chr(27) & "!" & Chr(0) 'sys font
        bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
        sBuf = Chr(28) & "!" & Chr(0) 'font hight.
        bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
        bmBase.EP_Put(pvPrinter, lPrinter, vbCrLf)

        sBuf = Chr(27) & "a" & Chr(0)
        bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
        sBuf = ""
        bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
        ' ESC SP sets one dot of right-side character spacing before EP_SetSpace applies its own
        ' spacing.
        sBuf = Chr(27) & " " & Chr(1)
        bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
        EP_SetSpace(pvPrinter, lPrinter)
        '#備註單
        If sMemo1 <> "" Then
            sBuf = "    " & sMemo1
            bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
        End If
        '時間
        sBuf = ""
        ' Fixed-width padding keeps the staff and guest-count columns aligned. The time keeps only
        ' its first five characters, so "12:34:56" prints as "12:34".
        sBuf = sBuf & _T("人員") & ": " & FixLenLeft(sUser, 8) & "  " & _T("客數") & ": " & FixLenLeft(oOH.CustTotal, 2)
        If mvPrintOrderNoTime = "Y" Then
        Else
            sBuf = sBuf & "   " & _T("時間") & ": " & Mid(pvOrderTime, 1, 5)
        End If
        bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
        sBuf = "---------------------------------------"


        bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
        'Check Order Consist Style.
        sKPType = GetSetting("AP7", "KP", "EscP_DH", "")
        If sKPType = "Y" Then
            sBuf = Chr(27) & "!" & Chr(16) 'font type =A
            bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
            sBuf = Chr(28) & "!" & Chr(8)
            bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
            sBuf = Chr(27) & "3" & Chr(70)
            bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
        End If
        ' These sums start at zero for every call. dCheckAmt and dNoSvcAmt feed the subtotal and
        ' service charge, and iCount counts the main item lines.
        dCheckAmt = 0 : iCount = 0 : iTotalCount = 0
        sOrderTime = ""
        sPrintAll = mvPrintOrderListAll
        dNoSvcAmt = 0
        iTmp = 0
        ' In the non-sort query iTmp mirrors ListNo; in sort mode it is only a running row
        ' counter.
        Do While Not rs.EOF
            If mvChkOrderSort = "Y" Then
                iTmp = iTmp + 1
            Else
                iTmp = Val(rs.Item("ListNo") & "")
            End If
            sItemName = rs.Item("ItemName") & ""
            sItemType = rs.Item("ItemType") & ""
            dQty = Val(rs.Item("Qty") & "")
            dAmt1 = Val(rs.Item("Amt") & "")
            sCap = rs.Item("PriceCap") & ""
            sRemark = rs.Item("Remark") & ""
            sOrderTime = rs.Item("OrderTime") & ""
            sServType = rs.Item("ServType") & ""
            sRemarkHead = Mid(rs.Item("Remark") & "", 1, 2)
            ' For names ending in ")" the size caption is dropped when it is one of the two
            ' default sizes, so the line shows just the name.
            If Mid(sItemName, Len(sItemName), 1) = ")" Then
                Select Case sCap
                    Case _T("例"), _T("小") : sCap = ""
                    Case Else
                End Select
            End If
            ' A row whose remark starts with the take-out marker is treated as take-out for the
            ' service-charge exemption below, even inside a dine-in order.
            If sRemarkHead = _T("外帶") Then
                sServType = _T("外帶")
            End If

            ' When all rounds are listed, a tilde separator is printed once, before the first row
            ' of the current round. It is printed only if items from earlier rounds were already
            ' listed; otherwise the flag is just cleared.
            If sPrintAll = "Y" Then
                If sOrderTime = pvOrderTime Then
                    If iCount = 0 Then
                        sPrintAll = ""
                    Else
                        sBuf = " ~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~ "
                        bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
                        sPrintAll = ""
                    End If
                End If
            End If
            ' Names ending in "-." are skipped completely: no print, no count, no amount. The
            ' "------" row prints only a divider line.
            If Len(sItemName) > 1 AndAlso Mid(sItemName, Len(sItemName) - 1, 2) = "-." Then
                GoTo SKIP_FOR_NEXT
            ElseIf sItemName = "------" Then
                sBuf = " ------------------------------"
                bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
                GoTo SKIP_FOR_NEXT
            End If
            '加點
            Select Case sItemType
                Case "S1", "SN"
                    iCount = iCount + 1
                    iTotalCount = iTotalCount + dQty
                Case "S2", "SX"
                    iCount = iCount + 1
                    sItemName = " -" & sItemName
                    iTotalCount = iTotalCount + dQty
                Case "A1", "AN"
                    sItemName = " (" & sItemName & ")"
                Case "T1", "TN"
                    sItemName = " (" & sItemName & ")"
                Case Else
                    iTotalCount = iTotalCount + dQty
                    iCount = iCount + 1
            End Select
            ' Listed no-service types always add to the service-free amount. Other rows add only
            ' when the take-out exemption setting is on and the order or the row is take-out.
            Select Case sItemType
                Case "NS", "NI", "SN", "SX", "AN", "TN", "IA"
                    dNoSvcAmt = dNoSvcAmt + dAmt1 '外帶不加服務費
                Case Else
                    If mvTakeOutNS = "Y" Then
                        If Val(oOH.AreaNo) >= 90 Or oOH.TblNo = 0 Then
                            dNoSvcAmt = dNoSvcAmt + dAmt1
                        ElseIf sServType = _T("外帶") Then
                            dNoSvcAmt = dNoSvcAmt + dAmt1
                        End If
                    End If
            End Select


            ' The label starts with a space and joins the size caption with "-", for example "
            ' Noodles-L".
            sBf = " "
            If sCap = "" Then
                sBf = sBf & sItemName
            Else
                sBf = sBf & sItemName & "-" & sCap
            End If
            ' In sort mode the grid may hold split-off lines for this item, matched on the current
            ' label in column 0 from row 1. Each match is printed on its own line with its remark,
            ' and its quantity and amount are taken out of the grouped row. Its column 0 is then
            ' blanked so the next FindRow moves on and the loop ends.
            If (mvChkOrderSort = "Y") Then
                If fgTmp.Rows <> 1 Then
                    idr = fgTmp.FindRow(sItemName, 1, 0)
                    Do While idr >= 1
                        strTmp = fgTmp.Item(idr, 0)
                        dbTmpQty = fgTmp.Item(idr, 1)
                        dbTmpAmt = fgTmp.Item(idr, 2)
                        strTmpRemark = fgTmp.Item(idr, 3)
                        dbTmpTotAmt = fgTmp.Item(idr, 4)
                        dQty = dQty - dbTmpQty
                        dAmt1 = dAmt1 - dbTmpAmt
                        strTmp = sBf & "  x " & dbTmpQty
                        If LenB(strTmp) > 30 Then
                            sBuf = FixLenLeft(strTmp, 30)
                            If msPrintOrderNoAmt <> "Y" Then
                                sBuf = sBuf & " " & FixLenRight(dbTmpTotAmt, 7)
                            End If
                            bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
                        Else
                            sBuf = FixLenLeft(strTmp, 30)
                            If msPrintOrderNoAmt <> "Y" Then
                                sBuf = sBuf & " " & FixLenRight(dbTmpTotAmt, 7)
                            End If
                            bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
                        End If
                        sBuf = "  -> " & strTmpRemark
                        bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
                        fgTmp.Item(idr, 0) = ""
                        idr = fgTmp.FindRow(sItemName, 1, 0)
                    Loop
                End If
            End If
            ' Item lines are fitted to 30 columns, and unless amounts are hidden, a space and the
            ' amount right-aligned in 7 columns follow, giving a 38-column line.
            sBf = sBf & " x " & dQty
            If LenB(sBf) > 30 Then
                sBuf = FixLenLeft(sBf, 30)
                If msPrintOrderNoAmt <> "Y" Then
                    sBuf = sBuf & " " & FixLenRight(dAmt1, 7)
                End If
                bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
            Else
                sBuf = FixLenLeft(sBf, 30)
                If msPrintOrderNoAmt <> "Y" Then
                    sBuf = sBuf & " " & FixLenRight(dAmt1, 7)
                End If
                bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
            End If

            If sRemark <> "" Then
                sBuf = "  -> " & sRemark
                bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
            End If

            ' Only rows that reach this point add to the subtotal, using the amount left after any
            ' grid deductions.
            dCheckAmt = dCheckAmt + dAmt1 '來源資料是-.就不會有數量
SKIP_FOR_NEXT:
            rs.MoveNext()
        Loop
        ' Resetting both modes here ends the enlarged item font, so the divider and totals print
        ' at normal size.
        sBuf = Chr(27) & "!" & Chr(0) 'sys font
        bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
        sBuf = Chr(28) & "!" & Chr(0)
        bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
        sBuf = "---------------------------------------"
        bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)

        sBuf = "  [" & _T("共計") & CStr(iCount) & _T("項") & "] "
        sBuf = FixLenLeft(sBuf, 22)
        dCheckAmt = bmBK3.TrimAmtFS(dCheckAmt)
        ' With totals on, the service setting picks between a locally computed charge and
        ' CalcOrderService. Without it, only an enlarged subtotal is printed, with its fraction
        ' dropped.
        If msPrintOrderTotal = "Y" Then


            If msPrintOrderSVC = "Y" Then
                sBuf = "    " & _T("小計") & ": " & Format(dCheckAmt, gAmtFmt) & _T("元") & ""
                bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
                If mvPrintOrderListAll = "Y" Then


                    ' The charge is 10% of the non-exempt amount, rounded half up. For example
                    ' 1250 with 250 exempt gives 1000 × 10 / 100 = 100, then Int(100.5) = 100;
                    ' 1255 with nothing exempt gives Int(125.5 + 0.5) = 126.
                    dSC = Int((((dCheckAmt - dNoSvcAmt) * 10) / 100) + 0.5)
                    sBuf = "  " & _T("服務費") & ": " & Format(dSC, gAmtFmt) & _T("元") & ""
                    bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
                    sBuf = Chr(27) & "!" & Chr(48)
                    bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
                    sBuf = Chr(28) & "!" & Chr(12)
                    bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
                    sBuf = "    " & _T("合計") & ": " & Format(dCheckAmt + dSC, gAmtFmt) & _T("元") & ""
                    bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
                    sBuf = Chr(27) & "!" & Chr(0) 'sys font
                    bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
                    sBuf = Chr(28) & "!" & Chr(0)
                    bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
                Else
                    ' This path prints the order amount, service charge and deduction produced by
                    ' CalcOrderService for the whole order, not the loop's subtotal; a zero
                    ' deduction line is left out.
                    dOrderAmt = 0 : dDeductAmt = 0
                    CalcOrderService(sOrderDate, oOH.OrderPID, oOH.AreaNo, oOH.TblNo, oOH.TblName, dSC, dOrderAmt, dDeductAmt)
                    sBuf = "  " & _T("總消費") & ": " & Format(dOrderAmt, gAmtFmt) & _T("元") & ""
                    bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
                    sBuf = "  " & _T("服務費") & ": " & Format(dSC, gAmtFmt) & _T("元 ") & ""
                    bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
                    If dDeductAmt <> 0 Then
                        sBuf = "  " & _T("抵扣額") & ": " & Format(dDeductAmt, gAmtFmt) & _T("元 ") & ""
                        bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
                    End If
                    sBuf = Chr(27) & "!" & Chr(48)
                    bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
                    sBuf = Chr(28) & "!" & Chr(12)
                    bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
                    ' The grand total adds the deduction as it is, so any reduction relies on the
                    ' sign of the value returned.
                    dAmt = dOrderAmt + dSC + dDeductAmt
                    sBuf = "    " & _T("合計") & ": " & Format(dAmt, gAmtFmt) & _T("元") & ""
                    bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
                    sBuf = Chr(27) & "!" & Chr(0) 'sys font
                    bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
                    sBuf = Chr(28) & "!" & Chr(0)
                    bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
                End If
            Else
                sBuf = Chr(27) & "!" & Chr(48)
                bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
                sBuf = Chr(28) & "!" & Chr(12)
                bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
                dCheckAmt = Int(dCheckAmt)
                sBuf = FixLenRight(_T("小計") & ":" & Format(dCheckAmt, gAmtFmt) & _T("元"), TOTAL_LINE_WIDTH)
                bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
                sBuf = Chr(27) & "!" & Chr(0)
                bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
                sBuf = Chr(28) & "!" & Chr(0)
                bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
            End If
        End If
        ' Every OrderRemark code row is printed as a footer line in Code order; with none, nothing
        ' is added.
        vSQL = "Select * From xxCode Where CodeType = 'OrderRemark' Order By Code"
        rs = FitsDB.goFC.Execute(vSQL, 0)
        If Not rs.EOF Then
            Do While Not rs.EOF
                sBuf = "    " & rs("Dscp") & ""
                bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
                rs.MoveNext()
            Loop
        End If

        ' With the setting on, the slip remark is printed in an enlarged mode followed by the
        ' business date gOPDate. Otherwise a blank line is printed, then the order's own date and
        ' the remark on one line.
        If mvChkLPTRemarkDW = "Y" Then
            sBuf = Chr(27) & "!" & Chr(12)
            bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
            sBuf = Chr(28) & "!" & Chr(4)
            bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
            bmBase.EP_Put(pvPrinter, lPrinter, vbCrLf)
            sBuf = "" & mvSlipRemark
            bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
            sBuf = "[" & bmBK3.gOPDate & "]"
            bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
        Else
            bmBase.EP_Put(pvPrinter, lPrinter, vbCrLf)
            sBuf = "[" & oOH.OrderDate & "]" & mvSlipRemark
            bmBase.EP_Put(pvPrinter, lPrinter, sBuf & vbCrLf)
        End If

        ' GS V B 0 feeds the paper and then cuts it, ending the slip; success is flagged only
        ' after this.
        sBuf = Chr(29) & "VB" & Chr(0)   '切割
        bmBase.EP_Put(pvPrinter, lPrinter, sBuf)
        bmBase.DoEvents()
        PrintOrderESC = True
        GoTo EXIT_PROC
' Both normal and error paths close the printer here. On Error Resume Next keeps a failing close
' from jumping back into the error handler.
EXIT_PROC:
        On Error Resume Next
        bmBase.EP_Close(pvPrinter, lPrinter)
        Exit Function
ERR_PROC:
        ' The error is reported through ErrorProc, and the function still returns False after the
        ' printer is closed.
        bmBase.ErrorProc("PrintOrderESC")
        GoTo EXIT_PROC
        Resume Next
    End Function

End Class
