' Prints a customer bill for one check number on a serial receipt printer by streaming ESC/POS
' control bytes and text lines through PortOpen, PortPut and PortClose. DALBEZO_PrintCheck reads
' the check header from OCHECK and its invoices from INVOICE. It reads item rows from ORDERI,
' falling back to ORDERH only for the table name. It formats the header, item list, discount,
' total and any messages, then feeds and cuts the paper. The form-level fields are switches
' compared with "Y", plus values the print run fills in from the check.
Partial Public Class frmTM88
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When equal to "Y", the InvHead0–InvHead3 parameter lines are printed as a centred heading
    ''' above the check number.
    ''' </summary>
    Private msPrintCheckInvHead As Object
    ''' <summary>
    ''' When equal to "Y", invoice numbers for the check are collected from INVOICE and printed on a
    ''' 發票號碼 line.
    ''' </summary>
    Private msPrintCheckInvNo As Object
    ''' <summary>
    ''' mvServID and mvUserID are filled from the OCHECK row, and mvOrderPID from the first ORDERI
    ''' row only. mvChkNoServType = "Y" stops service types being appended to item names.
    ''' </summary>
    Private mvServID, mvUserID, mvOrderPID, mvChkNoServType As Object
    ''' <summary>
    ''' Filled with the bracketed payment description built from PayType, CashAmt and CheckAmt, for
    ''' example "(name+現金)".
    ''' </summary>
    Private mvPayTypeDscp As Object

    ''' <summary>
    ''' Returns False unless the check exists and every print step up to the paper cut ran without
    ''' error. psComPort defaults to COM2. A non-empty pvChangeMsg is printed beside the total, and
    ''' a non-empty psDALBEZOErrorMsg is printed in a starred box below it.
    ''' </summary>
    Public Function DALBEZO_PrintCheck(ByVal pvCheckNo As String, ByVal pvChangeMsg As String, Optional ByVal psComPort As String = "COM2", Optional ByVal psDALBEZOErrorMsg As String = "") As Object

        On Error GoTo ErrorHandler

        Dim lvPOSHead, lvPOSNo, lvInvNo, lvCardType As String
        Dim lvCheckAmt, lvOrderAmt, lvDeductAmt As Integer
        Dim lvAmt, lvBillTime, lvBillTime2 As String
        Dim lvDiscount As Decimal

        Dim lvItemName, lvMnemonic, lvMenuCodeNo As String
        Dim lvQID, lvTotalAmt, lvTaxAmt, lvTaxRate, lvTotalOrderAmt, lvListAmt, lvBillAmt As Integer
        Dim lvRoundAdj As Integer
        Dim lvRs, lvRs1, lvInvRs As FitsRS
        Dim lvItemType, lvPriceCap As String
        Dim lvQty As Integer
        Dim lvTaxType, lvTax As String
        Dim lvCheckDate, lvID2, lvDelMark, lvConfirm As String
        Dim lvPrint, lvCenterID As String
        Dim lvBillNL, lvRecoveryPass, lvItemPName As String
        Dim lvCRC, lvPWErr As Integer
        Dim lvTblName As String
        Dim lvCheckNo, lvListAmtStr, lvServ, lvCheckServ As String
        Dim lvCustTotal, lvCustNO As String
        Dim lvTotalOrderAmtStr, lvRoundAdjStr As String
        Dim lvPrice As String
        Dim lvTypeNo As String
        Dim lvRefID As String
        Dim lvRefKPType As String
        Dim lvMealTime As String

        Dim lvAmt1, lvAmt2, lvAmt3, lvAmt4, lvCashAmt As Integer
        Dim lvPayType As String
        Dim lvVIPNo As String
        Dim lvRTransAmt As Integer

        Dim lvCheckFT1, lvCheckFT2, lvCheckFT3, lvCheckFT4 As String
        Dim liLPrintNeg1 As Integer

        Dim lvPayPlusName As String
        Dim lvFreeTableAmt As Integer

        Dim liCol, liItemQty, liRow2, liRow3, liRow4 As Integer

        Dim lvServType, lvRemark, lvOrderPID, lvTblSeq, lvCheckDiscAppNo As String
        Dim lvMsgErr As String
        Dim lvRefServType As String

        Dim lvCheckTotal, lvQtyTmp, lvQtyHTmp, lvQtyTTmp As Integer

        Dim lvPm2 As Integer
        Dim lvServFT As String
        Dim lvCustID, lvYN_Evip, lvMsg2 As String
        Dim lvServFT1, lvServFT2, lvServFT3 As String
        Dim lvFiller2, lvError, sDTType As String

        Dim lvItemLine, lvEscP_DH, lvInvHead0, lvInvHead1, lvInvHead2, lvInvHead3 As String
        Dim lvATax As Integer

        Dim ComPortID As IntPtr
        Dim PrintData, PrintData1 As String


        Dim lvInvRs2 As FitsRS
        Dim lvBillQty, lvAmtCent As Integer

        Dim i As Integer

        Dim lvInvDisplayError As String
        Dim lvAmtFmt, lvIsNumeric As String
        Dim lvCardFee, lvCardNo, lvDiscNO As String
        Dim lvCardFeeAmt As Integer
        Dim lvCardDisc As Decimal
        Dim lvCurrDate, lvReportDate As String
        Dim lvInvCardType As String

        Dim lvNotExistOC As Boolean
        Dim lvPComPort As String
        Dim l_error_msg As String

        DALBEZO_PrintCheck = False
        lvEscP_DH = ""
        l_error_msg = ""

        PrintData = ""

        ComPortID = IntPtr.Zero
        lvPComPort = psComPort
        ' If the port cannot be opened, the error is shown and control skips straight to nextok.
        ' The result stays False and PortClose is still called with the handle PortOpen left.
        If PortOpen(lvPComPort, ComPortID, 9600, 0, 1000, 8) = False Then
            l_error_msg = _T("無法開啟出單機連接埠") & ":" & lvPComPort
            frmMsg.ShowMsg(l_error_msg, "", False)
            GoTo nextok
        End If

        ' ESC @ resets the printer to its power-on settings, so modes left by an earlier job do
        ' not leak into this bill.
        PrintData = Chr(&H1B) + "@"
        Call PortPut(ComPortID, PrintData)

        lvNotExistOC = False

        '-------------------------------------------------------------------
        '   印第一份(老客第一聯)
        '-------------------------------------------------------------------

        '以下是印機 第一頁 第一份
        lvCustNO = ""

        Call DoEvents()
        PrintData = Chr(&H1B) + "@"
        Call PortPut(ComPortID, PrintData)
        '左對齊
        Call DoEvents()
        ' ESC a 0 selects left justification for the lines that follow.
        PrintData = Chr(&H1B) + Chr(&H61) + Chr(0)
        Call PortPut(ComPortID, PrintData)

        vSQL = "SELECT *"
        vSQL = vSQL + " From OCHECK"
        vSQL = vSQL + " WHERE CheckNo = " & QuotStr(pvCheckNo)
        vSQL = vSQL + " ORDER BY CheckNo"
        lvRs1 = goFC.Execute(vSQL)

        ' A check number with no OCHECK row prints nothing beyond the reset bytes, and the
        ' function returns False.
        If lvRs1.EOF = True Then
            lvNotExistOC = True
        End If

        Dim lvPayNo, lvPayInfo1, lvNETID, lvMsgA, lvMsgB, lvProgramHashKey As String
        Dim lvCheckMemo, sDTTypeName, sCardHash, lvToCardNo, sTransAmt As String
        Dim lvTransAmt As Integer

        If lvNotExistOC = False Then
            lvCheckDate = lvRs1.Fields("CheckDate") & ""

            ' Appending "" turns a null field into an empty string, and Val of an empty string
            ' gives 0. Missing amounts therefore count as zero instead of raising an error.
            lvCheckAmt = Val(lvRs1.Fields("CheckAmt") & "")
            lvBillTime = lvRs1.Fields("BillTime") & ""

            lvServ = Val(lvRs1.Fields("Service") & "")
            lvOrderAmt = Val(lvRs1.Fields("OrderAmt") & "")
            lvTax = Val(lvRs1.Fields("Tax") & "")
            lvDiscount = Val(lvRs1.Fields("Discount") & "")
            lvDeductAmt = Val(lvRs1.Fields("DeductAmt") & "")
            mvServID = lvRs1.Fields("ServID") & ""
            mvUserID = lvRs1.Fields("UserID") & ""
            lvCheckDiscAppNo = lvRs1.Fields("Remark") & ""

            lvCustTotal = lvRs1.Fields("CustTotal") & ""
            lvCustNO = lvRs1.Fields("CustNO") & ""

            lvCashAmt = Val(lvRs1.Fields("CashAmt") & "")

            lvAmt1 = Val(lvRs1.Fields("PayAmt1") & "")
            lvAmt2 = Val(lvRs1.Fields("PayAmt2") & "")
            lvAmt3 = Val(lvRs1.Fields("PayAmt3") & "")
            lvAmt4 = Val(lvRs1.Fields("PayAmt4") & "")

            lvVIPNo = lvRs1.Fields("VIPNo") & ""
            lvRTransAmt = 0

            lvPayType = lvRs1.Fields("PayType") & ""

            lvPayPlusName = ""

            ' Without a PayType, the bill is marked 現收 when CheckAmt is positive and 結帳 otherwise.
            ' When GetCodeDscp cannot resolve the code, the bill is labelled 複式. A resolved name
            ' gets "+現金" appended when part of the payment was cash.
            If lvPayType = "" Then
                lvPayPlusName = _T("現收")
                If lvCheckAmt > 0 Then
                    mvPayTypeDscp = "(" & _T("現收") & ")"
                Else
                    mvPayTypeDscp = "(" & _T("結帳") & ")"
                End If
            Else
                If GetCodeDscp("PayType", lvPayType, lvPayPlusName) = False Then
                    mvPayTypeDscp = "(" & _T("複式") & ")"
                Else
                    If lvCashAmt > 0 Then
                        mvPayTypeDscp = "(" & lvPayPlusName & "+" & _T("現金") & ")"
                    Else
                        mvPayTypeDscp = "(" & lvPayPlusName & ")"
                    End If
                End If
            End If

            lvInvNo = ""
            lvCardType = ""

            ' Invoices are looked up only for a billed check (BillTime set), skipping rows whose
            ' DelMark is not empty. Several invoices are joined in InvNo order, so rows A1 and A2
            ' give "A1/A2", and their card types are joined the same way.
            If lvBillTime <> "" And msPrintCheckInvNo = "Y" Then
                vSQL = "Select * From INVOICE "
                vSQL = vSQL + " WHERE CheckNo = " & QuotStr(pvCheckNo)
                vSQL = vSQL + "   AND DelMark = '' "
                vSQL = vSQL + " ORDER BY InvNo"
                lvInvRs = goFC.Execute(vSQL)
                Do While lvInvRs.EOF = False
                    If lvInvNo = "" Then
                        lvInvNo = lvInvRs.Fields("InvNo") & ""
                        lvCardType = lvInvRs.Fields("CardType") & ""
                    Else
                        lvInvNo = lvInvNo & "/" & lvInvRs.Fields("InvNo") & ""
                        lvCardType = lvCardType & "/" & lvInvRs.Fields("CardType") & ""
                    End If

                    lvInvRs.MoveNext()
                Loop
            End If
            '--------------------------------------
            ' 2012.12.04
            ' 將信用卡號後3碼加在付款方式後
            '--------------------------------------
            If lvPayPlusName = _T("信用卡") Then
                ' lvCardType is empty unless the invoice query above ran, so nothing is appended
                ' when BillTime is blank or invoice printing is off.
                If gvInputCardType = "Y" Then
                    mvPayTypeDscp = mvPayTypeDscp & "" & lvCardType
                End If
            End If

            lvTblName = ""
            lvOrderPID = ""
            lvTblSeq = ""
            vSQL = "SELECT *"
            vSQL = vSQL + " From ORDERI"
            vSQL = vSQL + " WHERE RefCheckNo = " & QuotStr(pvCheckNo)
            vSQL = vSQL + " order by OrderPID, OrderTime, ListNo"
            ' lvRs1 is reused here, and its first row is read but not advanced. The item loop
            ' further down therefore starts at that same first ORDERI row.
            lvRs1 = goFC.Execute(vSQL)
            If lvRs1.EOF = False Then

                lvOrderPID = lvRs1.Fields("OrderPID") & ""
                lvTblName = lvRs1.Fields("TblName") & ""
                lvTblSeq = lvRs1.Fields("TblSeq") & ""
                mvOrderPID = lvOrderPID

            Else
                ' This fallback only supplies the table name and sequence. With no ORDERI rows,
                ' the item loop prints nothing and only the header and totals appear.
                vSQL = "SELECT *"
                vSQL = vSQL + " FROM ORDERH h "
                vSQL = vSQL + " WHERE CheckNo = " & QuotStr(pvCheckNo)
                vSQL = vSQL + " order by OrderPID "
                lvRs = goFC.Execute(vSQL)
                If lvRs.EOF = False Then
                    lvOrderPID = lvRs.Fields("OrderPID") & ""
                    lvTblName = lvRs.Fields("TblName") & ""
                    lvTblSeq = lvRs.Fields("TblSeq") & ""
                End If
            End If
            lvCheckNo = pvCheckNo

            'Double High and Wide
            PrintData = Chr(&H1B) + "!" + "0"
            Call PortPut(ComPortID, PrintData)
            ' 12 sets bits 4 and 8 of FS !, giving double-width and double-height Chinese
            ' characters to match the ESC ! "0" line above.
            PrintData = Chr(&H1C) + "!" + Chr(12)   'Enable Chinese Mode
            Call PortPut(ComPortID, PrintData)
            PrintData = Chr(&H1B) + "a" + Chr(0)
            Call PortPut(ComPortID, PrintData)
            ' With msPrintNoSeqNo = "Y", the sequence is dropped, so table A5 with sequence 2
            ' prints "[帳單]A5" instead of "[帳單]A5-2".
            If msPrintNoSeqNo = "Y" Then
                PrintData = "[" + _T("帳單") + "]" + lvTblName + vbCrLf
            Else
                PrintData = "[" + _T("帳單") + "]" + lvTblName + "-" + lvTblSeq + vbCrLf
            End If

            Call PortPut(ComPortID, PrintData)

            ' ESC d 1 prints the buffered title and feeds one extra line before the normal-size
            ' text.
            PrintData = Chr(&H1B) + Chr(&H64) + Chr(&H1)
            Call PortPut(ComPortID, PrintData)

            PrintData = Chr(&H1B) + "!" + Chr(0)
            Call PortPut(ComPortID, PrintData)
            '    Chinese Mode Off
            PrintData = Chr(&H1C) + "!" + Chr(0)
            Call PortPut(ComPortID, PrintData)
            PrintData = Chr(&H1B) + "a" + Chr(0)
            Call PortPut(ComPortID, PrintData)

            '    每行行高 9/72 inch
            PrintData = Chr(&H1B) + Chr(&H33) + "F"
            Call PortPut(ComPortID, PrintData)
            '    設定漢字模式下的橫向放大功能及縱向放大功能 ESC S 0 Chinese Mode 02
            PrintData = Chr(&H1C) + "S" + Chr(0) + Chr(2)
            Call PortPut(ComPortID, PrintData)
            '    設定漢字模式下在左右字符的間距 ESC  n
            PrintData = Chr(&H1B) + Chr(&H20) + Chr(1)
            Call PortPut(ComPortID, PrintData)

            Dim lvInvHead0Value, lvInvHead1Value, lvInvHead2Value, lvInvHead3Value As String

            lvInvHead0Value = "" : lvInvHead1Value = "" : lvInvHead2Value = "" : lvInvHead3Value = ""
            If msPrintCheckInvHead = "Y" Then
                If goFC.GetParamValue("InvHead0", lvInvHead0Value) = True Then lvInvHead0Value = UCase(lvInvHead0Value)
                If goFC.GetParamValue("InvHead1", lvInvHead1Value) = True Then lvInvHead1Value = UCase(lvInvHead1Value)
                If goFC.GetParamValue("InvHead2", lvInvHead2Value) = True Then lvInvHead2Value = UCase(lvInvHead2Value)
                If goFC.GetParamValue("InvHead3", lvInvHead3Value) = True Then lvInvHead3Value = UCase(lvInvHead3Value)
                PrintData = Chr(&H1B) + "a" + Chr(1)
                Call PortPut(ComPortID, PrintData)
                PrintData = "" & lvInvHead0Value & vbCrLf
                Call PortPut(ComPortID, PrintData)
                '發票抬頭
                If lvInvHead1Value <> "" Then
                    PrintData = lvInvHead1Value & vbCrLf
                    Call PortPut(ComPortID, PrintData)
                End If

                If lvInvHead2Value <> "" Then
                    PrintData = lvInvHead2Value & vbCrLf
                    Call PortPut(ComPortID, PrintData)
                End If

                If (lvInvHead1Value & lvInvHead2Value = "") Then lvInvHead3Value = ""
                If lvInvHead3Value <> "" Then
                    PrintData = lvInvHead3Value & vbCrLf
                    Call PortPut(ComPortID, PrintData)
                End If

                PrintData = Chr(&H1B) + "a" + Chr(0)
                Call PortPut(ComPortID, PrintData)
            End If

            PrintData = "" + _T("單號") + ": " + lvCheckNo + " "

            Call PortPut(ComPortID, PrintData + vbCrLf)

            PrintData = "" + _T("機台") + ": " + gPOSID + vbCrLf
            Call PortPut(ComPortID, PrintData)

            ' The time comes from the current clock, not from the check's BillTime, so a reprint
            ' shows when it was printed. The date is the operating date gOPDate.
            PrintData = "" + _T("時間") + ": " + gOPDate + "  " + Format(Now, "HH:mm")
            PrintData = PrintData + vbCrLf
            Call PortPut(ComPortID, PrintData)

            If msPrintCheckInvNo = "Y" Then
                PrintData = "" + _T("發票號碼") + ": " + lvInvNo
                Call PortPut(ComPortID, PrintData + vbCrLf)
            End If

            '    每行行高 9/72 inch
            PrintData = Chr(&H1B) + Chr(&H33) + "F"
            Call PortPut(ComPortID, PrintData)
            '    設定漢字模式下的橫向放大功能及縱向放大功能 ESC S 0 Chinese Mode 02
            PrintData = Chr(&H1C) + "S" + Chr(0) + Chr(2)
            Call PortPut(ComPortID, PrintData)
            '    設定漢字模式下在左右字符的間距 ESC  n
            PrintData = Chr(&H1B) + Chr(&H20) + Chr(1)
            Call PortPut(ComPortID, PrintData)

            PrintData = "----------------------------"
            Call PortPut(ComPortID, PrintData + vbCrLf)

            ' The column labels follow the item row layout below: name and quantity on the left,
            ' amount in the right-hand column.
            PrintData = " " & _T("品名") & " x " & _T("數量") & "          " & _T("金額")

            Call PortPut(ComPortID, PrintData + vbCrLf)
            PrintData = "----------------------------"
            Call PortPut(ComPortID, PrintData + vbCrLf)

            ' The EscP_DH registry value under AP7\KP, read with GetSetting, switches the item
            ' list to double-height: ESC ! 0x10 for single-byte text and FS ! 0x08 for Chinese
            ' characters.
            lvEscP_DH = GetSetting("AP7", "KP", "EscP_DH", "")
            If lvEscP_DH = "Y" Then
                PrintData = Chr(&H1B) + "!" + Chr(&H10)
                Call PortPut(ComPortID, PrintData)
                PrintData = Chr(&H1C) + "!" + Chr(&H8)
                Call PortPut(ComPortID, PrintData)
            End If

            liItemQty = 0
            liCol = 0
            lvATax = 0

            ' Each ORDERI row of the check becomes one or two printed lines, plus a remark line
            ' when present. The rows come in OrderPID, OrderTime, ListNo order.
            Do While lvRs1.EOF = False

                lvItemName = lvRs1.Fields("ItemName") & ""
                lvItemType = lvRs1.Fields("ItemType") & ""
                lvPriceCap = lvRs1.Fields("PriceCap") & ""
                lvPrice = Val(lvRs1.Fields("Price") & "")
                lvTypeNo = Val(lvRs1.Fields("TypeNo") & "")
                lvQty = Val(lvRs1.Fields("Qty") & "")
                lvListAmt = Val(lvRs1.Fields("Amt") & "")
                lvOrderPID = lvRs1.Fields("OrderPID") & ""
                lvRefKPType = lvRs1.Fields("RefKPType") & ""
                lvServType = lvRs1.Fields("ServType") & ""
                lvRemark = lvRs1.Fields("Remark") & ""

                '消費未含稅、消費含稅
                If RightFS(lvItemName, 2) = ".." And lvPrice = 0 Then  '消費
                Else
                    lvItemPName = lvItemName
                    ' The service type is tagged onto the name, e.g. "Tea[X]", unless
                    ' mvChkNoServType is "Y". It is also left off when the table name starts with
                    ' one of the takeaway or delivery labels.
                    If lvServType <> "" Then
                        If mvChkNoServType <> "Y" Then
                            '貼上服務類型
                            Select Case LeftFS(lvTblName, 2)
                                Case _T("外賣"), _T("外帶"), _T("外送")
                                Case Else
                                    lvItemPName = lvItemPName & "[" & lvServType & "]"
                            End Select
                        End If
                    End If

                    ' liItemQty feeds the "<計: n份>" line. A1/T1/AN/TN rows are bracketed and left
                    ' out of that count. S2/S3/SX rows are indented with " -" under their parent,
                    ' and NT rows also add their amount to lvATax.
                    Select Case lvItemType
                        Case "S1", "SN"
                            liItemQty = liItemQty + lvQty
                        Case "S2", "S3", "SX"
                            lvItemPName = " -" & lvItemPName
                            liItemQty = liItemQty + lvQty
                        Case "A1", "T1", "AN", "TN"
                            lvItemPName = " (" & lvItemPName & ")"
                        Case "NT"
                            lvATax = lvATax + lvListAmt
                            liItemQty = liItemQty + lvQty
                        Case Else
                            liItemQty = liItemQty + lvQty
                    End Select

                    lvItemLine = ""
                    If lvPriceCap = "" Then
                        lvItemLine = lvItemLine & lvItemPName
                    Else
                        lvItemLine = lvItemLine & lvItemPName & "-" & lvPriceCap
                    End If
                    lvItemLine = lvItemLine & " x" & CStr(lvQty)        ' 判斷全行字節數
                    ' A line that fits LenB's 22-unit limit is padded to 22, followed by a space
                    ' and the amount right-aligned in 5. A longer line is printed whole, with the
                    ' amount on a second line in the same column.
                    If LenB(lvItemLine) <= 22 Then
                        PrintData = FixLenLeft(lvItemLine, 22)
                        PrintData = PrintData + " " + FixLenRight(CStr(lvListAmt), 5)
                        Call PortPut(ComPortID, PrintData + vbCrLf)
                    Else
                        PrintData = lvItemLine
                        Call PortPut(ComPortID, PrintData + vbCrLf)
                        PrintData = Space(22) + " " + FixLenRight(CStr(lvListAmt), 5)
                        Call PortPut(ComPortID, PrintData + vbCrLf)
                    End If


                    ' A remark goes on its own line under the item, marked with "  **".
                    If lvRemark <> "" Then
                        lvItemLine = "  **" + lvRemark
                        PrintData = lvItemLine
                        Call PortPut(ComPortID, PrintData + vbCrLf)
                    End If
                End If

                lvRs1.MoveNext()
            Loop

            ' ESC ! 0 and FS ! 0 return to normal-size text, undoing the EscP_DH double height
            ' before the totals.
            PrintData = Chr(&H1B) + "!" + Chr(0)
            '     Normal
            Call PortPut(ComPortID, PrintData)
            PrintData = Chr(&H1C) + "!" + Chr(0)
            Call PortPut(ComPortID, PrintData)

            PrintData = "----------------------------"
            Call PortPut(ComPortID, PrintData + vbCrLf)

            PrintData = "          <" & _T("計") + ": " + CStr(liItemQty) + _T("份") & ">"
            Call PortPut(ComPortID, PrintData + vbCrLf)

            ' The discount line appears only for a non-zero Discount. A discount of 30 prints
            ' "-30" (as formatted by gAmtFmt) right-aligned in 8 then 元. The OCHECK Remark follows
            ' in angle brackets when it is set.
            If lvDiscount <> 0 Then
                If lvCheckDiscAppNo = "" Then
                    PrintData = FixLenRight("-" & Format(lvDiscount, gAmtFmt), 8) + _T("元") + " "
                Else
                    PrintData = FixLenRight("-" & Format(lvDiscount, gAmtFmt), 8) + _T("元") + "  <" & lvCheckDiscAppNo & ">"
                End If

                PrintData = "折扣額: " + PrintData
                Call PortPut(ComPortID, PrintData + vbCrLf)

            End If

            PrintData = ""
            Call PortPut(ComPortID, PrintData + vbCrLf)

            'Double High and Wide
            PrintData = Chr(&H1B) + "!" + "0"
            Call PortPut(ComPortID, PrintData)
            PrintData = Chr(&H1C) + "!" + Chr(12)
            Call PortPut(ComPortID, PrintData)

            ' The total is CheckAmt printed at double width and height. Normal size is restored
            ' straight after so the following lines print small.
            PrintData = _T("總計") + ":" + FormatFS(lvCheckAmt, gAmtFmt) + _T("元")
            Call PortPut(ComPortID, PrintData + vbCrLf)
            PrintData = Chr(&H1B) + "!" + Chr(0)
            Call PortPut(ComPortID, PrintData)
            PrintData = Chr(&H1C) + "!" + Chr(0)
            Call PortPut(ComPortID, PrintData)
            '轉數快找零
            If pvChangeMsg <> "" Then
                PrintData = "  [" + pvChangeMsg + "]"
                Call PortPut(ComPortID, PrintData)
            End If

            PrintData = ""
            Call PortPut(ComPortID, PrintData + vbCrLf)

            ' A caller-supplied error message is framed by rows of asterisks so it stands out on
            ' the bill.
            If psDALBEZOErrorMsg <> "" Then
                PrintData = ""
                Call PortPut(ComPortID, PrintData + vbCrLf)

                PrintData = "****************************"
                Call PortPut(ComPortID, PrintData + vbCrLf)

                PrintData = psDALBEZOErrorMsg
                Call PortPut(ComPortID, PrintData + vbCrLf)

                PrintData = "****************************"
                Call PortPut(ComPortID, PrintData + vbCrLf)
                PrintData = ""
                Call PortPut(ComPortID, PrintData + vbCrLf)

            End If
            PrintData = ""
            Call PortPut(ComPortID, PrintData + vbCrLf)

            PrintData = Chr(&H1B) + Chr(&H64) + Chr(&H6) 'Feed 6 lines
            Call PortPut(ComPortID, PrintData)

            ' GS V 0 cuts the paper after the feed. Reaching the next line means every step
            ' succeeded, so only then is the result True.
            PrintData = Chr(&H1D) + "V" + Chr(0)
            Call PortPut(ComPortID, PrintData)

            DALBEZO_PrintCheck = True
        End If

nextok:
        ' Errors are ignored from here on, so a failing PortClose cannot jump back into
        ' ErrorHandler and loop.
        On Error Resume Next
        Call PortClose(ComPortID)

        Exit Function

' ErrorProc records the failure under this function's name. Jumping to nextok means the port is
' closed even on error, and the result is still False.
ErrorHandler:
        Call ErrorProc("DALBEZO_PrintCheck")
        GoTo nextok
        Resume Next
    End Function


End Class
