' Builds and prints a customer bill and a refund slip on an ESC/POS receipt printer over a serial
' port. Each routine opens the port at 9600 baud with bmBase.PortOpen, then sends raw ESC/POS
' command strings and text lines with bmBase.PortPut, and ends with a feed-and-cut. Every exit
' path, including errors, goes through ReleaseAll, which closes the port. The bill takes its
' header from OCHECK and its item lines from ORDERI; the table name and sequence come from the
' first ORDERI row or, if there are none, from ORDERH. On-screen labels go through bmBase._T,
' while a few labels are printed as fixed text.
Partial Public Class frmTM88
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when the whole bill, including the cut command, has been sent. Opening the
    ''' port fails, no OCHECK row is found, or a runtime error occurs: in each case it returns False
    ''' and still closes the port.
    ''' </summary>
    Function PrintCheck_K650(pvCheckNo As String, _
        pvChangeMsg As String, Optional psComPort As String = "COM2", Optional psDALBEZOErrorMsg As String = "")

        On Error GoTo ErrorHandler

        Dim lsBillNo As String
        Dim lsBuf As String
        Dim lnPort As IntPtr
        Dim lrVMI As FitsRS
        Dim lrCO As FitsRS
        Dim lrCK As FitsRS
        Dim lsText As String
        Dim lsItem As String
        Dim lsPrice As String
        Dim liAmt As Integer
        Dim liCheckAmt As Integer
        Dim lsChkNo As String
        Dim lsTBBegin As String
        Dim lsTBFeed As String
        Dim lsComPort As String
        Dim lsInvHead0 As String
        Dim lsInvHead1 As String
        Dim lsInvHead2 As String
        Dim lsInvHead3 As String
        Dim lsInvNo As String
        Dim lbType As String
        Dim lsItemLine As String
        Dim lsEscP_DH As String
        Dim ldeDiscount As Decimal
        Dim liItemQty As Integer
        Dim liOrderAmt As Integer
        Dim liQty As Integer
        Dim liDeductAmt As Integer
        Dim liNTAmt As Integer
        Dim lsTax As String

        Dim lsCustNo As String
        Dim lsCustTotal As String
        Dim liCashAmt As Integer
        Dim liPayAmt1 As Integer
        Dim liPayAmt2 As Integer
        Dim liPayAmt3 As Integer
        Dim liPayAmt4 As Integer
        Dim lsVIPNo As String
        Dim lsTypeNo As String
        Dim lsPayType As String
        Dim lsPIDStr As String
        Dim lsServType As String
        Dim lsRefKPType As String
        Dim lsOrderServType As String
        Dim liPageCnt As Integer
        Dim liTotPage As Integer
        Dim lsOrignCheckNo As String
        Dim lsServID As String
        Dim lsUser As String
        Dim lsItemName As String
        Dim lsItemType As String
        Dim lsPriceCap As String
        Dim lsRemark As String
        Dim lsItemRemark As String
        Dim lsProdName As String
        Dim lsTblName As String
        Dim lsTblNo As String
        Dim lsTblSeq As String

        ' False is the default result, and it holds on every early exit. It becomes True only just
        ' before ReleaseAll.
        PrintCheck_K650 = False
        lsEscP_DH = ""

        lsText = "" : lsItem = "" : lnPort = 0 : lsComPort = psComPort
        ' If the port cannot open, a message box names the port and nothing is printed.
        If bmBase.PortOpen(lsComPort, lnPort, 9600, 0, 1000, 8) = False Then
            lsText = bmBase._T("無法開啟出單機連接埠", "") & ":" & lsComPort
            frmMsg.ShowMsg(lsText, "", False)
            GoTo ReleaseAll
        End If

        ' ESC @ resets the printer to its default modes before any formatting is sent. It is sent
        ' twice, with DoEvents calls around the second send.
        lsItem = Chr(27) & "@" : bmBase.PortPut(lnPort, lsItem)
        lsTBFeed = ""

        bmBase.DoEvents()
        lsItem = Chr(27) & "@" : bmBase.PortPut(lnPort, lsItem)
        bmBase.DoEvents()

        lsItem = Chr(27) & "a" & Chr(0) : bmBase.PortPut(lnPort, lsItem)

        '主檔
        vSQL = "SELECT *"
        vSQL = vSQL & " From OCHECK"
        vSQL = vSQL & " WHERE CheckNo = " & bmBase.QuotStr(pvCheckNo, False)
        vSQL = vSQL & " ORDER BY CheckNo"
        ' The check header must exist; without it the function stops after the reset bytes, and
        ' the result stays False.
        lrCK = goFC.Execute(vSQL, 0)
        If lrCK.EOF Then
            GoTo ReleaseAll
        End If

        lsChkNo = lrCK!CheckDate & ""
        ' Val turns a null or empty column into 0, so missing amounts print as zero rather than
        ' raising an error.
        liCheckAmt = Val(lrCK!CheckAmt & "")
        lsBillNo = lrCK!BillTime & ""
        lsServType = Val(lrCK!Service & "")
        liOrderAmt = Val(lrCK!OrderAmt & "")
        lsTax = Val(lrCK!Tax & "")
        ldeDiscount = bmBase.ValFS(lrCK!Discount & "")
        liDeductAmt = Val(lrCK!DeductAmt & "")
        lsServID = lrCK!ServID & ""
        lsUser = lrCK!UserID & ""
        lsRemark = lrCK!Remark & ""
        lsCustTotal = lrCK!CustTotal & ""
        lsCustNo = lrCK!CustNO & ""
        liCashAmt = Val(lrCK!CashAmt & "")
        liPayAmt1 = Val(lrCK!PayAmt1 & "")
        liPayAmt2 = Val(lrCK!PayAmt2 & "")
        liPayAmt3 = Val(lrCK!PayAmt3 & "")
        liPayAmt4 = Val(lrCK!PayAmt4 & "")
        lsVIPNo = lrCK!VIPNo & ""
        liTotPage = 0
        lsPayType = lrCK!PayType & ""
        lsTBBegin = ""
        lsInvNo = ""
        lsBuf = ""
        lsTblName = ""
        lsTblNo = ""
        lsTblSeq = ""

        '明細
        vSQL = "SELECT *"
        vSQL = vSQL & " From ORDERI"
        vSQL = vSQL & " WHERE RefCheckNo = " & bmBase.QuotStr(pvCheckNo, False)
        vSQL = vSQL & " order by OrderPID, OrderTime, ListNo"
        lrCO = goFC.Execute(vSQL, 0)

        ' The first ORDERI row supplies the table name and sequence for the title line. When the
        ' check has no detail lines, ORDERH is tried instead, and the item loop below then prints
        ' nothing.
        If Not lrCO.EOF Then
            lsPIDStr = lrCO!OrderPID & ""
            lsTblName = lrCO!TblName & ""
            lsTblSeq = lrCO!TblSeq & ""
        Else
            vSQL = "SELECT *"
            vSQL = vSQL & " FROM ORDERH h "
            vSQL = vSQL & " WHERE CheckNo = " & bmBase.QuotStr(pvCheckNo, False)
            vSQL = vSQL & " order by OrderPID "
            lrVMI = goFC.Execute(vSQL, 0)

            If Not lrVMI.EOF Then
                lsPIDStr = lrVMI!OrderPID & ""
                lsTblName = lrVMI!TblName & ""
                lsTblSeq = lrVMI!TblSeq & ""
            End If
        End If

        'Main
        lsOrignCheckNo = pvCheckNo

        ' ESC ! and FS ! set enlarged print modes for the title line, and Chr(0) later resets
        ' both.
        lsItem = Chr(27) & "!0" : bmBase.PortPut(lnPort, lsItem)
        lsItem = Chr(28) & "!" & Chr(12) : bmBase.PortPut(lnPort, lsItem)

        lsItem = Chr(27) & "a" & Chr(0) : bmBase.PortPut(lnPort, lsItem)
        ' The title reads as the bracketed label followed by table name and sequence, e.g.
        ' "[帳單]A3-2"; both parts are empty if neither table had rows.
        lsItem = "[" & bmBase._T("帳單", "") & "]" & lsTblName & "-" & lsTblSeq & vbNewLine
        bmBase.PortPut(lnPort, lsItem)

        ' ESC d 1 feeds one line after the title before the modes are reset to normal and
        ' left-aligned.
        lsItem = Chr(27) & "d" & Chr(1) : bmBase.PortPut(lnPort, lsItem)
        lsItem = Chr(27) & "!" & Chr(0) : bmBase.PortPut(lnPort, lsItem)
        lsItem = Chr(28) & "!" & Chr(0) : bmBase.PortPut(lnPort, lsItem)
        lsItem = Chr(27) & "a" & Chr(0) : bmBase.PortPut(lnPort, lsItem)

        lsInvHead0 = "" : lsInvHead1 = "" : lsInvHead2 = "" : lsInvHead3 = ""

        lbType = ""

        If lbType = "Y" Then
            If goFC.GetParamValue("InvHead0", lsInvHead0) = True Then
                lsInvHead0 = UCase(lsInvHead0)
            End If
            If goFC.GetParamValue("InvHead1", lsInvHead1) = True Then
                lsInvHead1 = UCase(lsInvHead1)
            End If
            If goFC.GetParamValue("InvHead2", lsInvHead2) = True Then
                lsInvHead2 = UCase(lsInvHead2)
            End If
            If goFC.GetParamValue("InvHead3", lsInvHead3) = True Then
                lsInvHead3 = UCase(lsInvHead3)
            End If

            lsItem = Chr(27) & "a" & Chr(1) : bmBase.PortPut(lnPort, lsItem)
            lsItem = "" & lsInvHead0 & vbNewLine : bmBase.PortPut(lnPort, lsItem)

            If lsInvHead1 <> "" Then
                lsItem = lsInvHead1 & vbNewLine : bmBase.PortPut(lnPort, lsItem)
            End If
            If lsInvHead2 <> "" Then
                lsItem = lsInvHead2 & vbNewLine : bmBase.PortPut(lnPort, lsItem)
            End If
            If lsInvHead1 & lsInvHead2 = "" Then
                lsInvHead3 = ""
            End If
            If lsInvHead3 <> "" Then
                lsItem = lsInvHead3 & vbNewLine : bmBase.PortPut(lnPort, lsItem)
            End If
            lsItem = Chr(27) & "a" & Chr(0) : bmBase.PortPut(lnPort, lsItem)
        End If

        ' ESC 3 sets the line spacing used for the rest of the bill.
        lsItem = Chr(27) & "3" & Chr(35) : bmBase.PortPut(lnPort, lsItem)
        lsItem = bmBase._T("單號", "") & ": " & lsOrignCheckNo & " "
        bmBase.PortPut(lnPort, lsItem & vbNewLine)

        lsItem = bmBase._T("機台", "") & ": " & bmBK3.gPOSID & vbNewLine : bmBase.PortPut(lnPort, lsItem)
        lsItem = bmBase._T("時間", "") & ": " & bmBK3.gOPDate & "  " & Format(Now(), "HH:mm")
        lsItem = lsItem & vbNewLine : bmBase.PortPut(lnPort, lsItem)
        lsItem = "------------------------------" : bmBase.PortPut(lnPort, lsItem & vbNewLine)

        'PRODUCT'+'X'+'QTY'
        lsItem = " " & bmBase._T("品名", "") & " x " & bmBase._T("數量", "") & "            " & bmBase._T("金額", "") : bmBase.PortPut(lnPort, lsItem & vbNewLine)
        lsItem = "------------------------------" : bmBase.PortPut(lnPort, lsItem & vbNewLine)

        ' The registry setting EscP_DH set to "Y" switches item lines to double-height, in both
        ' the ESC ! and the FS ! modes.
        lsEscP_DH = GetSetting("AP7", "KP", "EscP_DH", "")
        If lsEscP_DH = "Y" Then
            lsItem = Chr(27) & "!" & Chr(16) : bmBase.PortPut(lnPort, lsItem)
            lsItem = Chr(28) & "!" & Chr(8) : bmBase.PortPut(lnPort, lsItem)
        End If

        '明細
        liQty = 0
        ' liQty counts the portions shown in the "計" line, and liNTAmt sums the amounts of "NT"
        ' lines.
        liPageCnt = 0
        liNTAmt = 0

        Do While lrCO.EOF = False
            lsItemName = lrCO!ItemName & ""
            lsItemType = lrCO!ItemType & ""
            lsPriceCap = lrCO!PriceCap & ""
            lsPrice = Val(lrCO!Price & "")
            lsTypeNo = Val(lrCO!TypeNo & "")
            liItemQty = Val(lrCO!Qty & "")
            liAmt = Val(lrCO!Amt & "")
            lsPIDStr = lrCO!OrderPID & ""
            lsRefKPType = lrCO!RefKPType & ""
            lsOrderServType = lrCO!ServType & ""
            lsItemRemark = lrCO!Remark & ""
            ' Lines whose name ends in ".." and whose price is zero are skipped entirely. They are
            ' neither printed nor counted.
            If bmBase.RightFS(lsItemName, 2) = ".." And lsPrice = 0 Then
                GoTo NextCO
            End If
            lsProdName = lsItemName

            ' The item type decides indentation and counting. "S2", "S3" and "SX" are indented
            ' with " -". "A1", "T1", "AN" and "TN" are wrapped in parentheses and are the only
            ' types left out of the quantity total.
            Select Case lsItemType
                Case "S1", "SN"
                    liQty = liQty + liItemQty
                Case "S2", "S3", "SX"
                    lsProdName = " -" & lsProdName : liQty = liQty + liItemQty
                Case "A1", "T1", "AN", "TN"
                    lsProdName = " (" & lsProdName & ")"
                Case "NT"
                    liNTAmt = liNTAmt + liAmt : liQty = liQty + liItemQty
                Case Else
                    liQty = liQty + liItemQty
            End Select

            lsItemLine = ""
            If lsPriceCap = "" Then
                lsItemLine = lsItemLine + lsProdName
            Else
                lsItemLine = lsItemLine + lsProdName + "-" + lsPriceCap
            End If

            ' The text reads as name, optional price caption and quantity, e.g. "Tea-L x 2".
            lsItemLine = lsItemLine & " x " & liItemQty


            ' Rows are 28 columns wide: 22 for the text, one space, and 5 for the amount aligned
            ' right. "Tea-L x 2" with amount 60 fits, so it prints on one row. Text longer than 22
            ' prints on its own row, and the amount goes alone on the next row under the same
            ' column.
            If bmBase.LenB(lsItemLine) <= 22 Then
                lsItem = bmBase.FixLenLeft(lsItemLine, 22)
                lsItem = lsItem & " " & bmBase.FixLenRight(liAmt, 5)
                bmBase.PortPut(lnPort, lsItem & vbNewLine)
            Else
                lsItem = lsItemLine : bmBase.PortPut(lnPort, lsItem & vbNewLine)
                lsItem = Space(22) & " " & bmBase.FixLenRight(liAmt, 5)
                bmBase.PortPut(lnPort, lsItem & vbNewLine)
            End If

            ' An item remark prints on its own row, prefixed with "  **".
            If lsItemRemark <> "" Then
                lsItemLine = "  **" & lsItemRemark : lsItem = lsItemLine : bmBase.PortPut(lnPort, lsItem & vbNewLine)
            End If

NextCO:
            lrCO.MoveNext()
        Loop
        ' Both print modes are reset here, so the double-height setting only affects the item
        ' rows.
        lsItem = Chr(27) & "!" & Chr(0) : bmBase.PortPut(lnPort, lsItem)
        lsItem = Chr(28) & "!" & Chr(0) : bmBase.PortPut(lnPort, lsItem)


        lsItem = "------------------------------" : bmBase.PortPut(lnPort, lsItem & vbNewLine)
        ' The count line shows the total from liQty, e.g. "  <計: 3份>".
        lsItem = "  <" & bmBase._T("計", "") & ": " & liQty & bmBase._T("份", "") & ">" : bmBase.PortPut(lnPort, lsItem & vbNewLine)
        ' A discount line appears only when the discount is non-zero. The amount is negated,
        ' formatted with gAmtFmt and right-aligned in 8 columns, and the check remark follows in
        ' angle brackets when present.
        If ldeDiscount <> 0 Then
            If lsRemark = "" Then
                lsItem = bmBase.FixLenRight("-" & bmBase.FormatFS(ldeDiscount, bmBase.gAmtFmt), 8) & bmBase._T("元", "") & " "
            Else
                lsItem = bmBase.FixLenRight("-" & bmBase.FormatFS(ldeDiscount, bmBase.gAmtFmt), 8) & bmBase._T("元", "") & _
                    "  <" & lsRemark & ">"
            End If
            lsItem = "折扣額: " & lsItem : bmBase.PortPut(lnPort, lsItem & vbNewLine)
        End If


        lsItem = "" : bmBase.PortPut(lnPort, lsItem & vbNewLine)

        lsItem = Chr(27) & "!0" : bmBase.PortPut(lnPort, lsItem)
        lsItem = Chr(28) & "!" & Chr(12) : bmBase.PortPut(lnPort, lsItem)

        ' The total printed is CheckAmt from OCHECK; it is not recomputed from the printed lines.
        lsItem = bmBase._T("總計", "") & ":" & bmBase.FormatFS(liCheckAmt, bmBase.gAmtFmt) & bmBase._T("元", "")
        bmBase.PortPut(lnPort, lsItem & vbNewLine)

        lsItem = Chr(27) & "!" & Chr(0) : bmBase.PortPut(lnPort, lsItem)
        lsItem = Chr(28) & "!" & Chr(0) : bmBase.PortPut(lnPort, lsItem)
        lsItem = "" : bmBase.PortPut(lnPort, lsItem & vbNewLine)

        ' An optional caller message, such as the change due, prints in brackets below the total.
        If pvChangeMsg <> "" Then
            lsItem = "[" & pvChangeMsg & "]" : bmBase.PortPut(lnPort, lsItem & vbNewLine)
        End If

        lsItem = "" : bmBase.PortPut(lnPort, lsItem & vbNewLine)

        ' An optional error text prints between two rows of asterisks so it stands out on the
        ' slip.
        If psDALBEZOErrorMsg <> "" Then
            lsItem = "" : bmBase.PortPut(lnPort, lsItem & vbNewLine)
            lsItem = "**************************" : bmBase.PortPut(lnPort, lsItem & vbNewLine)
            lsItem = psDALBEZOErrorMsg : bmBase.PortPut(lnPort, lsItem & vbNewLine)
            lsItem = "**************************" : bmBase.PortPut(lnPort, lsItem & vbNewLine)
            lsItem = "" : bmBase.PortPut(lnPort, lsItem & vbNewLine)
        End If

        lsItem = "" : bmBase.PortPut(lnPort, lsItem & vbNewLine)

        ' GS V A 0 feeds the paper and cuts it; it is the last command sent.
        lsItem = Chr(29) & "VA" & Chr(0) : bmBase.PortPut(lnPort, lsItem)

        PrintCheck_K650 = True

' Normal completion, early exits and errors all reach this label. On Error Resume Next keeps a
' failing close from raising again.
ReleaseAll:
        On Error Resume Next
        bmBase.PortClose(lnPort)
        Exit Function

' The error is reported through ErrorProc and control resumes at ReleaseAll, so the port is closed
' and the result stays False.
ErrorHandler:
        Call bmBase.ErrorProc("PrintCheck_K650")
        Resume ReleaseAll
        Resume Next
    End Function

    ''' <summary>
    ''' Prints a refund slip with a title, the machine and time, the caller's message, the refund
    ''' amount and a barcode, then cuts the paper. Like the bill, it closes the port on every path.
    ''' </summary>
    Public Sub DALBEZO_RefundNote(ByVal piRefundAmt As Integer, ByVal psMsg As String, Optional psComPort As String = "COM2")
        On Error GoTo ErrorHandler

        Dim lsMsg As String
        Dim lsRow As String
        Dim lnPort As IntPtr
        Dim lsComPort As String

        lsMsg = "" : lsRow = ""
        lnPort = 0
        lsComPort = psComPort

        If bmBase.PortOpen(lsComPort, lnPort, 9600, 0, 1000, 8) = False Then
            lsMsg = bmBase._T("無法開啟出單機連接埠", "") & ":" & lsComPort
            frmMsg.ShowMsg(lsMsg, "", False)
            GoTo ReleaseAll
        End If

        ' Only a reset is sent, so the slip prints in default mode and alignment.
        lsRow = Chr(27) & "@" : bmBase.PortPut(lnPort, lsRow)
        '印退款單抬頭
        lsRow = "  ***[" & bmBase._T("退款憑單", "") & "]***" : bmBase.PortPut(lnPort, lsRow & vbNewLine)
        lsRow = bmBase._T("機台", "") & ": " & bmBK3.gPOSID & vbNewLine : bmBase.PortPut(lnPort, lsRow)
        lsRow = bmBase._T("時間", "") & ": " & bmBK3.gOPDate & "  " & Format(Now(), "HH:mm")
        lsRow = lsRow & vbNewLine : bmBase.PortPut(lnPort, lsRow)
        lsRow = "----------------------------" & vbNewLine : bmBase.PortPut(lnPort, lsRow)

        lsRow = psMsg & vbNewLine : bmBase.PortPut(lnPort, lsRow)

        lsRow = "----------------------------" & vbNewLine : bmBase.PortPut(lnPort, lsRow)

        '印退款金額
        lsRow = "退款金額: " & piRefundAmt & vbNewLine : bmBase.PortPut(lnPort, lsRow)

        lsRow = "----------------------------" & vbNewLine : bmBase.PortPut(lnPort, lsRow)

        ' ESC d 2 feeds two lines, leaving space before the barcode.
        lsRow = Chr(27) & "d" & Chr(2) : bmBase.PortPut(lnPort, lsRow)

        '條碼
        lsRow = Chr(29) & "hP" : bmBase.PortPut(lnPort, lsRow)    '高度
        ' Together with the preceding line, these set the barcode height, module width, and the
        ' position and font of its human-readable text.
        lsRow = Chr(29) & "w" & Chr(2) : bmBase.PortPut(lnPort, lsRow) '寛度
        lsRow = Chr(29) & "H" & Chr(2) : bmBase.PortPut(lnPort, lsRow) '條碼文字位置
        lsRow = Chr(29) & "f1" : bmBase.PortPut(lnPort, lsRow)

        ' The barcode data is the current minutes and seconds followed by the amount padded to at
        ' least three digits. At 14:05:37 a refund of 45 gives "0537045"; a refund of 1234 gives
        ' "05371234", so the length varies with the amount.
        lsMsg = Format(Now(), "mmss") & Format(piRefundAmt, "000")
        ' GS k 4 selects CODE39 in the NUL-terminated form, so the data must not contain Chr(0).
        lsRow = Chr(29) & "k" & Chr(4) & lsMsg & Chr(0) : bmBase.PortPut(lnPort, lsRow)

        lsRow = vbNewLine
        bmBase.PortPut(lnPort, lsRow)

        lsRow = vbNewLine
        bmBase.PortPut(lnPort, lsRow)

        lsRow = vbNewLine
        bmBase.PortPut(lnPort, lsRow)

        lsRow = "----------------------------" & vbNewLine : bmBase.PortPut(lnPort, lsRow)

        ' ESC d 5 feeds five lines so the slip clears the cutter before the cut command.
        lsRow = Chr(27) & "d" & Chr(5) : bmBase.PortPut(lnPort, lsRow)    '分頁進紙
        lsRow = Chr(29) & "VA" & Chr(0) : bmBase.PortPut(lnPort, lsRow)    '最後一行,印完退紙

ReleaseAll:
        On Error Resume Next
        bmBase.PortClose(lnPort)
        Exit Sub

' The error is reported through ErrorProc, then control resumes at ReleaseAll to close the port.
ErrorHandler:
        Call bmBase.ErrorProc("DALBEZO_RefundNote")
        Resume ReleaseAll
        Resume Next
    End Sub


End Class
