' Prints one order's kitchen or drink ticket on an ESC/POS receipt printer. It opens the printer
' port, reads the order header and its matching ORDERI lines from the database, and streams escape
' sequences and text to the printer through EP_Put. The handle from EP_Open is passed to every
' EP_Put and released by EP_Close on the shared Exit_ path, which also runs after errors. Form and
' global settings (mvSortByType, msKPAlertQty, msPrintOrderTotal, gvHideCheckNo, gOPDate) choose
' the query, the line layout, the totals and the ticket number. The function returns True only
' after the whole ticket, ending with a paper cut, has been sent.
Partial Public Class frmTM88
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Column width that FixLenRight pads the subtotal line to; that line prints in double-width
    ''' mode, so each column takes twice the normal space.
    ''' </summary>
    Const TOTAL_LINE_WIDTH As Integer = 19
    ''' <summary>
    ''' Returns False on a connection failure, a missing header, no matching item rows or any
    ''' runtime error. pbKPTypeB selects B-prefixed RefKPType lines instead of K-prefixed or AK
    ''' ones; an empty pvOrderTime prints every batch of the order instead of one OrderTime.
    ''' </summary>
    Public Function Print_KListESC(pvOrderPID As String, pvOrderTime As String, pvKPortPrinter As String, _
                         Optional pbKPTypeB As Boolean = False, Optional poFC As FitsConnection = Nothing) As Boolean
        Dim vbKPOpen As Boolean, vKPHandle As IntPtr
        Dim vListNo, vItemName, vItemType, vQty, vAmt, vPriceCap, vRemark
        Dim vPrintData As String, vErrMsg As String, vOrderH As ORDERH
        Dim vTotalOrder, vSubTotalAmt, vTotalAmount
        Dim rs As FitsRS

        On Error GoTo Err_

        Print_KListESC = False

        vErrMsg = ""

        ' The port stays open from here until EP_Close at Exit_, so every later exit must go
        ' through Exit_ rather than returning directly.
        vbKPOpen = EP_Open(pvKPortPrinter, vKPHandle, 9600, 0)
        If vbKPOpen = False Then
            vErrMsg = _T("無法連接出單機", "") & ":" & pvKPortPrinter
            frmMsg.ShowMsg(vErrMsg, "", False)
            GoTo Exit_
        End If
        'INPUT '指令封包
        If GetSetting("AP7", "KP", "NoBell", "") = "Y" Then
            mvBELL_FLAG = True
        ElseIf pvKPortPrinter = "CPrinter" Then
            mvBELL_FLAG = True
        Else
            mvBELL_FLAG = False
        End If
        DoEvents()

        vOrderH = New ORDERH
        ' A header is accepted only when its OPDate is empty or equals gOPDate, so an order from
        ' another operating date is not found and no ticket prints.
        vSQL = " SELECT *"
        vSQL = vSQL & " From ORDERH"
        vSQL = vSQL & " Where OrderPID = " & QuotStr(pvOrderPID, False)
        vSQL = vSQL & "   And ( OPDate Is Null"
        vSQL = vSQL & "    or OPDate = " & QuotDate(gOPDate, "") & ")"
        rs = goFC.ExecuteSet(vSQL)
        If rs.EOF = True Then
            vErrMsg = _T("無法讀取點單資料", "")
            frmMsg.ShowMsg(vErrMsg, "", False)
            GoTo Exit_
        End If
        vOrderH.AreaNo = rs.Item("AreaNo")
        vOrderH.CheckNo = rs.Item("CheckNo")
        vOrderH.CustTotal = rs.Item("CustTotal")
        vOrderH.OPDate = rs.Item("OPDate")
        vOrderH.OrderDate = rs.Item("OrderDate")
        vOrderH.OrderPID = rs.Item("OrderPID")
        vOrderH.TblName = rs.Item("TblName")
        vOrderH.TblNo = rs.Item("TblNo")
        vOrderH.TblSeq = rs.Item("TblSeq")
        vOrderH.UserID = rs.Item("UserID")
        vOrderH.AreaNo = rs.Item("AreaNo")
        ' Appending an empty string turns a database null into an empty string, which the
        ' ticket-number logic below tests for.
        vOrderH.BillTime = rs.Item("BillTime") & ""

        ' Default item query: this order's lines for the chosen printer type, skipping rows whose
        ' KPort equals the localized _T text and names starting with a caret. Without an order
        ' time it covers all batches, ordered by FileDate then ListNo.
        vSQL = " SELECT *"
        vSQL = vSQL & " From ORDERI"
        vSQL = vSQL & " Where ( OPDate Is Null"
        vSQL = vSQL & "    or OPDate = " & QuotDate(gOPDate, "") & ")"
        vSQL = vSQL & "   AND OrderPID = " & QuotStr(pvOrderPID, False)
        If pbKPTypeB = False Then
            vSQL = vSQL & "   AND ( RefKPType like 'K%' "
            vSQL = vSQL & "     OR RefKPType = 'AK' ) "
        Else
            vSQL = vSQL & "   AND RefKPType like 'B%'  "
        End If
        vSQL = vSQL & "   AND KPort <>  " & QuotStr(_T("補單", ""), False)
        vSQL = vSQL & "   AND not ( ItemName like '^%' ) "
        If pvOrderTime = "" Then
            vSQL = vSQL & "   ORDER BY FileDate, ListNo "
        Else
            vSQL = vSQL & "   AND OrderTime = " & QuotStr(pvOrderTime, False)
            vSQL = vSQL & "   ORDER BY ListNO"
        End If
        ' Mode Y replaces the query with one that merges identical lines into one row with summed
        ' Qty and Amt and the lowest ListNo. For example, two rows of qty 1 and 2 print as one
        ' line of qty 3. Ordering by MenuItem.ItemNo keeps menu order within a type.
        If mvSortByType = "Y" Then
            vSQL = "Select i.TypeNo, i.StoreID, mi.ItemNo, i.ItemName , i.ItemType ,  i.Price , i.PriceCap, i.ServType, i.RefKPType "
            vSQL = vSQL & " , i.OrderUserID , i.Remark , Sum(Qty) as Qty , sum(Amt) as Amt , Min(i.ListNo) as ListNo "
            vSQL = vSQL & " From ORDERI i Left Join MenuItem mi "
            vSQL = vSQL & "   On i.TypeNo = mi.TypeNo and i.Itemname = mi.ItemName "
            vSQL = vSQL & " WHERE i.OrderPID = " & QuotStr(pvOrderPID, False)
            vSQL = vSQL & "   And ( i.OPDate Is Null"
            vSQL = vSQL & "    or i.OPDate = " & QuotDate(gOPDate, "") & ")"
            vSQL = vSQL & "   AND i.KPort <>  " & QuotStr(_T("補單", ""), False)
            vSQL = vSQL & "   AND NOT ( i.ItemName like '^%' ) "
            If pbKPTypeB = False Then
                vSQL = vSQL & "   AND ( i.RefKPType like 'K%' "
                vSQL = vSQL & "     OR i.RefKPType = 'AK' ) "
            Else
                vSQL = vSQL & "   AND i.RefKPType like 'B%'  "
            End If
            If pvOrderTime = "" Then
            Else
                vSQL = vSQL & "   AND i.OrderTime = " & QuotStr(pvOrderTime, False)
            End If
            vSQL = vSQL & " Group by i.TypeNO, i.StoreID, mi.ItemNo, i.ItemName , i.ItemType , i.Price , i.PriceCap, i.ServType, i.RefKPType, i.OrderUserID  , i.Remark"
            vSQL = vSQL & " Order By i.TypeNO, i.StoreID, mi.ItemNo, i.ItemName , i.ItemType , i.Price , i.PriceCap, i.ServType, i.RefKPType, i.OrderUserID  , i.Remark"
        ElseIf mvSortByType = "T" Then
            vSQL = "Select i.* "
            vSQL = vSQL & " From ORDERI i  "
            vSQL = vSQL & " WHERE i.OrderPID = " & QuotStr(pvOrderPID, False)
            vSQL = vSQL & "   And ( i.OPDate Is Null"
            vSQL = vSQL & "    or i.OPDate = " & QuotDate(gOPDate, "") & ")"
            vSQL = vSQL & "   AND i.KPort <>  " & QuotStr(_T("補單", ""), False)
            vSQL = vSQL & "   AND NOT ( i.ItemName like '^%' ) "
            If pbKPTypeB = False Then
                vSQL = vSQL & "   AND ( i.RefKPType like 'K%' "
                vSQL = vSQL & "     OR i.RefKPType = 'AK' ) "
            Else
                vSQL = vSQL & "   AND i.RefKPType like 'B%'  "
            End If
            If pvOrderTime = "" Then
            Else
                vSQL = vSQL & "   AND i.OrderTime = " & QuotStr(pvOrderTime, False)
            End If
            vSQL = vSQL & " Order By i.TypeNo, i.ListNo"
        End If
        rs = goFC.ExecuteSet(vSQL)
        ' With no item lines, nothing has reached the printer yet, so the function exits returning
        ' False without a message.
        If rs.EOF = True Then
            GoTo Exit_
        End If
        ' ESC @ resets the printer to its defaults before any formatting; the pause gives the
        ' reset time to finish before more bytes arrive.
        vPrintData = Chr(27) & "@"
        EP_Put(pvKPortPrinter, vKPHandle, vPrintData)
        Pause(0.5)
        DoEvents()

        vPrintData = Chr(27) & "a" & Chr(0)
        EP_Put(pvKPortPrinter, vKPHandle, vPrintData)

        Dim vHideInfo As String
        ' With hidden check numbers, the ticket shows the hhmm of the bill time (falling back to
        ' the order time) plus the last character of the order ID. For example, 14:35 and an ID
        ' ending in 7 give 14357. Otherwise the full order ID prints.
        If gvHideCheckNo = "Y" Then
            If vOrderH.BillTime = "" Then
                vHideInfo = FormatFS(pvOrderTime, "hhmm") & RightFS(pvOrderPID, 1)
            Else
                vHideInfo = FormatFS(vOrderH.BillTime, "hhmm") & RightFS(pvOrderPID, 1)
            End If
        Else
            vHideInfo = pvOrderPID
        End If

        ' ESC ! 48 and FS ! 12 turn on double width and double height for single-byte and
        ' double-byte characters, so the heading and ticket number print large.
        vPrintData = Chr(27) & "!" & Chr(48)
        EP_Put(pvKPortPrinter, vKPHandle, vPrintData)

        vPrintData = Chr(28) & "!" & Chr(12)
        EP_Put(pvKPortPrinter, vKPHandle, vPrintData)

        vPrintData = " "
        EP_Put(pvKPortPrinter, vKPHandle, vPrintData & vbCrLf & vbCrLf)

        If pbKPTypeB = False Then
            vPrintData = _T("  <菜口單>   ", "")
            EP_Put(pvKPortPrinter, vKPHandle, vPrintData & vbCrLf & vbCrLf)
        Else
            vPrintData = _T("  <飲料單>   ", "")
            EP_Put(pvKPortPrinter, vKPHandle, vPrintData & vbCrLf & vbCrLf)
        End If

        ' Only the ticket number is centred; alignment and size then return to left and normal for
        ' the body.
        vPrintData = Chr(27) & "a" & Chr(1)
        EP_Put(pvKPortPrinter, vKPHandle, vPrintData)

        vPrintData = vHideInfo
        EP_Put(pvKPortPrinter, vKPHandle, vPrintData & vbCrLf)

        vPrintData = Chr(27) & "a" & Chr(0)
        EP_Put(pvKPortPrinter, vKPHandle, vPrintData)

        vPrintData = Chr(27) & "!" & Chr(0)
        EP_Put(pvKPortPrinter, vKPHandle, vPrintData)

        vPrintData = Chr(28) & "!" & Chr(0)
        EP_Put(pvKPortPrinter, vKPHandle, vPrintData)

        'Print time
        EP_Put(pvKPortPrinter, vKPHandle, vbCrLf)

        EP_SetSpace(pvKPortPrinter, vKPHandle)

        ' LeftFS keeps the first five characters of the order time, so 12:30:45 prints as 12:30.
        vPrintData = _T("點單時間:", "") & LeftFS(pvOrderTime, 5)
        EP_Put(pvKPortPrinter, vKPHandle, vPrintData & vbCrLf)

        vPrintData = "---------------------------------------"
        EP_Put(pvKPortPrinter, vKPHandle, vPrintData & vbCrLf)

        Dim vEscP_DH As String
        vEscP_DH = GetSetting("AP7", "KP", "EscP_DH", "")
        ' With EscP_DH set to Y, item lines print double height only (ESC ! 16, FS ! 8) at normal
        ' width, so long names still fit; sizes are reset after the loop.
        If vEscP_DH = "Y" Then
            vPrintData = Chr(27) & "!" & Chr(16)
            EP_Put(pvKPortPrinter, vKPHandle, vPrintData)

            vPrintData = Chr(28) & "!" & Chr(8)
            EP_Put(pvKPortPrinter, vKPHandle, vPrintData)
        End If

        vTotalAmount = 0
        vTotalOrder = 0
        vSubTotalAmt = 0
        Do While rs.EOF = False
            vListNo = Val(rs.Item("ListNo") & "")
            vItemName = rs.Item("ItemName") & ""
            vItemType = rs.Item("ItemType") & ""
            vQty = Val(rs.Item("Qty") & "")
            vAmt = Val(rs.Item("Amt") & "")
            vPriceCap = rs.Item("PriceCap") & ""
            vRemark = rs.Item("Remark") & ""
            ' Counts rows, not quantities: three lines of qty 2 each report 3 items in the footer.
            vTotalOrder = vTotalOrder + 1
            ' Item type sets the indentation. S2 and SX get a leading dash; A1, AN, T1 and TN are
            ' wrapped in parentheses; S1, SN and other types print unchanged.
            Select Case vItemType
                Case "S1", "SN"
                Case "S2", "SX"
                    vItemName = " -" & vItemName
                    vSubTotalAmt = vSubTotalAmt + vQty
                Case "A1", "AN"
                    vItemName = " (" & vItemName & ")"
                    vSubTotalAmt = vSubTotalAmt + vQty
                Case "T1", "TN"
                    vItemName = " (" & vItemName & ")"
                Case Else
                    vSubTotalAmt = vSubTotalAmt + vQty
            End Select
            vPrintData = ""
            If vPriceCap = "" Then
                vPrintData = vPrintData & vItemName & ""
            Else
                vPrintData = vPrintData & vItemName & "-" & vPriceCap & ""
            End If

            ' With msKPAlertQty set to Y, the quantity leads the line, padded to three columns
            ' (qty 2 gives "  2 Name"); otherwise it trails as "Name X 2".
            If msKPAlertQty = "Y" Then
                vPrintData = FixLenRight(vQty, 3) & " " & vPrintData
                EP_Put(pvKPortPrinter, vKPHandle, vPrintData & vbCrLf)
            Else
                vPrintData = vPrintData & " X " & vQty
                EP_Put(pvKPortPrinter, vKPHandle, vPrintData & vbCrLf)
            End If

            ' A non-empty remark prints on its own marked line directly under its item.
            If vRemark <> "" Then
                vPrintData = " >" & vRemark
                EP_Put(pvKPortPrinter, vKPHandle, vPrintData & vbCrLf)
            End If
            vTotalAmount = vTotalAmount + vAmt
            rs.MoveNext()
        Loop

        ' Sizes go back to normal before the footer, undoing the optional EscP_DH double height.
        vPrintData = Chr(27) & "!" & Chr(0)
        EP_Put(pvKPortPrinter, vKPHandle, vPrintData)

        vPrintData = Chr(28) & "!" & Chr(0)
        EP_Put(pvKPortPrinter, vKPHandle, vPrintData)

        vPrintData = "---------------------------------------"
        EP_Put(pvKPortPrinter, vKPHandle, vPrintData & vbCrLf)

        vPrintData = _T("  <共計", "") & vTotalOrder & _T("項> ", "")
        EP_Put(pvKPortPrinter, vKPHandle, vPrintData & vbCrLf)

        ' The subtotal is printed double size, and normal size is restored afterwards so later
        ' output is unaffected.
        If msPrintOrderTotal = "Y" Then
            vPrintData = Chr(27) & "!" & Chr(48)
            EP_Put(pvKPortPrinter, vKPHandle, vPrintData)

            vPrintData = Chr(28) & "!" & Chr(12)
            EP_Put(pvKPortPrinter, vKPHandle, vPrintData)
            ' Int drops the fraction before formatting, so a total of 125.6 prints as 125 under
            ' gAmtFmt.
            vTotalAmount = Int(vTotalAmount)
            vPrintData = FixLenRight(_T("小計:", "") & Format(vTotalAmount, gAmtFmt) & _T("元", ""), TOTAL_LINE_WIDTH)
            EP_Put(pvKPortPrinter, vKPHandle, vPrintData & vbCrLf)

            vPrintData = Chr(27) & "!" & Chr(0)
            EP_Put(pvKPortPrinter, vKPHandle, vPrintData)

            vPrintData = Chr(28) & "!" & Chr(0)
            EP_Put(pvKPortPrinter, vKPHandle, vPrintData)
        End If

        vPrintData = ""
        EP_Put(pvKPortPrinter, vKPHandle, vPrintData & vbCrLf)
        ' GS V B 0 feeds the paper to the cutting position and makes a partial cut, ending the
        ' ticket.
        EP_Put(pvKPortPrinter, vKPHandle, Chr(29) & "VB" & Chr(0))

        DoEvents()
        ' This line is the only place the result becomes True; every earlier exit leaves it False.
        Print_KListESC = True
Exit_:
        ' Errors are ignored while closing, so a failed close cannot jump back into Err_, and the
        ' result already set stays as the return value.
        On Error Resume Next
        EP_Close(pvKPortPrinter, vKPHandle)

        Exit Function
Err_:
        ' ErrorProc reports the failure under this method's name. Control then returns to Exit_ to
        ' close the port, leaving the result False.
        ErrorProc("Print_KListESC")
        GoTo Exit_
        Resume Next

    End Function

End Class
