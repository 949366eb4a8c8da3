' Prints a pack slip for the open lines of one order to the printer named by psPackPrinter, or
' hands the job to PrintPackESC when the AP7/KP setting PrintPackESC is "Y". PrintPack reads the
' ORDERH header and then the ORDERI lines, which mvSortByType can merge and group. It lays them
' out on the vsp printer control between StartDoc and EndDoc: a title block, one table row per
' line, an optional amount total, a per-department or item/portion summary, an optional customer
' block and two fixed remarks. The mv fields hold options and layout values that PrintPack only
' reads.
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Public Class frmTM88
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When "Y", the ORDERI query is replaced by a grouped one that merges identical lines and sums
    ''' their Qty and Amt.
    ''' </summary>
    Private mvSortByType As Object
    Private mvPrintPackRemark1 As Object
    Private mvPrintPackRemark2 As Object
    ''' <summary>
    ''' When "Y", the footer lists portions per RefKPType department instead of the item and portion
    ''' counts.
    ''' </summary>
    Private mvPackSumKPTYPE As Object
    ''' <summary>
    ''' mvXLT is the left edge and mvWidth the length of every rule line drawn across the slip.
    ''' </summary>
    Private mvXLT As Object
    Private mvWidth As Object

    ''' <summary>
    ''' Returns False when the header or the item rows cannot be read, True once the document has
    ''' been ended, or the result of PrintPackESC on the ESC path.
    ''' </summary>
    Function PrintPack(ByVal psOrderPID As String, ByVal psOrderTime As String, ByVal psPackPrinter As String) As Object
        ' Any runtime error goes to ErrHand, which resumes at the statement after the failing one,
        ' so printing can go on past an error and still reach the True result.
        On Error GoTo ErrHand
        Dim rs As FitsRS
        Dim sMsg As String = ""
        Dim vArea As String
        Dim vPrintPackESC As String = ""
        On Error GoTo ErrHand
        PrintPack = False
        Dim oORDERH As ORDERH
        Dim vItemAmt As Object
        Dim vNoBell As Object
        Dim vAddr1 As Object
        Dim vAddr2 As Object
        Dim vCustName As Object
        Dim vFmt As Object
        Dim vItemCount As Object
        Dim vItemName As Object
        Dim vItemType As Object
        Dim vRemark As Object
        Dim vPriceCap As Object

        vPrintPackESC = GetSetting("AP7", "KP", "PrintPackESC", "")
        If vPrintPackESC = "Y" Then
            PrintPack = PrintPackESC(psOrderPID, psOrderTime, psPackPrinter)
        Else
            vsp.Device = psPackPrinter
            ' NoBell "Y" sets vNoBell, which skips the control-font "C" written just before
            ' EndDoc.
            If GetSetting("AP7", "KP", "NoBell", "") = "Y" Then
                vNoBell = True
            Else
                vNoBell = False
            End If
            oORDERH = New ORDERH
            ' A header with a null OPDate is an open order; it must exist before anything is
            ' printed.
            vSQL = " SELECT *"
            vSQL = vSQL & " From ORDERH"
            vSQL = vSQL & " Where OPDate Is Null"
            vSQL = vSQL & "   AND OrderPID = " & QuotStr(psOrderPID, False)
            Dim sPrintPackAddr As String
            Dim vQty As Object
            Dim vItemRemark As Object
            Dim vCustRemark As Object
            Dim vAmt As Object
            Dim vSumQty As Object
            Dim vTel As Object
            Dim sDscp As String
            Dim sKPType As String
            rs = goFC.Execute(vSQL, 0)
            ' Leaving here happens before StartDoc, so no document is left open on the printer.
            If rs.EOF Then
                sMsg = _T("無法讀取點單資料", "") & psOrderPID
                WriteLog(sMsg)
                frmMsg.ShowMsg(sMsg, "", False)
                GoTo LeaveSub
            End If
            oORDERH.AreaNo = rs("AreaNo")
            oORDERH.CheckNo = rs("CheckNo")
            oORDERH.CustTotal = rs("CustTotal")
            oORDERH.OPDate = rs("OPDate")
            oORDERH.OrderDate = rs("OrderDate")
            oORDERH.OrderPID = rs("OrderPID")
            oORDERH.TblName = rs("TblName")
            oORDERH.TblNo = rs("TblNo")
            oORDERH.TblSeq = rs("TblSeq")
            oORDERH.UserID = rs("UserID")
            oORDERH.AreaNo = rs("AreaNo")
            ' Appending "" turns a database Null into an empty string, so the later comparisons
            ' with "" work on these fields.
            oORDERH.Remark = rs("Remark") & ""
            oORDERH.BillTime = rs("BillTime") & ""
            oORDERH.UserID = rs("UserID") & ""

            vSQL = " SELECT *"
            vSQL = vSQL & " From ORDERI"
            vSQL = vSQL & " Where OrderPID = " & QuotStr(psOrderPID, False)
            vSQL = vSQL & "   AND OPDate Is Null"
            If psOrderTime <> "" Then
                vSQL = vSQL & "   AND OrderTime = " & QuotStr(psOrderTime, False)
            End If
            ' When AreaNo is 90 or more, or TblNo is 0, every line is packed. Otherwise only lines
            ' whose ServType starts with 外 are kept, e.g. AreaNo 5 with TblNo 12 packs only the
            ' take-out lines of a dine-in table.
            If ValFS(oORDERH.AreaNo) >= 90 Or ValFS(oORDERH.TblNo) = 0 Then
            Else
                vSQL = vSQL & "   AND ServType like '" & _T("外", "") & "%' "
            End If
            vSQL = vSQL & "   ORDER BY ListNO"

            ' The grouped query replaces the one built above entirely, so its filters are repeated
            ' here. Its rows are ordered by store, type and menu item number, found by joining
            ' MenuItem on TypeNo and ItemName, rather than by ListNO.
            If mvSortByType = "Y" Then
                vSQL = "Select i.StoreID, i.TypeNo, mi.ItemNo, i.ItemName , i.ItemType ,  i.Price , i.PriceCap, i.ServType, i.RefKPType "
                vSQL = vSQL & " , i.OrderUserID , i.Remark , Sum(Qty) as Qty , sum(Amt) as Amt "
                vSQL = vSQL & " From ORDERI i Left Join MenuItem mi "
                vSQL = vSQL & "   On i.TypeNo = mi.TypeNo and i.Itemname = mi.ItemName "
                vSQL = vSQL & " WHERE i.OrderPID = " & QuotStr(psOrderPID, False)
                vSQL = vSQL & "   AND i.OPDate Is Null"
                If ValFS(oORDERH.AreaNo) >= 90 Or ValFS(oORDERH.TblNo) = 0 Then
                Else
                    vSQL = vSQL & "   AND ServType like '" & _T("外", "") & "%' "
                End If
                If psOrderTime <> "" Then
                    vSQL = vSQL & "   AND OrderTime = " & QuotStr(psOrderTime, False)
                End If
                vSQL = vSQL & " Group by i.StoreID, i.TypeNO, mi.ItemNo, i.ItemName , i.ItemType , i.Price , i.PriceCap, i.ServType, i.RefKPType, i.OrderUserID  , i.Remark"
                vSQL = vSQL & " Order By i.StoreID, i.TypeNO, mi.ItemNo, i.ItemName , i.ItemType , i.Price , i.PriceCap, i.ServType, i.RefKPType, i.OrderUserID  , i.Remark"
            End If
            rs = goFC.Execute(vSQL, 0)
            ' No matching lines (for example a dine-in order with no take-out items) logs the SQL
            ' and prints nothing.
            If rs.EOF Then
                sMsg = "SQL:" & vSQL
                WriteLog(sMsg)
                GoTo LeaveSub
            End If

            ' The area is the part of the order id before the first dash, e.g. "A12-003" gives
            ' InStr 4 and keeps 3 characters, "A12".
            vArea = LeftFS(psOrderPID, InStr(psOrderPID, "-") - 1)
            vsp.StartDoc()
            With vsp
                .TableSep = "#;"
                .SpaceBefore() = 50
                .LineSpacing() = 110
                .TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterMiddle
                .FontName() = "Arial"
                .CurrentX() = 500
                .FontSize() = 14
                .Paragraph() = "  " & _T("<打包單>", "")
                .CurrentX() = mvXLT + 200
                .CurrentY() = .CurrentY() + 100
                .FontBold() = True
                .FontSize() = 18
                ' With either option set, the large heading shows only the area and hides the
                ' sequence part of the order id.
                If msPrintNoSeqNo = "Y" Or gvHideTimeMark = "P" Then
                    .Paragraph() = vArea
                Else
                    .Paragraph() = psOrderPID
                End If
                .CurrentX() = mvXLT + 50
                .CurrentY() = .CurrentY() + 100
                .FontBold() = False
                .FontSize() = 12
                ' An empty psOrderTime marks a reprint, stamped with the current time. Otherwise
                ' the first five characters of the order time are shown, e.g. "12:34:56" becomes
                ' "12:34".
                If psOrderTime = "" Then
                    .CtlText() = _T("補印:", "") & "" & FormatFS(Now(), "HH:mm") & "  " & _T("人員:", "") & FixLenLeft(oORDERH.UserID, 6)
                Else
                    .CtlText() = _T("點單:", "") & "" & LeftFS(psOrderTime, 5) & "  " & _T("人員:", "") & FixLenLeft(oORDERH.UserID, 6)
                End If
                If ValFS(oORDERH.CustTotal) > 0 Then
                    .Paragraph = "  " & _T("客數:", "") & CStr(oORDERH.CustTotal)
                Else
                    .Paragraph = ""
                End If
                ' The order remark takes priority; BillTime is printed in its place only when the
                ' remark is empty.
                If oORDERH.Remark <> "" Then
                    .CurrentY() = .CurrentY() + 30
                    .FontSize() = 14
                    vRemark = "  [" & oORDERH.Remark & "]"
                    .Paragraph = vRemark
                ElseIf oORDERH.BillTime <> "" Then
                    .CurrentY() = .CurrentY() + 30
                    .FontSize() = 14
                    vRemark = "  [" & oORDERH.BillTime & "]"
                    .Paragraph = vRemark
                End If
                .CurrentY() = .CurrentY() + 50
                .DrawLine(mvXLT, .CurrentY(), mvXLT + mvWidth, .CurrentY())
                .FontSize() = 12
                .LineSpacing() = 110
                .SpaceBefore() = 70
                .TableBorder() = VSPrinter8Lib.TableBorderSettings.tbNone
                ' The column format is kept in vFmt and reused for every item row. The header
                ' text and each row must follow the same column order, quantity first when
                ' msKPAlertQty is "Y".
                If msKPAlertQty = "Y" Then
                    vFmt = "^900#<2700"
                    vRemark = _T("數量#      品名;", "")
                Else
                    vFmt = "<2700#>900"
                    vRemark = _T("      品名#數量;", "")
                End If
                .AddTable(vFmt, "", vRemark)
                .FontBold() = False
                .DrawLine(mvXLT, .CurrentY(), mvXLT + mvWidth, .CurrentY())
                .CurrentY() = .CurrentY() + 100

            End With 'vsp

            ' Items: ORDERI 明細
            vAmt = 0 : vItemCount = 0 : vSumQty = 0
            ' Each ORDERI row becomes one table row. vItemCount counts every row, and vSumQty
            ' counts portions by quantity.
            While rs.EOF <> True
                vItemName = rs("ItemName") & ""
                vItemType = rs("ItemType") & ""
                vQty = ValFS(rs("Qty") & "")
                vItemAmt = ValFS(rs("Amt") & "")
                vPriceCap = rs("PriceCap") & ""
                vItemRemark = rs("Remark") & ""
                vsp.TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterMiddle
                vsp.FontSize() = 14
                vsp.FontBold() = False
                ' Rows for every item type are counted here, so with rows S1 qty 2, A1 qty 1 and
                ' SX qty 2, vItemCount ends at 3 and vSumQty at 4.
                vItemCount = vItemCount + 1
                ' A1/AN and T1/TN rows are shown in parentheses and not added to the portion count
                ' in vSumQty. Every other type is counted by quantity.
                Select Case vItemType

                    Case "S1", "SN"
                        vSumQty = vSumQty + vQty
                    Case "S2", "SX"
                        vItemName = " -" & vItemName
                        vSumQty = vSumQty + vQty
                    Case "A1", "AN"
                        vItemName = " (" & vItemName & ")"
                    Case "T1", "TN"
                        vItemName = " (" & vItemName & ")"
                    Case Else
                        vSumQty = vSumQty + vQty

                End Select

                vRemark = ""
                ' A PriceCap is joined with a dash, e.g. "Beef" with "L" gives "Beef-L".
                If vPriceCap = "" Then
                    vRemark = vRemark & vItemName
                Else
                    vRemark = vRemark & vItemName & "-" & vPriceCap
                End If
                ' The 外帶 marker is stripped from the line remark, so a remark holding only that
                ' marker leaves no bracket at all.
                vItemRemark = Replace(vItemRemark, _T("外帶", ""), "")
                If vItemRemark <> "" Then
                    vRemark = vRemark & " [" & vItemRemark & "]"
                End If
                ' The cell order must match vFmt. The quantity comes first only when msKPAlertQty
                ' is "Y", e.g. "2#Beef-L;" instead of "Beef-L#2;".
                If msKPAlertQty = "Y" Then
                    vRemark = vQty & "#" & vRemark & ";"
                Else
                    vRemark = vRemark & "#" & vQty & ";"
                End If
                vsp.AddTable(vFmt, "", vRemark)
                ' vAmt sums the Amt of every printed row, including the parenthesised types, and
                ' is used only for the optional total.
                vAmt = vAmt + vItemAmt
                rs.MoveNext()
            End While
            vsp.DrawLine(mvXLT, vsp.CurrentY(), mvXLT + mvWidth, vsp.CurrentY())
            vAmt = TrimAmtFS(vAmt)
            If msPrintOrderTotal = "Y" Then
                vsp.CurrentY() = vsp.CurrentY() + 100
                vsp.FontSize() = 14
                vsp.FontBold() = True
                vsp.TableBorder() = VSPrinter8Lib.TableBorderSettings.tbNone
                vsp.TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterMiddle
                vFmt = ">1800#<1600;"
                vRemark = _T("點單金額:", "") & "#" & FormatFS(vAmt, gAmtFmt) & "" & ";"
                vsp.AddTable(vFmt, "", vRemark, "", "", True)
            End If
            vsp.FontSize() = 14
            vsp.FontBold() = False
            vsp.CurrentY() = vsp.CurrentY() + 150

            ' The per-department sums come from a separate query over the same order and time. It
            ' drops the A1/AN/T1/TN types, so they match the portions counted in the item loop.
            If mvPackSumKPTYPE = "Y" Then

                vSQL = " SELECT RefKPTYPE, sum(Qty) as SumQty "
                vSQL = vSQL & " From ORDERI"
                vSQL = vSQL & " Where OrderPID = " & QuotStr(psOrderPID, False)
                vSQL = vSQL & "   AND OPDate Is Null"
                If psOrderTime <> "" Then
                    vSQL = vSQL & "   AND OrderTime = " & QuotStr(psOrderTime, False)
                End If
                vSQL = vSQL & "   AND ItemType <> 'A1' "
                vSQL = vSQL & "   AND ItemType <> 'AN' "
                vSQL = vSQL & "   AND ItemType <> 'T1' "
                vSQL = vSQL & "   AND ItemType <> 'TN' "

                If ValFS(oORDERH.AreaNo) >= 90 Or ValFS(oORDERH.TblNo) = 0 Then
                Else
                    ' Here the take-out filter uses three exact ServType values rather than the
                    ' prefix match used for the item rows.
                    vSQL = vSQL & "   AND ServType in ( " & QuotStr(_T("外帶", ""), False) & ", " & QuotStr(_T("外賣", ""), False) & ", " & QuotStr(_T("外送", ""), False) & ") "
                End If

                vSQL = vSQL & "  Group By RefKPTYPE "
                rs = goFC.Execute(vSQL, 0)
                sKPType = "" : sDscp = ""
                While rs.EOF <> True
                    sKPType = rs("RefKPType") & ""
                    vSumQty = ValFS(rs("SumQTy") & "")
                    ' When no KPTYPE description is found, the raw code followed by 部門 is used as
                    ' the label.
                    If GetCodeDscp("KPTYPE", sKPType, sDscp, "", Nothing) = False Then
                        sDscp = sKPType & _T("部門", "")
                    End If
                    vRemark = "  " & sDscp & " : " & CStr(vSumQty) & _T("份", "")
                    vsp.Paragraph() = vRemark
                    rs.MoveNext()
                End While
                vsp.Paragraph() = FormatFS(System.DateTime.Now, "YYYY/MM/DD")
            Else
                ' Without the department summary, the footer shows the print time, the number of
                ' rows and the portion total from the item loop.
                vsp.Paragraph() = FormatFS(Now(), "MM/DD HH:mm") & " <" & _T("項", "") & CStr(vItemCount) & ", " & _T("份數:", "") & CStr(vSumQty) & "> "
            End If

            sPrintPackAddr = ""
            ' A missing PrintPackAddr parameter counts as "N"; any value found is upper-cased
            ' before the "Y" test.
            If goFC.GetParamValue("PrintPackAddr", sPrintPackAddr) = False Then
                sPrintPackAddr = "N"
            Else
                sPrintPackAddr = UCase(sPrintPackAddr)
            End If

            ' Area 99 never prints the customer block, whatever the parameter says.
            If ValFS(oORDERH.AreaNo) = 99 Then
                sPrintPackAddr = "N"
            End If
            If sPrintPackAddr = "Y" Then
                If ValFS(oORDERH.AreaNo) >= 91 Or LeftFS(vArea, 2) = _T("外送", "") Then
                    vTel = "" : vAddr1 = "" : vAddr2 = "" : vCustName = "" : vCustRemark = ""
                    ' For area 91 and above, the customer is looked up by name, using the area
                    ' text. For delivery areas below 91, the order remark is used as the customer
                    ' number.
                    If ValFS(oORDERH.AreaNo) >= 91 Then
                        vSQL = "Select Tel1 , BillAddr1 , BillAddr2, Remark1, Mobile From Cust "
                        vSQL = vSQL & " Where CustName = " & QuotStr(vArea, False)
                        rs = goFC.Execute(vSQL, 0)
                        If rs.EOF <> True Then
                            vCustName = vArea
                            vTel = rs("Tel1") & ""
                            ' Tel1 falls back to Mobile when Tel1 is empty.
                            If vTel = "" Then
                                vTel = rs("Mobile") & ""
                            End If
                            vAddr1 = rs("BillAddr1") & ""
                            vAddr2 = rs("BillAddr2") & ""
                            vCustRemark = rs("Remark1") & ""
                        End If
                    Else
                        vSQL = "Select CUSTNO, CUSTNAME, Tel1 , BillAddr1 , BillAddr2, Remark1 From Cust "
                        vSQL = vSQL & " Where CustNo = " & QuotStr(oORDERH.Remark, False)
                        rs = goFC.Execute(vSQL, 0)
                        If rs.EOF <> True Then
                            vCustName = rs("CustName") & ""
                            vTel = rs("CustNO") & ""
                            vAddr1 = rs("BillAddr1") & ""
                            vAddr2 = rs("BillAddr2") & ""
                            vCustRemark = rs("Remark1") & ""
                        End If
                    End If
                    ' The four customer lines are printed even when no customer row was found,
                    ' with empty values after the labels.
                    vsp.Paragraph = "."
                    vsp.Paragraph = _T("客戶", "") & ":" & vCustName
                    vsp.Paragraph = _T("電話", "") & ":" & vTel
                    vsp.Paragraph = _T("地址", "") & ":" & vAddr1 & "" & vAddr2
                    vsp.Paragraph = _T("備註", "") & ":" & vCustRemark
                End If
            End If
            vsp.FontSize() = 11

            ' Each of the two fixed pack remarks is printed only when it is non-empty.
            If mvPrintPackRemark1 <> "" Then
                vsp.Paragraph() = " " & mvPrintPackRemark1
            End If
            If mvPrintPackRemark2 <> "" Then
                vsp.Paragraph() = " " & mvPrintPackRemark2
            End If
            vsp.FontBold() = False
            If vNoBell = False Then
                vsp.FontSize() = 10
                vsp.FontName = "control"
                vsp.CtlText() = "C"
            End If
            vNoBell = True
            vsp.EndDoc()
            ' True is set only after EndDoc has sent the document to the printer.
            PrintPack = True
        End If
' On Error Resume Next here keeps any error in the exit path from re-entering ErrHand.
LeaveSub:
        On Error Resume Next
        Exit Function

ErrHand:
        ' ErrorProc is told which routine failed before execution resumes after the failing
        ' statement.
        ErrorProc("PrintPack")
        Resume Next
    End Function

End Class
