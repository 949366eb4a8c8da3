' Prints one kitchen slip for the current row of pRST through the vsp print document, which is
' opened with StartDoc and closed with EndDoc. It reads the row's fields, prints a header, then a
' one-row table holding the item and its quantity. For set items it also prints the following
' add-on rows, leaving the cursor where the caller's next MoveNext reaches the first unprinted
' row. Any runtime error is passed to ErrorSave, sets vErr and resumes at the next statement, so
' the function returns False.
Imports RALVENEX.bmBase

Partial Public Class frmTM88
    Inherits System.Windows.Forms.Form

    Private Function PrintKPortItem(ByRef pRST As FitsRS, ByVal pvPrintSNo As Integer _
                         , ByVal pvKPItem As String, ByVal pvItemCount As Integer, ByVal pvServID As String)
        On Error GoTo ErrHandler
        PrintKPortItem = False
        Dim vQty, vPrice, vAmt, vItemName, vLNO, vTblName, vOrderTime, vTableFmt, vStr, vRemark, vItemType, vPriceCap, vRNO, vOrderPID
        Dim vNextType
        Dim vNextItemName, vNextQty
        Dim vErr As Boolean = False
        vRNO = pRST("RNo")
        vOrderPID = pRST("OrderPID")
        vTblName = "" & pRST("TblName")
        vOrderTime = pRST("OrderTime")
        vLNO = pRST("ListNo")
        vItemName = pRST("ItemName")
        vItemType = pRST("ItemType")
        vQty = ValFS("" & pRST("Qty"))
        vPriceCap = pRST("PriceCap")
        vRemark = pRST("Remark")
        vAmt = ValFS("" & pRST("Amt"))
        vPrice = ValFS("" & pRST("Price"))

        If RightFS(vItemName, 1) = ")" Then
            Select Case vPriceCap
                Case _T("例"), _T("小")
                    vPriceCap = ""
            End Select
        End If
        With vsp
            .Preview = False
            .DocName = _T(".出菜條號: ") & pvPrintSNo
            .StartDoc()
            .SpaceBefore = 50
            .LineSpacing = 110

            .TextAlign = vbLeftBottom
            .FontBold = True
            .FontSize = 16
            .CurrentX = 300

            ' Modes "Y" and "P" show the table name; any other value shows OrderPID instead.
            Select Case gvHideTimeMark
                Case "Y"
                    .Text = pvPrintSNo & _T("  桌號: ") & vTblName & "" & vbCrLf
                Case "P"
                    .Text = pvPrintSNo & _T("  桌號: ") & vTblName & "" & vbCrLf
                Case Else
                    .Text = pvPrintSNo & _T("  桌號: ") & vOrderPID & "" & vbCrLf
            End Select
            .FontBold = False
            .FontSize = 10
            .TextAlign = vbLeftTop
            vStr = _T(" 點單時間:") & LeftFS(vOrderTime, 5) & "    " & _T("印單時間:") & FormatFS(Now, "HH:mm:ss")
            .Text = vStr & vbCrLf
            .CurrentY = .CurrentY + 50
            If vQty <= 0 Then
                .FontName = "8 cpi (RED)"
            End If
            vStr = _T(" 服務員: ") & pvServID
            .Text = vStr & vbCrLf
            .CurrentY = .CurrentY + 50
            .FontBold = True
            .FontSize = 14
            vStr = " " & _T(" 第") & pvKPItem & _T("項")
            .Text = vStr & vbCrLf
            .FontName = "Arial"
            .FontBold = True
            .FontSize = mvKPItemFontSize
            .TextAlign = vbLeftTop
            .TextAlign = vbLeftTop
            ' Two columns: item text and quantity. Each row string splits its cells with "|" and
            ' ends with ";".
            vTableFmt = "<2800|^850;"
            .TableBorder = VSPrinter8Lib.TableBorderSettings.tbTopBottom
            .SpaceBefore = 50
            .LineSpacing = 110
            If vPriceCap <> "" Then
                vItemName = vItemName & "-" & vPriceCap
            End If
            If vPriceCap = _T("時價") Or gvKPPrintPrice = "Y" Then
                vItemName = vItemName & "(" & vPrice & ")"
            End If
            If vRemark <> "" Then
                vRemark = " <" & vRemark & ">"
            End If
            ' A return is printed as a positive count, e.g. Qty -2 prints 2 after the name.
            If vQty < 0 Then
                vStr = _T("[退]") & vItemName & " " & vQty * -1 & _T("份|[退];")
            ElseIf mvKPAlertQty = "Y" And ValFS(vQty) > 1 Then
                vStr = vItemName & vRemark & "(*)|" & vQty & ";"
            Else
                vStr = vItemName & vRemark & "|" & vQty & ";"
            End If
            If vQty = 0 And vAmt = 0 Then
                vStr = _T("[快]") & vItemName & vRemark & _T("|快上;")
            End If
            .AddTable(vTableFmt, "", vStr)
            ' Trace for rows S1, A1, A1, S1 starting at row 1: rows 2 and 3 print as sub-lines,
            ' the loop stops on row 4, and MovePrevious returns to row 3.
            If vItemType = "S1" Or vItemType = "SN" Then
                pRST.MoveNext()
                Do While Not pRST.EOF
                    vNextType = "" & pRST("ItemType")
                    vNextItemName = "" & pRST("ItemName")
                    vQty = "" & pRST("Qty")
                    Select Case vNextType
                        Case "A1", "T1", "AN", "TN"
                            .Text = "    -(" & vNextItemName & ")" & vbCrLf
                            pRST.MoveNext()
                        Case Else
                            Exit Do
                    End Select
                Loop
                ' At EOF there is no row to step back from, so MovePrevious is skipped and the
                ' cursor stays at EOF.
                If pRST.EOF Then GoTo L_STOP
                pRST.MovePrevious()
            End If
L_STOP:
            .CurrentY = .CurrentY + 50
            .FontSize = 12
            ' Pushes the footer down so the slip is never shorter than mvKPSlipMinLen.
            If .CurrentY <= mvKPSlipMinLen Then .CurrentY = mvKPSlipMinLen
            .Text = "  <" & gOPDate & _T("> 共") & pvItemCount & _T("項")
            If mvKPAddTblName = "Y" Then
                .FontSize = 14
                .FontBold = True
                .Paragraph = ""
                vStr = "" & vTblName
                .Paragraph = vStr
            End If
            'BEEP KP Port
            If mvBELL_FLAG = False Then
                ' The control glyph is sent only while mvBELL_FLAG is False; setting the flag then
                ' stops later slips from repeating it.
                .FontName = "control"
                .Text = "C"
                DoEvents()
                mvBELL_FLAG = True
            End If
            .EndDoc()
            If mvLogMode = "Y" Then
                sMsg = .DocName
                ' The slip's DocName is logged to a file named after the output device.
                WriteLog(sMsg, vsp.Device & ".log")
            End If
            .DocName = App.EXEName
        End With
        PrintKPortItem = Not vErr
        On Error Resume Next
        Exit Function
ErrHandler:
        ErrorSave("PrintKPortItem")
        vErr = True
        Resume Next
    End Function

End Class
