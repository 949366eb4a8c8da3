' Prints a packing slip for one order on a receipt printer by sending ESC/POS byte sequences
' through the EP_Open, EP_Put and EP_Close port routines. PrintPackESC opens the port, reads the
' ORDERH header and then the ORDERI lines, either row by row or grouped by item, and streams the
' title, table, item lines, a quantity summary, an optional subtotal, a customer block, footer
' remarks, the date and a paper cut. Layout and filtering depend on form-level settings
' (mvSortByType, msKPAlertQty, mvPackSumKPTYPE, msPrintOrderTotal, mvPrintPackRemark1/2) and on
' globals such as vSQL, which every query in turn builds and overwrites. The result becomes True
' only after the cut command is sent. Every exit, including errors logged through ErrorSave,
' passes through ExitProc so the port is closed.
Partial Public Class frmTM88
    Inherits System.Windows.Forms.Form

    Function PrintPackESC(ByVal psOrderPID As String, ByVal psOrderTime As String, ByVal psPackPrinter As String) As Boolean
        Dim lnEscPort As IntPtr
        On Error GoTo ErrorHandler

        ' The result stays False on every early exit and on errors; only the final assignment
        ' before ExitProc makes it True.
        PrintPackESC = False
        Dim lRS As FitsRS
        Dim lsStr As String

        ' If the port cannot be opened, the user gets a message naming the printer and the
        ' function returns False without running any query.
        If EP_Open(psPackPrinter, lnEscPort, 9600, 0) = False Then
            lsStr = _T("無法連接出單機", "") & ":" & psPackPrinter
            frmMsg.ShowMsg(lsStr, "", False)

            GoTo ExitProc
        End If

        ' The bell flag is set before any output: a registry NoBell value of "Y" under AP7/KP, or
        ' the printer name "CPrinter", sets mvBELL_FLAG to True.
        If GetSetting("AP7", "KP", "NoBell", "") = "Y" Then
            mvBELL_FLAG = True
        ElseIf psPackPrinter = "CPrinter" Then
            mvBELL_FLAG = True
        Else
            mvBELL_FLAG = False
        End If

        DoEvents()

        Dim lsBuff As String, lsEscP_DH As String
        Dim lrORDERH As New ORDERH
        vSQL = " SELECT *"
        vSQL = vSQL & " From ORDERH"
        vSQL = vSQL & " Where OrderPID = " & QuotStr(psOrderPID, False)
        ' Only open orders are read, meaning rows whose OPDate is still null. A missing header row
        ' aborts with a message.
        vSQL = vSQL & "   AND OPDate Is Null"
        lRS = FitsDB.goFC.Execute(vSQL)
        If lRS.EOF = True Then
            lsStr = _T("無法讀取點單資料", "") & psOrderPID
            frmMsg.ShowMsg(lsStr, "", False)
            GoTo ExitProc
        End If
        lrORDERH.AreaNo = lRS("AreaNo")
        lrORDERH.CheckNo = lRS("CheckNo")
        lrORDERH.CustTotal = lRS("CustTotal")
        lrORDERH.OPDate = lRS("OPDate")
        lrORDERH.OrderDate = lRS("OrderDate")
        lrORDERH.OrderPID = lRS("OrderPID")
        lrORDERH.TblName = lRS("TblName")
        lrORDERH.TblNo = lRS("TblNo")
        lrORDERH.TblSeq = lRS("TblSeq")
        lrORDERH.UserID = lRS("UserID")
        lrORDERH.AreaNo = lRS("AreaNo")
        lrORDERH.Remark = lRS("Remark") & ""
        lrORDERH.BillTime = lRS("BillTime") & ""

        vSQL = " SELECT *"
        vSQL = vSQL & " From ORDERI"
        vSQL = vSQL & " Where OrderPID = " & QuotStr(psOrderPID, False)
        vSQL = vSQL & "   AND OPDate Is Null"
        ' An empty psOrderTime means every open round of the order is printed; otherwise only the
        ' lines from that order time are printed.
        If psOrderTime <> "" Then _
        vSQL = vSQL & _
               "   AND OrderTime = " & QuotStr(psOrderTime, False)
        ' The service-type filter applies only to ordinary table orders. With AreaNo "12" and
        ' TblNo "5" only lines of the three listed service types print; with AreaNo "95" or TblNo
        ' "0" every line prints.
        If ValFS(lrORDERH.AreaNo) >= 90 Or ValFS(lrORDERH.TblNo) = 0 Then

        Else
            vSQL = vSQL & _
               "   AND ServType in ( " & QuotStr(_T("外帶", ""), False) & ", " & QuotStr(_T("外賣", ""), False) & ", " & QuotStr(_T("外送", ""), False) & ") "
        End If
        vSQL = vSQL & _
               "   ORDER BY ListNO"
        Console.WriteLine(vSQL)

        ' When mvSortByType is "Y", the per-line query is replaced by a grouped one that merges
        ' identical items and sums Qty and Amt. That result has no ListNo column, which is why the
        ' loop skips reading ListNo in this mode.
        If mvSortByType = "Y" Then
            vSQL = "Select i.StoreID, i.TypeNo, mi.ItemNo, i.ItemName , i.ItemType ,  i.Price , i.PriceCap, i.ServType, i.RefKPType "
            vSQL = vSQL & _
                   " , i.OrderUserID , i.Remark , Sum(Qty) as Qty , sum(Amt) as Amt "
            vSQL = vSQL & _
                   " From ORDERI i Left Join MenuItem mi "
            vSQL = vSQL & _
                   "   On i.TypeNo = mi.TypeNo and i.Itemname = mi.ItemName "
            vSQL = vSQL & _
                   " WHERE i.OrderPID = " & QuotStr(psOrderPID, False)
            vSQL = vSQL & _
                   "   AND i.OPDate Is Null"
            If ValFS(lrORDERH.AreaNo) >= 90 Or ValFS(lrORDERH.TblNo) = 0 Then
            Else
                vSQL = vSQL & _
                       "   AND ServType in ( " & QuotStr(_T("外帶", ""), False) & ", " & QuotStr(_T("外賣", ""), False) & ", " & QuotStr(_T("外送", ""), False) & ") "
            End If
            If psOrderTime <> "" Then _
            vSQL = vSQL & _
                   "   AND OrderTime = " & QuotStr(psOrderTime, False)
            vSQL = vSQL & _
                   " Group by i.StoreID, i.TypeNO, mi.ItemNo, i.ItemName , i.ItemType , i.Price , i.PriceCap, i.ServType, i.RefKPType, i.OrderUserID  , i.Remark"
            vSQL = vSQL & _
                   " Order By i.StoreID, i.TypeNO, mi.ItemNo, i.ItemName , i.ItemType , i.Price , i.PriceCap, i.ServType, i.RefKPType, i.OrderUserID  , i.Remark"
        End If

        lRS = FitsDB.goFC.Execute(vSQL)

        ' No matching lines means no slip at all: the function exits before anything is sent, so
        ' the printer receives nothing and the result stays False.
        If lRS.EOF = True Then
            GoTo ExitProc
        End If

        ' ESC @ resets the printer to its defaults. The Pause and DoEvents after it give the reset
        ' time to complete before formatting commands follow.
        lsBuff = Chr(27) & Chr(64)
        EP_Put(psPackPrinter, lnEscPort, lsBuff)

        Pause(0.5)
        DoEvents()
        ''0 left, 1 center, 2 right
        lsBuff = Chr(27) & Chr(97) & Chr(0) 'alignment -> left
        EP_Put(psPackPrinter, lnEscPort, lsBuff)

        lsBuff = Chr(27) & Chr(33) & Chr(48)
        EP_Put(psPackPrinter, lnEscPort, lsBuff)

        lsBuff = Chr(28) & Chr(33) & Chr(12)
        EP_Put(psPackPrinter, lnEscPort, lsBuff)

        lsBuff = _T("  <打包單>   ", "")
        EP_Put(psPackPrinter, lnEscPort, lsBuff & vbCrLf & vbCrLf)

        ' The table sequence number is left off when msPrintNoSeqNo is "Y" or gvHideTimeMark is
        ' "P".
        If msPrintNoSeqNo = "Y" Or gvHideTimeMark = "P" Then
            lsBuff = "  " & lrORDERH.TblName
        Else
            lsBuff = "  " & lrORDERH.TblName & " - " & lrORDERH.TblSeq
        End If

        EP_Put(psPackPrinter, lnEscPort, lsBuff & vbCrLf & vbCrLf)
        ' The bracketed line shows BillTime when it is present; Remark is printed only when
        ' BillTime is empty.
        If lrORDERH.BillTime <> "" Then
            lsBuff = "  [" & lrORDERH.BillTime & "]"
            EP_Put(psPackPrinter, lnEscPort, lsBuff & vbCrLf)
        ElseIf lrORDERH.Remark <> "" Then
            lsBuff = "  [" & lrORDERH.Remark & "]"
            EP_Put(psPackPrinter, lnEscPort, lsBuff & vbCrLf)
        End If

        lsBuff = Chr(27) & Chr(33) & Chr(0)
        EP_Put(psPackPrinter, lnEscPort, lsBuff)

        lsBuff = Chr(28) & Chr(33) & Chr(0)
        EP_Put(psPackPrinter, lnEscPort, lsBuff)

        EP_Put(psPackPrinter, lnEscPort, vbCrLf)

        Call EP_SetSpace(psPackPrinter, lnEscPort)

        ' Only the first five characters of the order time are printed.
        lsBuff = _T("點單時間:", "") & LeftFS(psOrderTime, 5)
        EP_Put(psPackPrinter, lnEscPort, lsBuff & vbCrLf)
        lsBuff = "------------------------------------------"
        EP_Put(psPackPrinter, lnEscPort, lsBuff & vbCrLf)

        ' Registry setting EscP_DH "Y" switches the item lines to a larger mode. This stays in
        ' effect until the summary resets both modes.
        lsEscP_DH = GetSetting("AP7", "KP", "EscP_DH", "")
        If lsEscP_DH = "Y" Then
            lsBuff = Chr(27) & Chr(33) & Chr(16)
            EP_Put(psPackPrinter, lnEscPort, lsBuff)

            lsBuff = Chr(28) & Chr(33) & Chr(8)
            EP_Put(psPackPrinter, lnEscPort, lsBuff)
        End If

        Dim lvItemName, lvAmt, lvQty
        Dim lvListNo, lvDisplayText, lvItemType, lvRemark
        Dim lsPriceCap
        Dim lvTotalPrice, lvTotalQty, lvSumQty

        lvTotalPrice = 0
        lvTotalQty = 0
        lvSumQty = 0
        ' lvSumQty counts only main and sub items. Rows S1 qty 2, S2 qty 2 and A1 qty 1 give
        ' lvSumQty 4 and three printed lines, with the S2 line prefixed by " -" and the A1 line
        ' wrapped in parentheses.
        Do While Not lRS.EOF
            If mvSortByType <> "Y" Then lvListNo = ValFS(lRS("ListNo") & "")
            lvItemName = lRS("ItemName") & ""
            lvItemType = lRS("ItemType") & ""
            lvQty = ValFS(lRS("Qty") & "")
            lvAmt = ValFS(lRS("Amt") & "")
            lsPriceCap = lRS("PriceCap") & ""
            lvRemark = lRS("Remark") & ""
            lvTotalQty = lvTotalQty + 1

            Select Case lvItemType
                Case "S1", "SN"
                    lvSumQty = lvSumQty + lvQty
                Case "S2", "SX"
                    lvItemName = " -" & lvItemName
                    lvSumQty = lvSumQty + lvQty
                Case "A1", "AN"
                    lvItemName = " (" & lvItemName & ")"
                Case "T1", "TN"
                    lvItemName = " (" & lvItemName & ")"
                Case Else
                    lvSumQty = lvSumQty + lvQty
            End Select

            lvDisplayText = ""
            ' A non-empty PriceCap is appended after a hyphen, so item "Tea" with PriceCap "L"
            ' prints as "Tea-L".
            If lsPriceCap = "" Then
                lvDisplayText = lvItemName
            Else
                lvDisplayText = lvItemName & "-" & lsPriceCap & ""
            End If

            ' Both layouts take 42 columns: 3 for the quantity, a space and 38 for the name when
            ' msKPAlertQty is "Y", otherwise 38 for the name followed by 4 for the quantity.
            If msKPAlertQty = "Y" Then
                lsBuff = FixLenRight(lvQty, 3)
                lsBuff = lsBuff & " " & FixLenLeft(lvDisplayText, 38)
            Else
                lsBuff = lvDisplayText
                lsBuff = FixLenLeft(lsBuff, 38)
                lsBuff = lsBuff & FixLenRight(lvQty, 4)
            End If
            EP_Put(psPackPrinter, lnEscPort, lsBuff & vbCrLf)

            ' The first service-type label is removed from the remark, so a remark made of that
            ' label alone prints no asterisk line.
            lvRemark = Replace(lvRemark, _T("外帶", ""), "")
            If lvRemark <> "" Then
                lsBuff = "    " & "*" & lvRemark
                EP_Put(psPackPrinter, lnEscPort, lsBuff & vbCrLf)
            End If

            lvTotalPrice = lvTotalPrice + lvAmt
            lRS.MoveNext()
        Loop

        'Summary--------------------------------------
        lsBuff = Chr(27) & Chr(33) & Chr(0)
        EP_Put(psPackPrinter, lnEscPort, lsBuff)

        lsBuff = Chr(28) & Chr(33) & Chr(0)
        EP_Put(psPackPrinter, lnEscPort, lsBuff)

        lsBuff = "------------------------------------------"
        EP_Put(psPackPrinter, lnEscPort, lsBuff & vbCrLf)
        ' Rounding applies only to whole-number amount formats. With a total of 123.5, mode "2"
        ' gives Int(124.0) = 124, and any other mode truncates to 123.
        If gAmtFmt = "#,##0" Then
            If gvCalAmtMode = "2" Then
                lvTotalPrice = Int(lvTotalPrice + 0.5)
            Else
                lvTotalPrice = Int(lvTotalPrice)
            End If
        End If

        ' The space character is byte 32 and serves here as the ESC ! mode value for the summary
        ' line.
        lsBuff = Chr(27) & Chr(33) & " "
        EP_Put(psPackPrinter, lnEscPort, lsBuff)

        lsBuff = Chr(28) & Chr(33) & Chr(4)
        EP_Put(psPackPrinter, lnEscPort, lsBuff)

        ' With mvPackSumKPTYPE "Y", one line is printed per kitchen department, recomputed in SQL.
        ' Item types A1, AN, T1 and TN are excluded to match the loop's counting, and lvSumQty is
        ' overwritten for each group.
        If mvPackSumKPTYPE = "Y" Then
            vSQL = " SELECT RefKPTYPE, sum(Qty) as SumQty "
            vSQL = vSQL & _
                   " From ORDERI"
            vSQL = vSQL & _
                   " Where OrderPID = " & QuotStr(psOrderPID, False)
            vSQL = vSQL & _
                   "   AND OPDate Is Null"
            If psOrderTime <> "" Then _
            vSQL = vSQL & _
                   "   AND OrderTime = " & QuotStr(psOrderTime, False)
            vSQL = vSQL & _
                   "   AND ItemType <> 'A1' "
            vSQL = vSQL & _
                   "   AND ItemType <> 'AN' "
            vSQL = vSQL & _
                   "   AND ItemType <> 'T1' "
            vSQL = vSQL & _
                   "   AND ItemType <> 'TN' "
            If ValFS(lrORDERH.AreaNo) >= 90 Or ValFS(lrORDERH.TblNo) = 0 Then

            Else
                vSQL = vSQL & _
                   "   AND ServType in ( " & QuotStr(_T("外帶", ""), False) & " , " & QuotStr(_T("外賣", ""), False) & " , " & QuotStr(_T("外送", ""), False) & " )"
            End If
            vSQL = vSQL & "  Group By RefKPTYPE "
            lRS = FitsDB.goFC.Execute(vSQL)
            Dim lvRefKPTYPE As String
            Dim lsKPTypeDscp As String
            lvRefKPTYPE = ""
            lsKPTypeDscp = ""
            Do While Not lRS.EOF
                lvRefKPTYPE = lRS("RefKPType") & ""
                lvSumQty = ValFS(lRS("SumQTy") & "")

                ' An unknown department code falls back to the code followed by the department
                ' label.
                If GetCodeDscp("KPTYPE", lvRefKPTYPE, lsKPTypeDscp) = False Then
                    lsKPTypeDscp = lvRefKPTYPE & _T("部門", "")
                End If
                lsBuff = "  " & lsKPTypeDscp & " : " & lvSumQty & _T("份", "")

                EP_Put(psPackPrinter, lnEscPort, lsBuff & vbCrLf)
                lRS.MoveNext()
            Loop
        Else
            lsBuff = _T("  <共", "") & " " & lvSumQty & _T("份>", "")
            EP_Put(psPackPrinter, lnEscPort, lsBuff & vbCrLf)
        End If

        lsBuff = Chr(27) & Chr(33) & Chr(0)
        EP_Put(psPackPrinter, lnEscPort, lsBuff)

        lsBuff = Chr(28) & Chr(33) & Chr(0)
        EP_Put(psPackPrinter, lnEscPort, lsBuff)

        lsBuff = Chr(27) & Chr(51) & Chr(70)
        EP_Put(psPackPrinter, lnEscPort, lsBuff)

        ' The subtotal is the sum of Amt over the printed rows, after rounding, formatted with
        ' gAmtFmt.
        If msPrintOrderTotal = "Y" Then
            lsBuff = Chr(27) & Chr(33) & Chr(48)
            EP_Put(psPackPrinter, lnEscPort, lsBuff)

            lsBuff = Chr(28) & Chr(33) & Chr(12)
            EP_Put(psPackPrinter, lnEscPort, lsBuff)

            ' The subtotal is right-aligned in a field TOTAL_LINE_WIDTH characters wide.
            lsBuff = FixLenRight(_T("小計:", "") & FormatFS(lvTotalPrice, gAmtFmt) & _T("元", ""), TOTAL_LINE_WIDTH)
            EP_Put(psPackPrinter, lnEscPort, lsBuff & vbCrLf)

            lsBuff = Chr(27) & Chr(33) & Chr(0)
            EP_Put(psPackPrinter, lnEscPort, lsBuff)

            lsBuff = Chr(28) & Chr(33) & Chr(0)
            EP_Put(psPackPrinter, lnEscPort, lsBuff)
        End If

        lsBuff = ""
        EP_Put(psPackPrinter, lnEscPort, lsBuff & vbCrLf)
        lsBuff = Chr(27) & Chr(51) & Chr(100)
        EP_Put(psPackPrinter, lnEscPort, lsBuff)
        Dim lvPackCustName, lvPackAddr1, lvPackAddr2, lvPackTel, lsRemark1
        Dim lsPrintCustInfo As String
        lsRemark1 = ""
        lsPrintCustInfo = "Y"
        If lsPrintCustInfo = "Y" Then
            ' The customer block appears for areas 91 and up, or when the table name starts with
            ' the delivery label. Area 90 does not qualify through its number alone.
            If ValFS(lrORDERH.AreaNo) >= 91 Or LeftFS(lrORDERH.TblName, 2) = _T("外送", "") Then
                ' These defaults print a fill-in address form with blank name and phone when no
                ' customer row matches.
                lvPackTel = ""
                lvPackAddr1 = _T(" _______ 路/街", "") & vbCrLf
                lvPackAddr2 = _T("              號", "") & vbCrLf & _T("               樓", "")
                lvPackCustName = ""
                ' Areas 91 and up find the customer by CustName equal to the table name and use
                ' Tel1, falling back to Mobile when Tel1 is empty.
                If ValFS(lrORDERH.AreaNo) >= 91 Then
                    vSQL = "Select Tel1 , Mobile , BillAddr1 , BillAddr2, Remark1 From Cust "
                    vSQL = vSQL & _
                           " Where CustName = " & QuotStr(lrORDERH.TblName, False)
                    lRS = FitsDB.goFC.Execute(vSQL)
                    If lRS.EOF = False Then
                        lvPackCustName = lrORDERH.TblName
                        lvPackTel = lRS("Tel1") & ""
                        If lvPackTel = "" Then
                            lvPackTel = lRS("Mobile") & ""
                        End If
                        lvPackAddr1 = lRS("BillAddr1") & ""
                        lvPackAddr2 = lRS("BillAddr2") & ""
                        lsRemark1 = lRS("Remark1") & ""
                    End If
                Else
                    ' The other branch looks the customer up by CustNo taken from the header
                    ' Remark and prints CustNO on the phone line.
                    vSQL = "Select CUSTNO, CUSTNAME, Tel1 , BillAddr1 , BillAddr2, Remark1 From Cust "
                    vSQL = vSQL & _
                           " Where CustNo = " & QuotStr(lrORDERH.Remark, False)
                    lRS = FitsDB.goFC.Execute(vSQL)
                    If lRS.EOF = False Then
                        lvPackCustName = lRS("CustName") & ""
                        lvPackTel = lRS("CustNO") & ""
                        lvPackAddr1 = lRS("BillAddr1") & ""
                        lvPackAddr2 = lRS("BillAddr2") & ""
                        lsRemark1 = lRS("Remark1") & ""
                    End If
                End If

                lsBuff = Chr(27) & Chr(33) & " "
                EP_Put(psPackPrinter, lnEscPort, lsBuff)

                lsBuff = Chr(28) & Chr(33) & Chr(4)
                EP_Put(psPackPrinter, lnEscPort, lsBuff)
                lsBuff = _T("客戶：", "") & lvPackCustName
                EP_Put(psPackPrinter, lnEscPort, lsBuff & vbCrLf)
                lsBuff = _T("電話：", "") & lvPackTel
                EP_Put(psPackPrinter, lnEscPort, lsBuff & vbCrLf)
                lsBuff = _T("地址：", "") & lvPackAddr1 & " " & lvPackAddr2
                EP_Put(psPackPrinter, lnEscPort, lsBuff & vbCrLf)
                lsBuff = _T("備註：", "") & lsRemark1
                EP_Put(psPackPrinter, lnEscPort, lsBuff & vbCrLf)

                lsBuff = Chr(27) & Chr(33) & Chr(0)
                EP_Put(psPackPrinter, lnEscPort, lsBuff)

                lsBuff = Chr(28) & Chr(33) & Chr(0)
                EP_Put(psPackPrinter, lnEscPort, lsBuff)

            End If
        End If

        ' Up to two fixed footer lines from the form fields are printed when they are non-empty.
        If mvPrintPackRemark1 <> "" Then
            lsBuff = " " & mvPrintPackRemark1
            EP_Put(psPackPrinter, lnEscPort, lsBuff & vbCrLf)
        End If

        If mvPrintPackRemark2 <> "" Then
            lsBuff = " " & mvPrintPackRemark2
            EP_Put(psPackPrinter, lnEscPort, lsBuff & vbCrLf)
        End If

        ' Today's date is printed in the gCalendar format, not the order date.
        lsBuff = FormatFS(Date.Today, gCalendar)
        EP_Put(psPackPrinter, lnEscPort, lsBuff & vbCrLf)

        ' GS V with function 66 feeds the paper and then cuts it. This is the last output before
        ' the result is set to True.
        lsBuff = Chr(29) & Chr(86) & Chr(66) & Chr(0)
        EP_Put(psPackPrinter, lnEscPort, lsBuff)

        DoEvents()

        PrintPackESC = True

ExitProc:
        ' Resume Next here keeps a failing EP_Close from re-entering the error handler. The close
        ' also runs after the early exits, including the case where EP_Open failed.
        On Error Resume Next

        EP_Close(psPackPrinter, lnEscPort)

        Exit Function
ErrorHandler:
        ' The error is logged under the routine name and control resumes at ExitProc, so the port
        ' is closed and False is returned.
        Call ErrorSave("frmTM88_PrintPackESC", "")
        Resume ExitProc
        Resume Next
    End Function

End Class
