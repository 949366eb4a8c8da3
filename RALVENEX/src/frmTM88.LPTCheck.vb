' Prints one check as a customer bill on a receipt printer by sending ESC/POS control bytes and
' text lines through PortPut on the port named by the caller. TM_LPTCheck opens the port, resets
' the printer and loads the OCHECK header. When that row exists it also reads the INVOICE numbers
' and ORDERI item rows, then writes in a fixed order: a large header with table and bill number,
' staff, time and member lines, the item list, the money summary, the payment breakdown and
' closing remarks, and finally feeds and cuts the paper. Many switches with ms, mv, gv and g
' prefixes decide which lines appear. The function writes the shared fields mvPayTypeDscp,
' mvServID, mvUserID and mvOrderPID as it goes, and every exit, including a runtime error, goes
' through L4 to close the port.
Partial Public Class frmTM88
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' pvLPTport is passed to PortOpen. pvCheckNo keys the OCHECK, INVOICE, ORDERI and ORDERH
    ''' queries. pvChangeMsg is printed near the end, and only for a billed check. pvRePrintFlag,
    ''' when non-empty, is appended to the bill-number line. The untyped parameters and locals are
    ''' Object, so comparisons such as vCheckAmt &gt; 0 and the string joins below depend on late
    ''' binding.
    ''' </summary>
    Public Function TM_LPTCheck(pvLPTport, ByVal pvCheckNo, Optional pvChangeMsg = "", Optional pvRePrintFlag = "")
        ' Any runtime error jumps to L5, which reports it and then goes to L4 so the port is still
        ' closed; text already sent stays on the paper and no cut command follows.
        On Error GoTo L5
        TM_LPTCheck = False

        Dim rs As FitsRS : Dim rsH As FitsRS : Dim rsCheck As FitsRS
        Dim s, sInvHead0, sInvHead1, sInvHead2, sInvHead3 As String
        Dim sPayTypeDscp As String

        Dim cmdLine As String = "", strPrint As String = ""
        Dim nPort As IntPtr
        Dim msPrintCashier As String = ""
        Dim sInvNo As String, sCardType As String

        Dim vCheckAmt
        Dim vOrderAmt, vService, vTax, vDeduct, vDeductAmt, sRemark
        Dim vCustTotal, vCustNO, vPayType, vCheckDate

        Dim vTypeNo, vItemName, vServType, vPriceCap, vItemType
        Dim vPrice, vRefKPType, vQty, vAmt, vxAmt
        Dim vDiscount, sEntertain, vMenuRemark
        Dim sItemName, vRemark, vBillTime
        Dim vOrderPID As String = ""
        Dim vPayAmt1, vPayAmt2, vPayAmt3, vPayAmt4, vCashAmt
        Dim vVIPNo
        Dim vVIPPoint As Integer

        Dim sPayType1 As String, sPayType2 As String, sPayType3 As String, sPayType4 As String

        Dim vCustRemark

        If pvRePrintFlag = "" Then vCustRemark = "" Else vCustRemark = pvRePrintFlag

        If mvPrintCheckENG = "Y" Then

        End If

        s = ""
        ' nPort is handed to PortOpen, and L4 calls PortClose with whatever value it then holds,
        ' on every path including a failed open.
        nPort = 0
        ' On failure only a message naming the port is shown; nothing is printed and control falls
        ' through to L4.
        If PortOpen(pvLPTport, nPort, 9600, 0, 1000, 8) = False Then
            s = _T("無法開啟通訊埠", "") & ":" & pvLPTport
            frmMsg.ShowMsg(s, "", False)
        Else
            '初始化印表機
            strPrint = Chr(27) & "@"
            ' ESC @ resets the printer to its power-on modes, so size or spacing settings left by
            ' an earlier job do not carry into this bill; Pause and DoEvents run before the next
            ' bytes are sent.
            Call PortPut(nPort, strPrint)
            Pause(0.5)
            DoEvents()

            '設定靠左
            strPrint = Chr(27) & Chr(97) & Chr(0)
            ' ESC a 0 selects left justification, and no other justification is chosen later, so
            ' every column in this layout comes from padding spaces and fixed widths.
            Call PortPut(nPort, strPrint)

            ' When no OCHECK row matches, the whole ticket body is skipped: only the reset and
            ' alignment commands have been sent and no cut follows.
            vSQL = "SELECT *"
            vSQL = vSQL & " From OCHECK"
            vSQL = vSQL & " WHERE CheckNo = " & QuotStr(pvCheckNo, False)
            vSQL = vSQL & " ORDER BY CheckNo"
            rsCheck = goFC.Execute(vSQL)
            If Not rsCheck.EOF Then
                vCheckDate = rsCheck!CheckDate & ""
                vCheckAmt = Val(rsCheck!CheckAmt & "")
                vBillTime = rsCheck!BillTime & ""
                vService = Val(rsCheck!Service & "")
                vOrderAmt = Val(rsCheck!OrderAmt & "")
                vTax = Val(rsCheck!Tax & "")
                vDiscount = Val(rsCheck!Discount & "")
                vDeductAmt = Val(rsCheck!DeductAmt & "")
                ' mvServID and mvUserID are not locals, so they keep this check's staff IDs after
                ' the function returns.
                mvServID = rsCheck!ServID & "" : mvUserID = rsCheck!UserID & ""
                vRemark = rsCheck!Remark & ""
                vCustTotal = rsCheck!CustTotal & ""
                vCustNO = rsCheck!CustNO & ""
                vCashAmt = Val(rsCheck!CashAmt & "")
                vPayAmt1 = Val(rsCheck!PayAmt1 & "")
                vPayAmt2 = Val(rsCheck!PayAmt2 & "")
                vPayAmt3 = Val(rsCheck!PayAmt3 & "")
                vPayAmt4 = Val(rsCheck!PayAmt4 & "")
                vVIPNo = rsCheck!VIPNo & ""
                ' vVIPPoint stays 0 unless the member lookup further down runs and finds a CUST
                ' row; the balance lines near the end print this value.
                vVIPPoint = 0

                vPayType = rsCheck!PayType & ""
                sPayTypeDscp = ""
                ' mvPayTypeDscp is the bracketed payment label shown after the bill number. An
                ' empty PayType means cash: (現收) when CheckAmt is positive, otherwise (結帳). A
                ' PayType code is turned into its description by GetCodeDscp. If that lookup fails
                ' the label is (複式). With a positive CashAmt the cash part is added, so a
                ' description D gives (D+現金).
                If vPayType = "" Then
                    sPayTypeDscp = _T("現收", "")
                    If vCheckAmt > 0 Then
                        mvPayTypeDscp = "(" & _T("現收", "") & ")"
                    Else
                        mvPayTypeDscp = "(" & _T("結帳", "") & ")"
                    End If
                Else
                    If GetCodeDscp("PayType", vPayType, sPayTypeDscp, "", Nothing) = False Then
                        mvPayTypeDscp = "(" & _T("複式", "") & ")"
                    Else
                        If vCashAmt > 0 Then
                            mvPayTypeDscp = "(" & sPayTypeDscp & "+" & _T("現金", "") & ")"
                        Else
                            mvPayTypeDscp = "(" & sPayTypeDscp & ")"
                        End If
                    End If
                End If

                sInvNo = ""
                sCardType = ""
                ' Invoice numbers are gathered only for a check that has a BillTime, and only when
                ' msPrintCheckInvNo is Y. The same condition guards the printed invoice line
                ' further down.
                If vBillTime <> "" And _
                    msPrintCheckInvNo = "Y" Then    '列印發票號碼
                    vSQL = "Select * From INVOICE "
                    vSQL = vSQL & " WHERE CheckNo = " & QuotStr(pvCheckNo, False)
                    vSQL = vSQL & "   AND DelMark = '' "
                    vSQL = vSQL & " ORDER BY InvNo"
                    rs = goFC.Execute(vSQL)
                    ' Rows arrive in InvNo order and are joined with '/', and the card types are
                    ' joined in the same order. For example, two invoices N1 and N2 paid by cards
                    ' V and M give 'N1/N2' and 'V/M'.
                    Do Until rs.EOF
                        If sInvNo = "" Then
                            sInvNo = rs("InvNo") & ""
                            sCardType = rs("CardType") & ""
                        Else
                            sInvNo = sInvNo & "/" & rs("InvNo") & ""
                            sCardType = sCardType & "/" & rs("CardType") & ""
                        End If
                        rs.MoveNext()
                    Loop
                End If

                ' For a credit-card payment, the collected card types are appended directly after
                ' the closing bracket, so (信用卡) with cards 'V/M' becomes (信用卡)V/M.
                If sPayTypeDscp = _T("信用卡", "") Then
                    If gvInputCardType = "Y" Then
                        mvPayTypeDscp = mvPayTypeDscp & "" & sCardType
                    End If
                End If

                ' Table name, table sequence and order ID come from the first item row, or from
                ' ORDERH when the check has no items.
                Dim vTblName As String, vTblSeq As String, vPreBillID As String
                vTblName = "" : vTblSeq = "" : vPreBillID = ""
                ' Sorted mode merges identical lines of one order and table into a single row with
                ' summed Qty and Amt. The grouped rows carry no Remark column, which is why
                ' remarks are fetched by separate queries later in this mode.
                If msPrintCheckSort = "Y" Then
                    vSQL = "SELECT i.OrderPID, i.TblName, i.TblSeq, i.TypeNo "
                    vSQL = vSQL & "   , i.ItemType, i.ItemName "
                    vSQL = vSQL & "   , i.PriceType, i.PriceCap, i.ServType, i.Price, i.RefKPType "
                    vSQL = vSQL & "   , Sum(i.Qty) as Qty, Sum(i.Amt) as Amt "
                    vSQL = vSQL & " FROM ORDERI i "
                    vSQL = vSQL & " WHERE i.RefCheckNo = " & QuotStr(pvCheckNo, False)
                    ' Free rows, with a nonzero Price but a zero Amt, are left out here and listed
                    ' after the main loop in their own section.
                    vSQL = vSQL & "   AND Not (i.Price <> 0 AND i.Amt = 0 ) "
                    vSQL = vSQL & " GROUP BY i.OrderPID, i.TblName, i.TblSeq "
                    vSQL = vSQL & "   , i.TypeNo, i.ItemName"
                    vSQL = vSQL & "   , i.ItemType, i.PriceType, i.PriceCap, i.ServType, i.Price, i.RefKPType "
                    vSQL = vSQL & " ORDER BY i.OrderPID, i.TblName, i.TblSeq, i.TypeNo, i.ItemName  "
                Else
                    ' Unsorted mode takes every ORDERI row of the check on its own, in order and
                    ' entry sequence, Remark included. Free rows stay in this list and are printed
                    ' inline.
                    vSQL = "SELECT *"
                    vSQL = vSQL & " From ORDERI"
                    vSQL = vSQL & " WHERE RefCheckNo = " & QuotStr(pvCheckNo, False)
                    vSQL = vSQL & " order by OrderPID, OrderTime, ListNo"
                End If
                rs = goFC.Execute(vSQL)
                ' Seeding mvOrderPID with the first row's order ID means the merged-table marker
                ' in the loop prints only when a later row belongs to a different order.
                If Not rs.EOF Then
                    vOrderPID = rs!OrderPID & ""
                    vTblName = rs!TblName & ""
                    vTblSeq = rs!TblSeq & ""
                    mvOrderPID = vOrderPID
                Else
                    ' Fallback for a check with no item rows: table data comes from the first
                    ' ORDERH row, mvOrderPID keeps its previous value, and the item loop runs zero
                    ' times.
                    vSQL = "SELECT *"
                    vSQL = vSQL & " FROM ORDERH h "
                    vSQL = vSQL & " WHERE CheckNo = " & QuotStr(pvCheckNo, False)
                    vSQL = vSQL & " order by OrderPID "
                    rsH = goFC.Execute(vSQL)
                    If Not rsH.EOF Then
                        vOrderPID = rsH!OrderPID & ""
                        vTblName = rsH!TblName & ""
                        vTblSeq = rsH!TblSeq & ""
                    End If
                End If

                ' ESC ! 0x30 selects double height and double width for single-byte text, and FS !
                ' 12 does the same for double-byte characters, so the header lines print large.
                cmdLine = Chr(27) & "!0" : Call PortPut(nPort, cmdLine)
                cmdLine = Chr(28) & "!" & Chr(12) : Call PortPut(nPort, cmdLine)
                cmdLine = "" : Call PortPut(nPort, cmdLine)
                ' ESC SP 1 adds one dot of right-side spacing to each single-byte character.
                cmdLine = Chr(27) & " " & Chr(1) : Call PortPut(nPort, cmdLine)
                '開中間線
                Select Case gvCustApp
                    ' Customer application A1 skips GS B 1. For all others, GS B 1 turns on
                    ' white/black reverse printing for the header block, and GS B 0 turns it off
                    ' again in both branches below.
                    Case "A1"
                    Case Else
                        cmdLine = Chr(29) & Chr(66) & Chr(1) 'print dash line

                        Call PortPut(nPort, cmdLine)
                End Select

                ' The take-out number line prints only when the first two characters of the table
                ' name equal the 外帶 or 外賣 label; the table sequence is shown as the number.
                If mvPrintTakeOutNo = "Y" Then
                    Select Case Mid(vTblName, 1, 2)
                        Case _T("外帶", ""), _T("外賣", "")
                            cmdLine = "      " & _T("號碼", "") & ": " & vTblSeq & ""
                            Call PortPut(nPort, cmdLine & vbCrLf)
                    End Select
                End If

                ' With the customer-name option, gCustName prints first in the large header style.
                ' Reverse and both size modes are then cleared, a blank line is sent, and the
                ' large size is reselected for an indented table line. mvPrintCheckNoTblName Y
                ' suppresses the table line, and msPrintNoSeqNo Y drops the sequence, so table A5
                ' with sequence 2 prints 'A5-2' or just 'A5'.
                If mvPrintCheckCustName = "Y" Then
                    cmdLine = "" & gCustName & ""
                    Call PortPut(nPort, cmdLine & vbCrLf)
                    cmdLine = Chr(29) & Chr(66) & Chr(0)
                    Call PortPut(nPort, cmdLine)
                    cmdLine = Chr(27) & Chr(33) & Chr(0) 'Back to Strong 
                    Call PortPut(nPort, cmdLine)
                    cmdLine = Chr(28) & Chr(33) & Chr(0) 'Back to Strong 
                    Call PortPut(nPort, cmdLine)
                    Call PortPut(nPort, vbCrLf)

                    cmdLine = Chr(27) & "!0" : Call PortPut(nPort, cmdLine)
                    cmdLine = Chr(28) & "!" & Chr(12) : Call PortPut(nPort, cmdLine)
                    If mvPrintCheckNoTblName = "Y" Then
                    Else
                        If msPrintNoSeqNo = "Y" Then
                            cmdLine = "     " & vTblName
                            Call PortPut(nPort, cmdLine & vbCrLf)
                        Else
                            cmdLine = "     " & vTblName & "-" & vTblSeq
                            Call PortPut(nPort, cmdLine & vbCrLf)
                        End If
                    End If
                Else
                    ' Without the name option, the table line is prefixed with [帳單] and printed in
                    ' the reverse style. GS B 0 follows whether or not that line was suppressed.
                    If mvPrintCheckNoTblName = "Y" Then
                    Else
                        If msPrintNoSeqNo = "Y" Then
                            cmdLine = "[" & _T("帳單", "") & "] " & vTblName
                        Else
                            cmdLine = "[" & _T("帳單", "") & "] " & vTblName & "-" & vTblSeq
                        End If
                        Call PortPut(nPort, cmdLine & vbCrLf)
                    End If
                    cmdLine = Chr(29) & Chr(66) & Chr(0)
                    Call PortPut(nPort, cmdLine)
                End If
                ' Both branches meet here: normal size for single- and double-byte text, a blank
                ' line, and ESC 3 70, which sets the line spacing to 70 motion units for the
                ' following header lines.
                cmdLine = Chr(27) & Chr(33) & Chr(0)
                Call PortPut(nPort, cmdLine)
                cmdLine = Chr(28) & Chr(33) & Chr(0)
                Call PortPut(nPort, cmdLine)
                Call PortPut(nPort, vbCrLf)
                cmdLine = Chr(27) & Chr(51) & Chr(70)
                Call PortPut(nPort, cmdLine)


                sInvHead0 = "" : sInvHead1 = "" : sInvHead2 = "" : sInvHead3 = ""
                ' InvHead0 is always sent, as a bare line break when it is empty. InvHead1 and
                ' InvHead2 are sent only when non-empty, and InvHead3 is dropped when both of them
                ' are empty. Each value is upper-cased only when GetParamValue returns True.
                If msPrintCheckInvHead = "Y" Then
                    If goFC.GetParamValue("InvHead0", sInvHead0) = True Then
                        sInvHead0 = UCase(sInvHead0)
                    End If
                    If goFC.GetParamValue("InvHead1", sInvHead1) = True Then
                        sInvHead1 = UCase(sInvHead1)
                    End If
                    If goFC.GetParamValue("InvHead2", sInvHead2) = True Then
                        sInvHead2 = UCase(sInvHead2)
                    End If
                    If goFC.GetParamValue("InvHead3", sInvHead3) = True Then
                        sInvHead3 = UCase(sInvHead3)
                    End If
                    cmdLine = "" & sInvHead0
                    Call PortPut(nPort, cmdLine & vbCrLf)
                    If sInvHead1 <> "" Then
                        cmdLine = sInvHead1
                        Call PortPut(nPort, cmdLine & vbCrLf)
                    End If
                    If sInvHead2 <> "" Then
                        cmdLine = sInvHead2
                        Call PortPut(nPort, cmdLine & vbCrLf)
                    End If
                    If sInvHead1 & sInvHead2 = "" Then sInvHead3 = ""
                    If sInvHead3 <> "" Then
                        cmdLine = sInvHead3
                        Call PortPut(nPort, cmdLine & vbCrLf)
                    End If
                End If

                '列印帳單號
                Dim vxBillNo
                ' The short format rewrites the check number with a C marker. If the 7th character
                ' is '-', the 8th character is replaced by C, so '123456-789' becomes
                ' '123456-C89'. Otherwise the first eight characters are kept and '-C' plus the
                ' last two follow, so 'ABCDEFGH0012' becomes 'ABCDEFGH-C12'.
                If mvPrintCheckNoTime = "Y" Or gvHideTimeMark = "P" Then
                    If Mid(pvCheckNo, 7, 1) = "-" Then
                        vxBillNo = Mid(pvCheckNo, 1, 7) & "C" & Mid(pvCheckNo, 9)
                    Else
                        vxBillNo = Mid(pvCheckNo, 1, 8) & "-" & "C" & Mid(pvCheckNo, Len(pvCheckNo) - 1, 2)
                    End If
                Else
                    vxBillNo = pvCheckNo
                End If
                ' This option replaces the whole number with the bill time as HHmm plus the last
                ' character of the number built above. A bill time of 14:35 and a number ending in
                ' 2 give '14352'.
                If mvPrintCheckNoCheckNo = "Y" Then
                    vxBillNo = FormatFS(vBillTime, "HHmm") & Mid(vxBillNo, Len(vxBillNo), 1)
                End If
                ' gvHideTimeMark Y or C hides the bill-number line entirely. Otherwise the payment
                ' label is added only once BillTime is set, and the reprint tag goes last.
                If gvHideTimeMark = "Y" Or gvHideTimeMark = "C" Then
                Else
                    If vBillTime = "" Then
                        cmdLine = _T("帳單號", "") & ": " & vxBillNo
                    Else
                        cmdLine = _T("帳單號", "") & ": " & vxBillNo & " " & mvPayTypeDscp
                    End If
                    If vCustRemark <> "" Then cmdLine = cmdLine & " " & vCustRemark
                    Call PortPut(nPort, cmdLine & vbCrLf)
                End If
                ' A customer number of 16 or more characters on a non-cash check is masked down to
                ' its last four characters, so '4000123412341234' prints as [XXXX-XXXX-XXXX-1234].
                ' Shorter numbers and cash checks print in full.
                If vCustNO <> "" Then
                    If Len(vCustNO) >= 16 And vPayType <> "" Then
                        cmdLine = "[XXXX-XXXX-XXXX-" & Mid(vCustNO, Len(vCustNO) - 3, 4) & "]"
                        Call PortPut(nPort, cmdLine & vbCrLf)
                    Else
                        cmdLine = ("[" & vCustNO & "]")
                        Call PortPut(nPort, cmdLine & vbCrLf)
                    End If
                End If

                ' FixLenLeft with width 6 keeps the IDs in fixed columns. With gvInputServID Y
                ' both the server and the collector are shown; otherwise only UserID is shown, as
                ' the cashier.
                If gvInputServID = "Y" Then
                    cmdLine = _T("服務員", "") & ": " & FixLenLeft(mvServID, 6) _
                            & "      " & _T("收款", "") & ": " & FixLenLeft(mvUserID, 6)
                Else
                    cmdLine = _T("收銀員", "") & ": " & FixLenLeft(mvUserID, 6)
                End If
                Call PortPut(nPort, cmdLine & vbCrLf)

                ' mvHideTimeMark is a separate switch from gvHideTimeMark above. When it or
                ' mvPrintCheckNoTime is Y, only the guest count prints, and only if present.
                ' Otherwise the line shows gOPDate with the current clock time from Now rather
                ' than the stored BillTime, so a reprint shows the time it was printed.
                If mvHideTimeMark = "Y" Or mvPrintCheckNoTime = "Y" Then
                    If vCustTotal <> "" Then
                        cmdLine = _T("客數", "") & ":" & vCustTotal
                        Call PortPut(nPort, cmdLine & vbCrLf)
                    End If
                Else
                    If vCustTotal = "" Then
                        cmdLine = _T("印單時間", "") & ": " & gOPDate _
                                & "  " & Format(Now, "HH:mm")
                    Else
                        cmdLine = _T("印單時間", "") & ": " & gOPDate _
                                & "  " & Format(Now, "HH:mm") _
                                & "   " & _T("客數", "") & ":" & vCustTotal
                    End If
                    Call PortPut(nPort, cmdLine & vbCrLf)
                End If

                ' The basic member line holds only the number and ends with a bare line feed. With
                ' mvchkPrintVIPName Y and a matching CUST row, it is replaced by name and number,
                ' plus TPoint when gdVIPPointRate is positive. When no CUST row is found, the
                ' basic line is printed.
                If vVIPNo <> "" Then
                    cmdLine = _T("會員編號", "") & ": " & vVIPNo & vbLf
                    If mvchkPrintVIPName = "Y" Then
                        '---印VIP
                        vSQL = "select CustNo, CustName, TBonusAmt, TPoint "
                        vSQL = vSQL & " From CUST "
                        vSQL = vSQL & " Where CustNo = " & QuotStr(vVIPNo, False)
                        ' rsCheck is reused for the member query; every OCHECK value needed later
                        ' was already copied into locals above.
                        rsCheck = goFC.Execute(vSQL)
                        If Not rsCheck.EOF Then
                            If Val(gdVIPPointRate) > 0 Then
                                cmdLine = _T("會員", "") & ": " & rsCheck!CustName & "(" & vVIPNo & ")" & " " & _T("點數", "") & ":" & rsCheck!TPoint & Chr(10)
                            Else
                                cmdLine = _T("會員", "") & ": " & rsCheck!CustName & "(" & vVIPNo & ")" & vbLf
                            End If
                            ' TBonusAmt is kept for the balance lines of the summary. CInt rounds
                            ' halves to even, so 12.5 becomes 12.
                            vVIPPoint = CInt(Val(rsCheck("TBonusAmt") & ""))
                        End If
                    End If
                    Call PortPut(nPort, cmdLine)
                End If

                ' This is the same condition as the invoice query. When no INVOICE row with an
                ' empty DelMark exists, the label prints with nothing after it.
                If vBillTime <> "" And
                    msPrintCheckInvNo = "Y" Then    '列印發票號碼
                    cmdLine = _T("發票號碼", "") & ": " & sInvNo
                    Call PortPut(nPort, cmdLine & vbCrLf)
                End If
                cmdLine = Chr(27) & Chr(33) & Chr(0)
                Call PortPut(nPort, cmdLine)
                ' ESC 3 20 tightens the line spacing for the two rules and the column heading; ESC
                ' 3 70 restores the wider spacing for the item lines.
                cmdLine = Chr(27) & Chr(51) & Chr(20)
                Call PortPut(nPort, cmdLine)

                '開頭線
                cmdLine = "---------------------------------------"
                Call PortPut(nPort, cmdLine & vbCrLf)

                cmdLine = "     " & _T("品名", "") & " x " & _T("數量", "") & "                 " & _T("金額", "")
                Call PortPut(nPort, cmdLine & vbCrLf)

                cmdLine = "---------------------------------------"
                Call PortPut(nPort, cmdLine & vbCrLf)
                cmdLine = Chr(27) & Chr(51) & Chr(70)
                Call PortPut(nPort, cmdLine)

                ' vSumQty counts regular items and discount lines, but not gifts (S1, SN) or
                ' surcharges. vDeduct collects deduction amounts that feed the consumption total
                ' and the deduction line.
                Dim vSumQty
                vSumQty = 0
                vDeduct = 0
                ' Each row becomes one printed line, two when the text is too long, or is skipped
                ' through NextRec. rs is still positioned on the first item row read above.
                Do While rs.EOF = False
                    vItemName = rs("ItemName") & "" : vItemType = rs("ItemType") & ""
                    vPriceCap = rs("PriceCap") & ""
                    vPrice = Val(rs("Price") & "")
                    vTypeNo = Val(rs("TypeNo") & "")
                    vQty = Val(rs("Qty") & "")
                    vAmt = Val(rs("Amt") & "")
                    vOrderPID = rs("OrderPID") & ""
                    vRefKPType = rs("RefKPType") & ""
                    vServType = rs("ServType") & ""
                    ' A PriceCap of 例 or 小 is dropped when the item name already ends with ')', so
                    ' no '-cap' suffix is added to such names.
                    If Mid(vItemName, Len(vItemName), 1) = ")" Then
                        Select Case vPriceCap
                            Case _T("例", ""), _T("小", "") : vPriceCap = ""
                        End Select
                    End If

                    sItemName = vItemName
                    ' The service type is shown in brackets unless mvChkNoServType is Y or the
                    ' table name starts with a take-away or delivery label.
                    If vServType <> "" Then
                        If mvChkNoServType <> "Y" Then
                            Select Case Mid(vTblName, 1, 2)
                                Case _T("外賣", ""), _T("外帶", ""), _T("外送", "")
                                Case Else
                                    sItemName = sItemName & "[" & vServType & "]"
                            End Select
                        End If
                    End If
                    ' A TypeNo of 100 or more, or item type ND, marks the line with *ND.
                    If vTypeNo >= 100 Or vItemType = "ND" Then
                        sItemName = sItemName & "*ND"
                    End If
                    ' A row from a different order prints a merged-table marker with its OrderPID
                    ' and becomes the current order. This runs before the zero-quantity skip, so a
                    ' zero-quantity row can still emit the marker.
                    If vOrderPID <> mvOrderPID Then
                        cmdLine = " ." & _T("併單桌", "") & ":" & vOrderPID & "."
                        Call PortPut(nPort, cmdLine & vbCrLf)
                        mvOrderPID = vOrderPID
                    End If
                    If vQty = 0 Then GoTo NextRec

                    Select Case vItemType
                        ' Gifts: with the skip option, a zero-priced gift takes its display price
                        ' from the numeric Remark of the MenuItem row with the same name and type.
                        ' A Remark of 50 with Qty 2 gives Price 50 and Amt 100. Both assignments
                        ' sit on the single-line If, so neither changes when the Remark is 0 or
                        ' absent.
                        Case "S1", "SN"    '贈送
                            If msPrintCheckSkip = "Y" And vPrice = 0 Then
                                vMenuRemark = 0 : vSQL = "Select Remark From MenuItem"
                                vSQL = vSQL & " Where ItemName = " & QuotStr(vItemName, False)
                                vSQL = vSQL & "   And TypeNo = " & Val(vTypeNo)
                                rsH = goFC.Execute(vSQL)
                                If Not rsH.EOF Then
                                    vMenuRemark = Val(rsH("Remark") & "")
                                    If vMenuRemark > 0 Then vPrice = vMenuRemark : vAmt = vPrice * vQty
                                End If
                            End If
                        ' Discounts: with the skip option, zero-amount lines and positive-priced
                        ' lines whose name starts with '^' are skipped. Printed discounts are
                        ' indented with ' -' and counted in vSumQty.
                        Case "S2", "S3", "SX"   '折扣
                            If msPrintCheckSkip = "Y" Then
                                If Val(vAmt) = 0 Then GoTo NextRec
                                If vPrice > 0 And Mid(vItemName, 1, 1) = "^" Then GoTo NextRec
                            End If
                            sItemName = " -" & sItemName
                            vSumQty = vSumQty + vQty
                        ' Surcharges are wrapped in parentheses, skipped when their amount is zero
                        ' under the skip option, and never counted.
                        Case "A1", "T1", "AN", "TN" '加成
                            If msPrintCheckSkip = "Y" And Val(vAmt) = 0 Then GoTo NextRec
                            sItemName = " (" & sItemName & ")"
                        Case Else
                            vSumQty = vSumQty + vQty
                    End Select

                    sRemark = ""
                    ' A negative price marks a deduction. With mvChkNoDeductDetail Y, a deduction
                    ' with no RefKPType and a name not starting with 支出 is only summed into
                    ' vDeduct and is not printed.
                    If vPrice < 0 Then
                        If mvChkNoDeductDetail = "Y" Then
                            If vRefKPType = "" And Not (Mid(vItemName, 1, 2) = _T("支出", "")) Then
                                vDeduct = vDeduct + Val(vAmt)
                                GoTo NextRec
                            End If
                        End If

                        '刪除抵扣項
                        If msPrintCheckSort = "Y" Then
                            ' Sorted rows are grouped, so the underlying ORDERI rows with the same
                            ' order, name and price are read again for their remarks and amounts.
                            ' For types IA, NS, SN and SX, and only when the item is not named
                            ' exactly 支出, each row's Amt is added to vDeduct.
                            vSQL = "Select Remark, Amt "
                            vSQL = vSQL & " From ORDERI"
                            vSQL = vSQL & " WHERE RefCheckNo = " & QuotStr(pvCheckNo, False)
                            vSQL = vSQL & "   AND OrderPID = " & QuotStr(vOrderPID, False)
                            vSQL = vSQL & "   AND ItemName = " & QuotStr(vItemName, False)
                            vSQL = vSQL & "   AND Price = " & Val(vPrice)
                            vSQL = vSQL & " order by OrderTime"
                            rsH = goFC.Execute(vSQL)
                            Do While rsH.EOF = False
                                If vItemName <> _T("支出", "") Then
                                    Select Case vItemType
                                        Case "IA", "NS", "SN", "SX"    '不抵扣項
                                            vDeduct = vDeduct + Val(rsH("Amt") & "")
                                    End Select
                                End If
                                ' Remarks are concatenated with no separator, so 'A' and 'B' are
                                ' shown as [AB].
                                sRemark = sRemark & rsH("Remark")
                                rsH.MoveNext()
                            Loop
                        Else
                            ' An unsorted row is a single ORDERI row, so its own Amt and Remark
                            ' are used directly.
                            If vItemName <> _T("支出", "") Then
                                Select Case vItemType
                                    Case "IA", "NS", "SN", "SX"    '不抵扣項
                                        vDeduct = vDeduct + vAmt
                                End Select
                            End If
                            sRemark = rs("Remark") & ""
                        End If
                        If sRemark <> "" Then
                            sItemName = sItemName & "[" & sRemark & "]"
                        End If
                    Else
                        ' Remarks on non-deduction lines appear only with msPrintCheckItemRemark
                        ' Y. They are gathered the same way as for deductions but leave vDeduct
                        ' untouched.
                        If msPrintCheckItemRemark = "Y" Then
                            If msPrintCheckSort = "Y" Then
                                vSQL = "Select Remark, Amt "
                                vSQL = vSQL & " From ORDERI"
                                vSQL = vSQL & " WHERE RefCheckNo = " & QuotStr(pvCheckNo, False)
                                vSQL = vSQL & "   AND OrderPID = " & QuotStr(vOrderPID, False)
                                vSQL = vSQL & "   AND ItemName = " & QuotStr(vItemName, False)
                                vSQL = vSQL & "   AND Price = " & Val(vPrice)
                                vSQL = vSQL & " order by OrderTime"
                                rsH = goFC.Execute(vSQL)
                                Do While rsH.EOF = False
                                    sRemark = sRemark & rsH("Remark")
                                    rsH.MoveNext()
                                Loop
                            Else
                                sRemark = rs("Remark") & ""
                            End If
                            If sRemark <> "" Then
                                sItemName = sItemName & "[" & sRemark & "]"
                            End If
                        End If
                    End If

                    sEntertain = ""
                    ' A nonzero price with a zero amount is a free item, which occurs here only in
                    ' unsorted mode because the sorted query excludes such rows. The line uses the
                    ' plain vItemName, so service type, *ND and remark suffixes are not shown.
                    ' vxAmt carries the value, so Qty 2 at Price 80 prints ' x2(160)' unless
                    ' mvPrintCheckNoFreeAmt is Y.
                    If vPrice <> 0 And vAmt = 0 And vQty <> 0 Then
                        vxAmt = vQty * vPrice
                        vAmt = _T("招待", "")
                        sEntertain = ""
                        If vPriceCap = "" Then
                            sEntertain = sEntertain & vItemName
                        Else
                            sEntertain = sEntertain & vItemName & "-" & vPriceCap
                        End If
                        If mvPrintCheckNoFreeAmt = "Y" Then
                            sEntertain = sEntertain & " x" & vQty
                        Else
                            sEntertain = sEntertain & " x" & vQty & "(" & vxAmt & ")"
                        End If
                        ' When LenB gives 32 or less, FixLenLeft pads the text to width 32 so [招待]
                        ' lands in a fixed column. Longer text is sent as is, with the tag
                        ' directly after it.
                        If LenB(sEntertain) <= 32 Then
                            cmdLine = FixLenLeft(sEntertain, 32)
                            cmdLine = cmdLine & "[" & _T("招待", "") & "]"
                            Call PortPut(nPort, cmdLine & vbCrLf)
                        Else
                            cmdLine = sEntertain & "[" & _T("招待", "") & "]"
                            Call PortPut(nPort, cmdLine & vbCrLf)
                        End If
                    Else
                        ' Normal items: a 時價 cap shows the actual price in parentheses instead of
                        ' the cap name, as in 'Fish(350) x1'. Any other cap is joined with '-'.
                        If vPriceCap = "" Then
                            sEntertain = sEntertain & sItemName
                        ElseIf vPriceCap = _T("時價", "") Then
                            sEntertain = sEntertain & sItemName & "(" & vPrice & ")"
                        Else
                            sEntertain = sEntertain & sItemName & "-" & vPriceCap
                        End If
                        sEntertain = sEntertain & " x" & vQty
                        ' When LenB gives 30 or less, the text is padded to 30, followed by a
                        ' space and the amount right-aligned in 7 by FixLenRight, 38 in all.
                        ' Longer text prints alone, and the amount follows on the next line after
                        ' 31 spaces, in the column it would otherwise have had.
                        If LenB(sEntertain) <= 30 Then
                            cmdLine = FixLenLeft(sEntertain, 30)
                            cmdLine = cmdLine & " " & FixLenRight(vAmt, 7)
                            Call PortPut(nPort, cmdLine & vbCrLf)
                        Else
                            cmdLine = sEntertain
                            Call PortPut(nPort, cmdLine & vbCrLf)

                            cmdLine = Space(31) & FixLenRight(vAmt, 7)
                            Call PortPut(nPort, cmdLine & vbCrLf)
                        End If
                    End If
' Every skip lands here, so the recordset always advances; jumping past MoveNext would keep the
' loop on the same row forever.
NextRec:
                    rs.MoveNext()
                Loop
                '印未算入底價項
                If msPrintCheckSort = "Y" Then
                    ' Sorted mode's free items, excluded from the main query, are grouped by
                    ' order, name, price type, cap, service type and price. They print after the
                    ' regular items in the same [招待] layout, so two matching rows of Qty 1 at
                    ' Price 80 merge into ' x2(160)'.
                    vSQL = "SELECT i.OrderPID "
                    vSQL = vSQL & "   , i.ItemName"
                    vSQL = vSQL & "   , PriceType, PriceCap, i.ServType, i.Price "
                    vSQL = vSQL & "   , Sum(Qty) as Qty, Sum(Amt) as Amt "
                    vSQL = vSQL & " FROM ORDERI i "
                    vSQL = vSQL & " WHERE i.RefCheckNo = " & QuotStr(pvCheckNo, False)
                    vSQL = vSQL & "   AND (i.Price <> 0 AND i.Amt = 0 ) "
                    vSQL = vSQL & " GROUP BY i.OrderPID"
                    vSQL = vSQL & "   , i.ItemName"
                    vSQL = vSQL & "   , PriceType, PriceCap, i.ServType, i.Price "
                    vSQL = vSQL & " ORDER BY i.OrderPID, i.ItemName, PriceType, PriceCap, i.ServType"
                    rs = goFC.Execute(vSQL)
                    Do While rs.EOF = False
                        vItemName = rs("ItemName") & ""
                        vPriceCap = rs("PriceCap") & ""
                        vQty = Val(rs("Qty") & "")
                        vPrice = Val(rs("Price") & "")
                        vxAmt = vQty * vPrice
                        vAmt = _T("招待", "")
                        If Val(vAmt) = 0 And UCase(msPrintCashier) = "F" Then
                            vAmt = _T("招待", "")
                        End If
                        ' Groups whose quantities sum to zero are skipped.
                        If vQty = 0 Then GoTo NextRecHid
                        sEntertain = ""
                        If vPriceCap = "" Then
                            sEntertain = sEntertain & vItemName
                        Else
                            sEntertain = sEntertain & vItemName & "-" & vPriceCap
                        End If
                        If mvPrintCheckNoFreeAmt = "Y" Then
                            sEntertain = sEntertain & " x" & vQty
                        Else
                            sEntertain = sEntertain & " x" & vQty & "(" & vxAmt & ")"
                        End If
                        If LenB(sEntertain) <= 32 Then
                            cmdLine = FixLenLeft(sEntertain, 32)
                            cmdLine = cmdLine & "[" & _T("招待", "") & "]"
                            Call PortPut(nPort, cmdLine & vbCrLf)
                        Else
                            cmdLine = sEntertain & "[" & _T("招待", "") & "]"
                            Call PortPut(nPort, cmdLine & vbCrLf)
                        End If
NextRecHid:
                        rs.MoveNext()
                    Loop
                End If
                '---
                cmdLine = Chr(27) & Chr(33) & Chr(0)
                ' Both size modes go back to normal and the spacing back to 20 for the closing
                ' rule and the optional item count.
                Call PortPut(nPort, cmdLine)
                cmdLine = Chr(28) & Chr(33) & Chr(0)
                Call PortPut(nPort, cmdLine)
                cmdLine = Chr(27) & Chr(51) & Chr(20)
                Call PortPut(nPort, cmdLine)

                cmdLine = "---------------------------------------"
                Call PortPut(nPort, cmdLine & vbCrLf)
                ' The item-count switch is read with GetSetting from application AP7, section WS,
                ' key chkCountItem; the line shows vSumQty.
                If GetSetting("AP7", "WS", "chkCountItem", "") = "Y" Then
                    cmdLine = "                  <" & _T("合計", "") & ": " & vSumQty & _T("份", "") & ">"
                    Call PortPut(nPort, cmdLine & vbCrLf)
                End If
                cmdLine = Chr(27) & Chr(51) & Chr(70)
                Call PortPut(nPort, cmdLine)
                ' Deductions collected in the loop are subtracted from OrderAmt, so OrderAmt 1000
                ' with a vDeduct of -200 prints 1200. The value is formatted with gAmtFmt and
                ' right-aligned in 8.
                If vDeduct <> 0 Then
                    cmdLine = _T("消費額", "") & ": " & FixLenRight(Format(vOrderAmt - vDeduct, gAmtFmt), 8) & _T("元", "")
                    Call PortPut(nPort, cmdLine & vbCrLf)
                Else
                    cmdLine = _T("消費額", "") & ": " & FixLenRight(Format(vOrderAmt, gAmtFmt), 8) & _T("元", "")
                    Call PortPut(nPort, cmdLine & vbCrLf)
                End If
                If Val(vService) > 0 Then
                    s = FixLenRight(Format(vService, gAmtFmt), 8) & _T("元", "")
                    s = _T("服務費", "") & ": " & s & vbLf
                    Call PortPut(nPort, s)
                End If

                ' With chkPrintSalesTotal, the amount due, OrderAmt − vDeduct + Service, prints
                ' double-width using ESC ! 0x20 and FS ! 4. For example, 1000 − (−200) + 100 gives
                ' 1300. Sizes are then reset and a shorter rule follows.
                If GetSetting("AP7", "KP", "chkPrintSalesTotal", "") = "Y" Then '將應收金額和消費額印出。
                    s = Chr(27) & Chr(33) & " "     '20~Expand Line
                    Call PortPut(nPort, s)
                    s = Chr(28) & Chr(33) & Chr(4)
                    Call PortPut(nPort, s)
                    s = _T("應收金額", "") & ": " & Format(vOrderAmt - vDeduct + vService, gAmtFmt) & _T("元", "")
                    Call PortPut(nPort, s & vbCrLf)
                    s = Chr(27) & Chr(33) & Chr(0)      '0~Common Line
                    Call PortPut(nPort, s)
                    s = Chr(28) & Chr(33) & Chr(0)
                    Call PortPut(nPort, s)
                    cmdLine = "-------------------------------------"
                    Call PortPut(nPort, cmdLine & vbCrLf)
                End If

                ' The deduction line shows vDeduct as collected, labelled 扣點額 for customer
                ' application YAYA and 抵扣額 otherwise.
                If vDeduct <> 0 Then
                    If gvCustApp = "YAYA" Then
                        cmdLine = _T("扣點額", "") & ": " & FixLenRight(Format(vDeduct, gAmtFmt), 8) & _T("元", "")
                    Else
                        cmdLine = _T("抵扣額", "") & ": " & FixLenRight(Format(vDeduct, gAmtFmt), 8) & _T("元", "")
                    End If
                    Call PortPut(nPort, cmdLine & vbCrLf)
                End If

                ' The discount is shown with a leading minus. The check Remark is appended in
                ' angle brackets unless the chkNoDiscountNote switch is Y or the remark is empty.
                If Val(vDiscount) > 0 Then
                    If GetSetting("AP7", "KP", "chkNoDiscountNote", "") = "Y" Then
                        s = FixLenRight("-" & Format(vDiscount, gAmtFmt), 8) & _T("元", "")
                        s = _T("折扣額", "") & ": " & s & vbLf
                    Else
                        If vRemark = "" Then
                            s = FixLenRight("-" & Format(vDiscount, gAmtFmt), 8) & _T("元", "")
                        Else
                            s = FixLenRight("-" & Format(vDiscount, gAmtFmt), 8) & _T("元", "") _
                                & " " & " <" & vRemark & ">"
                        End If
                        s = _T("折扣額", "") & ": " & s & vbLf
                    End If
                    Call PortPut(nPort, s)
                End If

                ' mvTaxCap supplies the caption; like the other summary lines here, this one ends
                ' with a bare line feed rather than CR LF.
                If Val(vTax) > 0 Then
                    s = FixLenRight(Format(vTax, gAmtFmt), 8) & _T("元", "")
                    s = mvTaxCap & (":" & s & vbLf)
                    Call PortPut(nPort, s)
                End If

                ' DeductAmt uses the fixed '#,##0' pattern instead of gAmtFmt. With
                ' gvCustCheckType 4, the member balance vVIPPoint is appended; it shows 0 unless
                ' the CUST lookup ran, and 1,250 after a lookup that found a TBonusAmt of 1250.
                If Val(vDeductAmt) <> 0 Then
                    s = FixLenRight(Format(vDeductAmt, "#,##0"), 8) & _T("元", "") & " "
                    s = gvDeductAmtCap + ": " + s
                    If gvCustCheckType = "4" Then
                        s = s & ", " & _T("餘額", "") & ": " & Format(vVIPPoint, "#,##0")
                    End If
                    s = s & vbLf
                    Call PortPut(nPort, s)
                End If

                ' A member top-up check, recognised by a table name equal to the 會員加值 label, also
                ' shows the balance after the top-up under the same type-4 condition.
                If vTblName = _T("會員加值", "") Then
                    If gvCustCheckType = "4" Then   '過渡期
                        s = _T("加值後餘額", "") & ": " & Format(vVIPPoint, "#,##0")
                        s = s & vbLf
                        Call PortPut(nPort, s)
                    End If
                End If

                ' ESC d 1 feeds one line. The grand total CheckAmt then prints in double size,
                ' right-aligned by FixLenRight to TOTAL_LINE_WIDTH, followed by a return to normal
                ' size and a blank line.
                cmdLine = Chr(27) & "d" & Chr(1) : Call PortPut(nPort, cmdLine)
                cmdLine = Chr(27) & "!0" : Call PortPut(nPort, cmdLine)
                cmdLine = Chr(28) & "!" & Chr(12) : Call PortPut(nPort, cmdLine)
                cmdLine = _T("總金額", "") & ": " & Format(vCheckAmt, gAmtFmt) & _T("元", "")
                cmdLine = FixLenRight(cmdLine, TOTAL_LINE_WIDTH)
                Call PortPut(nPort, cmdLine & vbCrLf)
                cmdLine = Chr(27) & Chr(33) & Chr(0)      '0~Common Line
                Call PortPut(nPort, cmdLine)
                cmdLine = Chr(28) & Chr(33) & Chr(0)
                Call PortPut(nPort, cmdLine)
                Call PortPut(nPort, vbCrLf)
                '---- Print cash amount & other 
                sPayType1 = "" : sPayType2 = "" : sPayType3 = "" : sPayType4 = ""
                cmdLine = ""
                ' Split payment X always gets a breakdown. getMainPayType supplies the names of
                ' the four payment slots. Cash appears when nonzero and each slot only when
                ' positive, so cash 300 plus 700 in slot 1 prints '  (現金:300 S1:700 )', where S1
                ' is the first slot's name, with gAmtFmt applied.
                If vPayType = "X" Then
                    getMainPayType(sPayType1, sPayType2, sPayType3, sPayType4)
                    Call PortPut(nPort, "  (")
                    If vCashAmt <> 0 Then
                        cmdLine = cmdLine & _T("現金", "") & ":" & Format(vCashAmt, gAmtFmt) & " "
                    End If
                    If vPayAmt1 > 0 Then
                        cmdLine = cmdLine & sPayType1 & ":" & Format(vPayAmt1, gAmtFmt) & " "
                    End If
                    If vPayAmt2 > 0 Then
                        cmdLine = cmdLine & sPayType2 & ":" & Format(vPayAmt2, gAmtFmt) & " "
                    End If
                    If vPayAmt3 > 0 Then
                        cmdLine = cmdLine & sPayType3 & ":" & Format(vPayAmt3, gAmtFmt) & " "
                    End If
                    If vPayAmt4 > 0 Then
                        cmdLine = cmdLine & sPayType4 & ":" & Format(vPayAmt4, gAmtFmt)
                    End If
                    Call PortPut(nPort, cmdLine)
                    cmdLine = ")" & vbCrLf
                    Call PortPut(nPort, cmdLine)
                ElseIf vPayType <> "" And vCashAmt <> 0 Then
                    getMainPayType(sPayType1, sPayType2, sPayType3, sPayType4)
                    cmdLine = "  ("
                    Call PortPut(nPort, cmdLine)
                    cmdLine = ""
                    If vCashAmt <> 0 Then
                        cmdLine = cmdLine & _T("現金", "") & ":" & Format(vCashAmt, gAmtFmt) & " "
                    End If
                    If vPayAmt1 > 0 Then
                        cmdLine = cmdLine & sPayType1 & ":" & Format(vPayAmt1, gAmtFmt) & " "
                    End If
                    If vPayAmt2 > 0 Then
                        cmdLine = cmdLine & sPayType2 & ":" & Format(vPayAmt2, gAmtFmt) & " "
                    End If
                    If vPayAmt3 > 0 Then
                        cmdLine = cmdLine & sPayType3 & ":" & Format(vPayAmt3, gAmtFmt) & " "
                    End If
                    If vPayAmt4 > 0 Then
                        cmdLine = cmdLine & sPayType4 & ":" & Format(vPayAmt4, gAmtFmt)
                    End If
                    Call PortPut(nPort, cmdLine)
                    cmdLine = ")" & vbCrLf
                    Call PortPut(nPort, cmdLine)
                End If

                Dim vChangeMsg
                ' The caller's change message prints only for a billed check when
                ' msPrintCheckChange is Y; an empty message prints nothing.
                If msPrintCheckChange = "Y" And vBillTime <> "" Then
                    If pvChangeMsg = "" Then
                        vChangeMsg = ""
                    Else
                        vChangeMsg = pvChangeMsg
                    End If
                    If vChangeMsg <> "" Then
                        cmdLine = vChangeMsg & vbCrLf
                        Call PortPut(nPort, cmdLine)
                    End If
                End If

                ' A signature line with the full customer number follows the (複式) or (公司招待)
                ' labels. (複式) also results when the code lookup failed. (公司招待) arises only when
                ' GetCodeDscp returns that description and CashAmt is not positive.
                If vCustNO <> "" Then
                    If mvPayTypeDscp = "(" & _T("複式", "") & ")" Or _
                        mvPayTypeDscp = "(" & _T("公司招待", "") & ")" Then
                        cmdLine = " SIGN:[" & vCustNO & "] "
                        Call PortPut(nPort, cmdLine & vbCrLf)
                    End If
                End If

                ' With a batch key or customer check type V, a blank line and 'VIP: member/order'
                ' print. The order is the OrderPID last read from the item rows, or from ORDERH
                ' when there were none.
                If gsBatchKey <> "" Or gvCustCheckType = "V" Then   'VIP
                    cmdLine = ""
                    Call PortPut(nPort, cmdLine & vbCrLf)
                    cmdLine = "VIP: " & vVIPNo & "/" & vOrderPID
                    Call PortPut(nPort, cmdLine & vbCrLf)
                End If
                '-- Print Check EnterTime
                Dim vEnterTime
                vEnterTime = ""
                ' The seat time is the FileDate of the earliest ORDERH row of the check, shown as
                ' HH:mm.
                If mvPrintCheckEnterTime = "Y" Then '入座時間
                    vSQL = "SELECT *"
                    vSQL = vSQL & " FROM ORDERH h "
                    vSQL = vSQL & " WHERE CheckNo = " & QuotStr(pvCheckNo, False)
                    vSQL = vSQL & " order by FileDate "
                    rsH = goFC.Execute(vSQL)
                    If Not rsH.EOF Then
                        vEnterTime = "<" & _T("入座時間", "") & ":" & Format(rsH("FileDate"), "HH:mm") & ">"
                    End If
                End If
                ' With mvChkLPTRemarkDW Y, the seat time and the slip remark go on separate lines
                ' at the bottom, and an empty seat time still sends a blank line. The remark uses
                ' ESC ! 12 for emphasis and FS ! 4 for double-width double-byte text, and both
                ' modes are reset afterwards.
                If mvChkLPTRemarkDW = "Y" Then  '帳單備註置於最下方
                    cmdLine = ""
                    Call PortPut(nPort, vbCrLf)
                    cmdLine = vEnterTime
                    Call PortPut(nPort, cmdLine & vbCrLf)
                    cmdLine = Chr(27) & "!" & Chr(12) : Call PortPut(nPort, cmdLine)
                    cmdLine = Chr(28) & "!" & Chr(4) : Call PortPut(nPort, cmdLine)
                    cmdLine = mvSlipRemark
                    Call PortPut(nPort, cmdLine & vbCrLf)
                    cmdLine = Chr(27) & "!" & Chr(0) : Call PortPut(nPort, cmdLine)
                    cmdLine = Chr(28) & "!" & Chr(0) : Call PortPut(nPort, cmdLine)
                Else
                    ' Otherwise both share one line, and nothing at all, not even the spacing
                    ' line, is sent when both are empty.
                    If vEnterTime = "" And mvSlipRemark = "" Then
                    Else
                        Call PortPut(nPort, vbCrLf)
                        cmdLine = vEnterTime & "  " & mvSlipRemark
                        Call PortPut(nPort, cmdLine & vbCrLf)
                    End If
                End If
                ' Each of the four extra slip remarks gets its own indented line, and only when
                ' non-empty.
                If mvSlipRemark1 <> "" Then
                    cmdLine = "  " & mvSlipRemark1
                    Call PortPut(nPort, cmdLine & vbCrLf)
                End If
                If mvSlipRemark2 <> "" Then
                    cmdLine = "  " & mvSlipRemark2
                    Call PortPut(nPort, cmdLine & vbCrLf)
                End If
                If mvSlipRemark3 <> "" Then
                    cmdLine = "  " & mvSlipRemark3
                    Call PortPut(nPort, cmdLine & vbCrLf)
                End If
                If mvSlipRemark4 <> "" Then
                    cmdLine = "  " & mvSlipRemark4
                    Call PortPut(nPort, cmdLine & vbCrLf)
                End If

                ' FS S 0 0 clears double-byte character spacing and ESC d 4 feeds four lines
                ' before ESC i cuts the paper; this ending is reached only when the OCHECK row
                ' existed.
                cmdLine = Chr(28) & "S" & Chr(0) & Chr(0)
                Call PortPut(nPort, cmdLine)
                cmdLine = Chr(27) & "d" & Chr(4) : Call PortPut(nPort, cmdLine)
                cmdLine = Chr(27) & "i" & Chr(1) : Call PortPut(nPort, cmdLine)
            End If
        End If

L4:
        ' With errors ignored from here on, a failure in PortClose, for example after a failed
        ' open, does not stop the function from exiting normally.
        On Error Resume Next
        Call PortClose(nPort)

        Exit Function
L5:
        ' ErrorProc receives the routine name for its report, and GoTo L4 then closes the port and
        ' leaves the function.
        Call ErrorProc("TM_lptCheck")
        GoTo L4
        Resume Next
    End Function

End Class
