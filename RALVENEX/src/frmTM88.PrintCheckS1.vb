' Prints a sales check (the bill) for one check number through the `vsp` print document, or hands
' the job to `PrintCheck58mm` or `PrintCheckESC` when their registry switches are set. The flow
' runs in this order: load the OCHECK header row, optionally send a barcode through a separate
' ESC/P handle, and build the payment description and invoice list. It then picks one of three
' ORDERI queries and prints the title, header lines, item table, free items, totals, payment split
' and footer between `StartDoc` and `EndDoc`. Many form-level `mv*`/`ms*` flags decide what
' appears, and the method overwrites shared fields such as `mvCheckNo`, `mvBillTime`, `mvOrderPID`
' and `mvPayTypeDscp` as it goes. Any runtime error is routed to one handler that logs it and
' closes an open document.
Partial Public Class frmTM88
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only after the document has been ended normally. It returns False when the
    ''' printer is not installed, no OCHECK row matches, the barcode printer cannot be opened, or an
    ''' error occurs. When a registry switch sends the job to another format, that method's result
    ''' is returned instead. `pvPreview` only affects this layout. `pvChangeMsg` is printed only for
    ''' a billed check with `msPrintCheckChange` on. `pvRePrintFlag` is appended to the check-number
    ''' line of a billed check.
    ''' </summary>
    Public Function PrintCheckS1(ByVal pvCPrinter As String, ByVal pvCheckNo As String _
            , ByVal pvPreview As Boolean, Optional pvChangeMsg As String = "", Optional pvRePrintFlag As String = "") As Boolean
        ' Every runtime error below jumps to ErrorHandl, which logs it and resumes at L1000, so
        ' the result stays False unless the very end was reached.
        On Error GoTo ErrorHandl
        PrintCheckS1 = False
        Dim rsCheck As FitsRS
        Dim rsInv As FitsRS
        Dim rsData As FitsRS
        Dim sUrl As String
        Dim vsPrintCheck58mm As String
        Dim vsPrintCheckESC As String
        Dim sCheckDate As Object
        Dim iCashAmt As Decimal
        Dim sCardNo As String
        Dim iDiscount As Integer
        Dim iDeductTotal As Decimal
        Dim sBatchKey As String
        Dim sPayTypeDscp As String
        Dim sPayType As String
        Dim sCardType As String
        Dim iPayAmt1 As Decimal
        Dim iPayAmt2 As Decimal
        Dim iPayAmt3 As Decimal
        Dim iPayAmt4 As Decimal
        Dim iListTab As Decimal
        Dim sXName As String
        Dim sXTemp As String
        Dim lMainPrint As IntPtr
        Dim iLen As Integer
        Dim sPrintCheckInvHead0 As String
        Dim sPrintCheckInvHead1 As String
        Dim sPrintCheckInvHead2 As String
        Dim sPrintCheckInvHead3 As String
        Dim sInvHead As String
        Dim sOXPID As String
        Dim sTBFormat As String
        Dim sItemName As String
        Dim sItemType As String
        Dim sPriceCap As String
        Dim iPrice As Decimal
        Dim sTypeNo As String
        Dim iQty As Integer
        Dim iAmt As Decimal
        Dim sPID As String
        Dim sSrvType As String
        Dim sInvNo As String
        Dim iOrderAmtX As Decimal
        Dim sCardNo1 As String
        Dim iLogoHeight As Integer
        Dim sShowCheckNo As String
        Dim sItemCap As String
        Dim iPayCshTotal As Object
        Dim iDeductAmt As Object
        Dim iRefPrice As Decimal
        Dim sIndent As String
        Dim sCheckAmt As Decimal
        Dim sCustNo As Object
        Dim iService As Integer
        Dim iTax As Integer
        Dim iTaxTotal As Decimal
        Dim sRemark As String
        Dim sDelMark As String
        Dim dDelQty As Decimal
        Dim dDelMarkQty As Decimal
        Dim sPrefix As String
        Dim sBarCode As String
        Dim iItemIncome As Integer
        Dim iItemIncome2 As Decimal
        Dim sCardName As String
        Dim iCashCoupon As Decimal
        Dim iAmp As Object
        Dim vEnterTime As Object
        Dim vHasBatchKey As Object
        Dim sTel As String
        Dim sCustName1 As String
        Dim sXRemark As String
        Dim sAddr1 As String
        Dim sAddr2 As String
        Dim sRE1 As String
        Dim sRE As String
        Dim sCheckPrintHRemark As String
        Dim sCheckFreeRemark As String
        Dim sChangeMsg As Object
        Dim sMainPayType As String
        Dim sSecPayType As String
        Dim sThirdPayType As String
        Dim sFourPayType As String
        Dim sPrintCheckCustAddr As String

        Dim sRepString As String
        ' True only between StartDoc and EndDoc, so the cleanup at L1000 ends the document once on
        ' the error path and does nothing after a normal finish.
        Dim bDocOpen As Boolean = False

        ' Both branches leave `sRepString` equal to `pvRePrintFlag`, an empty flag staying empty.
        If pvRePrintFlag = "" Then
            sRepString = ""
        Else
            sRepString = pvRePrintFlag
        End If

        ' The 58mm switch is read first, so when both registry switches are "Y" the 58mm layout
        ' wins. Both alternate layouts are chosen before the installed-printer check and ignore
        ' `pvPreview`.
        vsPrintCheck58mm = GetSetting("AP7", "KP", "PrintCheck58mm", "")
        If vsPrintCheck58mm = "Y" Then
            PrintCheckS1 = PrintCheck58mm(pvCPrinter, pvCheckNo, pvChangeMsg, sRepString)
            Exit Function
        End If

        vsPrintCheckESC = GetSetting("AP7", "KP", "PrintCheckESC", "")
        If vsPrintCheckESC = "Y" Then
            PrintCheckS1 = PrintCheckESC(pvCPrinter, pvCheckNo, pvChangeMsg, sRepString)
            Exit Function
        End If

        sUrl = vsp.Device
        ' A missing printer only shows a message. No query runs and the function falls through to
        ' L1000 with False.
        If IsPrinterInstalled(pvCPrinter) = False Then
            vMsg = _T("沒有安裝印表機") & ":" & pvCPrinter
            frmMsg.ShowMsg(vMsg)
        Else
            vsp.Device = pvCPrinter
            vsp.Preview = IIf(pvPreview = True, True, False)

            ' Only the first matching OCHECK row is read. With no row the Else branch near the end
            ' exits with False before any document is started.
            vSQL = "SELECT * From OCHECK"
            vSQL = vSQL & " WHERE CheckNo = " & QuotStr(pvCheckNo)
            vSQL = vSQL & " ORDER BY CheckNo"
            rsCheck = goFC.Execute(vSQL)

            If Not rsCheck.EOF Then
                ' Each field is concatenated with "" so a null becomes an empty string and `Val`
                ' turns it into 0. `Service`, `Tax` and `Discount` land in Integer variables, so
                ' fractional values are rounded to the nearest even integer: 12.5 becomes 12 and
                ' 13.5 becomes 14.
                sCheckDate = rsCheck.Item("CheckDate") & ""
                mvCheckNo = rsCheck.Item("CheckNo") & ""
                sCheckAmt = Val(rsCheck.Item("CheckAmt") & "")
                mvBillTime = rsCheck.Item("BillTime") & ""
                sCustNo = rsCheck.Item("CustNO") & ""
                iService = Val(rsCheck.Item("Service") & "")
                iOrderAmtX = Val(rsCheck.Item("OrderAmt") & "")
                iTax = Val(rsCheck.Item("Tax") & "")
                iDiscount = Val(rsCheck.Item("Discount") & "")
                iDeductAmt = Val(rsCheck.Item("DeductAmt") & "")
                mvCustTotal = Val(rsCheck.Item("CustTotal") & "")
                mvServID = rsCheck.Item("ServID") & ""
                mvUserID = rsCheck.Item("UserID") & ""
                sXRemark = rsCheck.Item("Remark") & ""
                mvVIPNo = rsCheck.Item("VIPNo") & ""

                ' The barcode goes straight to the physical printer through its own handle and is
                ' closed before the `vsp` document starts, so it prints even in preview mode. The
                ' first three characters become the prefix and the text from position 5 becomes
                ' the code, skipping the fourth character: "ABC:12345" gives "ABC" and "12345".
                If mvPrintCheckBarCode <> "" Then
                    sPrefix = LeftFS(mvPrintCheckBarCode, 3)
                    sBarCode = Mid(mvPrintCheckBarCode, 5)
                    ' If the ESC/P connection fails, the function returns False with a message,
                    ' before any `vsp` document has been opened.
                    If EscP_Open(pvCPrinter, lMainPrint) = False Then
                        sMsg = _T("出單機連線錯誤") & ":" & pvCPrinter
                        frmMsg.ShowMsg(sMsg)
                        Exit Function
                    End If
                    EscBarCode(lMainPrint, sPrefix, sBarCode, sCheckAmt, pvCheckNo)
                    EscP_Close(lMainPrint)
                End If

                iCashAmt = Val(rsCheck.Item("CashAmt") & "")
                iPayAmt1 = Val(rsCheck.Item("PayAmt1") & "")
                iPayAmt2 = Val(rsCheck.Item("PayAmt2") & "")
                iPayAmt3 = Val(rsCheck.Item("PayAmt3") & "")
                iPayAmt4 = Val(rsCheck.Item("PayAmt4") & "")
                sPayType = rsCheck.Item("PayType") & ""

                ' Builds two descriptions. `sPayTypeDscp` is the plain name, used later for the
                ' credit-card test. `mvPayTypeDscp` is the bracketed form shown after the check
                ' number. An empty PayType counts as cash, and the bracketed label depends on
                ' whether the check amount is positive. A code that `GetCodeDscp` cannot resolve
                ' gets the compound-payment label. A resolved code with a positive cash amount
                ' becomes "(name+cash label)".
                sPayTypeDscp = ""
                If sPayType = "" Then
                    sPayTypeDscp = _T("現收")
                    If sCheckAmt > 0 Then
                        mvPayTypeDscp = "(" & _T("現收") & ")"
                    Else
                        mvPayTypeDscp = "(" & _T("結帳") & ")"
                    End If
                Else
                    If GetCodeDscp("PayType", sPayType, sPayTypeDscp) = False Then
                        mvPayTypeDscp = "(" & _T("複式") & ")"
                    ElseIf iCashAmt > 0 Then
                        mvPayTypeDscp = "(" & sPayTypeDscp & "+" & _T("現金") & ")"
                    Else
                        mvPayTypeDscp = "(" & sPayTypeDscp & ")"
                    End If
                End If

                sInvNo = ""
                sCardType = ""
                sCardNo1 = ""
                sBatchKey = ""
                ' When this jump is taken, `sInvNo`, `sCardType` and `sCardNo1` stay empty. The
                ' invoice line printed later tests the same two conditions, so it never shows
                ' values from a skipped lookup.
                If Not (mvBillTime <> "" And msPrintCheckInvNo = "Y") Then
                    '未結完帳時，發票號碼不顯示
                    GoTo GetChkTBL
                End If

                ' Only invoices whose DelMark is empty are collected, ordered by InvNo, so the
                ' slash-joined list below is in invoice-number order.
                vSQL = "Select * From INVOICE "
                vSQL = vSQL & " WHERE CheckNo = " & QuotStr(pvCheckNo)
                vSQL = vSQL & "   AND DelMark = '' "
                vSQL = vSQL & " ORDER BY InvNo"
                rsInv = goFC.Execute(vSQL)

                ' For each invoice, a Remark starting with "C/N:" is reduced to its last four
                ' characters: "C/N:1234567890123456" keeps "3456". Any other remark gives an empty
                ' suffix. The last non-empty BNo seen is kept in `sBatchKey`.
                While Not rsInv.EOF
                    sCardNo = rsInv.Item("Remark") & ""
                    If rsInv.Item("BNo") & "" <> "" Then
                        sBatchKey = rsInv.Item("BNo") & ""
                    End If

                    If Mid(sCardNo, 1, 4) = "C/N:" Then
                        sCardNo = Mid(sCardNo, Len(sCardNo) - 3, 4)
                    Else
                        sCardNo = ""
                    End If

                    ' The first invoice starts each list and later ones are appended after "/".
                    ' Two invoices give "AB001/AB002", and the card list keeps empty entries, for
                    ' example "3456/" when the second invoice has no card suffix.
                    If sInvNo = "" Then
                        sInvNo = rsInv.Item("InvNo") & ""
                        sCardType = rsInv.Item("CardType") & ""
                        sCardNo1 = sCardNo
                    Else
                        sInvNo = sInvNo & "/" & rsInv.Item("InvNo") & ""
                        sCardType = sCardType & "/" & rsInv.Item("CardType") & ""
                        sCardNo1 = sCardNo1 & "/" & sCardNo
                    End If
                    rsInv.MoveNext()
                End While

GetChkTBL:
                ' The card type is glued to the payment description with no separator. It is empty
                ' whenever the invoice section was skipped.
                If sPayTypeDscp = _T("信用卡") Then
                    If gvInputCardType = "Y" Then
                        mvPayTypeDscp = mvPayTypeDscp & "" & sCardType
                    End If
                End If

                ' Three ways to read the items. Mode "Y" groups rows by item identity, summing Qty
                ' and Amt, and leaves out items with a non-zero price and zero amount; those free
                ' items are printed in their own section after the table. Mode "NR" reads raw rows
                ' with positive Qty, and DelMark is subtracted in the loop. Any other mode reads
                ' every raw row. The grouped query returns no Remark or DelMark column, which is
                ' why mode "Y" fetches remarks with separate queries inside the loop.
                If msPrintCheckSort = "Y" Then
                    '有併單時，併做二筆
                    vSQL = "SELECT i.OrderPID "
                    vSQL = vSQL & "   , i.TypeNo, i.ItemName, i.ItemType "
                    vSQL = vSQL & "   , i.PriceType, i.PriceCap, i.ServType, i.RefKPType "
                    vSQL = vSQL & "   , i.Price , Sum(i.Qty) as Qty, Sum(i.Amt) as Amt "
                    vSQL = vSQL & " FROM ORDERI i "
                    vSQL = vSQL & " WHERE i.RefCheckNo = " & QuotStr(pvCheckNo)
                    vSQL = vSQL & "   AND Not (i.Price <> 0 AND i.Amt = 0 ) "
                    vSQL = vSQL & " GROUP BY i.OrderPID "
                    vSQL = vSQL & "   , i.TypeNo, i.ItemName"
                    vSQL = vSQL & "   , i.ItemType, i.PriceType, i.PriceCap, i.ServType, i.Price, i.RefKPType "
                    vSQL = vSQL & " ORDER BY i.OrderPID, i.TypeNo, i.ItemName "
                ElseIf msPrintCheckSort = "NR" Then
                    vSQL = "SELECT * "
                    vSQL = vSQL & " From ORDERI"
                    vSQL = vSQL & " WHERE RefCheckNo = " & QuotStr(pvCheckNo)
                    vSQL = vSQL & "   AND Qty > 0 "
                    vSQL = vSQL & " order by OrderPID, OrderTime, ListNo"
                Else
                    vSQL = "SELECT * "
                    vSQL = vSQL & " From ORDERI"
                    vSQL = vSQL & " WHERE RefCheckNo = " & QuotStr(pvCheckNo)
                    vSQL = vSQL & " order by OrderPID, OrderTime, ListNo"
                End If

                ' `rsInv` now holds the item rows. The first row sets `mvOrderPID`, which the
                ' merged-table check in the loop compares against. With no items the first ORDERH
                ' OrderPID is used, and if that is also missing `mvOrderPID` keeps whatever value
                ' it already had.
                rsInv = goFC.Execute(vSQL)
                If Not rsInv.EOF Then
                    mvOrderPID = rsInv.Item("OrderPID") & ""
                Else
                    vSQL = "SELECT *"
                    vSQL = vSQL & " FROM ORDERH h "
                    vSQL = vSQL & " WHERE CheckNo = " & QuotStr(pvCheckNo)
                    vSQL = vSQL & " order by OrderPID"
                    rsData = goFC.Execute(vSQL)
                    If Not rsData.EOF Then
                        mvOrderPID = rsData.Item("OrderPID") & ""
                    End If
                End If

                ' The flag is raised right after StartDoc so that any later error still ends the
                ' document in the cleanup block.
                vsp.StartDoc()
                bDocOpen = True

                ' `sOXPID` is the part of the order id before the first "-": for "A12-0305", InStr
                ' gives 4, so iLen is 3 and the result is "A12". With no dash, InStr gives 0, iLen
                ' becomes -1 and is reset to the full length. A leading dash gives iLen 0, which
                ' is also reset to the full length.
                iLen = InStr(1, mvOrderPID, "-") - 1
                If iLen < 1 Then iLen = Len(mvOrderPID)
                sOXPID = Mid(mvOrderPID, 1, iLen)

                With vsp
                    ' Sets "#" as the column separator and ";" as the row separator for every
                    ' AddTable string built below.
                    .TableSep = "#;"
                End With

                sIndent = ""
                iLogoHeight = 0
                ' Logo "Y" draws a 950 by 950 square in the top left corner and indents the title
                ' with spaces to clear it. "L" draws a 3500 by 850 banner, and iLogoHeight moves the
                ' title down by the banner height instead.
                If mvPrintCheckLogo = "Y" Then
                    With vsp
                        .X1 = 100 : .Y1 = 100 : .X2 = .X1 + 950 : .Y2 = .Y1 + 950
                        ' Both logo modes place the same picture and differ only in the rectangle
                        ' drawn.
                        .Picture = picLogo.Image
                        sIndent = "     "
                    End With
                ElseIf mvPrintCheckLogo = "L" Then
                    With vsp
                        .X1 = 100 : .Y1 = 100 : .X2 = .X1 + 3500 : .Y2 = .Y1 + 850
                        .Picture = picLogo.Image
                        sIndent = ""
                        iLogoHeight = 850
                    End With
                End If

                With vsp
                    .FontName = "Tahoma" : .LineSpacing = 110
                    .SpaceBefore = 50 : .TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterMiddle
                    ' The title starts 100 below the top margin plus the banner height, so a
                    ' banner logo of 850 pushes it down to 950 below `mvYLT`.
                    .CurrentY = mvYLT + 100 + iLogoHeight : .CurrentX = mvXLT + 200

                    ' With `mvPrintCheckNoTblName` on, only the store name can appear and the
                    ' order id is left out. Otherwise the title is the store name or the table
                    ' label, followed by the order id in one of three forms. With `msPrintNoSeqNo`
                    ' on, it is just the prefix before the dash. With `gvHideTimeMark` set to "Y",
                    ' it is the prefix plus "-C" and the last two characters, so "A12-0305" prints
                    ' as "A12-C05". Otherwise the full id is used.
                    If mvPrintCheckNoTblName = "Y" Then
                        If mvPrintCheckCustName = "Y" Then
                            .FontSize = 17 : .FontBold = True
                            .CtlText = sIndent & gCustName & vbNewLine
                        End If
                    Else
                        If mvPrintCheckCustName = "Y" Then
                            .FontSize = 17 : .FontBold = True
                            If msPrintNoSeqNo = "Y" Then
                                .CtlText = sIndent & gCustName & ":" & sOXPID & vbNewLine
                            ElseIf gvHideTimeMark = "Y" Then
                                .CtlText = sIndent & gCustName & ":" & sOXPID _
                                            & "-C" & Mid(mvOrderPID, Len(mvOrderPID) - 1, 2) _
                                            & vbNewLine
                            Else
                                .CtlText = sIndent & gCustName & ":" & mvOrderPID & vbNewLine
                            End If
                        Else
                            .FontSize = 17 : .FontBold = True
                            If msPrintNoSeqNo = "Y" Then
                                .CtlText = sIndent & _T("桌名") & ":" & sOXPID _
                                            & vbNewLine
                            ElseIf gvHideTimeMark = "Y" Then
                                .CtlText = sIndent & _T("桌次") & ":" & sOXPID _
                                            & "-C" & Mid(mvOrderPID, Len(mvOrderPID) - 1, 2) _
                                            & vbNewLine
                            Else
                                .CtlText = sIndent & _T("桌次") & ":" & mvOrderPID & vbNewLine
                            End If
                        End If
                    End If

                    ' After a square logo, the extra 300 drops the header below the picture. The
                    ' indent grows by three spaces, but it is applied only to the first
                    ' invoice-header line.
                    .CurrentY = .CurrentY + 200
                    If sIndent <> "" Then
                        .CurrentY = .CurrentY + 300 : sIndent = sIndent & "   "
                    End If
                    ' The header block uses one point less than the item font, which is set back
                    ' to `miPrintCheckFontSize` before the item rows.
                    .FontSize = miPrintCheckFontSize - 1
                    sPrintCheckInvHead0 = ""
                    sPrintCheckInvHead1 = ""
                    sPrintCheckInvHead2 = ""
                    sPrintCheckInvHead3 = ""
                    ' Each header parameter is upper-cased only when `GetParamValue` reports
                    ' success. Header 0 is always printed when this option is on, even if it is
                    ' empty, which leaves a blank line. Headers 1 to 3 are printed only when
                    ' non-empty.
                    If msPrintCheckInvHead = "Y" Then
                        If goFC.GetParamValue("InvHead0", sPrintCheckInvHead0) Then
                            sPrintCheckInvHead0 = UCase(sPrintCheckInvHead0)
                        End If
                        If goFC.GetParamValue("InvHead1", sPrintCheckInvHead1) Then
                            sPrintCheckInvHead1 = UCase(sPrintCheckInvHead1)
                        End If
                        If goFC.GetParamValue("InvHead2", sPrintCheckInvHead2) Then
                            sPrintCheckInvHead2 = UCase(sPrintCheckInvHead2)
                        End If
                        If goFC.GetParamValue("InvHead3", sPrintCheckInvHead3) Then
                            sPrintCheckInvHead3 = UCase(sPrintCheckInvHead3)
                        End If
                        sInvHead = sIndent & sPrintCheckInvHead0
                        .CtlText = sInvHead & vbNewLine
                        If sPrintCheckInvHead1 <> "" Then
                            sInvHead = sPrintCheckInvHead1
                            .CtlText = sInvHead & vbNewLine
                        End If
                        If sPrintCheckInvHead2 <> "" Then
                            sInvHead = sPrintCheckInvHead2
                            .CtlText = sInvHead & vbNewLine
                        End If
                        If sPrintCheckInvHead3 <> "" Then
                            sInvHead = sPrintCheckInvHead3
                            .CtlText = sInvHead & vbNewLine
                        End If
                    End If

                    ' When the time mark is hidden, a check number whose 7th character is "-" has
                    ' its 8th character replaced by "C": "240305-1234" becomes "240305-C234". Any
                    ' other number keeps its first 8 characters plus "-C" and its last two:
                    ' "2403051234" becomes "24030512-C34".
                    sShowCheckNo = pvCheckNo
                    If mvPrintCheckNoTime = "Y" Or gvHideTimeMark = "P" Then
                        If Mid(pvCheckNo, 7, 1) = "-" Then
                            sShowCheckNo = Mid(pvCheckNo, 1, 7) & "C" & Mid(pvCheckNo, 9)
                        Else
                            sShowCheckNo = Mid(pvCheckNo, 1, 8) & "-C" & Mid(pvCheckNo, Len(pvCheckNo) - 1, 2)
                        End If
                    End If

                    ' This runs after the rule above and overrides it. The shown number becomes
                    ' the bill time, or the current time on an unbilled check, as HHmm plus the
                    ' last character of the check number: billed at 14:07 with a number ending in
                    ' 5, it shows "14075".
                    If mvPrintCheckNoCheckNo = "Y" Then
                        If mvBillTime = "" Then
                            sShowCheckNo = Format(Now(), "HHmm") & Mid(pvCheckNo, Len(pvCheckNo), 1)
                        Else
                            sShowCheckNo = Format(CDate(mvBillTime), "HHmm") & Mid(pvCheckNo, Len(pvCheckNo), 1)
                        End If
                    End If

                    ' The print-time segment ends in spaces rather than a newline, so the user id
                    ' printed next, padded to six characters by `FixLenLeft`, shares its line.
                    ' Only the billed form adds the payment description and reprint flag after the
                    ' number.
                    If mvBillTime = "" Then           '現收
                        If msPrintCheckNoNo <> "Y" Then
                            .CtlText = _T("單號") & ":" & sShowCheckNo & vbNewLine
                        End If
                        If mvPrintCheckNoTime <> "Y" Then
                            .CtlText = _T("印單時間") & ":" & Format(Now(), "HH:mm") & "   "
                        End If
                        .CtlText = _T("人員") & ":" & FixLenLeft(mvUserID, 6) & vbNewLine
                    Else            '結帳
                        If msPrintCheckNoNo <> "Y" Then
                            .CtlText = _T("單號") & ":" & sShowCheckNo & " " & mvPayTypeDscp & "" & sRepString & vbNewLine
                        End If
                        If mvPrintCheckNoTime <> "Y" Then
                            .CtlText = _T("印單") & ":" & Format(Now(), "HH:mm") & "   "
                        End If
                        .CtlText = _T("收款") & ":" & FixLenLeft(mvUserID, 6) & vbNewLine
                    End If

                    '  列印表頭備註
                    If mvChkCheckPrintHRemark = "Y" Then
                        ' Only the remark of the first ORDERH row, by OrderPID, is printed, even
                        ' when several orders were merged into this check.
                        vSQL = "SELECT *"
                        vSQL = vSQL & " FROM ORDERH h "
                        vSQL = vSQL & " WHERE CheckNo = " & QuotStr(pvCheckNo)
                        vSQL = vSQL & " order by OrderPID"
                        rsData = goFC.Execute(vSQL)
                        If Not rsData.EOF Then
                            sCheckPrintHRemark = rsData.Item("Remark") & ""
                            .CtlText = sCheckPrintHRemark & vbNewLine
                        End If
                    End If

                    ' A customer number of 13 or more characters on a non-cash payment is masked
                    ' to its last four: "1234567812345678" prints as "[XXXX-XXXX-XXXX-5678]".
                    ' Shorter numbers, and any number on a cash check, print in full.
                    If sCustNo <> "" Then
                        If (Len(sCustNo) >= 13) And (sPayType <> "") Then
                            .CtlText = "[XXXX-XXXX-XXXX-" & Mid(sCustNo, Len(sCustNo) - 3, 4) & "]" & vbNewLine
                        Else
                            .CtlText = "[" & sCustNo & "]" & vbNewLine
                        End If
                    End If
                    .FontBold = False
                    iCashCoupon = 0
                    sCardName = ""
                    sCardNo = ""
                    ' Without a VIP number, the guest count is printed only when it is positive.
                    ' With one, the count line is always printed together with the VIP number, and
                    ' the customer name is added when `mvchkPrintVIPName` is on. `sCardNo` is
                    ' reset above because it still held the invoice card suffix, and it is
                    ' refilled here from phone and address.
                    If mvVIPNo = "" Then
                        If Val(mvCustTotal) > 0 Then
                            sXTemp = _T("客數") & ":" & mvCustTotal
                            .Paragraph = sXTemp
                        End If
                    Else
                        '  列印客戶編號
                        vSQL = "Select CustNo, CustName, TBonusAmt, Tel1, BillAddr1, BillAddr2, TPoint "
                        vSQL = vSQL & " From Cust"
                        vSQL = vSQL & " Where CustNo = " & QuotStr(mvVIPNo)
                        rsData = goFC.Execute(vSQL)
                        If Not rsData.EOF Then
                            sCardName = rsData.Item("CustName") & ""
                            iCashCoupon = Val(rsData.Item("TBonusAmt") & "")
                            sCardNo = rsData.Item("Tel1") & "." & rsData.Item("BillAddr1") & rsData.Item("BillAddr2")
                        End If

                        If mvchkPrintVIPName = "Y" Then
                            '  列印客戶姓名
                            sXTemp = _T("客數") & ":" & mvCustTotal & " (VIP: " & mvVIPNo & " " & sCardName & ")"
                        Else
                            sXTemp = _T("客數") & ":" & mvCustTotal & " (VIP:" & mvVIPNo & ")"
                        End If
                        .Paragraph = sXTemp

                        If Val(gdVIPPointRate) > 0 Or mvInvPrintPoint = "Y" Then
                            '  列印累計點數
                            If Not rsData.EOF Then
                                ' Reuses the Cust row read just above. The EOF guard skips the
                                ' points line when the VIP number has no customer record.
                                sXTemp = _T("累積點數") & ": " & rsData.Item("TPoint") & ""
                                .Paragraph = sXTemp
                            End If
                        End If
                    End If
                    ' Shows every non-deleted invoice number collected earlier, joined by "/",
                    ' followed by the card suffixes when any exist. It may be empty if the check
                    ' has no invoices.
                    If mvBillTime <> "" And msPrintCheckInvNo = "Y" Then
                        sXTemp = _T("發票號碼") & ": " & sInvNo
                        If sCardNo1 <> "" Then
                            sXTemp = sXTemp & " C/N:" & sCardNo1
                        End If
                        vsp.Paragraph = sXTemp
                    End If

                    ' The header uses widths 2150, 650 and 880, aligned left, center and right.
                    ' The item rows below use 2120, 650 and 910. Both add up to 3680, so the
                    ' columns line up under the header.
                    sTBFormat = "<2150#^650#>880"
                    .DrawLine(mvXLT, .CurrentY, mvXLT + mvWidth, .CurrentY)
                    .TableBorder = VSPrinter8Lib.TableBorderSettings.tbNone
                    sXTemp = "      " & _T("品名") & "#" & _T("數量") & "#" & _T("金額") & ";"
                    .AddTable(sTBFormat, "", sXTemp)
                    .FontBold = False
                    .DrawLine(mvXLT, .CurrentY, mvXLT + mvWidth, .CurrentY)
                    .CurrentY = .CurrentY + 100
                End With

                ' Running totals for the item loop. `iListTab` collects negative-price deduction
                ' amounts, `iPayCshTotal` deposit deductions, `iItemIncome2` amounts of RefKPType
                ' "NI" items, `iItemIncome` the item count, and `iTaxTotal` the amounts of "NT"
                ' items. All of them feed the totals section.
                iListTab = 0
                iItemIncome2 = 0

                vsp.FontSize = miPrintCheckFontSize
                vsp.TableBorder = VSPrinter8Lib.TableBorderSettings.tbNone
                sTBFormat = "2120#^650#>910"
                iPayCshTotal = 0
                iItemIncome = 0
                iDeductTotal = 0
                iTaxTotal = 0

                While Not rsInv.EOF
                    sItemName = rsInv.Item("ItemName") & ""
                    sItemType = rsInv.Item("ItemType") & ""
                    sPriceCap = rsInv.Item("PriceCap") & ""
                    iRefPrice = Val(rsInv.Item("Price") & "")
                    sTypeNo = CStr(Val(rsInv.Item("TypeNo") & ""))
                    iQty = Val(rsInv.Item("Qty") & "")
                    iAmt = Val(rsInv.Item("Amt") & "")
                    sPID = rsInv.Item("OrderPID") & ""
                    sSrvType = rsInv.Item("ServType") & ""
                    sRE = rsInv.Item("RefKPType") & ""
                    sItemCap = rsInv.Item("ItemName") & ""

                    ' In mode "NR", DelMark holds a deleted quantity. A row with Qty 3, DelMark
                    ' "1" and Price 120 prints as quantity 2, amount 240.
                    If msPrintCheckSort = "NR" Then
                        sDelMark = rsInv.Item("DelMark") & ""
                        If ValFS(sDelMark) > 0 Then
                            iQty = iQty - ValFS(sDelMark)
                            iAmt = iQty * iRefPrice
                        End If
                    End If

                    ' For an item whose name already ends in ")", two size captions are dropped so
                    ' the name is not followed by "-caption".
                    If Mid(sItemName, Len(sItemName), 1) = ")" Then
                        Select Case sPriceCap
                            Case _T("例"), _T("小")
                                sPriceCap = ""
                        End Select
                    End If
                    sXName = sItemName

                    ' The service type is shown in brackets unless disabled, or unless the first
                    ' two characters of the table id match one of the three takeout-style labels;
                    ' those three cases are empty on purpose.
                    If sSrvType <> "" Then
                        If mvChkNoServType <> "Y" Then
                            Select Case Mid(sOXPID, 1, 2)
                                Case _T("外賣")
                                Case _T("外帶")
                                Case _T("外送")
                                Case Else
                                    sXName = sXName & "[" & sSrvType & "]"
                            End Select
                        End If
                    End If

                    ' `sTypeNo` was normalised through `Val`, so "007" compares as 7. A type
                    ' number of 100 or more, or item type "ND", gets a trailing "*".
                    If ValFS(sTypeNo) >= 100 Or sItemType = "ND" Then
                        sXName = sXName & "*"
                    End If

                    ' Rows are ordered by OrderPID, so each merged order triggers exactly one
                    ' marker row, with empty quantity and amount cells. Updating `mvOrderPID`
                    ' stops repeats. The first order never gets a marker because `mvOrderPID` was
                    ' taken from the first row.
                    If sPID <> mvOrderPID Then
                        sXTemp = " ." & _T("併單桌") & ":" & sPID & ".##;"
                        vsp.AddTable(sTBFormat, "", sXTemp)
                        mvOrderPID = sPID
                    End If

                    ' Rows whose quantity ends at zero, including fully deleted "NR" rows, are
                    ' neither printed nor counted.
                    If iQty <> 0 Then
                        ' `msPrintCheckSkip` picks how set items are shown. In mode "S" the name
                        ' is parsed as "name*price": "Soup*30" with quantity 2 shows "Soup", price
                        ' 30, amount 60. This resets `sXName` from the raw name, so the service
                        ' tag and "*" added above are dropped. `iAmp` must be greater than 1, so a
                        ' name starting with "*" is not parsed. S1/SN rows are not added to the
                        ' item count.
                        Select Case sItemType
                            Case "S1", "SN"
                                Select Case msPrintCheckSkip
                                    Case "Y"
                                        ' A zero-priced set item takes its price from the MenuItem
                                        ' Remark field when that is a positive number, and its
                                        ' amount is recomputed as price times quantity.
                                        If iRefPrice = 0 Then
                                            iPrice = 0
                                            vSQL = "Select Remark From MenuItem"
                                            vSQL = vSQL & " Where ItemName = " & QuotStr(sItemName)
                                            vSQL = vSQL & "   And TypeNo = " & ValFS(sTypeNo)
                                            rsData = goFC.Execute(vSQL)
                                            If Not rsData.EOF Then
                                                iPrice = Val(rsData.Item("Remark") & "")
                                                If iPrice > 0 Then
                                                    iRefPrice = iPrice
                                                    iAmt = iRefPrice * iQty
                                                End If
                                            End If
                                        End If
                                    Case "S"
                                        iAmp = InStr(1, sItemName, "*", vbBinaryCompare)
                                        If iAmp > 1 Then
                                            sXName = Mid(sItemName, 1, iAmp - 1)
                                            iRefPrice = Val(Mid(sItemName, iAmp + 1))
                                            iAmt = iRefPrice * iQty
                                        End If
                                    Case "F"
                                        If iAmt = 0 Then GoTo NextItem
                                End Select
                            ' Set components are printed indented with " -", except in mode "S".
                            ' In mode "Y", zero-amount rows are hidden, as are positive-priced
                            ' names starting with "^". In mode "S", a component without a "*price"
                            ' part is hidden. Components that are printed add to the item count;
                            ' hidden ones jump past the count.
                            Case "S2", "S3", "SX"
                                Select Case msPrintCheckSkip
                                    Case "Y"
                                        If iAmt = 0 Then GoTo NextItem
                                        If iRefPrice > 0 And Mid(sItemName, 1, 1) = "^" Then
                                            GoTo NextItem
                                        End If
                                        sXName = " -" & sXName
                                    Case "S"
                                        iAmp = InStr(1, sItemName, "*", vbBinaryCompare)
                                        If iAmp > 1 Then
                                            sXName = Mid(sItemName, 1, iAmp - 1)
                                            iRefPrice = Val(Mid(sItemName, iAmp + 1))
                                            iAmt = iRefPrice * iQty
                                        Else
                                            GoTo NextItem
                                        End If
                                    Case "F"
                                        If iAmt = 0 Then GoTo NextItem
                                    Case Else
                                        sXName = " -" & sXName
                                End Select
                                iItemIncome = iItemIncome + iQty
                            ' Add-ons are wrapped in parentheses and never add to the item count.
                            ' In mode "S" without a "*price" part, a name starting with "^" is
                            ' hidden whatever its price, unlike mode "Y", which hides it only when
                            ' the price is positive.
                            Case "A1", "T1", "AN", "TN"
                                Select Case msPrintCheckSkip
                                    Case "S"
                                        iAmp = InStr(1, sItemName, "*", vbBinaryCompare)
                                        If iAmp > 1 Then
                                            sXName = Mid(sItemName, 1, iAmp - 1)
                                            iRefPrice = Val(Mid(sItemName, iAmp + 1))
                                            iAmt = iRefPrice * iQty
                                        Else
                                            If iAmt = 0 Then GoTo NextItem
                                            If Mid(sItemName, 1, 1) = "^" Then
                                                GoTo NextItem
                                            End If
                                        End If
                                    Case "Y"
                                        If iAmt = 0 Then GoTo NextItem
                                        If iRefPrice > 0 And Mid(sItemName, 1, 1) = "^" Then
                                            GoTo NextItem
                                        End If
                                    Case "F"
                                        If iAmt = 0 Then GoTo NextItem
                                End Select
                                sXName = " (" & sXName & ") "
                            ' Items of type "NT" feed the tax-free total printed below the check
                            ' amount and add to the item count.
                            Case "NT"
                                iTaxTotal = iTaxTotal + iAmt
                                iItemIncome = iItemIncome + iQty
                            Case Else
                                Select Case msPrintCheckSkip
                                    Case "F"
                                        If iAmt = 0 Then GoTo NextItem
                                End Select
                                iItemIncome = iItemIncome + iQty
                        End Select
                        sRemark = ""
                        ' Negative-price items are deductions. A deposit deduction is moved to
                        ' `iPayCshTotal` and not printed as a row. `iAmt` is negative here, so
                        ' `iListTab` usually ends below zero.
                        If iRefPrice < 0 Then
                            If sItemName = _T("訂金抵扣") Then
                                iPayCshTotal = iPayCshTotal + Val(iAmt)
                                GoTo NextItem
                            End If

                            ' With deduction detail turned off, a non-expense deduction of the
                            ' listed types, or one with an empty RefKPType, is only added to
                            ' `iListTab` and skipped. Any other negative row still falls through
                            ' and prints.
                            If mvChkNoDeductDetail = "Y" Then
                                '  收入
                                If sItemName <> _T("支出") Then
                                    '   標準售價商品
                                    Select Case sItemType
                                        Case "IA", "NS", "SN", "SX"
                                            iListTab = iListTab + Val(iAmt)
                                            GoTo NextItem
                                        Case Else
                                            If sRE = "" Then
                                                iListTab = iListTab + Val(iAmt)
                                                GoTo NextItem
                                            End If
                                    End Select
                                End If
                            End If

                            ' Grouped mode has no Remark column, so the remarks of the underlying
                            ' rows matching order, name and price are concatenated with no
                            ' separator, in order time, and cut to 20 characters.
                            If msPrintCheckSort = "Y" Then
                                '  收入
                                If sItemName <> _T("支出") Then
                                    '   標準售價商品
                                    Select Case sItemType
                                        Case "IA", "NS", "SN", "SX"
                                            iListTab = iListTab + Val(iAmt)
                                        Case Else
                                            If sRE = "" Then
                                                iListTab = iListTab + Val(iAmt)
                                            End If
                                    End Select
                                End If
                                vSQL = "Select Remark, Amt "
                                vSQL = vSQL & " From ORDERI"
                                vSQL = vSQL & " WHERE RefCheckNo = " & QuotStr(pvCheckNo)
                                vSQL = vSQL & "   AND OrderPID = " & QuotStr(sPID)
                                vSQL = vSQL & "   AND ItemName = " & QuotStr(sItemName)
                                vSQL = vSQL & "   AND Price = " & Val(iRefPrice)
                                vSQL = vSQL & " order by OrderTime"
                                rsData = goFC.Execute(vSQL)
                                While Not rsData.EOF
                                    sRemark = sRemark & rsData.Item("Remark")
                                    rsData.MoveNext()
                                End While
                                If Len(sRemark) > 20 Then
                                    sRemark = Mid(sRemark, 1, 20)
                                End If
                            Else
                                '  收入
                                If sItemName <> _T("支出") Then
                                    '   標準售價商品
                                    Select Case sItemType
                                        Case "IA", "NS", "SN", "SX"
                                            iListTab = iListTab + iAmt
                                        Case Else
                                            If sRE = "" Then
                                                iListTab = iListTab + iAmt
                                            End If
                                    End Select
                                End If
                                sRemark = rsInv.Item("Remark") & ""
                            End If
                        Else
                            ' Positive or zero-priced "NI" items still print in the table but are
                            ' also added to `iItemIncome2`, which is shown separately and taken
                            ' out of the consumption amount.
                            If sRE = "NI" Then
                                iItemIncome2 = iItemIncome2 + iAmt
                            End If

                            If msPrintCheckItemRemark = "Y" Then
                                ' Grouped mode reads the raw rows again. A row whose DelMark
                                ' quantity equals its Qty counts as fully deleted and its remark
                                ' is left out. The remaining remarks are joined with "/". When
                                ' `msPrintCheckItemRemark` is off, `sRemark` stays empty from the
                                ' reset above.
                                If msPrintCheckSort = "Y" Then
                                    sRemark = ""
                                    vSQL = "Select Qty, DelMark , Remark "
                                    vSQL = vSQL & " From ORDERI"
                                    vSQL = vSQL & " WHERE RefCheckNo = " & QuotStr(pvCheckNo)
                                    vSQL = vSQL & "   AND OrderPID = " & QuotStr(sPID)
                                    vSQL = vSQL & "   AND ItemName = " & QuotStr(sItemName)
                                    vSQL = vSQL & "   AND TypeNo = " & ValFS(sTypeNo)
                                    vSQL = vSQL & "   AND Price = " & ValFS(iRefPrice)
                                    vSQL = vSQL & "   AND Qty > 0 "
                                    rsData = goFC.Execute(vSQL)
                                    While Not rsData.EOF
                                        dDelQty = ValFS(rsData.Item("Qty") & "")
                                        dDelMarkQty = Val(rsData.Item("DelMark") & "")
                                        If dDelQty <> dDelMarkQty Then
                                            If sRemark = "" Then
                                                sRemark = rsData.Item("Remark") & ""
                                            Else
                                                sRemark = sRemark & "/" & rsData.Item("Remark")
                                            End If
                                        End If
                                        rsData.MoveNext()
                                    End While
                                Else
                                    sRemark = rsInv.Item("Remark") & ""
                                End If
                            End If
                        End If

                        sXTemp = ""

                        ' With no price caption, only the name is shown. The market-price caption
                        ' shows the unit price instead: "Fish(350)". Any other caption is appended
                        ' after "-".
                        If sPriceCap = "" Then
                            sXTemp = sXTemp & sXName & "#"
                        ElseIf sPriceCap = _T("時價") Then
                            sXTemp = sXTemp & sXName & "(" & iRefPrice & ")#"
                        Else
                            sXTemp = sXTemp & sXName & "-" & sPriceCap & "#"
                        End If

                        ' Quantity and amount are written unformatted, unlike the totals, which
                        ' use `gAmtFmt`.
                        sXTemp = sXTemp & iQty & "#"
                        sXTemp = sXTemp & iAmt & ";"
                        vsp.AddTable(sTBFormat, "", sXTemp)

                        If sRemark <> "" Then
                            ' The remark goes on its own single-cell row beneath the item.
                            vsp.AddTable("3000", "", "  [" & sRemark & "]")
                        End If
                    End If

' Every skip in the loop lands here, so MoveNext still runs and the loop advances past the skipped
' row.
NextItem:
                    rsInv.MoveNext()
                End While

                vsp.DrawLine(mvXLT, vsp.CurrentY, mvXLT + mvWidth, vsp.CurrentY)

                '列印點餐總樊數
                If GetSetting("AP7", "WS", "chkCountItem", "") = "Y" Then
                    ' `iItemIncome` counts only the item types that add to it above. S1/SN set
                    ' items and A1/T1/AN/TN add-ons are left out of this total.
                    sXTemp = "<" & _T("合計") & ":" & iItemIncome & _T("份") & ">"
                    vsp.Paragraph = sXTemp
                End If

                sCheckFreeRemark = ""
                If GetSetting("AP7", "KP", "chkCheckFreeRemark", "") = "Y" Then
                    sCheckFreeRemark = "Y"
                End If

                ' Free items excluded from the grouped item query are listed here unless skip mode
                ' is "F". With free remarks on, rows are also grouped by Remark, so each distinct
                ' remark gets its own row and becomes the third-column caption in place of an
                ' amount.
                If msPrintCheckSort = "Y" And msPrintCheckSkip <> "F" Then
                    '列印免費菜色
                    If sCheckFreeRemark = "Y" Then
                        vSQL = "SELECT i.OrderPID "
                        vSQL = vSQL & "   , i.ItemName"
                        vSQL = vSQL & "   , PriceType, PriceCap, i.ServType, i.Price, i.Remark "
                        vSQL = vSQL & "   , Sum(Qty) as Qty, Sum(Amt) as Amt "
                        vSQL = vSQL & " FROM ORDERI i "
                        vSQL = vSQL & " WHERE i.RefCheckNo = " & QuotStr(pvCheckNo)
                        vSQL = vSQL & "   AND (i.Price <> 0 AND i.Amt = 0 ) "
                        vSQL = vSQL & " GROUP BY i.OrderPID"
                        vSQL = vSQL & "   , i.ItemName"
                        vSQL = vSQL & "   , PriceType, PriceCap, i.ServType, i.Price, i.Remark "
                        vSQL = vSQL & " ORDER BY i.OrderPID, i.ItemName, PriceType, PriceCap, i.ServType, i.Remark"

                    Else
                        vSQL = "SELECT i.OrderPID "
                        vSQL = vSQL & "   , i.ItemName"
                        vSQL = vSQL & "   , PriceType, PriceCap, i.ServType, i.Price"
                        vSQL = vSQL & "   , Sum(Qty) as Qty, Sum(Amt) as Amt "
                        vSQL = vSQL & " FROM ORDERI i "
                        vSQL = vSQL & " WHERE i.RefCheckNo = " & QuotStr(pvCheckNo)
                        vSQL = vSQL & "   AND (i.Price <> 0 AND i.Amt = 0 ) "
                        vSQL = vSQL & " GROUP BY i.OrderPID"
                        vSQL = vSQL & "   , i.ItemName"
                        vSQL = vSQL & "   , PriceType, PriceCap, i.ServType, i.Price "
                        vSQL = vSQL & " ORDER BY i.OrderPID, i.ItemName, PriceType, PriceCap, i.ServType"
                    End If

                    rsInv = goFC.Execute(vSQL)
                    While Not rsInv.EOF
                        '菜名
                        sItemName = rsInv.Item("ItemName") & ""
                        sPriceCap = rsInv.Item("PriceCap") & ""
                        iQty = Val(rsInv.Item("Qty") & "")
                        iPrice = Val(rsInv.Item("Price") & "")
                        ' The amount is the value the item would have had: 2 at price 80 shows
                        ' "(160)" after the name. `mvPrintCheckNoFreeAmt` zeroes it, and so does a
                        ' zero or negative price, which leaves the name plain.
                        iAmt = iQty * iPrice
                        If sCheckFreeRemark = "Y" Then
                            sRemark = rsInv.Item("Remark") & ""
                        Else
                            sRemark = ""
                        End If
                        If sRemark = "" Then
                            sItemCap = _T("招待")
                        Else
                            sItemCap = sRemark
                        End If
                        If iQty <> 0 Then
                            If mvPrintCheckNoFreeAmt = "Y" Then
                                iAmt = 0
                            End If
                            sXTemp = ""
                            If sPriceCap = "" Then
                                sXTemp = sXTemp & sItemName
                            Else
                                sXTemp = sXTemp & sItemName & "-" & sPriceCap
                            End If
                            If iAmt > 0 Then
                                sXTemp = sXTemp & "(" & iAmt & ")#"
                            Else
                                sXTemp = sXTemp & "#"
                            End If
                            sXTemp = sXTemp & iQty & "#"
                            sXTemp = sXTemp & sItemCap & ";"
                            vsp.AddTable(sTBFormat, "", sXTemp)
                        End If
                        rsInv.MoveNext()
                    End While
                End If

                vsp.CurrentY = vsp.CurrentY + 100
                vsp.FontSize = 14
                vsp.FontBold = True
                vsp.TableBorder = VSPrinter8Lib.TableBorderSettings.tbNone
                vsp.TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterMiddle
                ' Totals use two right-aligned columns of 1800 and 1700 in a larger bold font.
                sTBFormat = ">1800#>1700;"

                ' With 1000 ordered and 200 of "NI" items, this shows 200 and leaves 800 as the
                ' base for consumption. The sales total below adds the 200 back.
                If iItemIncome2 <> 0 Then
                    sXTemp = _T("預代收") & ":#" & Format(iItemIncome2, gAmtFmt) & _T("元") & ";"
                    vsp.AddTable(sTBFormat, "", sXTemp, "", "", True)
                    iOrderAmtX = iOrderAmtX - iItemIncome2
                End If

                ' `iListTab` and `iPayCshTotal` are normally negative, so subtracting them adds
                ' the deductions back. With an order amount of 400 and a deduction of -100,
                ' consumption prints as 500 and the deduction is listed separately.
                If iListTab + iPayCshTotal <> 0 Then
                    sXTemp = _T("消費額") & ":#" & Format(iOrderAmtX - iListTab - iPayCshTotal, gAmtFmt) & _T("元") & ";"
                    vsp.AddTable(sTBFormat, "", sXTemp, "", "", True)
                Else
                    sXTemp = _T("消費額") & ":#" & Format(iOrderAmtX, gAmtFmt) & _T("元") & ";"
                    vsp.AddTable(sTBFormat, "", sXTemp, "", "", True)
                End If
                If Val(iService) > 0 Then
                    sXTemp = _T("服務費") & ":#" & Format(iService, gAmtFmt) & _T("元") & ";"
                    vsp.AddTable(sTBFormat, "", sXTemp, "", "", True)
                End If
                ' The discount label depends on the check remark. `chkNoDiscountNote`, or an empty
                ' remark, gives the plain label. A remark longer than 3 characters replaces the
                ' label: "(Staff10)". A remark of 1 to 3 characters is added after it: label
                ' ":(VIP)".
                If Val(iDiscount) > 0 Then
                    If GetSetting("AP7", "KP", "chkNoDiscountNote", "") = "Y" Then
                        sXTemp = _T("折扣") & ":#-" & Format(iDiscount, gAmtFmt) & _T("元") & ";"
                    ElseIf Len(sXRemark) > 3 Then
                        sXTemp = "(" & sXRemark & ")#-" & Format(iDiscount, gAmtFmt) & _T("元") & ";"
                    ElseIf sXRemark = "" Then
                        sXTemp = _T("折扣") & ":#-" & Format(iDiscount, gAmtFmt) & _T("元") & ";"
                    Else
                        sXTemp = _T("折扣") & ":(" & sXRemark & ")#-" & Format(iDiscount, gAmtFmt) & _T("元") & ";"
                    End If
                    vsp.AddTable(sTBFormat, "", sXTemp, "", "", True)
                End If

                If GetSetting("AP7", "KP", "chkPrintSalesTotal", "") = "Y" Then
                    ' With 800 left after removing 200 of "NI" items, a discount of 50 and service
                    ' of 100, and no deductions, the total is 800 + 200 - 50 + 100 = 1250. Tax and
                    ' the deduct amount are not part of this figure.
                    sXTemp = "  " & _T("合計") & ":#" & Format(iOrderAmtX + iItemIncome2 - iDiscount - iListTab - iPayCshTotal + iService, gAmtFmt) & _T("元") & ";"
                    vsp.TableBorder = VSPrinter8Lib.TableBorderSettings.tbTop
                    vsp.AddTable(sTBFormat, "", sXTemp, "", "", True)
                    vsp.TableBorder = VSPrinter8Lib.TableBorderSettings.tbNone
                End If

                If iListTab <> 0 Then
                    sXTemp = _T("抵扣額") & ":#" & Format(iListTab, gAmtFmt) & _T("元") & ";"
                    vsp.AddTable(sTBFormat, "", sXTemp, "", "", True)
                End If
                If iPayCshTotal <> 0 Then
                    sXTemp = _T("訂金抵扣") & ":#" & Format(iPayCshTotal, gAmtFmt) & _T("元") & ";"
                    vsp.AddTable(sTBFormat, "", sXTemp, "", "", True)
                End If
                ' `mvTaxCap` is used as the whole label, with no colon added.
                If Val(iTax) > 0 Then
                    sXTemp = mvTaxCap & "#" & Format(iTax, gAmtFmt) & _T("元") & ";"
                    vsp.AddTable(sTBFormat, "", sXTemp, "", "", True)
                End If
                If Val(iDeductAmt) <> 0 Then
                    sXTemp = gvDeductAmtCap & "#-" & Format(iDeductAmt, gAmtFmt) & _T("元") & ";"
                    vsp.AddTable(sTBFormat, "", sXTemp, "", "", True)
                    If gvCustCheckType = "4" Then
                        '不列印找零資訊
                    End If
                End If
                If sOXPID = _T("會員加值") Then
                    If gvCustCheckType = "4" Then
                        '不列印找零資訊
                    End If
                End If
                ' The check amount comes straight from OCHECK and is not recomputed from the lines
                ' printed above.
                vsp.TableBorder = VSPrinter8Lib.TableBorderSettings.tbTop
                sXTemp = _T("結帳額") & ":#" & Format(sCheckAmt, gAmtFmt) & _T("元") & ";"
                vsp.AddTable(sTBFormat, "", sXTemp, "", "", True)
                vsp.TableBorder = VSPrinter8Lib.TableBorderSettings.tbNone
                ' With a check amount of 1000 and 150 of "NT" items, this prints 150 as tax-free
                ' and 850 as taxable.
                If mvPrintCheckNTAmt = "Y" Then
                    sXTemp = _T("免稅金額") & ": " & iTaxTotal & ", " & _T("應稅") & ": " & (sCheckAmt - iTaxTotal)
                    vsp.FontSize = 11
                    vsp.CurrentX = mvXLT + 50 : vsp.CurrentY = vsp.CurrentY + 50
                    vsp.Paragraph = sXTemp
                End If

                '列印信用卡付款金額
                sMainPayType = ""
                sSecPayType = ""
                sThirdPayType = ""
                sFourPayType = ""
                ' Pay type "X" always prints the split. Any other non-cash type prints it only
                ' when part of the bill was cash. `getMainPayType` is given the four caption
                ' variables that label PayAmt1 to PayAmt4. Cash shows whenever non-zero, the other
                ' amounts only when positive: cash 300 and PayAmt1 700 give "(cash:300 main:700
                ' )".
                If sPayType = "X" Then
                    getMainPayType(sMainPayType, sSecPayType, sThirdPayType, sFourPayType)
                    sXTemp = "("
                    If iCashAmt <> 0 Then
                        sXTemp = sXTemp & _T("現金") & ":" & Format(iCashAmt, "#,##0") & " "
                    End If
                    If iPayAmt1 > 0 Then sXTemp = sXTemp & sMainPayType & ":" & Format(iPayAmt1, "#,##0") & " "
                    If iPayAmt2 > 0 Then sXTemp = sXTemp & sSecPayType & ":" & Format(iPayAmt2, "#,##0") & " "
                    If iPayAmt3 > 0 Then sXTemp = sXTemp & sThirdPayType & ":" & Format(iPayAmt3, "#,##0") & " "
                    If iPayAmt4 > 0 Then sXTemp = sXTemp & sFourPayType & ":" & Format(iPayAmt4, "#,##0")
                    sXTemp = sXTemp & ")"
                    vsp.FontSize = 11
                    vsp.CurrentX = mvXLT + 50 : vsp.CurrentY = vsp.CurrentY + 50
                    vsp.Paragraph = sXTemp
                ElseIf sPayType <> "" And iCashAmt <> 0 Then
                    getMainPayType(sMainPayType, sSecPayType, sThirdPayType, sFourPayType)
                    sXTemp = "("
                    If iCashAmt <> 0 Then
                        sXTemp = sXTemp & _T("現金") & ":" & Format(iCashAmt, "#,##0") & " "
                    End If
                    If iPayAmt1 > 0 Then sXTemp = sXTemp & sMainPayType & ":" & Format(iPayAmt1, "#,##0") & " "
                    If iPayAmt2 > 0 Then sXTemp = sXTemp & sSecPayType & ":" & Format(iPayAmt2, "#,##0") & " "
                    If iPayAmt3 > 0 Then sXTemp = sXTemp & sThirdPayType & ":" & Format(iPayAmt3, "#,##0") & " "
                    If iPayAmt4 > 0 Then sXTemp = sXTemp & sFourPayType & ":" & Format(iPayAmt4, "#,##0")
                    sXTemp = sXTemp & ")"
                    vsp.FontSize = 11
                    vsp.CurrentX = mvXLT + 50 : vsp.CurrentY = vsp.CurrentY + 50
                    vsp.Paragraph = sXTemp
                End If

                ' The change message prints only on a billed check with the option on, and
                ' `sChangeMsg` is simply `pvChangeMsg`.
                If msPrintCheckChange = "Y" And mvBillTime <> "" Then
                    '  列印找零資訊
                    If pvChangeMsg = "" Then
                        sChangeMsg = ""
                    Else
                        sChangeMsg = pvChangeMsg
                    End If
                    If sChangeMsg <> "" Then
                        vsp.Paragraph = sChangeMsg
                    End If
                End If
                vsp.FontBold = True
                vsp.TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterMiddle
                vsp.FontSize = 10
                vsp.CurrentY = vsp.CurrentY + 250
                vsp.FontSize = 10

                ' The extra 100 gap before the footer remarks is added only when the first remark
                ' exists. Each remark prints on its own line with a leading space.
                If mvSlipRemark1 <> "" Then
                    vsp.CurrentY = vsp.CurrentY + 100
                    vsp.Paragraph = " " & mvSlipRemark1
                End If
                If mvSlipRemark2 <> "" Then
                    vsp.Paragraph = " " & mvSlipRemark2
                End If

                If mvSlipRemark3 <> "" Then
                    vsp.Paragraph = " " & mvSlipRemark3
                End If

                If mvSlipRemark4 <> "" Then
                    vsp.Paragraph = " " & mvSlipRemark4
                End If
                vsp.CurrentY = vsp.CurrentY + 100

                vsp.FontSize = 10

                vEnterTime = ""
                '  到店時間
                If mvPrintCheckEnterTime = "Y" Then
                    ' The seating time is the earliest ORDERH FileDate of the check. It shares one
                    ' line with `mvSlipRemark`, and that line is printed even when both are empty.
                    vSQL = "SELECT *"
                    vSQL = vSQL & " FROM ORDERH h "
                    vSQL = vSQL & " WHERE CheckNo = " & QuotStr(pvCheckNo)
                    vSQL = vSQL & " order by FileDate "
                    rsData = goFC.Execute(vSQL)
                    If Not rsData.EOF Then
                        vEnterTime = "<" & _T("入座時間") & ":" & FormatFS(rsData.Item("FileDate"), "HH:mm") & ">"
                    End If
                End If

                vsp.CurrentX = mvXLT + 50
                vsp.FontBold = False
                vsp.FontSize = 10
                vsp.Paragraph = vEnterTime & " " & mvSlipRemark

                If gsBatchKey <> "" Then
                    vHasBatchKey = 1
                End If

                If mvVIPNo <> "" Then
                    '  列印顧客資訊
                    sPrintCheckCustAddr = goFC.Param("PrintCheckCustAddr", "")
                    ' `rsCheck` and `sRE` are reused here. Once the option is on, all four
                    ' customer lines print, with empty values when the VIP number has no Cust row.
                    If sPrintCheckCustAddr = "Y" Then
                        sTel = "" : sAddr1 = "" : sAddr2 = ""
                        sCustName1 = "" : sRE = "" : sRE1 = ""
                        vSQL = "Select CUSTNO, CUSTNAME, Tel1 , BillAddr1 , BillAddr2, Remark, Remark1 From Cust "
                        vSQL = vSQL & " Where CustNo = " & QuotStr(mvVIPNo)
                        rsCheck = goFC.Execute(vSQL)
                        If Not rsCheck.EOF Then
                            sCustName1 = rsCheck.Item("CustName") & ""
                            sTel = rsCheck.Item("Tel1") & ""
                            sAddr1 = rsCheck.Item("BillAddr1") & ""
                            sAddr2 = rsCheck.Item("BillAddr2") & ""
                            sRE1 = rsCheck.Item("Remark1") & ""
                            sRE = rsCheck.Item("Remark") & ""
                        End If
                        vsp.Paragraph = "."
                        vsp.Paragraph = _T("客戶") & ":" & sCustName1
                        vsp.Paragraph = _T("電話") & ":" & sTel
                        vsp.Paragraph = _T("地址") & ":" & sAddr1 & "" & sAddr2
                        vsp.Paragraph = _T("備註") & ":" & sRE & "" & sRE1
                    End If
                End If

                ' The accumulated-spending figure is the customer's TPoint, read before this check
                ' is added, which is what the following note states.
                If gvCustCheckType = "R" And mvVIPNo <> "" Then
                    vSQL = "Select * "
                    vSQL = vSQL & " From Cust"
                    vSQL = vSQL & " Where CustNo = " & QuotStr(mvVIPNo)
                    rsData = goFC.Execute(vSQL)
                    If Not rsData.EOF Then
                        vsp.CurrentY = vsp.CurrentY + 100
                        vsp.FontBold = False
                        vsp.FontSize = 11
                        vsp.Paragraph = " " & _T("會員名稱") & ": " & rsData.Item("CustName") & ""
                        vsp.Paragraph = " " & _T("累積消費") & ": " & rsData.Item("TPoint") & ""
                        vsp.Paragraph = " " & "(" & _T("未含本次結帳金額") & ")"
                        vsp.Paragraph = " " & _T("有效期限") & ": " & rsData.Item("GoodThru") & ""
                    End If
                End If

                ' The flag is cleared so the cleanup does not end the document a second time. The
                ' border is reset to a box for the next job that uses `vsp`.
                vsp.EndDoc()
                bDocOpen = False
                vsp.TableBorder = VSPrinter8Lib.TableBorderSettings.tbBox
                ' In preview mode the form itself is shown modally, and the function does not
                ' return until that dialog closes.
                If vsp.Preview Then
                    vMsg = _T("結帳單印表完成") & ".."
                    lblMsg.Text = vMsg
                    Call DoEvents()
                    Call ShowDialog()
                End If
                Call DoEvents()
                PrintCheckS1 = True
            Else
                ' No OCHECK row for this number: the function returns False without starting a
                ' document.
                Exit Function
            End If
        End If
' Reached both after a normal finish and from the error handler. Resume Next keeps an error from
' EndDoc from re-entering the handler.
L1000:
        On Error Resume Next
        If bDocOpen Then vsp.EndDoc()

        Exit Function

ErrorHandl:
        ' After logging, Resume L1000 clears the error and ends any open document. The result is
        ' still False, because it is set to True only on the last step of the normal path.
        Call ErrorProc("frmTM88_PrintCheckS1")

        Resume L1000
        Resume Next

    End Function

End Class
