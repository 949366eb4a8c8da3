' Prints one kitchen ticket in red for the current record of pRST, sending it straight to the vsp
' printer control with a title, order details, an item table and a footer. For an ordinary item
' with a positive quantity and no split, it also reads ahead over the following add-on rows (types
' A1, T1, AN, TN), prints them on one line and stamps them with the ticket number in ORDERI. The
' record pointer is left on the last row used, so the row after it is the first one this ticket
' did not print. The form-level mv fields steer the optional header remark, the repeated title,
' the bell and logging.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Partial Public Class frmTM88
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checked against False before the ticket ends; while it is False the control-font "C" is sent
    ''' and the flag is set True, so later calls skip it while it stays True.
    ''' </summary>
    Dim mvBELL_FLAG As Object
    Dim mvKPAddTblName As Object
    Dim mvChkPrintKPremark As Object
    Dim mvHRemark As Object
    Dim mvLogMode As Object

    Public Function PrintKPortRed(ByRef pRST As FitsRS, ByVal pvPrintSNo As String _
            , ByVal pvSplitCount As Integer, ByVal pvCustTotal As Integer _
            , ByVal pvKPName As String _
            ) As Object
        '*******************************************
        '印紅色單
        '*******************************************
        On Error GoTo PrintKPortRedErr

        ' Starts as False and becomes True only after EndDoc and the log step are reached.
        PrintKPortRed = False

        Dim vRNo, vAmt, vNextItemType, vTime, vRemarkX, vTblName As Object
        Dim vListNo, vItemName, vItemType, vRemark, vQty, vQtyX As Object
        Dim vOrderPID, vPrice, vItemCode, vTblLabel, vTypeNo, vPriceCap, vDelMark, vUserID As Object
        Dim sCmdX, vLine, MarkX, vTitleExKPName As Object
        Dim vTitle As String
        Dim vRSX As FitsRS

        vRNo = pRST("RNo")
        vOrderPID = pRST("OrderPID")
        vTime = pRST("OrderTime")
        vTblName = pRST("TblName") & ""
        vListNo = pRST("ListNo")
        vItemName = pRST("ItemName")
        vItemType = pRST("ItemType")
        vQty = ValFS(pRST("Qty") & "")
        vPriceCap = pRST("PriceCap")
        vRemark = pRST("Remark")
        vAmt = ValFS(pRST("Amt") & "")
        vTypeNo = pRST("TypeNo")
        vDelMark = pRST("DelMark") & ""
        vPrice = ValFS(pRST("Price") & "")

        REM 若是時價菜, 則單價為[例], [小] 時, 設為空值
        If RightFS(vItemName, 1) = ")" Then
            ' For an item name ending in ")", either of these two price captions is cleared, so
            ' neither is appended to the printed name further down.
            Select Case vPriceCap
                Case _T("例", ""), _T("小", "")
                    vPriceCap = ""
            End Select
        End If
        REM += 10/14/2010
        vUserID = pRST("OrderUserID") & ""
        REM += Jan 21/2011
        REM 列印商品代號 : Default項目名稱右方
        REM 抓菜色設定的代號
        If gvKPPrintItemCode = "Y" Then
            ' TypeNo and ItemName pick the MENUITEM row; only its first row is read, and an empty
            ' or missing ItemCode keeps the original item name.
            vSQL = "Select * FROM MENUITEM"
            vSQL = vSQL & " WHERE TypeNo = " & vTypeNo
            vSQL = vSQL & "   AND ItemName = " & QuotStr(vItemName, False)
            vRSX = goFC.Execute(vSQL, 0)
            vItemCode = ""
            If vRSX.EOF = False Then
                vItemCode = vRSX("ItemCode") & ""
                If vItemCode <> "" Then
                    vItemName = vItemCode
                End If
            End If
        End If

        With vsp
            ' With Preview off, the document goes straight to the printer named by vsp.Device.
            .Preview = False
            .DocName = _T("[出單機_", "") & vsp.Device & "]" & _
                    _T("[部門_", "") & pvKPName & "]" & _
                    _T("[桌次_", "") & vOrderPID & "]" & _
                    _T(" 菜條號: ", "") & pvPrintSNo
            .StartDoc()

            .TextAlign = VSPrinter8Lib.TextAlignSettings.taLeftTop
            .FontBold = False
            .FontName = "8 cpi (RED)"
            .FontSize = 9
            .Paragraph = "<RED>"
            .FontSize = 17
            .CurrentX = 0
            REM 顯示KEY單時間
            Select Case gvHideTimeMark
                ' "Y" or "P" always shows the table name; otherwise msPrintNoSeqNo decides between
                ' the table name and OrderPID.
                Case "Y", "P"
                    REM 顯示 TblName
                    vTblLabel = vTblName
                Case Else
                    If msPrintNoSeqNo = "Y" Then
                        vTblLabel = vTblName
                    Else
                        vTblLabel = vOrderPID
                    End If
            End Select
            If pvSplitCount > 0 Then
                ' Example: pvKPName "HOT", pvPrintSNo "12", pvSplitCount 2, label "A5" gives
                ' "HOT-12-2  A5"; without a split it is "HOT-12  A5".
                vTitle = pvKPName & "-" & pvPrintSNo & "-" & pvSplitCount & _
                        "  " & vTblLabel
            Else
                vTitle = pvKPName & "-" & pvPrintSNo & "  " & vTblLabel
            End If

            .Text = vTitle   '###Nov/2012
            ' Kept so the same title can be printed again in the footer when mvKPAddTblName is
            ' "Y".
            vTitleExKPName = vTitle   '###Nov/2013

            .FontBold = False
            REM 調整行2顯示位置 May/25/2006
            .TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterMiddle
            .CurrentX = 0

            REM KP列印顯示點單間  Jan/30/2012
            .CurrentY = .CurrentY + 420
            .FontSize = 9

            REM 搬到此!!  Jan/15/2007
            MarkX = FixLenLeft(_T(" 點單: ", "") & vUserID, 20)
            MarkX = MarkX & _T("印單時間:", "") & FormatFS(Now(), "HH:mm:ss")
            .Text = MarkX & vbNewLine

            '  加上 Header Remark Display Mar/06
            If mvChkPrintKPremark = "Y" Then
                ' The header remark prints only when the switch is "Y" and the remark is not
                ' empty.
                If mvHRemark <> "" Then
                    .FontSize = 10
                    .CurrentY = .CurrentY + 30
                    MarkX = "   [" & mvHRemark & "]"
                    .Paragraph = MarkX
                End If
            End If
            .CurrentY = .CurrentY + 20
            If vRemark <> "" Then
                ' An empty remark stays empty, so no stray brackets reach the item line.
                vRemark = " <" & vRemark & ">"
            End If
            .FontBold = True
            .FontSize = 18
            .TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterMiddle
            '  表格:
            sCmdX = "<2800|^850;"
            .TableBorder = VSPrinter8Lib.TableBorderSettings.tbTopBottom
            .SpaceBefore = 30
            .LineSpacing = 110

            REM 列印說明
            If vPriceCap <> "" Then
                ' Example: item "Fish", caption 時價, price 300 gives "Fish-時價(300)"; other captions
                ' add only "-caption".
                vItemName = vItemName & "-" & vPriceCap
                If vPriceCap = _T("時價", "") Then
                    vItemName = vItemName & "(" & vPrice & ")"
                End If
            End If
            REM 招待的會多印(招待)
            If vAmt = 0 And UCase(vDelMark) = "F" Then
                vItemName = vItemName & _T("[招待]", "")
            End If
            Select Case vQty
                ' Negative quantities mark a returned item, zero marks a rush item, and only
                ' positive quantities can pull in add-on rows.
                Case Is < 0
                    MarkX = _T("[退]", "") & vItemName & " " & vRemark & " " & _
                        vQty & _T("|[退];", "")
                    .AddTable(sCmdX, "", MarkX)
                Case 0
                    MarkX = _T("[快]", "") & vItemName & vRemark & _T("|快上;", "")
                    .AddTable(sCmdX, "", MarkX)
                Case Is > 0
                    If pvSplitCount > 0 Then
                        ' A split ticket always shows quantity 1 and never folds in add-on rows.
                        MarkX = vItemName & vRemark & "|" & "1" & ";"
                        .AddTable(sCmdX, "", MarkX)
                    Else
                        MarkX = vItemName & vRemark & "|" & _
                            vQty & ";"
                        .AddTable(sCmdX, "", MarkX)
                        REM 其他項目要列出來
                        Select Case vItemType
                            ' An item that is itself an add-on type gets no add-on line of its
                            ' own.
                            Case "A1", "T1", "AN", "TN"
                            Case Else
                                vLine = ""
                                ' Each pass steps forward once; the loop ends at the first row
                                ' that is not an add-on or at the end of the set.
                                Do Until pRST.EOF
                                    pRST.MoveNext()
                                    If pRST.EOF Then
                                        ' Stepping back onto the last row keeps the recordset off
                                        ' EOF, so the last row used stays current.
                                        pRST.MoveLast()
                                        REM 未印出的換行數
                                        Exit Do
                                    End If
                                    vNextItemType = pRST("ItemType") & ""
                                    Select Case vNextItemType
                                        Case "A1", "T1", "AN", "TN"
                                            vRNo = ValFS(pRST("RNo") & "")
                                            vQtyX = ValFS(pRST("Qty") & "")
                                            REM 紅茶泡數4 Aug/3/2005
                                            REM 需有REMARK May/15/2006
                                            vRemarkX = pRST("Remark") & ""
                                            If vRemarkX <> "" Then
                                                vRemarkX = "-" & vRemarkX
                                            End If
                                            If Abs(vQtyX) > 1 Then
                                                ' Example: add-ons "Milk" qty 2 remark "hot" and
                                                ' "Ice" qty 1 give "/Milk*2-hot/Ice"; Abs also adds
                                                ' "*-2" for a quantity of -2.
                                                vLine = vLine & "/" & pRST("ItemName") & "*" & vQtyX & vRemarkX
                                            Else
                                                vLine = vLine & "/" & pRST("ItemName") & vRemarkX
                                            End If
                                            ' Reprints whose ticket number starts with 補 leave
                                            ' KSMark as it is; other tickets write their number
                                            ' onto each folded add-on row by RNo.
                                            If LeftFS(pvPrintSNo, 1) <> _T("補", "") Then
                                                REM 記錄加菜: vPrintKP Sep/25/2005
                                                vSQL = "UPDATE ORDERI SET " & _
                                                        "KSMark = " & QuotStr(pvPrintSNo, False)
                                                vSQL = vSQL & " WHERE " & _
                                                         "RNo = " & ValFS(vRNo)
                                                goFC.Execute(vSQL, vRecAffected)
                                            End If
                                        Case Else
                                            ' Steps back from the first non-add-on row so that it
                                            ' is not counted as used by this ticket.
                                            pRST.MovePrevious()
                                            Exit Do
                                    End Select
                                Loop
                                REM 紅茶泡數4 Aug/3/2005
                                REM 需有REMARK May/15/2006
                                If vLine <> "" Then
                                    ' Narrow first column indents the add-on line under the item
                                    ' row.
                                    .AddTable("150|3500;", "", "|" & vLine & ";")
                                End If
                        End Select
                    End If
            End Select
            '加菜格式大小及類型
            .FontBold = False
            .FontSize = 10
            .CurrentY = .CurrentY + 50
            ' Footer with the operating date and the customer count passed in.
            MarkX = "  <" & gOPDate & _T(">  [客數: ", "") & pvCustTotal & "]"
            .Paragraph = MarkX
            ' Repeats the title in large bold type after a blank paragraph.
            If mvKPAddTblName = "Y" Then
                .FontSize = 16
                .FontBold = True
                .Paragraph = ""
                .CurrentY = .CurrentY + 300
                MarkX = "" & vTitleExKPName   '###Nov/2013
                .Paragraph = MarkX
            End If
            If mvBELL_FLAG = False Then
                .FontName = "control"
                .Text = "C"
                mvBELL_FLAG = True
            End If
            .EndDoc()
        End With
        If mvLogMode = "Y" Then
            ' The log takes the full DocName, including device, department, table and ticket
            ' number, in a file named after the device.
            sMsg = vsp.DocName
            WriteLog(sMsg, vsp.Device & ".log")
        End If
        ' Resets the document name so the detailed name does not stay on later jobs of the
        ' control.
        vsp.DocName = App.EXEName
        PrintKPortRed = True

        ' Keeps the normal exit path out of the error handler below.
        On Error Resume Next
        Exit Function

PrintKPortRedErr:
        ' Records the error under this function's name; Resume Next then goes on from the
        ' statement after the one that failed, so printing is not cut short.
        ErrorSave("PrintKPortRed", "")
        Resume Next

    End Function

End Class
