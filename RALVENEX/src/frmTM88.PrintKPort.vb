' Prints kitchen tickets for one batch of an open order: the rows entered at one order time and
' routed to one kitchen port, sent to the vsp print control. It first checks the printer and loads
' the order header. It then settles take-out status, the area colour and the slip title. After
' that it can print a full list document, per-item slips, or both, as chosen by the pvPrintList
' and pvPrintItem flags, and always in that order. Slips are drawn by PrintKPortRed or
' PrintKPortShortSize. Form fields such as mvHRemark, mvPrintSNo, mvOrderTime, mvBELL_FLAG and
' KPortSlipNo are set here as shared state, and new slip numbers are written back to
' ORDERI.KSMark.
Partial Public Class frmTM88
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rows are matched on pvOrderPID, the exact pvOrderTime text and pvKPort. The result is False
    ''' only when the printer name is empty, the printer is not installed or no open header row
    ''' exists. Every other exit returns True, including take-out skips, an empty batch and the end
    ''' of normal printing. A "Y" in pvPrintList or pvPrintItem turns on the list document or the
    ''' item slips.
    ''' </summary>
    Function PrintKPort(pvOrderPID, pvOrderTime, pvKPort, pvPrinter, pvPrintList, pvPrintItem, pvPreview) As Object
        ' Any runtime error jumps to ErrHand, which logs it and resumes at the next statement. A
        ' failing step is skipped and the method keeps going with whatever state it already has.
        On Error GoTo ErrHand
        Dim rtn As Object = False
        Dim rcd1 As FitsRS, rcd2 As FitsRS, rcd3 As FitsRS
        Dim LogMsg As String, ErrMsg As String
        Dim OrderH As ORDERH
        Dim Amt As Object
        Dim AreaRemark As String
        Dim PrtCustTotal As Object, TColWidth As Object, WrkLineCnt As Object
        Dim PrtItemName As Object, ItemName As Object, PrtRemark As Object, ItemType As Object
        Dim PrintItemCnt As String
        Dim KSMark As Object, RefKPPrinterName As Object
        Dim RefKPColor As String
        Dim Head As Object, StrTemp As Object, WrkRedFont As Object, WrkListNo As Object
        Dim KSNo As String
        Dim vCriteria As Object, OrderUserID As Object, Price As Object, PriceCap As Object
        Dim PrtKPortRED As Object, DocStarted As Object
        Dim ItemNo As String
        Dim SaleQty As Object, Remark As Object, RefKPType As Object, vRNo As Object, ServType As Object
        Dim X As Object
        Dim TotAmt As Decimal = 0
        Dim TotKPItemCnt As Object, vTakeOut As Object, TypeNo As Object
        Dim WrkRemark As Object, WrkStr As Object, WrkQty As Object, WrkItemType As Object
        Dim ItemCode As Object, SetMark As Object, PrintItemAll As Object

        ErrMsg = ""
        ' The header remark is cleared first, so a failed header read cannot leave the previous
        ' order's remark in shared state.
        mvHRemark = ""
        ' Preview mode is set before Device and StartDoc, so the list document follows the
        ' pvPreview choice.
        If pvPreview = True Then
            vsp.Preview = True
        Else
            vsp.Preview = False
        End If
        ' An empty printer name is rejected before vsp.Device is touched. It is logged and returns
        ' False.
        If pvPrinter = "" Then
            LogMsg = _T("廚房印表機設定錯誤(pvPrinter), 無法列印:") & pvPrinter
            WriteLog(LogMsg)
            Return rtn
        End If
        If IsPrinterInstalled(pvPrinter) = False Then
            LogMsg = _T("廚房印表機尚未安裝(pvPrinter), 無法列印:") & pvPrinter
            WriteLog(LogMsg)
            Return rtn
        End If
        ' DoEvents lets the form handle pending messages after the output device is switched.
        vsp.Device = pvPrinter
        DoEvents()
        ' mvBELL_FLAG True suppresses the control "C" sent at the end of the list document. It is
        ' True when the chkNoBell setting is "Y" or the printer is named "CPrinter". For example,
        ' with the setting blank and printer "KP1" the flag is False, so the list ends with that
        ' control character.
        If GetSetting("BK3", "KP", "chkNoBell", "") = "Y" Then
            mvBELL_FLAG = True
        Else
            If pvPrinter = "CPrinter" Then
                mvBELL_FLAG = True
            Else
                mvBELL_FLAG = False
            End If
        End If
        OrderH = New ORDERH
        '----- 讀取資料 (OrderH)
        vSQL = " SELECT *"
        vSQL = vSQL & " From ORDERH"
        vSQL = vSQL & " Where OPDate Is Null"
        vSQL = vSQL & "   AND OrderPID = " & QuotStr(pvOrderPID)
        rcd1 = goFC.Execute(vSQL)
        If rcd1.EOF Then
            LogMsg = _T("無法讀取點單主檔:") & pvOrderPID
            WriteLog(LogMsg)
            Return rtn
        End If
        OrderH.AreaNo = rcd1!AreaNo
        OrderH.CheckNo = rcd1!CheckNo
        OrderH.CustTotal = rcd1!CustTotal
        OrderH.OPDate = rcd1!OPDate
        OrderH.OrderDate = rcd1!OrderDate
        OrderH.OrderPID = rcd1!OrderPID
        OrderH.TblName = rcd1!TblName
        OrderH.TblNo = rcd1!TblNo
        OrderH.TblSeq = rcd1!TblSeq
        ' Appending "" turns a database Null into an empty string, so later string comparisons do
        ' not fail.
        OrderH.UserID = rcd1!UserID & ""
        OrderH.ServID = rcd1!ServID & ""
        ' AreaNo is set again from its text form through ValFS, replacing the raw value assigned
        ' above. The take-out test (>= 90) and the TBLAREA lookup use this value.
        OrderH.AreaNo = ValFS(rcd1!AreaNo & "")
        OrderH.FileDate = rcd1!FileDate & ""
        OrderH.UpdDate = rcd1!UpdDate & ""
        mvHRemark = rcd1!Remark & ""
        ' When the header remark starts with the three-character prefix, the names of other open
        ' orders are appended with "/". These are orders whose CheckNo is at most six characters
        ' and whose Remark is the other prefix plus this order's table name. For example, linked
        ' tables T2 and T3 turn the remark into remark & "/T2/T3", in area then table order.
        ' Reusing rcd1 is harmless because the header fields are already copied.
        If LeftFS(mvHRemark, 3) = _T("桌數:") Then
            vSQL = "SELECT TblName, OrderPID, OrderAmt , 'V' "
            vSQL = vSQL & " From OrderH "
            vSQL = vSQL & " WHERE OPDate is NULL "
            vSQL = vSQL & "   AND len(CheckNo) <= 6 "
            vSQL = vSQL & "   AND Remark = " & QuotStr(_T("主:") & OrderH.TblName)
            vSQL = vSQL & " order by areano , tblno "
            rcd1 = goFC.Execute(vSQL)
            While Not rcd1.EOF
                mvHRemark = mvHRemark & "/" & rcd1!TblName
                rcd1.MoveNext()
            End While
        End If
        '----- check it is an take out order
        vTakeOut = False
        ' An order counts as take-out when AreaNo is 90 or more, or when OrderPID starts with one
        ' of these four prefixes. vTakeOut drives skipping, red printing and slip suppression later on.
        If OrderH.AreaNo >= 90 Then
            vTakeOut = True
        Else
            Select Case LeftFS(pvOrderPID, 2)
                Case _T("外賣"), _T("外帶"), _T("外送"), _T("(外")
                    vTakeOut = True
            End Select
        End If
        ' With mvKPNoTakeOut "Y", take-out orders print nothing at all and still report True.
        If mvKPNoTakeOut = "Y" Then
            If vTakeOut = True Then
                rtn = True
                Return rtn
            End If
        End If
        '-----
        vSQL = "Select * From TBLAREA"
        vSQL = vSQL & " WHERE AreaNo = " & OrderH.AreaNo
        rcd1 = goFC.Execute(vSQL)
        AreaRemark = ""
        If Not rcd1.EOF Then
            AreaRemark = rcd1!Remark & ""
        End If
        ' This first item query fixes the batch: rows of this order, time and port, leaving out
        ' names that start with "^", in ListNO order. An empty batch counts as success. The first
        ' row alone supplies OrderUserID, RefKPType and KPMark for the whole batch.
        vSQL = " SELECT *"
        vSQL = vSQL & " From ORDERI"
        vSQL = vSQL & " WHERE OrderPID = " & QuotStr(pvOrderPID)
        vSQL = vSQL & "   AND OPDate Is Null"
        vSQL = vSQL & "   AND OrderTime = " & QuotStr(pvOrderTime)
        vSQL = vSQL & "   AND KPort = " & QuotStr(pvKPort)
        vSQL = vSQL & "   AND Left(ItemName, 1) <> '^' "
        vSQL = vSQL & "   ORDER BY ListNO"
        rcd2 = goFC.Execute(vSQL)
        If rcd2.EOF Then
            rtn = True
            Return rtn
        End If
        OrderUserID = rcd2!OrderUserID & ""
        RefKPType = rcd2!RefKPType & ""
        RefKPPrinterName = ""
        RefKPColor = ""
        ' The KPTYPE code lookup fills the department name and colour. When it fails, the raw
        ' RefKPType code is used as the name and the colour stays empty.
        If GetCodeDscp("KPTYPE", RefKPType, RefKPPrinterName, RefKPColor) = False Then
            RefKPPrinterName = RefKPType
        End If
        KSMark = rcd2!KPMark & ""
        ' Only the first five characters of the order time are kept, for example "12:34:56"
        ' becomes "12:34".
        mvOrderTime = LeftFS(pvOrderTime, 5)
        ' An empty KPMark means a first print, so a new list number is drawn from GetNextXXNo. For
        ' a port name of up to four characters, the port itself is the counter key with
        ' gvNoByDate. Longer names use their last four characters with the last six of gvNoByDate
        ' plus "KP". If numbering fails, it is logged and the number becomes 0, and printing still
        ' goes on.
        If KSMark = "" Then
            If Len(pvKPort) <= 4 Then
                vCriteria = pvKPort
                KSNo = gvNoByDate
            Else
                vCriteria = RightFS(pvKPort, 4)
                KSNo = RightFS(gvNoByDate, 6) & "KP"
            End If
            If goFC.GetNextXXNo(vCriteria, KSNo, KPortSlipNo, ErrMsg) = False Then
                LogMsg = _T("編號程序錯誤-") & "KPort:" & pvKPort & "/NoBy:" & gvNoByDate
                WriteLog(LogMsg)
                KPortSlipNo = 0
            End If
            ' Hide modes "Y" and "P" give a title with no number. Otherwise a header whose
            ' FileDate differs from UpdDate gets the add-on title. Both titles carry a four-digit
            ' number, for example 7 becomes "0007".
            Select Case gvHideTimeMark
                Case "Y"
                    mvPrintSNo = RefKPPrinterName & _T("出菜單")
                Case "P"
                    mvPrintSNo = RefKPPrinterName & _T("出菜單")
                Case Else
                    If OrderH.FileDate <> OrderH.UpdDate Then
                        mvPrintSNo = RefKPPrinterName & _T("加點單-") & FormatFS(KPortSlipNo, "0000")
                    Else
                        mvPrintSNo = RefKPPrinterName & _T("出菜單-") & FormatFS(KPortSlipNo, "0000")
                    End If
            End Select
        Else
            ' A set KPMark means a reprint, and the number comes from the mark. Types AK and KA
            ' keep the normal title while others get the reprint title. Hide mode "Y" then drops
            ' the number, and "P" shows "-C" plus the mark's last two characters, for example
            ' "0123" becomes "-C23".
            KPortSlipNo = ValFS(KSMark)
            Select Case RefKPType
                Case "AK", "KA"
                    mvPrintSNo = RefKPPrinterName & _T("出菜單-") & KSMark
                Case Else
                    mvPrintSNo = RefKPPrinterName & _T("補印單-") & KSMark
            End Select
            Select Case gvHideTimeMark
                Case "Y"
                    mvPrintSNo = RefKPPrinterName & _T("出菜單")
                Case "P"
                    mvPrintSNo = RefKPPrinterName & _T("出菜單-C") & RightFS(KSMark, 2)
                Case Else
            End Select
        End If
        '-----
        If pvPrintList <> "Y" Then
            GoTo PrintItemSlip
        End If
        '----- 印菜單
        vsp.DocName = _T("[出單機_") & pvPrinter & "]" & _T("[部門_") & RefKPPrinterName & "]" & _T("[桌次_") & OrderH.OrderPID & "]" & _T(" 總單號:") & FormatFS(KPortSlipNo, "0000")
        vsp.StartDoc()
        PrtKPortRED = GetSetting("BK3", "KP", "chkPrintKPortRED", "") '廚房列印 紅色字體
        '-----
        If mvChkPrintKPortCust = "Y" Then
            PrtCustTotal = OrderH.CustTotal & _T("位")
        Else
            PrtCustTotal = ""
        End If
        With vsp
            .LineSpacing = 110
            .SpaceBefore = 50 ' 調整前段空行量
            ' A positive miKPortTopMargin moves the first line down. Zero or less keeps the
            ' default top position.
            If miKPortTopMargin > 0 Then
                .CurrentY = miKPortTopMargin
            End If
            .TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterBottom
            If PrtKPortRED = "Y" Or RefKPColor = "RED" Then ' 印出單號為紅色
                ' A blank line in the "8 cpi (RED)" font is printed, then CurrentY moves back 250
                ' so the heading lands on the same band. A blank line in plain "8 cpi", pulled
                ' back 300, switches the font back before the table starts.
                .FontName = "8 cpi (RED)"
                .FontSize = 8
                .Text = " " & vbCrLf
                .CurrentY = .CurrentY - 250
                .FontName = "Arial"
                .FontSize = 13
                .Text = pvPrinter & "     " & mvPrintSNo & "" & vbCrLf
                .FontName = "8 cpi"
                .FontSize = 8
                .Text = " " & vbCrLf
                .CurrentY = .CurrentY - 300
            Else
                If AreaRemark = "RED" Then    ' 出菜單號為紅色
                    vsp.FontBold = False
                    vsp.FontName = "8 cpi (RED)"
                    vsp.FontSize = 8
                    vsp.Paragraph = "<RED>"
                Else
                    If mvKPTakeOutRED = "Y" And vTakeOut = True Then   ' 外帶 出菜單號為紅色
                        vsp.FontBold = False
                        vsp.FontName = "8 cpi (RED)"
                        vsp.FontSize = 8
                        vsp.Paragraph = "<RED>"
                    End If
                End If
                ' In the non-red path the heading is underlined with a rule 2800 units wide, and
                ' 90 units of space are added below it.
                .FontName = "Arial"
                .FontSize = 13
                .FontBold = False
                .Text = pvPrinter & "     " & mvPrintSNo & "" & vbCrLf
                .DrawLine(0, .CurrentY, 2800, .CurrentY)
                .CurrentY = .CurrentY + 90
            End If
            .FontName = "Arial"
            .FontSize = 20
            .FontBold = True
            ' msPrintNoSeqNo "Y" heads the ticket with the table name, otherwise with the order
            ' id. The guest text is added when CustTotal is above 0, for example " <order>
            ' 4<unit>".
            If msPrintNoSeqNo = "Y" Then
                If ValFS(OrderH.CustTotal) > 0 Then
                    Head = _T(" 桌: ") & OrderH.TblName & "  " & PrtCustTotal
                Else
                    Head = _T(" 桌: ") & OrderH.TblName
                End If
                .Text = Head & vbCrLf
            Else
                If ValFS(OrderH.CustTotal) > 0 Then
                    Head = " " & pvOrderPID & "  " & PrtCustTotal
                Else
                    Head = "    " & pvOrderPID
                End If
                .Text = Head & vbCrLf
            End If
            DoEvents()
            .LineSpacing = mvKPortLP
            ' The header remark, including any linked tables, is printed in brackets only when
            ' mvChkPrintKPremark is "Y" and the remark is not empty.
            If mvChkPrintKPremark = "Y" Then
                If mvHRemark <> "" Then
                    .FontSize = 14
                    .CurrentY = .CurrentY + 30
                    Head = "   [" & mvHRemark & "]"
                    .Paragraph = Head
                End If
            End If
            .FontSize = 10
            .FontBold = False
            .CurrentY = .CurrentY + 30
            ' The order taker is padded to 16 characters by FixLenLeft so the date and time line
            ' up. Then come the last five characters of gOPDate and the order time as HH:mm.
            Head = FixLenLeft(_T("點單: ") & OrderUserID, 16)
            Head = Head & _T("時間: ") & RightFS(gOPDate, 5) & "  "
            Head = Head & FormatFS(pvOrderTime, "HH:mm")
            .Paragraph = Head
            .DrawLine(.MarginLeft, .CurrentY, mvWidth, .CurrentY)
            .FontName = "Arial"
            .TableBorder = VSPrinter8Lib.TableBorderSettings.tbNone
            ' KPortFORM picks the column layout. ORDER has three columns (name, quantity, amount),
            ' KPAlertQty puts quantity first, and any other value puts name then quantity. Body
            ' rows built later must keep the same column order.
            Select Case KPortFORM
                Case "ORDER"
                    .FontSize = 11
                    TColWidth = "<2150|^650|>850"
                    Head = _T("      品名|數量|金額;")
                Case "KPAlertQty"
                    .FontSize = 8
                    TColWidth = "<650|<3000"
                    Head = _T("數量|        品名;")
                Case Else
                    .FontSize = 8
                    TColWidth = "<3000|<650"
                    Head = _T("        品名|數量;")
            End Select
            .AddTable(TColWidth, "", Head)
            .DrawLine(.MarginLeft, .CurrentY, mvWidth, .CurrentY)
            .CurrentY = .CurrentY + 50
        End With
        ' -----
        Select Case KPortFORM
            Case "ORDER"
                vsp.TableBorder = VSPrinter8Lib.TableBorderSettings.tbNone
                vsp.TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterBottom
                vsp.FontSize = 13
                vsp.FontBold = False
                TColWidth = "2170|^570|^910"
            Case "KPAlertQty"
                vsp.TableBorder = VSPrinter8Lib.TableBorderSettings.tbNone
                vsp.TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterBottom
                vsp.FontSize = gvKPFontSize
                vsp.FontBold = True
            Case Else
                vsp.TableBorder = VSPrinter8Lib.TableBorderSettings.tbNone
                vsp.TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterBottom
                vsp.FontSize = gvKPFontSize
                vsp.FontBold = False
        End Select
        ' The first query is rewound. It is replaced below when mvSortByType is Y, G, S or T. For
        ' any other value, including "ITEM" and empty, the rows stay in ListNO order.
        rcd2.MoveFirst()
        '----------------
        '----- 進行查詢及排序
        '----------------
        If mvSortByType = "Y" Then
            vSQL = "Select i.StoreID, i.TypeNo, mi.ItemNo, i.ItemName , i.ItemType ,  i.Price , i.PriceCap, i.ServType, i.RefKPType , i.Remark , Sum(Qty) as Qty , sum(Amt) as Amt "
            vSQL = vSQL & " From ORDERI i Left Join MenuItem mi "
            vSQL = vSQL & "   On i.TypeNo = mi.TypeNo and i.Itemname = mi.ItemName "
            vSQL = vSQL & " WHERE i.OrderPID = " & QuotStr(pvOrderPID)
            vSQL = vSQL & "   AND i.OPDate Is Null"
            vSQL = vSQL & "   AND i.OrderTime = " & QuotStr(pvOrderTime)
            vSQL = vSQL & "   AND i.KPort = " & QuotStr(pvKPort)
            vSQL = vSQL & "   AND Left(i.ItemName, 1) <> '^' "
            vSQL = vSQL & " Group by i.StoreID, i.TypeNO, mi.ItemNo, i.ItemName , i.ItemType , i.Price , i.PriceCap, i.ServType, i.RefKPType , i.Remark"
            vSQL = vSQL & " Order By i.StoreID, i.TypeNO, mi.ItemNo, i.ItemName , i.ItemType , i.Price , i.PriceCap, i.ServType, i.RefKPType , i.Remark"
            rcd2 = goFC.Execute(vSQL)
        Else
            ' Mode "G" groups without TypeNo, so the same item name under different types merges
            ' into one line. TypeNo is later treated as "0".
            If mvSortByType = "G" Then
                vSQL = "Select i.StoreID, i.ItemName , i.ItemType ,  i.Price , i.PriceCap, i.ServType, i.RefKPType , i.Remark , Sum(Qty) as Qty , sum(Amt) as Amt "
                vSQL = vSQL & " From ORDERI i "
                vSQL = vSQL & " WHERE i.OrderPID = " & QuotStr(pvOrderPID)
                vSQL = vSQL & "   AND i.OPDate Is Null"
                vSQL = vSQL & "   AND i.OrderTime = " & QuotStr(pvOrderTime)
                vSQL = vSQL & "   AND i.KPort = " & QuotStr(pvKPort)
                vSQL = vSQL & "   AND Left(i.ItemName, 1) <> '^' "
                vSQL = vSQL & " Group by i.StoreID, i.ItemName , i.ItemType , i.Price , i.PriceCap, i.ServType, i.RefKPType , i.Remark"
                vSQL = vSQL & " Order By i.StoreID, i.ItemName , i.ItemType , i.Price , i.PriceCap, i.ServType, i.RefKPType , i.Remark"
                rcd2 = goFC.Execute(vSQL)
            Else
                ' Mode "S" keeps every row but sorts it in menu order (store, type, menu item
                ' number).
                If mvSortByType = "S" Then
                    vSQL = "Select i.StoreID, i.TypeNo, mi.ItemNo, i.ItemName , i.ItemType ,  i.Price , i.PriceCap, i.ServType, i.RefKPType , i.Remark , Qty , Amt "
                    vSQL = vSQL & " From ORDERI i Left Join MenuItem mi "
                    vSQL = vSQL & "   On i.TypeNo = mi.TypeNo and i.Itemname = mi.ItemName "
                    vSQL = vSQL & " WHERE i.OrderPID = " & QuotStr(pvOrderPID)
                    vSQL = vSQL & "   AND i.OPDate Is Null"
                    vSQL = vSQL & "   AND i.OrderTime = " & QuotStr(pvOrderTime)
                    vSQL = vSQL & "   AND i.KPort = " & QuotStr(pvKPort)
                    vSQL = vSQL & "   AND Left(i.ItemName, 1) <> '^' "
                    vSQL = vSQL & " Order By i.StoreID, i.TypeNO, mi.ItemNo, i.ItemName , i.ItemType , i.Price , i.PriceCap, i.ServType, i.RefKPType , i.Remark"
                    rcd2 = goFC.Execute(vSQL)
                Else
                    ' Mode "T" returns every column, sorted by type, then store, then list number.
                    If mvSortByType = "T" Then
                        vSQL = "Select i.* "
                        vSQL = vSQL & " From ORDERI i  "
                        vSQL = vSQL & " WHERE i.OrderPID = " & QuotStr(pvOrderPID)
                        vSQL = vSQL & "   AND i.OPDate Is Null"
                        vSQL = vSQL & "   AND i.OrderTime = " & QuotStr(pvOrderTime)
                        vSQL = vSQL & "   AND i.KPort = " & QuotStr(pvKPort)
                        vSQL = vSQL & "   AND Left(i.ItemName, 1) <> '^' "
                        vSQL = vSQL & " Order By i.TypeNo, i.StoreID, i.ListNo"
                        rcd2 = goFC.Execute(vSQL)
                    End If
                End If
            End If
        End If
        ' WrkLineCnt counts printed lines, TotKPItemCnt sums quantities for the footer, and
        ' WrkListNo numbers the rows.
        WrkListNo = 0
        WrkLineCnt = 0
        TotKPItemCnt = 0
        While rcd2.EOF = False
            ItemName = rcd2!ItemName & ""
            ' A "---" row is a page-break marker. The page is closed with a continued note and the
            ' new page is headed with the slip title and order id.
            If ItemName = "---" Then
                vsp.DrawLine(vsp.MarginLeft, vsp.CurrentY, mvWidth, vsp.CurrentY)
                vsp.Paragraph = _T("      (續次頁)")
                vsp.NewPage()
                vsp.Paragraph = mvPrintSNo & "  " & pvOrderPID & _T(" (續)")
                vsp.DrawLine(vsp.MarginLeft, vsp.CurrentY, mvWidth, vsp.CurrentY)
                vsp.CurrentY = vsp.CurrentY + 50
            Else
                Remark = rcd2!Remark & ""
                ' When mvKPFire is set, rows whose remark starts with "^" are skipped. MoveNext is
                ' called before Continue, because Continue skips the loop's own MoveNext.
                If mvKPFire <> "" Then
                    If LeftFS(Remark, 1) = "^" Then
                        rcd2.MoveNext()
                        Continue While
                    End If
                End If
                ' A "------" row prints a separator rule indented by 100, with space above and
                ' below.
                If ItemName = "------" Then
                    vsp.CurrentY = vsp.CurrentY + 100
                    vsp.DrawLine(vsp.MarginLeft + 100, vsp.CurrentY, mvWidth, vsp.CurrentY)
                    vsp.CurrentY = vsp.CurrentY + 200
                Else
                    ' Grouped modes "Y" and "ITEM" have no usable ListNo, so rows are numbered 1,
                    ' 2, 3 as they are read.
                    If mvSortByType = "Y" Or mvSortByType = "ITEM" Then
                        WrkListNo = WrkListNo + 1
                    Else
                        WrkListNo = ValFS(rcd2!ListNo & "")
                    End If
                    WrkRedFont = False
                    PrtItemName = ItemName
                    ItemType = rcd2!ItemType & ""
                    SaleQty = ValFS(rcd2!Qty & "")
                    Amt = ValFS(rcd2!Amt & "")
                    PriceCap = rcd2!PriceCap & ""
                    If mvSortByType = "G" Then
                        TypeNo = "0"
                    Else
                        TypeNo = rcd2!TypeNo & ""
                    End If
                    Price = ValFS(rcd2!Price & "")
                    ' For a name ending in ")", the two listed size labels are dropped from
                    ' PriceCap so they are not printed twice.
                    If RightFS(ItemName, 1) = ")" Then
                        Select Case PriceCap
                            Case _T("例"), _T("小")
                                PriceCap = ""
                        End Select
                    End If
                    PrtRemark = ""
                    ' With mvKPPrintMenuRemark "Y", the printed name becomes the MENUITEM Remark
                    ' when that remark is non-empty and not numeric. Set components (S2, SX, S3)
                    ' match on name alone and take the lowest TypeNo. Other types match on both
                    ' TypeNo and name.
                    If mvKPPrintMenuRemark = "Y" Then
                        '----- Get ItemName and Remark from table MENUITEM
                        Select Case ItemType
                            Case "S2", "SX", "S3"
                                vSQL = "Select * FROM MENUITEM"
                                vSQL = vSQL & " WHERE ItemName = " & QuotStr(ItemName)
                                vSQL = vSQL & "  Order By TypeNo "
                                rcd3 = goFC.Execute(vSQL)
                                If rcd3.EOF = False Then
                                    If rcd3!Remark & "" <> "" And IsNumeric(rcd3!Remark & "") = False Then
                                        PrtItemName = rcd3!Remark & ""
                                    End If
                                End If
                            Case Else
                                vSQL = "Select * FROM MENUITEM"
                                vSQL = vSQL & " WHERE TypeNo = " & TypeNo
                                vSQL = vSQL & "   AND ItemName = " & QuotStr(ItemName)
                                rcd3 = goFC.Execute(vSQL)
                                If rcd3.EOF = False Then
                                    If rcd3!Remark & "" <> "" And IsNumeric(rcd3!Remark & "") = False Then
                                        PrtItemName = rcd3!Remark & ""
                                    End If
                                End If
                        End Select
                    End If
                    '----- 重新(code)工作單和客單的品名
                    If gvKPPrintItemCode = "Y" Then
                        vSQL = "Select * FROM MENUITEM"
                        vSQL = vSQL & " WHERE TypeNo = " & TypeNo
                        vSQL = vSQL & "   AND ItemName = " & QuotStr(ItemName)
                        rcd3 = goFC.Execute(vSQL)
                        ItemCode = ""
                        If rcd3.EOF = False Then
                            ItemCode = rcd3!ItemCode & ""
                            If ItemCode <> "" Then PrtItemName = ItemCode
                        End If
                    End If
                    ' Add-ons are shown in parentheses and left out of both totals. Set components
                    ' get a " -" prefix. TotKPItemCnt sums quantities, while WrkLineCnt counts
                    ' lines.
                    Select Case ItemType
                        Case "S1", "SN"
                            WrkLineCnt = WrkLineCnt + 1
                            TotKPItemCnt = TotKPItemCnt + SaleQty
                        Case "S2", "S3", "SX"
                            WrkLineCnt = WrkLineCnt + 1
                            PrtItemName = " -" & PrtItemName
                            TotKPItemCnt = TotKPItemCnt + SaleQty
                        Case "A1", "T1", "AN", "TN"
                            PrtItemName = " -(" & PrtItemName & ")"
                        Case Else
                            WrkLineCnt = WrkLineCnt + 1
                            TotKPItemCnt = TotKPItemCnt + SaleQty
                    End Select
                    ' A PriceCap is appended with "-", or put first with "*" in the KPAlertQty
                    ' form. A market-price cap also adds the price, for example "Fish-<cap>(350)".
                    ' A swap cap can print a banner first.
                    If PriceCap <> "" Then
                        If KPortFORM = "KPAlertQty" Then
                            PrtItemName = PriceCap & "*" & PrtItemName
                        Else
                            PrtItemName = PrtItemName & "-" & PriceCap
                        End If
                        Select Case PriceCap
                            Case _T("時價")
                                PrtItemName = PrtItemName & "(" & Price & ")"
                            Case _T("[換]")
                                ' 印換菜 (在工作單)
                                If mvKPChangeItemRed = "Y" Then
                                    vsp.FontName = "8 cpi (RED)"
                                    vsp.FontSize = 12
                                    vsp.Text = _T("  ..<<換菜>>.. ") & vbCrLf
                                    vsp.FontName = "Arial"
                                    vsp.FontSize = gvKPFontSize
                                    WrkRedFont = True
                                End If
                        End Select
                    End If
                    PrtItemName = PrtItemName & PrtRemark
                    ' An item with a zero amount but a non-zero price gets an extra tag, for
                    ' example Price 120 with Amt 0.
                    If Amt = 0 And Price <> 0 Then
                        PrtItemName = PrtItemName & _T("[招]")
                    End If
                    StrTemp = ""
                    ' With a positive quantity, a red band comes first when the name ends in "!R",
                    ' or when mvKPItemRed2 is "Y" and the quantity is above 1. The cell is the
                    ' name, the remark in " -[...]", then "|" and the quantity.
                    If ValFS(SaleQty) > 0 Then
                        If RightFS(ItemName, 2) = "!R" Then
                            vsp.FontName = "8 cpi (RED)"
                            vsp.FontSize = 12
                            vsp.Text = "          " & vbCrLf
                            vsp.CurrentY = vsp.CurrentY - 250
                            vsp.FontName = "Arial"
                            vsp.FontSize = gvKPFontSize
                            WrkRedFont = True
                        Else
                            If mvKPItemRed2 = "Y" And ValFS(SaleQty) > 1 Then ' red color for 2 items
                                vsp.FontName = "8 cpi (RED)"
                                vsp.FontSize = 12
                                vsp.Text = "        " & vbCrLf
                                vsp.CurrentY = vsp.CurrentY - 300
                                vsp.FontName = "Arial"
                                vsp.FontSize = gvKPFontSize
                                WrkRedFont = True
                            End If
                        End If
                        If Remark = "" Then
                            StrTemp = PrtItemName
                        Else
                            StrTemp = PrtItemName & " -[" & Remark & "]"
                        End If
                        StrTemp = StrTemp & "|" & SaleQty
                    Else
                        ' A zero or negative quantity is a return notice. It undoes the line
                        ' count, prints a red notice banner and shows the negated quantity. For
                        ' example, Qty -2 prints the return marker with 2 and then PriceCap or the
                        ' default unit, and the return marker fills the quantity column.
                        WrkLineCnt = WrkLineCnt - 1
                        vsp.FontName = "8 cpi (RED)"
                        vsp.FontSize = 12
                        vsp.Text = _T("  ..<<通知>>.. ") & vbCrLf
                        WrkRedFont = True
                        If Remark = "" Then
                            If PriceCap <> "" Then
                                StrTemp = PrtItemName & _T(" 退") & (SaleQty * (-1)) & PriceCap & _T("|退")
                            Else
                                StrTemp = PrtItemName & _T(" 退") & (SaleQty * (-1)) & _T("份") & _T("|退")
                            End If
                        Else
                            If PriceCap <> "" Then
                                StrTemp = PrtItemName & "<" & Remark & ">" & _T(" 退") & (SaleQty * (-1)) & PriceCap & _T("|退")
                            Else
                                StrTemp = PrtItemName & "<" & Remark & ">" & _T(" 退") & (SaleQty * (-1)) & _T("份") & _T("|退")
                            End If
                        End If
                        vsp.FontName = "Arial"
                        vsp.FontSize = gvKPFontSize
                    End If
                    ' A row with both quantity and amount at zero replaces the return text. It
                    ' prints the name, "0", the unit and a different marker in the quantity
                    ' column.
                    If SaleQty = 0 And Amt = 0 Then
                        StrTemp = PrtItemName & " " & SaleQty & _T("份") & _T("|快")
                    End If
                    ' The row text is finished for each form. ORDER adds the amount column.
                    ' KPAlertQty rebuilds the row with quantity first and adds " *" when PriceCap
                    ' is "SET". Zero/zero rows use the raw ItemName. Each ";" ends one AddTable
                    ' row.
                    Select Case KPortFORM
                        Case "ORDER"
                            StrTemp = StrTemp & "|" & Amt & ";"
                        Case "KPAlertQty"
                            If ValFS(SaleQty) > 0 Then
                                If PriceCap = "SET" Then
                                    SetMark = " *"
                                Else
                                    SetMark = ""
                                End If
                                If Remark = "" Then
                                    StrTemp = SaleQty & SetMark & "|" & PrtItemName & ";"
                                Else
                                    StrTemp = SaleQty & SetMark & "|" & PrtItemName & " <" & Remark & ">" & ";"
                                End If
                            Else
                                If Remark = "" Then
                                    StrTemp = _T("退!|") & PrtItemName & _T(" 退") & (SaleQty * (-1)) & _T("份") & ";"
                                Else
                                    StrTemp = _T("退!|") & PrtItemName & "<" & Remark & ">" & _T(" 退") & (SaleQty * (-1)) & _T("份") & ";"
                                End If
                            End If
                            If SaleQty = 0 And Amt = 0 Then
                                StrTemp = _T("快!|") & ItemName & " " & SaleQty & _T("份") & ";"
                            End If
                        Case Else
                            StrTemp = StrTemp & ";"
                    End Select
                    vsp.AddTable(TColWidth, "", StrTemp)
                    ' After a red row, a blank line in plain "8 cpi" is printed and then pulled
                    ' back 300, so the next row is not red. The Arial body font is then restored.
                    If WrkRedFont = True Then
                        vsp.FontName = "8 cpi"
                        vsp.FontSize = 12
                        vsp.Text = "          " & vbCrLf
                        vsp.CurrentY = vsp.CurrentY - 300
                        vsp.FontName = "Arial"
                        vsp.FontSize = gvKPFontSize
                        WrkRedFont = False
                    End If
                    TotAmt = TotAmt + Amt
                    '-----
                    WrkStr = "-"
                    While rcd2.EOF = False
                        rcd2.MoveNext()
                        If rcd2.EOF Then
                            ' At end of data the cursor steps back to the last row, so the outer
                            ' MoveNext reaches EOF and the loop stops normally.
                            rcd2.MoveLast()
                            Exit While
                        End If
                        WrkItemType = rcd2!ItemType & ""
                        Select Case WrkItemType
                            Case "A1", "T1", "AN", "TN"
                                WrkQty = ValFS(rcd2!Qty & "")
                                WrkRemark = rcd2!Remark & ""
                                If WrkRemark <> "" Then WrkRemark = "-" & WrkRemark
                                If WrkQty > 1 Then
                                    WrkStr = WrkStr & rcd2!ItemName & "*" & WrkQty & WrkRemark & " "
                                Else
                                    WrkStr = WrkStr & rcd2!ItemName & WrkRemark & " "
                                End If
                            Case Else
                                ' Stepping back one row lets the outer MoveNext land on this
                                ' non-add-on row, so it is processed next.
                                rcd2.MovePrevious()
                                Exit While
                        End Select
                    End While
                    If WrkStr <> "-" Then
                        ' The add-on line prints as a three-column table. The first column (200)
                        ' indents it and the last is left empty.
                        vsp.AddTable("<200|<3100|350", "", "|" & WrkStr & "|;")
                    End If
                End If
            End If
            rcd2.MoveNext()
        End While
        ' *****
        vsp.DrawLine(vsp.MarginLeft, vsp.CurrentY, mvWidth, vsp.CurrentY)
        vsp.CurrentY = vsp.CurrentY + 100
        vsp.LineSpacing = 120
        vsp.SpaceBefore = 100
        vsp.FontName = _T("細明體")
        vsp.FontSize = 12
        vsp.TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterBottom
        If ValFS(OrderH.CustTotal) > 0 Then
            Head = _T("人數: ") & OrderH.CustTotal
        Else
            Head = ""
        End If
        Head = FixLenLeft(_T("[共") & TotKPItemCnt & _T("項") & "]", 12) & FixLenRight(Head, 12)
        vsp.Paragraph = Head
        If RightFS(RefKPPrinterName, 1) = "*" Then
            vSQL = " SELECT PriceCap, Sum(Qty) as SumQty "
            vSQL = vSQL & " From ORDERI"
            vSQL = vSQL & " WHERE OrderPID = " & QuotStr(pvOrderPID)
            vSQL = vSQL & "   AND OPDate Is Null"
            vSQL = vSQL & "   AND OrderTime = " & QuotStr(pvOrderTime)
            vSQL = vSQL & "   AND KPort = " & QuotStr(pvKPort)
            vSQL = vSQL & "   AND Left(ItemName, 1) <> '^' "
            vSQL = vSQL & "   GROUP By PriceCap "
            rcd3 = goFC.Execute(vSQL)
            Do While rcd3.EOF = False
                rcd3.MoveNext()
            Loop
        End If
        ' With the bell flag False, one "C" is written in the "control" font before EndDoc. The
        ' flag is then set True, so later code in this method sends nothing more unless mvBELL_ALL
        ' clears it again in the slip loop.
        If mvBELL_FLAG = False Then
            vsp.FontName = "control"
            vsp.Text = "C"
        End If
        mvBELL_FLAG = True
        vsp.EndDoc()
        ' With mvLogMode "Y", the finished DocName is logged to a file named after the printer.
        If mvLogMode = "Y" Then
            LogMsg = vsp.DocName
            WriteLog(LogMsg, pvPrinter & ".log")
        End If
        ' DocName goes back to the program name so later documents do not reuse this order's
        ' title.
        vsp.DocName = App.EXEName
        DocStarted = "Y"
        '-----
PrintItemSlip:
        ' The item-slip section is reached directly from the skip above or after the list. Without
        ' pvPrintItem "Y" the method ends here with True.
        If pvPrintItem <> "Y" Then
            rtn = True
            Return rtn
        End If
        ' "CPrinter" always gets the bell flag set to True before slips are printed.
        If pvPrinter = "CPrinter" Then
            mvBELL_FLAG = True
        End If
        ' With mvTakeOutNoSlip "Y", take-out orders get only the list document and no item slips.
        If mvTakeOutNoSlip = "Y" Then
            If vTakeOut = True Then
                rtn = True
                Return rtn
            End If
        End If
        PrintItemCnt = ""
        ItemNo = ""
        ' Mode "ITEM" prints one slip per group of identical lines, also keyed by order taker,
        ' time and KSMark. The copy index is always 0, so grouped quantities are never split.
        If mvSortByType = "ITEM" Then
            vSQL = "Select i.StoreID, i.OrderUserID, i.OrderTime ,i.TypeNo, mi.ItemNo, i.ItemName , i.ItemType ,  i.Price , i.PriceCap, i.ServType, i.RefKPType , i.Remark , i.KSMark , Sum(Qty) as Qty , sum(Amt) as Amt "
            vSQL = vSQL & " From ORDERI i Left Join MenuItem mi "
            vSQL = vSQL & "   On i.TypeNo = mi.TypeNo and i.Itemname = mi.ItemName "
            vSQL = vSQL & " WHERE i.OrderPID = " & QuotStr(pvOrderPID)
            vSQL = vSQL & "   AND i.OPDate Is Null"
            vSQL = vSQL & "   AND i.OrderTime = " & QuotStr(pvOrderTime)
            vSQL = vSQL & "   AND i.KPort = " & QuotStr(pvKPort)
            vSQL = vSQL & "   AND Left(i.ItemName, 1) <> '^' "
            vSQL = vSQL & " Group by i.StoreID, i.OrderUserID, i.OrderTime , i.TypeNO, mi.ItemNo, i.ItemName , i.ItemType , i.Price , i.PriceCap, i.ServType, i.RefKPType , i.Remark , i.KSMark"
            vSQL = vSQL & " Order By i.StoreID, i.OrderUserID, i.OrderTime , i.TypeNO, mi.ItemNo, i.ItemName , i.ItemType , i.Price , i.PriceCap, i.ServType, i.RefKPType , i.Remark , i.KSMark"
            rcd2 = goFC.Execute(vSQL)
            While rcd2.EOF = False
                PrintItemCnt = PrintItemCnt + 1
                RefKPType = rcd2!RefKPType & ""
                ItemName = rcd2!ItemName & ""
                ItemType = rcd2!ItemType & ""
                SaleQty = ValFS(rcd2!Qty & "")
                KSMark = rcd2!KSMark & ""
                ServType = rcd2!ServType & ""
                ' Separator and page-break rows produce no slip and fall through to MoveNext.
                If ItemName = "------" Or ItemName = "---" Then
                Else
                    Remark = LeftFS(rcd2!Remark & "", 1)
                    If mvKPFire <> "" Then
                        If Remark = "^" Then
                            rcd2.MoveNext()
                            Continue While
                        End If
                    End If
                    PrintItemCnt = PrintItemCnt + 1
                    ' A new slip number uses its own counter. A short port's key is "S" plus the
                    ' name from its second character, for example "K01" becomes "S01". Long ports
                    ' use their last four characters with gvNoByDate's last six plus "KS". A
                    ' failed draw gives "0000".
                    If KSMark = "" Then
                        If Len(pvKPort) <= 4 Then
                            vCriteria = "S" & Mid(pvKPort, 2)
                            KSNo = gvNoByDate
                        Else
                            vCriteria = RightFS(pvKPort, 4)
                            KSNo = RightFS(gvNoByDate, 6) & "KS"
                        End If
                        If goFC.GetNextXXNo(vCriteria, KSNo, ItemNo, ErrMsg) = False Then
                            ItemNo = 0
                        End If
                        ItemNo = FormatFS(ItemNo, "0000")
                    Else
                        ' An existing KSMark is a reprint. The number gets the reprint prefix, and
                        ' the row is written to the application log.
                        ItemNo = _T("補") & KSMark
                        LogMsg = rcd2!OrderPID & ":" & rcd2!ItemName & "(" & rcd2!RNo & ")"
                        WriteAPLog("BKKPortSrv", _T("補印菜條"), LogMsg)
                    End If
                    ' A slip is red when take-out applies (the whole order, or the row's ServType)
                    ' with mvKPTakeOutRED "Y". It is also red for a negative quantity, a remark
                    ' starting with "!" or a name ending in "!R".
                    PrtKPortRED = False
                    If vTakeOut = True Then
                        If mvKPTakeOutRED = "Y" Then PrtKPortRED = True
                    Else
                        Select Case ServType
                            Case _T("外帶")
                                If mvKPTakeOutRED = "Y" Then PrtKPortRED = True
                        End Select
                    End If
                    If RightFS(ItemName, 2) = "!R" Then Remark = "!"
                    If SaleQty < 0 Then
                        PrtKPortRED = True
                    Else
                        If LeftFS(Remark, 1) = "!" Then
                            PrtKPortRED = True
                        End If
                    End If
                    ' A red area or a red flag sends the slip to PrintKPortRed, and anything else
                    ' goes to PrintKPortShortSize. Both get the current row, the number, copy
                    ' index 0, the guest count and the department name.
                    If AreaRemark = "RED" Or PrtKPortRED = True Then
                        PrintKPortRed(rcd2, ItemNo, 0, OrderH.CustTotal, RefKPPrinterName)
                    Else
                        PrintKPortShortSize(rcd2, ItemNo, 0, OrderH.CustTotal, RefKPPrinterName)
                    End If
                    '----- 儲存工作單編號
                    If LeftFS(ItemNo, 1) <> _T("補") Then
                        vSQL = "UPDATE ORDERI SET KSMark = " & QuotStr(ItemNo)
                        vSQL = vSQL & " WHERE OrderPID = " & QuotStr(pvOrderPID)
                        vSQL = vSQL & "   AND OPDate Is Null"
                        vSQL = vSQL & "   AND OrderTime = " & QuotStr(pvOrderTime)
                        vSQL = vSQL & "   AND KPort = " & QuotStr(pvKPort)
                        vSQL = vSQL & "   AND ItemName = " & QuotStr(ItemName)
                        vSQL = vSQL & "   AND KSMark = " & QuotStr(KSMark)
                        vSQL = vSQL & "   AND ItemType = " & QuotStr(ItemType)
                        vSQL = vSQL & "   AND ServType = " & QuotStr(ServType)
                        vSQL = vSQL & "   AND Price = " & ValFS(rcd2!Price & "")
                        vSQL = vSQL & "   AND RefKPType = " & QuotStr(rcd2!RefKPType & "")
                        vSQL = vSQL & "   AND Remark = " & QuotStr(rcd2!Remark & "")
                        vSQL = vSQL & "   AND StoreID = " & QuotStr(rcd2!StoreID & "")
                        vSQL = vSQL & "   AND OrderUserID = " & QuotStr(rcd2!OrderUserID & "")
                        vSQL = vSQL & "   AND TypeNo = " & QuotStr(rcd2!TypeNo & "")
                        vSQL = vSQL & "   AND PriceCap = " & QuotStr(rcd2!PriceCap & "")
                        goFC.Execute(vSQL, vRecAffected)
                    End If
                End If
                rcd2.MoveNext()
            End While
        Else
            ' After a sorted list was printed, rcd2 holds the sorted or grouped result. It is read
            ' again in ListNO order so each row has its own RNo and KSMark. Otherwise rcd2 is
            ' still the first query.
            If mvSortByType <> "" And pvPrintList = "Y" Then
                vSQL = " SELECT *"
                vSQL = vSQL & " From ORDERI"
                vSQL = vSQL & " WHERE OrderPID = " & QuotStr(pvOrderPID)
                vSQL = vSQL & "   AND OPDate Is Null"
                vSQL = vSQL & "   AND OrderTime = " & QuotStr(pvOrderTime)
                vSQL = vSQL & "   AND KPort = " & QuotStr(pvKPort)
                vSQL = vSQL & "   AND Left(ItemName, 1) <> '^' "
                vSQL = vSQL & "   ORDER BY ListNO"
                rcd2 = goFC.Execute(vSQL)
            End If
            ' The cursor is rewound because the list loop may already have walked this recordset
            ' to EOF.
            rcd2.MoveFirst()
            While rcd2.EOF = False
                ItemName = rcd2!ItemName & ""
                ItemType = rcd2!ItemType & ""
                SaleQty = ValFS(rcd2!Qty & "")
                vRNo = rcd2!RNo & ""
                KSMark = rcd2!KSMark & ""
                ServType = rcd2!ServType & ""
                ' With mvBELL_ALL "Y", the bell flag is cleared before every row.
                If mvBELL_ALL = "Y" Then
                    mvBELL_FLAG = False
                End If
                If ItemName = "------" Or ItemName = "---" Then
                Else
                    ' With mvKPReturnNoSlip "Y", rows with a negative quantity get no slip.
                    If SaleQty < 0 Then
                        If mvKPReturnNoSlip = "Y" Then
                            rcd2.MoveNext()
                            Continue While
                        End If
                    End If
                    Remark = LeftFS(rcd2!Remark & "", 1)
                    If mvKPFire <> "" Then
                        If Remark = "^" Then
                            rcd2.MoveNext()
                            Continue While
                        End If
                    End If
                    If RightFS(ItemName, 2) = "!R" Then Remark = "!"
                    PrintItemCnt = PrintItemCnt + 1
                    ' Unlike ITEM mode, the new number is stored on this single row by RNo before
                    ' printing. Hide modes "Y" and "P" show only "-C" plus the last two digits,
                    ' for example "0123" becomes "-C23", while the full number stays stored.
                    If KSMark = "" Then
                        If Len(pvKPort) <= 4 Then
                            vCriteria = "S" & Mid(pvKPort, 2)
                            KSNo = gvNoByDate
                        Else
                            vCriteria = RightFS(pvKPort, 4)
                            KSNo = RightFS(gvNoByDate, 6) & "KS"
                        End If
                        If goFC.GetNextXXNo(vCriteria, KSNo, ItemNo, ErrMsg) = False Then
                            ItemNo = 0
                        End If
                        ItemNo = FormatFS(ItemNo, "0000")
                        vSQL = "UPDATE ORDERI SET KSMark = " & QuotStr(ItemNo)
                        vSQL = vSQL & " WHERE RNo = " & ValFS(vRNo)
                        goFC.Execute(vSQL, vRecAffected)
                        Select Case gvHideTimeMark
                            Case "Y", "P"
                                ItemNo = "-C" & RightFS(ItemNo, 2)
                        End Select
                    Else
                        ItemNo = _T("補") & KSMark
                        LogMsg = rcd2!OrderPID & ":" & rcd2!ItemName & "(" & rcd2!RNo & ")"
                        WriteAPLog("BKKPortSrv", _T("補印菜條"), LogMsg)
                    End If
                    ' A slip can be split into one per unit when the quantity is above 1. This
                    ' happens for S1/SN with gvKPSplitS1item "Y", for S2/S3/SX with
                    ' gvKPSplitS2item "Y", and always for PS.
                    PrintItemAll = False
                    Select Case ItemType
                        Case "S1", "SN"
                            If gvKPSplitS1item = "Y" And SaleQty > 1 Then PrintItemAll = True
                        Case "S2", "S3", "SX"
                            If gvKPSplitS2item = "Y" And SaleQty > 1 Then PrintItemAll = True
                        Case "PS"
                            If SaleQty > 1 Then PrintItemAll = True
                    End Select
                    PrtKPortRED = False
                    ' Take-out, for the whole order or by the row's ServType, cancels splitting
                    ' unless mvKPTakeOutSplit is "Y". With mvKPTakeOutRED "Y" it also selects red.
                    If vTakeOut = True Then
                        If mvKPTakeOutSplit <> "Y" Then PrintItemAll = False
                        If mvKPTakeOutRED = "Y" Then PrtKPortRED = True
                    Else
                        Select Case ServType
                            Case _T("外帶")
                                If mvKPTakeOutSplit <> "Y" Then PrintItemAll = False
                                If mvKPTakeOutRED = "Y" Then PrtKPortRED = True
                        End Select
                    End If
                    If LeftFS(Remark, 1) = "!" Then
                        PrtKPortRED = True
                    End If
                    ' When split, the copy index runs from 1 to SaleQty with the same number, for
                    ' example quantity 3 gives calls with 1, 2 and 3. A single slip passes 0.
                    If PrintItemAll = True Then
                        For X = 1 To SaleQty
                            If AreaRemark = "RED" Or PrtKPortRED = True Then
                                PrintKPortRed(rcd2, ItemNo, X, OrderH.CustTotal, RefKPPrinterName)
                            Else
                                PrintKPortShortSize(rcd2, ItemNo, X, OrderH.CustTotal, RefKPPrinterName)
                            End If
                        Next
                    Else
                        If AreaRemark = "RED" Or PrtKPortRED = True Then
                            PrintKPortRed(rcd2, ItemNo, 0, OrderH.CustTotal, RefKPPrinterName)
                        Else
                            PrintKPortShortSize(rcd2, ItemNo, 0, OrderH.CustTotal, RefKPPrinterName)
                        End If
                    End If
                End If
                rcd2.MoveNext()
            End While
        End If
        '-----
        rtn = True
        Return rtn
        '-----
ErrHand:
        ' ErrorSave records the error under "PrintKPort", and Resume Next goes back to the
        ' statement after the failing one. A failed assignment leaves its variable unchanged.
        ErrorSave("PrintKPort", "")
        Resume Next
    End Function

End Class
