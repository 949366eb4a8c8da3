Partial Public Class frmTM88
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Prints the bill of pvCheckNo on the 58 mm printer pvPrinter (COMn, or address[:port] of a
    ''' network printer) in 32 columns, laid out as DALBEZO_PrintCheck. pvRePrintFlag follows the
    ''' pay type of a settled check. True only when the whole bill, cut included, was sent.
    ''' </summary>
    Public Function PrintCheck58mm(ByVal pvPrinter As String, ByVal pvCheckNo As String, Optional ByVal pvChangeMsg As String = "", Optional ByVal pvRePrintFlag As String = "") As Boolean
        PrintCheck58mm = PrintCheckEP(pvPrinter, pvCheckNo, pvChangeMsg, pvRePrintFlag, 32, "PrintCheck58mm")
    End Function

    ''' <summary>
    ''' The same bill on an 80 mm printer in 42 columns, with the spacing of EP_SetSpace.
    ''' </summary>
    Public Function PrintCheckESC(ByVal pvPrinter As String, ByVal pvCheckNo As String, Optional ByVal pvChangeMsg As String = "", Optional ByVal pvRePrintFlag As String = "") As Boolean
        PrintCheckESC = PrintCheckEP(pvPrinter, pvCheckNo, pvChangeMsg, pvRePrintFlag, 42, "PrintCheckESC")
    End Function

    ''' <summary>
    ''' Sends the bill through EP_Open/EP_Put/EP_Close in piWidth Big5 columns: an item line is
    ''' the name and quantity in piWidth - 8, a space and the amount in 7. psProc names the caller
    ''' in the error log. A printer that will not open, a missing OCHECK row, a failed write or any
    ''' runtime error leaves the result False.
    ''' </summary>
    Private Function PrintCheckEP(ByVal pvPrinter As String, ByVal pvCheckNo As String, ByVal pvChangeMsg As String, ByVal pvRePrintFlag As String, ByVal piWidth As Integer, ByVal psProc As String) As Boolean
        On Error GoTo ErrHand
        Dim rs As FitsRS
        Dim rsInv As FitsRS
        Dim hTM88 As IntPtr
        Dim sErrMsg As String = ""
        Dim sCmd As String
        Dim sValue As String
        Dim sRule As String
        Dim iNameLen As Integer
        Dim iCheckAmt As Integer
        Dim dDiscount As Decimal
        Dim sBillTime As String
        Dim sDiscAppNo As String
        Dim iCashAmt As Integer
        Dim sPayType As String
        Dim sPayName As String
        Dim sInvNo As String
        Dim sCardType As String
        Dim sTblName As String
        Dim sTblSeq As String
        Dim sInvHead0, sInvHead1, sInvHead2, sInvHead3 As String
        Dim sItemName, sItemType, sPriceCap, sServType, sRemark, sItemLine As String
        Dim iPrice, iQty, iAmt, iCount As Integer

        PrintCheckEP = False
        sRule = New String("-"c, piWidth)
        iNameLen = piWidth - 8

        If EP_Open(pvPrinter, hTM88, 9600, 0) = False Then
            sErrMsg = _T("無法連接出單機", "") & ":" & pvPrinter
            frmMsg.ShowMsg(sErrMsg, "", False)
            GoTo ExitProc
        End If

        vSQL = "SELECT *"
        vSQL = vSQL + " From OCHECK"
        vSQL = vSQL + " WHERE CheckNo = " & QuotStr(pvCheckNo)
        vSQL = vSQL + " ORDER BY CheckNo"
        rs = goFC.Execute(vSQL)
        ' Without an OCHECK row nothing is sent.
        If rs.EOF Then GoTo ExitProc

        iCheckAmt = Val(rs("CheckAmt") & "")
        sBillTime = rs("BillTime") & ""
        dDiscount = Val(rs("Discount") & "")
        mvServID = rs("ServID") & ""
        mvUserID = rs("UserID") & ""
        sDiscAppNo = rs("Remark") & ""
        iCashAmt = Val(rs("CashAmt") & "")
        sPayType = rs("PayType") & ""

        ' The pay label as DALBEZO_PrintCheck makes it: cash for an empty PayType, 複式 for an
        ' unknown code, else the code's description (+現金 when part was paid in cash).
        sPayName = ""
        If sPayType = "" Then
            sPayName = _T("現收", "")
            If iCheckAmt > 0 Then
                mvPayTypeDscp = "(" & _T("現收", "") & ")"
            Else
                mvPayTypeDscp = "(" & _T("結帳", "") & ")"
            End If
        ElseIf GetCodeDscp("PayType", sPayType, sPayName) = False Then
            mvPayTypeDscp = "(" & _T("複式", "") & ")"
        ElseIf iCashAmt > 0 Then
            mvPayTypeDscp = "(" & sPayName & "+" & _T("現金", "") & ")"
        Else
            mvPayTypeDscp = "(" & sPayName & ")"
        End If

        ' Invoice numbers of a settled check, joined with "/" in InvNo order.
        sInvNo = ""
        sCardType = ""
        If sBillTime <> "" And msPrintCheckInvNo = "Y" Then
            vSQL = "Select * From INVOICE "
            vSQL = vSQL + " WHERE CheckNo = " & QuotStr(pvCheckNo)
            vSQL = vSQL + "   AND DelMark = '' "
            vSQL = vSQL + " ORDER BY InvNo"
            rsInv = goFC.Execute(vSQL)
            Do Until rsInv.EOF
                If sInvNo = "" Then
                    sInvNo = rsInv("InvNo") & ""
                    sCardType = rsInv("CardType") & ""
                Else
                    sInvNo = sInvNo & "/" & rsInv("InvNo")
                    sCardType = sCardType & "/" & rsInv("CardType")
                End If
                rsInv.MoveNext()
            Loop
        End If
        If sPayName = _T("信用卡", "") And gvInputCardType = "Y" Then
            mvPayTypeDscp = mvPayTypeDscp & "" & sCardType
        End If

        ' The table comes from the first item row, or from ORDERH when the check has no items.
        sTblName = ""
        sTblSeq = ""
        vSQL = "SELECT *"
        vSQL = vSQL + " From ORDERI"
        vSQL = vSQL + " WHERE RefCheckNo = " & QuotStr(pvCheckNo)
        vSQL = vSQL + " order by OrderPID, OrderTime, ListNo"
        rs = goFC.Execute(vSQL)
        If Not rs.EOF Then
            mvOrderPID = rs("OrderPID") & ""
            sTblName = rs("TblName") & ""
            sTblSeq = rs("TblSeq") & ""
        Else
            vSQL = "SELECT *"
            vSQL = vSQL + " FROM ORDERH h "
            vSQL = vSQL + " WHERE CheckNo = " & QuotStr(pvCheckNo)
            vSQL = vSQL + " order by OrderPID "
            rsInv = goFC.Execute(vSQL)
            If Not rsInv.EOF Then
                sTblName = rsInv("TblName") & ""
                sTblSeq = rsInv("TblSeq") & ""
            End If
        End If

        sCmd = Chr(27) & "@"
        EP_PutChk(pvPrinter, hTM88, sCmd)
        Pause(0.5)
        DoEvents()
        sCmd = Chr(27) & "a" & Chr(0)
        EP_PutChk(pvPrinter, hTM88, sCmd)

        ' The heading in double height and width.
        sCmd = Chr(27) & "!" & "0"
        EP_PutChk(pvPrinter, hTM88, sCmd)
        sCmd = Chr(28) & "!" & Chr(12)
        EP_PutChk(pvPrinter, hTM88, sCmd)
        If msPrintNoSeqNo = "Y" Then
            sValue = "[" & _T("帳單", "") & "]" & sTblName
        Else
            sValue = "[" & _T("帳單", "") & "]" & sTblName & "-" & sTblSeq
        End If
        EP_PutChk(pvPrinter, hTM88, sValue + vbCrLf)
        sCmd = Chr(27) & "d" & Chr(1)
        EP_PutChk(pvPrinter, hTM88, sCmd)
        sCmd = Chr(27) & "!" & Chr(0)
        EP_PutChk(pvPrinter, hTM88, sCmd)
        sCmd = Chr(28) & "!" & Chr(0)
        EP_PutChk(pvPrinter, hTM88, sCmd)

        ' 58 mm keeps the plain character width, so 32 columns fit the paper; 80 mm takes the
        ' settings' spacing.
        If piWidth > 32 Then
            EP_SetSpace(pvPrinter, hTM88)
        Else
            sCmd = Chr(27) & "3" & "F"
            EP_PutChk(pvPrinter, hTM88, sCmd)
        End If

        ' InvHead0 always prints when the heads are on; InvHead3 only with InvHead1 or InvHead2.
        If msPrintCheckInvHead = "Y" Then
            sInvHead0 = "" : sInvHead1 = "" : sInvHead2 = "" : sInvHead3 = ""
            If goFC.GetParamValue("InvHead0", sInvHead0) = True Then sInvHead0 = UCase(sInvHead0)
            If goFC.GetParamValue("InvHead1", sInvHead1) = True Then sInvHead1 = UCase(sInvHead1)
            If goFC.GetParamValue("InvHead2", sInvHead2) = True Then sInvHead2 = UCase(sInvHead2)
            If goFC.GetParamValue("InvHead3", sInvHead3) = True Then sInvHead3 = UCase(sInvHead3)
            sCmd = Chr(27) & "a" & Chr(1)
            EP_PutChk(pvPrinter, hTM88, sCmd)
            EP_PutChk(pvPrinter, hTM88, sInvHead0 + vbCrLf)
            If sInvHead1 <> "" Then EP_PutChk(pvPrinter, hTM88, sInvHead1 + vbCrLf)
            If sInvHead2 <> "" Then EP_PutChk(pvPrinter, hTM88, sInvHead2 + vbCrLf)
            If sInvHead1 & sInvHead2 <> "" And sInvHead3 <> "" Then EP_PutChk(pvPrinter, hTM88, sInvHead3 + vbCrLf)
            sCmd = Chr(27) & "a" & Chr(0)
            EP_PutChk(pvPrinter, hTM88, sCmd)
        End If

        ' A settled check shows its pay type and the reprint mark after the number.
        sValue = _T("單號", "") & ": " & pvCheckNo & " "
        If sBillTime <> "" Then sValue = sValue & mvPayTypeDscp & pvRePrintFlag
        EP_PutChk(pvPrinter, hTM88, sValue + vbCrLf)
        sValue = _T("機台", "") & ": " & gPOSID
        EP_PutChk(pvPrinter, hTM88, sValue + vbCrLf)
        sValue = _T("時間", "") & ": " & gOPDate & "  " & Format(Now, "HH:mm")
        EP_PutChk(pvPrinter, hTM88, sValue + vbCrLf)
        If msPrintCheckInvNo = "Y" Then
            sValue = _T("發票號碼", "") & ": " & sInvNo
            EP_PutChk(pvPrinter, hTM88, sValue + vbCrLf)
        End If

        EP_PutChk(pvPrinter, hTM88, sRule + vbCrLf)
        sValue = FixLenLeft(" " & _T("品名", "") & " x " & _T("數量", ""), iNameLen + 1) & FixLenRight(_T("金額", ""), 7)
        EP_PutChk(pvPrinter, hTM88, sValue + vbCrLf)
        EP_PutChk(pvPrinter, hTM88, sRule + vbCrLf)

        If GetSetting("AP7", "KP", "EscP_DH", "") = "Y" Then
            sCmd = Chr(27) & "!" & Chr(16)
            EP_PutChk(pvPrinter, hTM88, sCmd)
            sCmd = Chr(28) & "!" & Chr(8)
            EP_PutChk(pvPrinter, hTM88, sCmd)
        End If

        ' Items as in DALBEZO_PrintCheck: zero-price ".." lines are left out, A1/T1/AN/TN lines
        ' print in brackets and are not counted, S2/S3/SX lines are indented. A line too long for
        ' the name column gets the amount on the next line.
        iCount = 0
        Do Until rs.EOF
            sItemName = rs("ItemName") & ""
            sItemType = rs("ItemType") & ""
            sPriceCap = rs("PriceCap") & ""
            iPrice = Val(rs("Price") & "")
            iQty = Val(rs("Qty") & "")
            iAmt = Val(rs("Amt") & "")
            sServType = rs("ServType") & ""
            sRemark = rs("Remark") & ""

            If Not (RightFS(sItemName, 2) = ".." And iPrice = 0) Then
                If sServType <> "" And mvChkNoServType <> "Y" Then
                    Select Case LeftFS(sTblName, 2)
                        Case _T("外賣", ""), _T("外帶", ""), _T("外送", "")
                        Case Else
                            sItemName = sItemName & "[" & sServType & "]"
                    End Select
                End If

                Select Case sItemType
                    Case "S2", "S3", "SX"
                        sItemName = " -" & sItemName
                        iCount = iCount + iQty
                    Case "A1", "T1", "AN", "TN"
                        sItemName = " (" & sItemName & ")"
                    Case Else
                        iCount = iCount + iQty
                End Select

                If sPriceCap = "" Then
                    sItemLine = sItemName & " x" & CStr(iQty)
                Else
                    sItemLine = sItemName & "-" & sPriceCap & " x" & CStr(iQty)
                End If
                If LenB(sItemLine) <= iNameLen Then
                    sValue = FixLenLeft(sItemLine, iNameLen) & " " & FixLenRight(CStr(iAmt), 7)
                    EP_PutChk(pvPrinter, hTM88, sValue + vbCrLf)
                Else
                    EP_PutChk(pvPrinter, hTM88, sItemLine + vbCrLf)
                    sValue = Space(iNameLen) & " " & FixLenRight(CStr(iAmt), 7)
                    EP_PutChk(pvPrinter, hTM88, sValue + vbCrLf)
                End If

                If sRemark <> "" Then
                    sValue = "  **" & sRemark
                    EP_PutChk(pvPrinter, hTM88, sValue + vbCrLf)
                End If
            End If
            rs.MoveNext()
        Loop

        sCmd = Chr(27) & "!" & Chr(0)
        EP_PutChk(pvPrinter, hTM88, sCmd)
        sCmd = Chr(28) & "!" & Chr(0)
        EP_PutChk(pvPrinter, hTM88, sCmd)
        EP_PutChk(pvPrinter, hTM88, sRule + vbCrLf)
        sValue = "          <" & _T("計", "") & ": " & CStr(iCount) & _T("份", "") & ">"
        EP_PutChk(pvPrinter, hTM88, sValue + vbCrLf)

        ' The discount as a negative amount, with the approval number from OCHECK Remark.
        If dDiscount <> 0 Then
            sValue = _T("折扣額", "") & ": " & FixLenRight("-" & Format(dDiscount, gAmtFmt), 8) & _T("元", "")
            If sDiscAppNo <> "" Then sValue = sValue & "  <" & sDiscAppNo & ">"
            EP_PutChk(pvPrinter, hTM88, sValue + vbCrLf)
        End If
        EP_PutChk(pvPrinter, hTM88, vbCrLf)

        ' The total is OCHECK CheckAmt, in double height and width.
        sCmd = Chr(27) & "!" & "0"
        EP_PutChk(pvPrinter, hTM88, sCmd)
        sCmd = Chr(28) & "!" & Chr(12)
        EP_PutChk(pvPrinter, hTM88, sCmd)
        sValue = _T("總計", "") & ":" & FormatFS(iCheckAmt, gAmtFmt) & _T("元", "")
        EP_PutChk(pvPrinter, hTM88, sValue + vbCrLf)
        sCmd = Chr(27) & "!" & Chr(0)
        EP_PutChk(pvPrinter, hTM88, sCmd)
        sCmd = Chr(28) & "!" & Chr(0)
        EP_PutChk(pvPrinter, hTM88, sCmd)
        If pvChangeMsg <> "" Then
            sValue = "  [" & pvChangeMsg & "]"
            EP_PutChk(pvPrinter, hTM88, sValue + vbCrLf)
        End If
        EP_PutChk(pvPrinter, hTM88, vbCrLf)
        EP_PutChk(pvPrinter, hTM88, vbCrLf)

        ' Feed 6 lines past the cutter, then a full cut.
        sCmd = Chr(27) & "d" & Chr(6)
        EP_PutChk(pvPrinter, hTM88, sCmd)
        sCmd = Chr(29) & "V" & Chr(0)
        EP_PutChk(pvPrinter, hTM88, sCmd)
        DoEvents()
        PrintCheckEP = True
ExitProc:
        On Error Resume Next
        EP_Close(pvPrinter, hTM88)
        Exit Function
ErrHand:
        ErrorProc(psProc)
        Resume ExitProc
    End Function

    ''' <summary>EP_Put that raises error 57 when the printer did not take the text.</summary>
    Private Sub EP_PutChk(ByVal pvPrinter As String, ByVal phPrinter As IntPtr, ByVal psText As String)
        If EP_Put(pvPrinter, phPrinter, psText) = False Then
            Err.Raise(57, "EP_Put", _T("出單機連線錯誤", "") & ":" & pvPrinter)
        End If
    End Sub

End Class
