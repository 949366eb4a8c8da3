' Prints a kitchen or drink order slip for one order, using either Print_KListESC or the form's
' vsp print control. When the matching setting is not "Y", Print_KList reads the order header from
' ORDERH, appends any merged-table names, reads the TBLAREA remark, and then selects ORDERI item
' rows filtered by slip type, order round and the form's sort mode. It then writes a title block,
' a column header table, one table row per item and a footer. Form-level state drives the layout:
' mvSortByType, mvKPListWithAmt, msKPAlertQty, mvBELL_FLAG, the margins and the shared vSQL
' buffer. Errors go to ErrorProc.
Option Strict Off
Option Explicit On

Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports C1.Win.C1FlexGrid
Imports VSPrinter8Lib
Imports RALVENEX.bmConst
Partial Public Class frmTM88
    Inherits Form

    ''' <summary>
    ''' Returns True once a slip has been sent to vsp, or when no item rows match. Returns False
    ''' when the header row is missing or an error is raised. pbKPTypeB chooses the drink slip (B
    ''' item types) over the kitchen slip (K and AK item types). An empty psOrderDate targets open
    ''' orders; a non-empty one targets a past order date. poFC replaces the global connection goFC
    ''' for every query.
    ''' </summary>
    Public Function Print_KList(ByVal pvOrderPID As String, ByVal pvOrderTime As String, ByVal pvKPortPrinter As String _
                                , Optional ByVal pbKPTypeB As Boolean = False _
                                , Optional ByVal psOrderDate As String = "" _
                                , Optional ByVal poFC As FitsConnection = Nothing _
                                ) As Boolean
        '--------------------------------------------------------------------------------------------------------
        Dim oRS As FitsRS
        Dim oRS2 As FitsRS
        Dim sErrMsg As String
        Dim sItemName As String
        Dim sRemark As String
        Dim sMsg As String
        Dim oOrderh As ORDERH
        Dim dAmt As Decimal
        Dim vQFMT As Object
        Dim vQCell As Object
        Dim vQItemType As Object
        Dim vQItemName As Object
        Dim vQPrice As Object
        Dim sTblName As String
        Dim vQRemark As Object
        Dim vQAreaRemark As Object
        Dim vQServName As Object
        Dim vQRefType As Object
        Dim vQUserId As Object
        Dim sPriceCap As String
        Dim sKPortPrinter As String
        Dim sTitle As String
        Dim sKPESC As String
        Dim sQCONST As Object
        Dim vQQty As Decimal
        Dim iSeq As Object
        Dim vCnt As Object
        Dim vSubTotQty As Object
        Dim vSTQFMT As Object
        On Error GoTo ErrHand
        ' The result is set to False first, so the early exit on a missing header and the error
        ' path both report failure.
        Print_KList = False
        DoEvents()
        sKPortPrinter = pvKPortPrinter
        '---- 檢查是否使用ESC指令印出 ----
        If pbKPTypeB Then
            ' The two slip types read different registry keys under the same section, so ESC
            ' printing can be switched on for kitchen slips and drink slips separately.
            sKPESC = GetSetting("AP7", "KP", "PrintOBESC", "") 'N:預設由電腦印出/Y:由TM88印出
        Else
            sKPESC = GetSetting("AP7", "KP", "PrintOKESC", "") 'N:預設由電腦印出/Y:由TM88印出
        End If
        If sKPESC = "Y" Then
            '---- 使用ESC指令印出 ----
            Print_KList = Print_KListESC(pvOrderPID, pvOrderTime, sKPortPrinter, pbKPTypeB, Nothing)
            Exit Function
        End If
        ' The device must be set before StartDoc, so the whole document goes to this printer.
        vsp.Device = sKPortPrinter
        ' A True flag suppresses the control-font "C" written just before EndDoc. NoBell=Y
        ' suppresses it on every printer; otherwise only the "CPrinter" device has it suppressed.
        If GetSetting("AP7", "KP", "NoBell", "") = "Y" Then
            mvBELL_FLAG = True
        Else
            If sKPortPrinter = "CPrinter" Then
                mvBELL_FLAG = True
            Else
                mvBELL_FLAG = False
            End If
        End If
        oOrderh = New ORDERH

        '---------------------------------------------------------------------
        'Display Order Information  (ORDERH)
        '---------------------------------------------------------------------

        vSQL = " SELECT *"
        vSQL = vSQL & " From ORDERH "
        ' An empty date means open orders (OPDate still null). A given date switches the match to
        ' OrderDate.
        If psOrderDate = "" Then
            vSQL = vSQL & " Where OPDate Is Null "
        Else
            vSQL = vSQL & " Where OrderDate = " & QuotDate(psOrderDate)
        End If
        vSQL = vSQL & "   AND OrderPID = " & QuotStr(pvOrderPID)
        ' This choice between the passed connection and goFC is repeated for every query in the
        ' method.
        If poFC Is Nothing Then
            oRS = goFC.Execute(vSQL)
        Else
            oRS = poFC.Execute(vSQL)
        End If

        ' With no header row nothing is printed. The user sees a message and the function returns
        ' False.
        If oRS.EOF Then
            sErrMsg = _T("無法讀取點單資料")
            frmMsg.ShowMsg(sErrMsg, "", False)
            Exit Function
        End If
        ' Appending "" turns a null field into an empty string. The fields assigned without it
        ' take the raw field value.
        oOrderh.AreaNo = oRS("AreaNo") & ""
        oOrderh.CheckNo = oRS("CheckNo") & ""
        oOrderh.BillTime = oRS("BillTime") & ""
        oOrderh.CustTotal = oRS("CustTotal")
        oOrderh.OPDate = oRS("OPDate")
        oOrderh.OrderDate = oRS("OrderDate")
        oOrderh.OrderPID = oRS("OrderPID")
        oOrderh.TblName = oRS("TblName")
        oOrderh.TblNo = oRS("TblNo")
        oOrderh.TblSeq = oRS("TblSeq")
        oOrderh.UserID = oRS("UserID")
        oOrderh.ServID = oRS("ServID") & ""
        oOrderh.FileDate = oRS("FileDate") & ""
        oOrderh.UpdDate = oRS("UpdDate") & ""

        vQRemark = oRS("Remark") & ""

        '---------------------------------------------------------------
        '----- KList顯示併桌資訊 -----
        '---------------------------------------------------------------
        If LeftFS(vQRemark, 3) = _T("桌數:") Then
            vSQL = "SELECT TblName, OrderPID, OrderAmt "
            vSQL = vSQL & " From OrderH "
            vSQL = vSQL & " WHERE OPDate is NULL "
            vSQL = vSQL & "   AND Remark = " & QuotStr(_T("主:") & oOrderh.TblName)
            vSQL = vSQL & " order by areano , tblno "
            If poFC Is Nothing Then
                oRS = goFC.Execute(vSQL)
            Else
                oRS = poFC.Execute(vSQL)
            End If
            Do While Not oRS.EOF
                vQRemark = vQRemark & "/" & oRS("TblName")
                oRS.MoveNext()
            Loop
        End If

        '------------------------------------------------------------------
        '   由Tblarea.Remark 與 厨佈詞
        '------------------------------------------------------------------
        vSQL = "Select * From TBLAREA"
        ' AreaNo is concatenated without quoting. If no area row exists, vQAreaRemark stays unset.
        vSQL = vSQL & " WHERE AreaNo = " & oOrderh.AreaNo
        If poFC Is Nothing Then
            oRS = goFC.Execute(vSQL)
        Else
            oRS = poFC.Execute(vSQL)
        End If
        If Not oRS.EOF Then
            vQAreaRemark = oRS("Remark") & ""
        End If

        '----------------------------------------------------------------
        'Display Order Information  (ORDERI)
        '----------------------------------------------------------------
        vSQL = " SELECT *"
        vSQL = vSQL & " From ORDERI"
        If psOrderDate = "" Then
            vSQL = vSQL & " Where OPDate Is Null "
        Else
            vSQL = vSQL & " Where OrderDate = " & QuotStr(psOrderDate)
        End If
        vSQL = vSQL & "   AND OrderPID = " & QuotStr(pvOrderPID)
        '---------------------------------------------------------------
        If Not pbKPTypeB Then
            vSQL = vSQL & "   AND ( RefKPType like 'K%' "
            vSQL = vSQL & "     OR RefKPType = 'AK' ) "
        Else
            vSQL = vSQL & "   AND RefKPType like 'B%'  "
        End If

        '---------------------------------------------------------------
        vSQL = vSQL & "   AND KPort <>  " & QuotStr(_T("補單"))
        vSQL = vSQL & "   AND not ( ItemName like '^%' ) "
        ' Without an order time, every round of the order prints, ordered by FileDate then ListNo.
        ' With a time, only that round prints, ordered by ListNo.
        If pvOrderTime = "" Then
            vSQL = vSQL & "   ORDER BY FileDate, ListNo "
        Else
            vSQL = vSQL & "   AND OrderTime = " & QuotStr(pvOrderTime)
            vSQL = vSQL & "   ORDER BY ListNO"
        End If

        ' Sort mode "Y" replaces the query with a grouped one. Identical lines have their Qty and
        ' Amt summed, and the join to MenuItem supplies ItemNo for ordering within TypeNo and
        ' StoreID. Here drink slips match RefKPType exactly 'B'. Mode "T" keeps raw rows ordered
        ' by TypeNo then ListNo. Any other mode keeps the query built above.
        If mvSortByType = "Y" Then
            vSQL = "Select i.TypeNo, i.StoreID, mi.ItemNo, i.ItemName , i.ItemType ,  i.Price , i.PriceCap, i.ServType, i.RefKPType "
            vSQL = vSQL & " , i.OrderUserID , i.Remark , Sum(Qty) as Qty , sum(Amt) as Amt "
            vSQL = vSQL & " From ORDERI i Left Join MenuItem mi "
            vSQL = vSQL & "   On i.TypeNo = mi.TypeNo and i.Itemname = mi.ItemName "
            vSQL = vSQL & " WHERE i.OrderPID = " & QuotStr(pvOrderPID)
            If psOrderDate = "" Then
                vSQL = vSQL & "   AND i.OPDate Is Null"
            Else
                vSQL = vSQL & "   And i.OrderDate = " & QuotDate(psOrderDate)
            End If
            vSQL = vSQL & "   AND i.KPort <>  " & QuotStr(_T("補單"))
            vSQL = vSQL & "   AND NOT ( i.ItemName like '^%' ) "
            If Not pbKPTypeB Then
                vSQL = vSQL & "   AND ( i.RefKPType like 'K%' "
                vSQL = vSQL & "     OR i.RefKPType = 'AK' ) "
            Else
                vSQL = vSQL & "   AND i.RefKPType = 'B'  "
            End If
            If pvOrderTime = "" Then
                'Do nothing
            Else
                vSQL = vSQL & "   AND i.OrderTime = " & QuotStr(pvOrderTime)
            End If
            vSQL = vSQL & " Group by i.TypeNO, i.StoreID, mi.ItemNo, i.ItemName "
            vSQL = vSQL & ", i.ItemType , i.Price , i.PriceCap, i.ServType, i.RefKPType, i.OrderUserID  , i.Remark"
            vSQL = vSQL & " Order By i.TypeNO, i.StoreID, mi.ItemNo, i.ItemName "
            vSQL = vSQL & ", i.ItemType , i.Price , i.PriceCap, i.ServType, i.RefKPType, i.OrderUserID  , i.Remark"
        ElseIf mvSortByType = "T" Then
            vSQL = "Select i.* "
            vSQL = vSQL & " From ORDERI i  "
            vSQL = vSQL & " WHERE i.OrderPID = " & QuotStr(pvOrderPID)
            If psOrderDate = "" Then
                vSQL = vSQL & "   AND i.OPDate Is Null"
            Else
                vSQL = vSQL & "   AND i.OrderDate = " & QuotDate(psOrderDate)
            End If
            vSQL = vSQL & "   AND i.KPort <>  " & QuotStr(_T("補單"))
            vSQL = vSQL & "   AND NOT ( i.ItemName like '^%' ) "
            If Not pbKPTypeB Then
                vSQL = vSQL & "   AND ( i.RefKPType like 'K%' "
                vSQL = vSQL & "     OR i.RefKPType = 'AK' ) "
            Else
                vSQL = vSQL & "   AND i.RefKPType = 'B'  "
            End If
            If pvOrderTime = "" Then
                'Do nothing
            Else
                vSQL = vSQL & "   AND i.OrderTime = " & QuotStr(pvOrderTime)
            End If
            vSQL = vSQL & " Order By i.TypeNo, i.ListNo"
        End If
        If poFC Is Nothing Then
            oRS = goFC.Execute(vSQL)
        Else
            oRS = poFC.Execute(vSQL)
        End If

        ' With no matching items the function returns True without calling StartDoc, so no page is
        ' produced.
        If oRS.EOF Then
            Print_KList = True
            Exit Function
        End If

        ' The staff name in the title block comes from the first item row's OrderUserID.
        vQServName = oRS("OrderUserID") & ""

        If Not pbKPTypeB Then
            sTitle = _T("[菜口單]")
        Else
            sTitle = _T("[飲料單]")
        End If

        ' Printing starts here
        '-------------------------------------------------------------------------
        'Create Document Title
        'Page setup for the Title
        '-------------------------------------------------------------------------
        vsp.DocName = sTitle & "_" & _T("出單機") & ":" & sKPortPrinter & "_" & _T("桌次") & "_" & oOrderh.OrderPID & "] @" & pvOrderTime
        vsp.StartDoc()
        vsp.FontName = "Arial"

        ' A setting of "Y" titles the slip with the table name instead of the order PID.
        If msPrintNoSeqNo = "Y" Then
            vQCell = oOrderh.TblName
        Else
            vQCell = pvOrderPID
        End If

        With vsp
            ' "#" separates cells and ";" ends a row. Every cell string built below follows this
            ' convention.
            .TableSep = "#;"
            .TextAlign = taLeftTop
            ' A configured top margin of 0 falls back to mvYLT plus 100.
            If miKPListTopMargin = 0 Then
                .CurrentY = mvYLT + 100
            Else
                .CurrentY = miKPListTopMargin
            End If
            .CurrentX = mvXLT
            .FontSize = 17
            .FontBold = False

            .Paragraph = sTitle & " " & vQCell

            ' The remark, including any merged-table list, prints in a smaller font, framed by "
            ' ." and ".".
            If vQRemark <> "" Then
                .LineSpacing = 110
                .FontSize = 11
                vsp.CurrentY = vsp.CurrentY + 30
                vQCell = "   ." & vQRemark & "."
                vsp.Paragraph = vQCell
            End If

            .FontSize = 10
            .LineSpacing = 110
            .Paragraph = _T("點單:") & " " & LeftFS(pvOrderTime, 5) & "    " & _T("人員:") & " " & LeftFS(vQServName, 10)
            .Paragraph = _T("客數:") & " " & oOrderh.CustTotal

            .DrawLine(mvXLT, .CurrentY, mvXLT + mvWidth, .CurrentY)

            '-------------------------------------------------------------------------
            'Setup Table Style Desired
            '-------------------------------------------------------------------------
            .FontBold = False
            .TableBorder = tbNone
            'Remark Or Normal Receipt Format - based on $g2000
            If mvKPListWithAmt <> "Y" Then
                If msKPAlertQty = "Y" Then
                    vQFMT = "^800#<2750;"
                    vQCell = _T("數量#      品名;")
                Else
                    vQFMT = "<2650#>900"
                    vQCell = _T("      品名#數量;")
                End If
            Else
                If msKPAlertQty = "Y" Then
                    vQFMT = "^650#<2050#>880"
                    vQCell = _T("數量#      品名#金額;")
                Else
                    vQFMT = "<2050#^650#>880"
                    vQCell = _T("      品名#數量#金額;")
                End If
            End If

            .AddTable(vQFMT, "", vQCell)

            .FontBold = False
            .DrawLine(mvXLT, .CurrentY, mvXLT + mvWidth, .CurrentY)
            .CurrentY = .CurrentY + 100
            .LineSpacing = 110
        End With
        ' vCnt counts item lines for the footer. vSubTotQty sums quantities for some item types.
        ' iSeq sums amounts.
        vCnt = 0
        vSubTotQty = 0
        iSeq = 0
        vsp.TextAlign = taLeftTop
        vsp.FontBold = False

        vsp.FontSize = miKPListFontSize

        Dim bShowBar As Object = False
        Dim sStoreID As Object = ""
        Dim sOldStoreID As Object = ""

        vsp.FontSize = miKPListFontSize

        Do While Not oRS.EOF
            sStoreID = oRS("StoreID") & ""

            ' In sort modes "S" and "Y", a short rule is drawn between rows whose StoreID changes.
            ' The empty initial sOldStoreID means no rule is drawn before the first row.
            Select Case mvSortByType
                Case "S", "Y"
                    If sStoreID <> sOldStoreID And sOldStoreID <> "" Then
                        vsp.CurrentY = vsp.CurrentY + 100
                        vsp.DrawLine(vsp.MarginLeft, vsp.CurrentY, 3000, vsp.CurrentY)
                        vsp.CurrentY = vsp.CurrentY + 200
                    End If
                    sOldStoreID = sStoreID
            End Select

            sItemName = oRS("ItemName") & ""
            vQItemType = oRS("ItemType") & ""
            vQQty = ValFS(oRS("Qty") & "")
            dAmt = ValFS(oRS("Amt") & "")
            vQPrice = ValFS(oRS("Price") & "")
            sPriceCap = oRS("PriceCap") & ""
            sRemark = oRS("Remark") & ""

            ' For names ending in ")", a PriceCap of 例 or 小 is dropped, so it is not appended
            ' after the name.
            If RightFS(sItemName, 1) = ")" Then
                Select Case sPriceCap
                    Case _T("例"), _T("小")
                        sPriceCap = ""
                End Select
            End If
            ' Names ending in "-." are skipped and not counted. The literal "------" draws an
            ' indented separator. Every other row raises vCnt.
            If RightFS(sItemName, 2) = "-." Then
                ' Do Nothing
            ElseIf sItemName = "------" Then
                vsp.CurrentY = vsp.CurrentY + 100
                vsp.DrawLine(vsp.MarginLeft + 100, vsp.CurrentY, 3000, vsp.CurrentY)
                vsp.CurrentY = vsp.CurrentY + 200
            Else
                vCnt = vCnt + 1
                ' The item type shapes the name. S2 and SX get a "〜" prefix, and A1, AN, T1 and TN
                ' are wrapped in parentheses. S3 jumps to NextItem after vCnt has already been
                ' raised, so it is counted but not printed. Only S2, SX, A1, AN and the default
                ' case add to vSubTotQty.
                Select Case vQItemType
                    Case "S1", "SN"    'ItemType = "S"
                    Case "S2", "SX"
                        sItemName = "〜" & sItemName
                        vSubTotQty = vSubTotQty + vQQty
                    Case "S3"
                        GoTo NextItem
                    Case "A1", "AN"
                        sItemName = " (" & sItemName & ")"
                        vSubTotQty = vSubTotQty + vQQty
                    Case "T1", "TN"
                        sItemName = " (" & sItemName & ")"
                    Case Else
                        vSubTotQty = vSubTotQty + vQQty
                End Select

                vQItemName = sItemName
                'Remark Or Normal Receipt Format - based on $g2000
                If mvKPListWithAmt <> "Y" Then
                    If sPriceCap <> "" Then
                        vQItemName = vQItemName & "-" & sPriceCap
                    End If
                    If sRemark <> "" Then
                        vQItemName = vQItemName & " [" & sRemark & "]"
                    End If

                    vQCell = vQItemName
                    ' In the layout without amounts, a negative quantity gets the [退] prefix. A
                    ' positive price with zero amount gets [招待]. The return check comes first: Qty
                    ' -1, Price 100, Amt 0 prints only "[退] name".
                    If vQQty < 0 Then
                        vQCell = "[退] " & vQCell
                    ElseIf vQPrice > 0 And dAmt = 0 Then
                        vQCell = vQCell & "[招待]"
                    End If

                    If msKPAlertQty = "Y" Then
                        vQCell = vQQty & "#" & vQCell & ";"
                    Else
                        vQCell = vQCell & "#" & vQQty & ";"
                    End If
                    vsp.AddTable(vQFMT, "", vQCell)
                Else
                    If sPriceCap <> "" Then
                        vQItemName = vQItemName & "-" & sPriceCap
                    End If
                    If sRemark <> "" Then
                        vQItemName = vQItemName & "[" & sRemark & "]"
                    End If
                    If msKPAlertQty = "Y" Then
                        vQCell = vQQty & "#" & vQItemName & "#"
                    Else
                        vQCell = vQItemName & "#" & vQQty & "#"
                    End If

                    ' In the layout with amounts, the check order is reversed. The same row (Qty
                    ' -1, Price 100, Amt 0) shows 招待 in the amount column. 退單 appears only when
                    ' the amount is non-zero; otherwise the amount itself is printed.
                    If vQPrice > 0 And dAmt = 0 Then
                        vQCell = vQCell & _T("[招待]") & ";"
                    ElseIf vQQty < 0 Then
                        vQCell = vQCell & _T("[退單]") & ";"
                    Else
                        vQCell = vQCell & dAmt & ";"
                    End If
                    vsp.AddTable(vQFMT, "", vQCell)
                End If
                ' S1 and SN rows get 50 units of extra space below them.
                Select Case vQItemType
                    Case "S1", "SN"    'ItemType = "S"
                        vsp.CurrentY = vsp.CurrentY + 50
                End Select
                iSeq = iSeq + ValFS(dAmt)

            End If
' The S3 case jumps here, skipping output but still advancing the recordset.
NextItem:
            oRS.MoveNext()
        Loop
        vsp.DrawLine(mvXLT, vsp.CurrentY, mvXLT + mvWidth, vsp.CurrentY)
        vsp.FontSize = 12
        vsp.FontBold = False
        vsp.CurrentY = vsp.CurrentY + 50
        ' The footer count includes S3 rows but not the skipped "-." rows or separator rows.
        vsp.Paragraph = _T(" <共") & vCnt & _T("項>")
        vsp.CurrentX = mvXLT + 50
        vsp.CurrentY = vsp.CurrentY + 100

        ' When enabled, the order PID is repeated in bold at the item font size after a blank
        ' paragraph.
        If mvKPAddTblName = "Y" Then
            vsp.FontSize = miKPListFontSize
            vsp.FontBold = True
            vsp.Paragraph = ""
            vQCell = "" & pvOrderPID
            vsp.Paragraph = vQCell
        End If
        vsp.FontName = "Arial"
        vsp.FontSize = 12
        vsp.TextAlign = taLeftTop
        ' Open orders print the global operating date gOPDate. A past order prints the date that
        ' was passed in.
        If psOrderDate = "" Then
            vsp.Text = gOPDate & vbCrLf
        Else
            vsp.Text = psOrderDate & vbCrLf
        End If

        If mvKListRemark <> "" Then
            vsp.FontName = "Arial"
            vsp.FontSize = 12  ' Medium "
            vsp.FontBold = False
            vsp.TextAlign = taLeftTop
            vsp.Paragraph = mvKListRemark
        End If

        vsp.FontBold = False
        ' The single "C" in the font named "control" is written only when the bell flag was left
        ' False by the printer check above. The flag is then set back to True.
        If mvBELL_FLAG = False Then
            vsp.FontName = "control"
            vsp.Text = "C"
        End If
        mvBELL_FLAG = True
        vsp.EndDoc()
        ' The table border is restored to a box after EndDoc, so later documents on vsp do not
        ' inherit tbNone.
        vsp.TableBorder = TableBorderSettings.tbBox
        Print_KList = True
ExitProc:
        ' Errors raised while exiting are ignored, so they cannot re-enter the handler.
        On Error Resume Next
        Exit Function
ErrHand:
        ' ErrorProc receives the method name, and control resumes at ExitProc with the result
        ' still False.
        ErrorProc("Print_KList")
        Resume ExitProc
        Resume Next
    End Function

End Class
