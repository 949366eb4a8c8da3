' Prints an order slip for one order on the form's vsp printer control, unless a registry setting
' hands the whole job to the 58mm or ESC routine. Header data comes from ORDERH and item rows from
' ORDERI. Each query filters on OrderPID plus either a Null OPDate or the given OrderDate, and
' runs on poFC when one is passed and on goFC otherwise. The method draws the header, takes a slip
' number when the print is neither a reprint nor a copy, and writes one table row per item while
' adding up counts and amounts. It then adds optional totals with a service charge and ends with
' configured footer lines; it returns True only after EndDoc, and every earlier exit or trapped
' error leaves the False set at the start.
Option Strict Off
Option Explicit On

Imports ADODB
Imports VSPrinter8Lib
Partial Public Class frmTM88
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' pvOrderTime picks one round of ordering, and an empty value means a reprint of every round
    ''' with no new slip number. A pvCopy of "Y" prints without drawing a slip number. A non-empty
    ''' pvOrderDate replaces the Null OPDate filter with an OrderDate match in every query.
    ''' </summary>
    Function PrintOrderS1(ByVal pvOrderPID As String, ByVal pvOrderTime As String, ByVal pvPrinter As String, Optional ByVal pvCopy As String = "", Optional ByVal pvOrderDate As String = "", Optional ByVal poFC As FitsConnection = Nothing) As Object
        On Error GoTo ErrHand

        ' The result is typed Object but is only ever False or True, so callers see False on each
        ' path that does not reach EndDoc.
        PrintOrderS1 = False
        Dim vBatchNo As Integer
        Dim rs As FitsRS
        Dim rs1 As FitsRS
        Dim vFileDate As String
        Dim vMsg As String = ""
        Dim vSlipNoText As String
        Dim vSlipNo As String = ""
        Dim oh As ORDERH
        Dim vAmt As Decimal
        Dim vDelMark As String = ""
        Dim vFmt As Object
        Dim vRemark As Object
        Dim vI As Object
        Dim vItemName As String
        Dim vItemType As Object
        Dim vSum As Object
        Dim vPrintOrderListAll As String
        Dim vNoAmtTotal As Integer
        Dim vOrderAmt As Decimal
        Dim vRowOrderTime As String
        Dim vOrderUserID As Object
        Dim vPRICE As Object
        Dim vPriceCap As String
        Dim vPOPDate As String
        Dim vQty As Decimal
        Dim vItemRemark As String
        Dim vServiceAmt As Decimal
        Dim vServType As Object
        Dim vAmtTotal As Object
        Dim vSum1 As Object
        Dim vTotal As Decimal

        ' An empty vPOPDate is what every query below turns into "OPDate Is Null".
        vPOPDate = ""
        If pvOrderDate <> "" Then
            vPOPDate = pvOrderDate '「桌單列印查詢」未設定營業日時傳入該列印的OrderDate
        End If

        '參數設定-是否使用58mm印表機 , 並且不使用預設的報表列印

        vSlipNo = GetSetting("AP7", "KP", "PrintOrder58mm", "")
        ' With this setting "Y", the 58mm routine does the whole job and this method returns
        ' without touching vsp.
        If vSlipNo = "Y" Then
            If Not PrintOrder58mm(pvOrderPID, pvOrderTime, pvPrinter, pvCopy, pvOrderDate, poFC) Then
                vMsg = _T("列印錯誤")
            End If
            Exit Function

        End If

        '參數設定-是否使用ESC印表機 , 並且不使用預設的報表列印
        vSlipNo = GetSetting("AP7", "KP", "PrintOrderESC", "")
        ' This setting is read only when the 58mm setting is not "Y", so the 58mm routine wins
        ' when both are set.
        If vSlipNo = "Y" Then
            If Not PrintOrderESC(pvOrderPID, pvOrderTime, pvPrinter, pvCopy, pvOrderDate, poFC) Then
                vMsg = _T("列印錯誤")
            End If
            Exit Function

        End If

        ' The device is set before any query so that the document opened later goes to pvPrinter.
        vsp.Device = pvPrinter
        oh = New ORDERH

        vSQL = " SELECT *"
        vSQL = vSQL & " From ORDERH"
        If vPOPDate = "" Then
            vSQL = vSQL & " Where OPDate Is Null"
        Else
            vSQL = vSQL & " Where OrderDate = " & QuotStr(vPOPDate)
        End If
        vSQL = vSQL & "   AND OrderPID = " & QuotStr(pvOrderPID)

        ' Every query in this method follows the same rule: use the passed connection when there
        ' is one, else the global goFC.
        If poFC Is Nothing Then
            rs = goFC.Execute(vSQL)
        Else
            rs = poFC.Execute(vSQL)
        End If

        ' Without a header row nothing is printed; the user sees the message and the result stays
        ' False.
        If rs.EOF Then
            vMsg = _T("無法讀取點單資料")
            frmMsg.ShowMsg(vMsg)
            Exit Function
        Else
            ' All header fields are copied into oh here because rs is overwritten by the later
            ' queries, which replace this recordset.
            oh.AreaNo = rs("AreaNo")
            oh.CheckNo = rs("CheckNo")
            oh.CustTotal = rs("CustTotal")
            oh("OPDate") = rs("OPDate") & ""
            oh.OrderDate = rs("OrderDate")
            oh.OrderPID = rs("OrderPID")
            oh.TblName = rs("TblName")
            oh.TblNo = rs("TblNo")
            oh.TblSeq = rs("TblSeq")
            oh.UserID = rs("UserID")
            oh.ServID = rs("ServID") & ""
            vFileDate = rs("FileDate")
            vRemark = rs("Remark") & ""
            ' When the first three characters of the remark equal the 桌數 label plus a colon, the
            ' order heads combined tables. Rows whose Remark is "主:" plus this table name have
            ' their names appended; for example "桌數:3" with tables B2 and B3 becomes "桌數:3 /B2
            ' /B3".
            If Mid(vRemark, 1, 3) = _T("桌數") & ":" Then

                vSQL = "SELECT TblName, OrderPID, OrderAmt "
                vSQL = vSQL & " From OrderH "
                If vPOPDate = "" Then
                    vSQL = vSQL & " Where OPDate Is Null"
                Else
                    vSQL = vSQL & " Where OrderDate = " & QuotStr(vPOPDate)
                End If
                vSQL = vSQL & "   AND Remark = " & QuotStr(_T("主") & ":" & oh.TblName)

                ' The appended table names follow area and table-number order.
                vSQL = vSQL & " order by areano , tblno "
                If poFC Is Nothing Then
                    rs = goFC.Execute(vSQL)
                Else
                    rs = poFC.Execute(vSQL)
                End If


                Do While Not rs.EOF
                    vRemark = vRemark & " /" & rs("TblName")
                    rs.MoveNext()
                Loop

            End If
            ' In sort mode, rows with the same round, item attributes and remark are grouped, and
            ' Qty and Amt are summed, so repeats print as one line. The left join keeps items that
            ' have no MenuItem match; their ItemNo is Null.
            If mvChkOrderSort = "Y" Then

                vSQL = "Select i.OrderTime, i.StoreID, i.TypeNo, mi.ItemNo, i.ItemName , i.ItemType ,  i.Price , i.PriceCap, i.ServType, i.RefKPType "
                vSQL = vSQL & " , i.OrderUserID , i.Remark , Sum(Qty) as Qty , sum(Amt) as Amt "
                vSQL = vSQL & " From ORDERI i Left Join MenuItem mi "
                vSQL = vSQL & "   On i.TypeNo = mi.TypeNo and i.Itemname = mi.ItemName "
                vSQL = vSQL & " WHERE i.OrderPID = " & QuotStr(pvOrderPID)
                If vPOPDate = "" Then
                    vSQL = vSQL & "   AND i.OPDate Is Null"
                Else
                    vSQL = vSQL & "   AND i.OrderDate = " & QuotStr(vPOPDate)

                End If
                ' Items whose name ends with two dots are never fetched; names ending in "-." are
                ' dropped later in the loop.
                vSQL = vSQL & "   AND not ( itemname like '%..' ) "

                ' The empty Then branch leaves out the OrderTime filter, so a ListAll print or a
                ' reprint covers every round.
                If mvPrintOrderListAll = "Y" Or pvOrderTime = "" Then
                Else
                    vSQL = vSQL & "   AND i.OrderTime = " & QuotStr(pvOrderTime)
                End If

                vSQL = vSQL & " Group by i.OrderTime, i.TypeNO, i.StoreID, mi.ItemNo, i.ItemName , i.ItemType , i.Price , i.PriceCap, i.ServType, i.RefKPType, i.OrderUserID  , i.Remark"
                vSQL = vSQL & " Order By i.OrderTime, i.TypeNO, i.StoreID, mi.ItemNo, i.ItemName , i.ItemType , i.Price , i.PriceCap, i.ServType, i.RefKPType, i.OrderUserID  , i.Remark"

            Else
                ' Plain mode keeps each ORDERI row separate and includes DelMark, which the loop
                ' needs to mark complimentary items.
                vSQL = " SELECT *"
                vSQL = vSQL & " From ORDERI"
                vSQL = vSQL & " Where OrderPID = " & QuotStr(pvOrderPID)
                If vPOPDate = "" Then
                    vSQL = vSQL & "   AND OPDate Is Null"
                Else
                    vSQL = vSQL & "   AND OrderDate = " & QuotStr(vPOPDate)

                End If
                vSQL = vSQL & "   AND not ( itemname like '%..' )  "

                ' When all rounds are printed they are sorted by FileDate and then ListNo, so the
                ' rounds come out in sequence; a single round is sorted by ListNo only.
                If mvPrintOrderListAll = "Y" Or pvOrderTime = "" Then
                    vSQL = vSQL & "   ORDER BY FileDate, ListNo "
                Else
                    vSQL = vSQL & "   AND OrderTime = " & QuotStr(pvOrderTime)
                    vSQL = vSQL & "   ORDER BY ListNO"
                End If

            End If


            If poFC Is Nothing Then
                rs = goFC.Execute(vSQL)
            Else
                rs = poFC.Execute(vSQL)
            End If
            ' With no item rows the method jumps to the exit before StartDoc, so no empty slip is
            ' printed and the result stays False.
            If rs.EOF Then
                GoTo Err_Exit
            End If


            vSlipNoText = ""

            ' The staff ID comes from the first item row only, even when later rows belong to
            ' other rounds.
            vOrderUserID = rs("OrderUserID") & ""

            ' A reprint is labelled with the order PID and never consumes a slip number.
            If pvOrderTime = "" Then
                vSlipNoText = pvOrderPID & " " & _T("補印明細")
            Else
                ' Only a non-copy print draws a new slip number; for a copy vSlipNoText stays empty
                ' and the header line carries no number. vSlipNo is reused here as an output
                ' argument.
                If pvCopy = "" Or pvCopy <> "Y" Then
                    If poFC Is Nothing Then
                        If Not goFC.GetNextXXNo("O", gvNoByDate, vBatchNo, vSlipNo) Then
                            vMsg = _T("點單自動跳號錯誤") & ":" & gvNoByDate
                            WriteAPLog(App.EXEName, "GetNextXXNo", vMsg)

                            vBatchNo = 0
                        End If
                    Else
                        If Not poFC.GetNextXXNo("O", gvNoByDate, vBatchNo, vSlipNo) Then
                            vMsg = _T("點單自動跳號錯誤") & ":" & gvNoByDate
                            WriteAPLog(App.EXEName, "GetNextXXNo", vMsg)

                            vBatchNo = 0
                        End If

                    End If
                    ' With gvHideTimeMark "Y", the slip shows "O" plus digits 3 and 4 of the
                    ' four-digit batch number: 37 → "0037" → "O37", and 1234 → "O34". Otherwise
                    ' all four digits print, for example "0037". A failed draw prints "0000" or
                    ' "O00".
                    Select Case gvHideTimeMark
                        Case "Y"
                            vSlipNoText = _T("點單號") & " - " & "O" & Mid(Format(vBatchNo, "0000"), 3, 2)
                        Case Else
                            vSlipNoText = _T("點單號") & " - " & Format(vBatchNo, "0000")
                    End Select

                End If

            End If
            ' Everything written between StartDoc and EndDoc forms one slip.
            vsp.StartDoc()
            With vsp
                ' This separator setting makes "#" end a cell and ";" end a row in every AddTable
                ' string below, so either character inside item text starts a new cell or row.
                .TableSep = "#;"
                .TextAlign = TextAlignSettings.taCenterMiddle
                ' A positive mvTopMarginOrder overrides the default top offset of mvYLT + 100.
                If mvTopMarginOrder > 0 Then
                    .CurrentY = mvTopMarginOrder
                Else
                    .CurrentY = mvYLT + 100
                End If
                .CurrentX = mvXLT + 500
                .FontName = _T("細明體")
                .FontSize = miPrintOrderFontSizeH
                .FontBold = True
                ' With msPrintNoSeqNo "Y" the heading shows the table name, and that layout later
                ' omits the slip number entirely.
                If msPrintNoSeqNo = "Y" Then
                    .CtlText = _T("桌名") & ": " & oh.TblName & vbCrLf
                Else
                    .CtlText = _T("桌次") & ": " & pvOrderPID & vbCrLf
                End If
                .LineSpacing = 110
                .SpaceBefore = 50
                If mvPrintOrderEnterTime = "Y" Then
                    .FontSize = miPrintOrderFontSizeH
                    .CurrentY = .CurrentY + 30
                    .CtlText = "[" & _T("入座時間") & ":" & Format(vFileDate, "HH:mm") & "]" & vbCrLf
                End If

                ' For the delivery table name, vRemark is used as the customer number. The
                ' customer name prints blank when no Cust row matches.
                If oh.TblName = (_T("外送") & "+") Then
                    Dim custName As String = ""

                    vSQL = "Select CUSTNO, CUSTNAME, Tel1 , BillAddr1 , BillAddr2, Remark1 From Cust "
                    vSQL = vSQL & " Where CustNo = " & QuotStr(vRemark)
                    If poFC Is Nothing Then
                        rs1 = goFC.Execute(vSQL)
                    Else
                        rs1 = poFC.Execute(vSQL)
                    End If
                    If Not rs1.EOF Then
                        custName = rs1("CustName") & ""
                    End If
                    .FontSize = 13
                    .CurrentY = .CurrentY + 30
                    vsp.Paragraph = _T("客戶") & ": " & custName
                End If

                ' The remark prints here, including any table names appended above for combined
                ' tables.
                If vRemark <> "" Then
                    .FontSize = 13
                    .CurrentY = .CurrentY + 30
                    vSum = "  " & vRemark
                    .Paragraph = vSum
                End If
                .FontSize = 12
                .CurrentY = .CurrentY + 90

                Dim vOrderTime1

                ' Only the first five characters of the round time print, so "18:42:10" becomes
                ' "18:42"; a reprint shows "  -  " instead.
                If pvOrderTime = "" Then
                    vOrderTime1 = "  -  "
                Else
                    vOrderTime1 = Mid(pvOrderTime, 1, 5)
                End If

                If msPrintNoSeqNo = "Y" Then
                    If mvPrintOrderNoTime = "Y" Then
                        .CtlText = " " & _T("客數") & ": " & oh.CustTotal & "   " & _T("人員") & ":" & FixLenLeft(vOrderUserID, 6) & vbCrLf
                    Else
                        If ValFS(oh.CustTotal) > 0 Then
                            .CtlText = "  " & _T("客數") & ": " & oh.CustTotal & vbCrLf
                        End If

                        .CtlText = _T("點單時間") & ":" & vOrderTime1 & "   " & _T("人員") & ":" & FixLenLeft(vOrderUserID, 6) & vbCrLf
                    End If

                Else
                    If mvPrintOrderNoCustID = "Y" Then
                        .CtlText = vSlipNoText & "      " & _T("時間") & ":" & vOrderTime1 & vbCrLf
                    Else
                        ' The slip number is written without a line break, so the customer count,
                        ' or a bare line break, completes the same printed line.
                        .CtlText = vSlipNoText & ""
                        If ValFS(oh.CustTotal) > 0 Then
                            .CtlText = "     " & _T("客數") & ":" & oh.CustTotal & vbCrLf

                        Else
                            .CtlText = vbCrLf

                        End If

                        If mvPrintOrderNoTime = "Y" Then
                            .CtlText = _T("人員:") & " " & FixLenLeft(vOrderUserID, 6) & vbCrLf
                        Else
                            .CtlText = _T("點單:") & " " & vOrderTime1 & "   " & _T("人員:") & FixLenLeft(vOrderUserID, 6) & vbCrLf
                        End If


                    End If
                End If

                .CurrentY = .CurrentY + 50

                .DrawLine(mvXLT, .CurrentY, mvXLT + mvWidth, .CurrentY)
                .FontBold = False

                .TableBorder = TableBorderSettings.tbNone
                ' In these format strings "<", "^" and ">" align a column left, centre or right,
                ' and the numbers are column widths. The three layouts are: quantity only,
                ' quantity with a tick box, and quantity with amount.
                If msPrintOrderNoAmt = "Y" Then
                    vFmt = "<2650#>900"
                    vSum = "      " & _T("品名") & "#" & _T("數量") & ";"
                Else
                    If mvPrintOrderAddBox = "Y" Then
                        .LineSpacing = 120
                        vFmt = "<2350#^700#^600"
                        vSum = "      " & _T("品名") & "#" & _T("數量") & "#" & _T("確認") & ";"
                    Else
                        vFmt = "<2250#^700#>700"
                        vSum = "      " & _T("品名") & "#" & _T("數量") & "#" & _T("金額") & ";"
                    End If

                End If

                .AddTable(vFmt, , vSum)

                .FontBold = False
                .DrawLine(mvXLT, .CurrentY, mvXLT + mvWidth, .CurrentY)
                .CurrentY = .CurrentY + 100

            End With

            vAmtTotal = 0
            vI = 0
            vSum1 = 0

            With vsp
                .TextAlign = TextAlignSettings.taCenterMiddle
                .FontSize = miPrintOrderFontSize
                .FontBold = False

                ' Body rows use their own widths. The tick-box layout also takes the three-column
                ' body format, and its third cell holds "[ ]".
                If msPrintOrderNoAmt = "Y" Then
                    vFmt = "2650#>900"
                Else
                    vFmt = "2400#>450#>800"
                End If
                vRowOrderTime = ""

                ' A local copy of the ListAll flag is kept so it can be cleared once the round
                ' marker is drawn. mvPrintOrderListAll itself must stay intact because the totals
                ' section reads it again.
                vPrintOrderListAll = CType(mvPrintOrderListAll, String)
                vNoAmtTotal = 0

                Do While Not rs.EOF
                    vItemName = rs("ItemName") & ""
                    vItemType = rs("ItemType") & ""
                    vQty = Val(rs("Qty") & "")
                    vPRICE = Val(rs("Price") & "")
                    vAmt = Val(rs("Amt") & "")
                    vPriceCap = rs("PriceCap") & ""
                    vItemRemark = rs("Remark") & ""
                    ' The grouped query has no DelMark column, so in sort mode the complimentary
                    ' label never appears.
                    If mvChkOrderSort = "Y" Then
                        vDelMark = ""
                    Else
                        vDelMark = rs("DelMark") & ""

                    End If

                    vRowOrderTime = rs("OrderTime") & ""

                    vServType = rs("ServType") & ""
                    ' For names ending in ")", the caption 例 or 小 is dropped; otherwise only the
                    ' 時價 caption is dropped. Any other caption is appended to the name after a
                    ' dash.
                    If Mid(vItemName, Len(vItemName), 1) = ")" Then
                        Select Case vPriceCap
                            Case _T("例"), _T("小")
                                vPriceCap = ""
                        End Select
                    Else
                        If vPriceCap = _T("時價") Then
                            vPriceCap = ""
                        End If
                    End If
                    If vItemName.Length > 1 Then

                        ' The length check is needed because a one-character name would make Mid
                        ' start at position 0, which raises an error.
                        If Mid(vItemName, Len(vItemName) - 1, 2) = "-." Then
                            GoTo nextR
                        End If
                    End If

                    ' A "------" row only draws a separator; it is neither counted in vI nor added
                    ' to any total.
                    If vItemName = "------" Then
                        vsp.CurrentY = vsp.CurrentY + 100
                        vsp.DrawLine(vsp.MarginLeft, vsp.CurrentY, 3500, vsp.CurrentY)
                        vsp.CurrentY = vsp.CurrentY + 200
                    Else
                        ' vI counts only rows with a non-negative price. Three items plus a
                        ' discount row priced -50 therefore print "共3項", while the discount still
                        ' enters the subtotal.
                        If vPRICE >= 0 Then
                            vI = vI + 1
                        End If
                        ' Because vI is already 1 for the first counted item, the optional divider
                        ' appears only between items, never above the first one.
                        If vI > 1 Then

                            If mvPrintOrderAddLine = "Y" Then
                                vsp.CurrentY = vsp.CurrentY + 100
                                vsp.DrawLine(vsp.MarginLeft, vsp.CurrentY, 3500, vsp.CurrentY)
                                vsp.CurrentY = vsp.CurrentY + 200
                            End If
                        End If

                        ' S2/SX rows get a leading "〜", and their remark is folded into the name
                        ' when the prefixed name is under seven characters. A1/AN and T1/TN rows
                        ' are wrapped in parentheses.
                        Select Case vItemType
                            Case "S1", "SN"
                            Case "S2", "SX"
                                vItemName = "〜" & vItemName
                                If vItemRemark <> "" And Len(vItemName) < 7 Then
                                    vItemName = vItemName & "[" & vItemRemark & "]"
                                    vItemRemark = ""
                                End If
                                vSum1 = vSum1 + vQty
                            Case "A1", "AN"
                                vItemName = " " & "(" & vItemName & ")"
                                vSum1 = vSum1 + vQty
                            Case "T1", "TN"
                                vItemName = " " & "(" & vItemName & ")"
                            Case Else
                                vSum1 = vSum1 + vQty
                        End Select

                        ' vNoAmtTotal collects amounts that are kept out of the service-charge
                        ' base in the ListAll calculation. With mvTakeOutNS "Y", other items are
                        ' excluded as well when the area number is 90 or more, the table number is
                        ' 0, or the item's ServType is 外帶.
                        Select Case vItemType
                            Case "NS", "NI", "SN", "SX", "AN", "TN"
                                vNoAmtTotal = vNoAmtTotal + vAmt
                            Case Else
                                If mvTakeOutNS = "Y" Then
                                    If Val(oh.AreaNo) >= 90 Or oh.TblNo = 0 Then
                                        vNoAmtTotal = vNoAmtTotal + vAmt
                                    Else
                                        If vServType = _T("外帶") Then
                                            vNoAmtTotal = vNoAmtTotal + vAmt
                                        End If
                                    End If
                                End If
                        End Select

                        ' A zero amount with DelMark "F" is shown as 招待: it is appended to the
                        ' name in the no-amount layout and replaces the amount in the amount
                        ' layout.
                        If msPrintOrderNoAmt = "Y" Then
                            vSum = vItemName
                            If vPriceCap <> "" Then
                                vSum = vSum & "-" & vPriceCap

                            End If
                            If vAmt = 0 And UCase(vDelMark) = "F" Then
                                vSum = vSum & "[" & _T("招待") & "]"
                            End If
                            vSum = vSum & "#" & vQty & ";"
                        Else
                            If mvPrintOrderAddBox = "Y" Then
                                vSum = ""
                                If vPriceCap = "" Then
                                    vSum = vSum & vItemName & "#"
                                Else
                                    vSum = vSum & vItemName & "-" & vPriceCap & "#"
                                End If

                                vSum = vSum & vQty & "#[ ];"
                            Else
                                vSum = ""
                                If vPriceCap = "" Then
                                    vSum = vSum & vItemName & "#"
                                Else
                                    vSum = vSum & vItemName & "-" & vPriceCap & "#"
                                End If
                                vSum = vSum & vQty & "#"
                                If vAmt = 0 And UCase(vDelMark) = "F" Then
                                    vSum = vSum & _T("招待") & ";"
                                Else
                                    vSum = vSum & vAmt & ";"
                                End If
                            End If
                        End If
                        ' When every round is printed, the first row of round pvOrderTime gets a
                        ' double rule above it so the current round stands out. No rule is drawn
                        ' if that row is the first counted item. The flag is then cleared, so the
                        ' marker is drawn at most once.
                        If vPrintOrderListAll = "Y" Then
                            If vRowOrderTime = pvOrderTime Then
                                If vI = 1 Then
                                    vPrintOrderListAll = ""
                                Else
                                    vsp.DrawLine(mvXLT, vsp.CurrentY, mvXLT + mvWidth, vsp.CurrentY)
                                    vsp.CurrentY = vsp.CurrentY + 30
                                    vsp.DrawLine(mvXLT, vsp.CurrentY, mvXLT + mvWidth, vsp.CurrentY)
                                    vsp.CurrentY = vsp.CurrentY + 100
                                    vPrintOrderListAll = ""
                                End If
                            End If

                        End If

                        vsp.AddTable(vFmt, , vSum)
                        ' A remark prints on its own full-width row. The arrow prefix is used only
                        ' for remarks of 12 characters or fewer, and only when the item divider is
                        ' off.
                        If vItemRemark <> "" Then
                            If mvPrintOrderAddLine = "Y" Or Len(vItemRemark) > 12 Then
                                vsp.AddTable("<3680;", , "" & vItemRemark & ";")
                            Else
                                vsp.AddTable("<3680;", , " -> " & vItemRemark & ";")
                            End If

                        End If
                        ' The subtotal adds every printed row, including negative ones, but not
                        ' separators or skipped rows.
                        vAmtTotal = vAmtTotal + vAmt
                    End If
' Only rows ending in "-." jump here, bypassing printing and totals.
nextR:
                    rs.MoveNext()

                Loop

                .DrawLine(mvXLT, .CurrentY, mvXLT + mvWidth, .CurrentY)
                .FontSize = 12
                .FontBold = False
                .CurrentY = .CurrentY + 50
                ' The count line shows vI, i.e. printed rows with a non-negative price.
                .Paragraph = " <" & _T("共") & vI & _T("項") & ">"
                .CurrentY = .CurrentY + 100

                .FontSize = 14
                .FontBold = True
                .TableBorder = TableBorderSettings.tbNone
                .TextAlign = TextAlignSettings.taCenterMiddle

            End With

            ' The subtotal comes from the printed rows only, so a single-round slip shows that
            ' round's amount.
            If msPrintOrderTotal = "Y" Then
                vFmt = ">1800#<1600;"
                vSum = _T("小計") & ":" & "#" & FormatFS(vAmtTotal, gAmtFmt) & _T("元") & ";"

                vsp.AddTable(vFmt, , vSum)

                If msPrintOrderSVC = "Y" Then

                    If mvPrintOrderListAll = "Y" Then
                        ' The service charge is rounded half up: 1055 with nothing excluded at
                        ' rate 10 gives 105.5 + 0.5 = 106, while 1054 gives 105.4 + 0.5 → Int 105.
                        vServiceAmt = Int((vAmtTotal - vNoAmtTotal) * Val(mvServiceRate) / 100 + 0.5)
                        vSum = _T("服務費") & ":" & "#" & FormatFS(vServiceAmt, gAmtFmt) & _T("元") & ";"

                        vsp.AddTable(vFmt, , vSum)

                        vTotal = vAmtTotal + vServiceAmt
                        vSum = _T("合計") & ":" & "#" & FormatFS(vTotal, gAmtFmt) & _T("元") & ";"

                        vsp.AddTable(vFmt, , vSum)
                    Else
                        ' Otherwise the totals come from CalcOrderService for the whole order,
                        ' keyed by vPOPDate and OrderPID, rather than from the printed rows. The
                        ' values printed next are read from vServiceAmt, vOrderAmt and vRebate
                        ' after the call.
                        Dim vRebate As Decimal = 0
                        Call CalcOrderService(vPOPDate, oh.OrderPID, oh.AreaNo, oh.TblNo, oh.TblName, vServiceAmt, vOrderAmt, vRebate)

                        vSum = _T("總消費") & ":" & "#" & FormatFS(vOrderAmt, gAmtFmt) & _T("元") & ";"
                        vsp.AddTable(vFmt, , vSum)

                        If mvCalcService = "Y" Then
                            vSum = _T("服務費") & ":" & "#" & FormatFS(vServiceAmt, gAmtFmt) & _T("元") & ";"
                            vsp.AddTable(vFmt, , vSum)
                        End If

                        ' The rebate line prints only when it is non-zero. The rebate is added as
                        ' it stands, so its sign decides its effect: order 1000, service 100 and
                        ' rebate -50 total 1050.
                        If vRebate <> 0 Then
                            vSum = _T("抵扣額") & ":" & "#" & FormatFS(vRebate, gAmtFmt) & _T("元") & ";"
                            vsp.AddTable(vFmt, , vSum)
                        End If

                        vTotal = vOrderAmt + vServiceAmt + vRebate
                        vSum = _T("總金額") & ":" & "#" & FormatFS(vTotal, gAmtFmt) & _T("元") & ";"
                        vsp.AddTable(vFmt, , vSum)
                    End If

                End If
            End If
            ' Each OrderRemark code row prints as one footer line, in Code order.
            vSQL = "Select * From xxCode Where CodeType = 'OrderRemark' Order By Code"
            If poFC Is Nothing Then
                rs = goFC.Execute(vSQL)
            Else
                rs = poFC.Execute(vSQL)
            End If

            If Not rs.EOF Then
                vsp.FontSize = 12
                vsp.FontBold = False
                vsp.CurrentY = vsp.CurrentY + 50
                Do While Not rs.EOF
                    vsp.Paragraph = "   " & rs("Dscp") & ""
                    rs.MoveNext()
                Loop
            End If

            ' This setting repeats the order PID at the bottom of the slip.
            If GetSetting("AP7", "KP", "chkPrintTableAgain", "") = "Y" Then
                vsp.CurrentY = vsp.CurrentY + 50
                vsp.Paragraph = " [" & _T("桌次") & ":" & pvOrderPID & "]"
            End If

            vsp.FontBold = True
            vsp.TextAlign = TextAlignSettings.taCenterMiddle
            vsp.FontSize = 10
            vsp.CurrentY = vsp.CurrentY + 100
            vsp.CurrentX = mvXLT + 50
            vsp.CtlText = mvSlipRemark & vbCrLf
            vsp.FontBold = False
            ' The date printed here is the global gOPDate, not vPOPDate.
            vsp.CtlText = "[" & gOPDate & "] " & vbCrLf
            ' EndDoc finishes the slip; the result turns True only after this call.
            vsp.EndDoc()

            PrintOrderS1 = True
        End If


' All exits meet here. Resume Next keeps anything in the exit path from raising an error back to
' the caller.
Err_Exit:
        On Error Resume Next
        Exit Function
' An error is logged under this routine's name, then control resumes at Err_Exit with the result
' still False.
ErrHand:
        ErrorSave("frmTM88_PrintOrderS1")
        Resume Err_Exit

        Resume Next
    End Function
End Class
