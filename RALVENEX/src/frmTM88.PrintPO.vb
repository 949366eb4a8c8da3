' Prints one customer order, or a shipping slip, through the form's VSPrinter control vsp, driven
' only by an order number. Print_POESC and Print_PO run the same steps in the same order. Each
' reads store parameters and picks the printer, then loads the header row from PO_H and lays out
' the title and the order, customer and delivery fields. It then builds a bordered four-column
' item table from PO_I rows in ListNo order, appends the store remark and prints. They share the
' form-level vSQL variable, the vsp control and the globals goFC, gCustName, gStoreID and gAmtFmt,
' and return True only once PrintDoc has been called.
Imports VSPrinter8Lib

Partial Public Class frmTM88
    Inherits System.Windows.Forms.Form

#Region "ESC 打印 (Printer Test)"

    '標準 ESC 格式打印
    Public Function Print_POESC(ByVal psOrderNo As String, Optional ByVal psType As String = "", Optional ByVal psPrinter As String = "")

        On Error GoTo ErrProc

        Dim sLogMsg As String
        Dim rsPOH, rsPOI As FitsRS
        Dim vPrintName As String
        Dim vMemo As String = ""
        Dim vFmt1, vFmt2 As String

        Dim vInvHead2 As String = ""
        Dim vInvHead3 As String = ""

        ' A failed parameter read is treated the same as an empty value, so the store heading
        ' lines below are simply skipped.
        If Not bmADODB.GetParamValue("InvHead2", vInvHead2, Nothing) Then vInvHead2 = ""
        If Not bmADODB.GetParamValue("InvHead3", vInvHead3, Nothing) Then vInvHead3 = ""

        ' With no InvHead2 parameter, the store ID is printed as the first heading line instead,
        ' so that line never comes out blank.
        If vInvHead2 = "" Then vInvHead2 = gStoreID

        Dim vTitle As String
        Dim Remark As String = ""

        Print_POESC = False

        ' BHQ0601Remark is a store-wide note, not part of the order. It is printed in brackets
        ' after the item table only when it is non-empty.
        If Not bmADODB.GetParamValue("BHQ0601Remark", vMemo, Nothing) Then vMemo = ""
        If vMemo <> "" Then Remark = vMemo

        vFmt1 = ""
        vFmt2 = ""

        '印表機
        If psPrinter = "" Then
            ' With no printer passed in, the name comes from the saved registry setting
            ' AP7/KP/CPrinter.
            vPrintName = GetSetting("AP7", "KP", "CPrinter")
        Else
            vPrintName = psPrinter
        End If
        ' If that printer is not installed, vsp.Device is left as it was, and the job goes to
        ' whatever device the control already had.
        If IsPrinterInstalled(vPrintName) Then
            vsp.Device = vPrintName
        End If

        sLogMsg = ""

        '讀取訂單資料...
        vSQL = "Select * From PO_H "
        ' QuotStr builds the quoted literal for the order number, and the query must return at
        ' least one row.
        vSQL = vSQL & " Where orderno = " & QuotStr(psOrderNo, False)
        rsPOH = goFC.Execute(vSQL, 0)
        ' A missing order is written to the application log and the function exits without
        ' starting a document, returning False.
        If rsPOH.EOF Then
            sLogMsg = _T("查不到訂單資料:" & psOrderNo, "")
            '寫入 LOG ...
            Call bmADODB.WriteAPLog(App.EXEName, "Print_PO", sLogMsg, Nothing)
            GoTo ExitProc
        End If

        With vsp
            .TableSep = "|;"
            .Orientation = OrientationSettings.orPortrait
            ' Everything from here until EndDoc is collected as one document; nothing reaches the
            ' printer before PrintDoc.
            .StartDoc()

            '標題
            .TextAlign = TextAlignSettings.taCenterMiddle
            .FontSize = 16
            .FontBold = True
            .Paragraph = gCustName
            ' Only a psType equal to the shipping-slip label prints that title alone. Any other
            ' value, including the empty default, prints the order title and then psType as its
            ' own line.
            If psType = _T("出貨單", "") Then
                vTitle = _T("出貨單", "")
                .Paragraph = vTitle
                .FontBold = False
                .TextAlign = TextAlignSettings.taLeftMiddle
                .FontSize = 12
            Else
                vTitle = _T("客戶訂單", "")
                .Paragraph = vTitle
                .FontBold = False
                .TextAlign = TextAlignSettings.taLeftMiddle
                .FontSize = 12
                .Paragraph = psType
            End If

            '單頭設定
            .FontBold = True
            .MarginLeft = 350
            .LineSpacing = 110
            .SpaceBefore = 60
            .FontSize = 11
            .FontBold = False
            .TextAlign = TextAlignSettings.taLeftMiddle
            If vInvHead2 <> "" Then .Paragraph = vInvHead2
            If vInvHead3 <> "" Then
                vTitle = _T("電話:", "") & vInvHead3
                .Paragraph = vTitle
            End If


            ' CurrentY is advanced by hand to leave vertical gaps between the store, order,
            ' customer and amount blocks: 200, then 150 three times, and 200 before the table.
            .CurrentY = .CurrentY + 200

            ' Appending "" turns each field into text, so an empty field prints as its label
            ' alone. These five lines, and the name, amount and remark lines, are printed even
            ' when empty.
            vTitle = _T("訂單編號:", "") & rsPOH("OrderNo") & ""
            .Paragraph = vTitle
            vTitle = _T("訂貨日期:", "") & rsPOH("OrderDate") & ""
            .Paragraph = vTitle
            vTitle = _T("交貨日期:", "") & rsPOH("ShipDate") & ""
            .Paragraph = vTitle
            ' Unlike the other labels, this one is used as written and does not go through _T.
            vTitle = "交貨時間:" & rsPOH("ShipTime") & ""
            .Paragraph = vTitle
            vTitle = _T("取貨方式:", "") & rsPOH("ShipTerm") & ""
            .Paragraph = vTitle


            .CurrentY = .CurrentY + 150
            vTitle = _T("客戶姓名:", "") & rsPOH("CustName") & ""
            .Paragraph = vTitle
            ' Phone, mobile, recipient, address, payment and invoice lines each appear only when
            ' the field has text, so blank fields leave no empty labelled line.
            vMemo = rsPOH("Tel1") & ""
            If vMemo <> "" Then
                vTitle = _T("電話: ", "") & vMemo
                .Paragraph = vTitle
            End If
            vMemo = rsPOH("Tel2") & ""
            If vMemo <> "" Then
                vTitle = _T("手機: ", "") & vMemo
                .Paragraph = vTitle
            End If

            .CurrentY = .CurrentY + 150
            vMemo = rsPOH("ShipCustName") & ""
            If vMemo <> "" Then
                vTitle = _T("收貨人:", "") & vMemo
                .Paragraph = vTitle
            End If
            vMemo = rsPOH("ShipAddr") & ""
            If vMemo <> "" Then
                vTitle = _T("收貨地址:", "") & vMemo
                .Paragraph = vTitle
            End If
            vMemo = rsPOH("ShipTel1") & ""
            If vMemo <> "" Then
                vTitle = _T("收貨人電話: ", "") & vMemo
                .Paragraph = vTitle
            End If
            vMemo = rsPOH("ShipTel2") & ""
            If vMemo <> "" Then
                vTitle = _T("收貨人手機: ", "") & vMemo
                .Paragraph = vTitle
            End If

            vMemo = rsPOH("PayType") & ""
            If vMemo <> "" Then
                vTitle = _T("付款別: ", "") & vMemo
                .Paragraph = vTitle
            End If
            vMemo = rsPOH("InvType") & ""
            If vMemo <> "" Then
                vTitle = _T("發票別:", "") & vMemo
                .Paragraph = vTitle
            End If

            .CurrentY = .CurrentY + 150
            ' Both the deposit and the total go through FormatFS with the shared gAmtFmt, so
            ' amounts match the format used elsewhere.
            vTitle = _T("訂金:", "") & FormatFS(rsPOH("PayedAmt") & "", gAmtFmt)
            .Paragraph = vTitle

            vTitle = _T("金額:", "") & FormatFS(rsPOH("Amt") & "", gAmtFmt)
            .Paragraph = vTitle

            vTitle = _T("備註:", "") & rsPOH("Remark") & ""
            .Paragraph = vTitle

            .MarginLeft = 300


            'Title
            .FontSize = 10
            .TableBorder = TableBorderSettings.tbAll
            ' Each column has an alignment marker and a width: left 1500, right 700 for price,
            ' centred 650 for quantity, left 800 for remark. That totals 3650 across the four
            ' columns, with the header text matching them cell for cell.
            vFmt1 = "<1500|>700|^650|<800;"
            vFmt2 = _T("品名|單價|數量|備註;", "")

            .CurrentY = .CurrentY + 200

            vTitle = ""
            .TextAlign = TextAlignSettings.taCenterMiddle
            .TableSep = "|;"


            ' The column titles go in as a single body row with a yellow shade, forming the
            ' visible header of the table.
            .AddTable(vFmt1, "", vFmt2, "", Color.Yellow, False)


            vSQL = "Select * From PO_I Where orderno = " & QuotStr(psOrderNo, False)
            vSQL = vSQL & " Order By ListNo "
            ' Items are read in ListNo order, and each row becomes one table row. An order with no
            ' items prints only the header row.
            rsPOI = goFC.Execute(vSQL, 0)
            While rsPOI.EOF = False

                Dim vSepPara() As String
                Dim vSepPara1 As String
                Dim vChar As String = ""
                Dim vRemark1 As String
                Dim vShortName As String = ""
                Dim ii As Integer
                Dim ItemName1, CU1, remark1, PriceCap1 As String

                vChar = ""

                ItemName1 = rsPOI("ItemName") & ""
                CU1 = ""
                remark1 = rsPOI("Remark") & ""
                PriceCap1 = rsPOI("PriceCap") & ""
                ' PriceCap, when present, is joined to the item name with a hyphen, for example
                ' "Tea" and "L" give "Tea-L".
                If PriceCap1 <> "" Then vShortName = ItemName1 & "-" & PriceCap1 Else vShortName = ItemName1

                vRemark1 = remark1

                If remark1 <> "" Then

                    '處理,前面拉到後面去...
                    vSepPara = Split(remark1, "/")
                    remark1 = ""
                    For ii = LBound(vSepPara) To UBound(vSepPara)
                        vSepPara1 = vSepPara(ii)
                        If vSepPara1 = "" Then GoTo NextItem

                        vChar = UCase(Mid(vSepPara1, 1, 1))
                        If vChar >= "A" And vChar <= "Z" Then
                            CU1 = CU1 & "/" & vSepPara1
                        Else
                            remark1 = remark1 & "/" & vSepPara1
                        End If
NextItem:
                    Next

                    If remark1 <> "" Then
                        ' Each piece was added with a leading "/", so dropping the first character
                        ' removes the extra separator.
                        remark1 = Mid(remark1, 2)
                    End If
                    If CU1 <> "" Then
                        CU1 = Mid(CU1, 2)
                    End If

                End If


                vTitle = ""
                vTitle = vTitle & vShortName & "|"
                vTitle = vTitle & rsPOI("Price") & "|"
                vTitle = vTitle & rsPOI("Qty") & "|"
                vTitle = vTitle & vRemark1 & ";"
                .AddTable(vFmt1, vFmt2, vTitle, "", "", True)
                rsPOI.MoveNext()
            End While

            If Remark <> "" Then
                .FontSize = 12
                .Paragraph = "[" & Remark & "]"
            End If

            ' EndDoc closes the page layout before PrintDoc sends it. Calling PrintDoc first would
            ' leave the document unfinished.
            .EndDoc()

            .PrintDoc()

        End With

        Print_POESC = True


ExitProc:
        On Error Resume Next
        Exit Function
ErrProc:
        Call ErrorProc("Print_POESC")
        Resume ExitProc

    End Function

#End Region

#Region "一般 (Printer Default)"

    '標準格式打印
    Public Function Print_PO(ByVal psOrderNo As String, Optional ByVal psType As String = "", Optional ByVal psPrinter As String = "")

        ' Print_PO uses the same error path as Print_POESC: ErrorProc is told "Print_PO", and the
        ' function exits through ExitProc.
        On Error GoTo ErrProc

        Dim sLogMsg As String
        Dim rsPOH, rsPOI As FitsRS
        Dim vPrintName As String
        Dim vMemo As String = ""
        Dim vFmt1, vFmt2 As String

        Dim vInvHead2 As String = ""
        Dim vInvHead3 As String = ""

        If Not bmADODB.GetParamValue("InvHead2", vInvHead2, Nothing) Then vInvHead2 = ""
        If Not bmADODB.GetParamValue("InvHead3", vInvHead3, Nothing) Then vInvHead3 = ""

        ' Falls back to the store ID as the first heading line, matching the ESC version.
        If vInvHead2 = "" Then vInvHead2 = gStoreID

        Dim vTitle As String
        Dim Remark As String = ""

        Print_PO = False

        If Not bmADODB.GetParamValue("BHQ0601Remark", vMemo, Nothing) Then vMemo = ""
        If vMemo <> "" Then Remark = vMemo

        vFmt1 = ""
        vFmt2 = ""

        '印表機
        If psPrinter = "" Then
            ' Reads the same saved printer setting, so both functions print to one device unless
            ' psPrinter is given.
            vPrintName = GetSetting("AP7", "KP", "CPrinter")
        Else
            vPrintName = psPrinter
        End If
        If IsPrinterInstalled(vPrintName) Then
            vsp.Device = vPrintName
        End If

        sLogMsg = ""

        '讀取訂單資料...
        vSQL = "Select * From PO_H "
        vSQL = vSQL & " Where orderno = " & QuotStr(psOrderNo, False)
        rsPOH = goFC.Execute(vSQL, 0)
        ' An order number with no PO_H row is logged and returns False before any page is started.
        If rsPOH.EOF Then
            sLogMsg = _T("查不到訂單資料:" & psOrderNo, "")
            '寫入 LOG ...
            Call bmADODB.WriteAPLog(App.EXEName, "Print_PO", sLogMsg, Nothing)
            GoTo ExitProc
        End If

        With vsp
            .TableSep = "|;"
            .Orientation = OrientationSettings.orPortrait
            .StartDoc()

            '標題
            .TextAlign = TextAlignSettings.taCenterMiddle
            .FontSize = 16
            .FontBold = True
            .Paragraph = gCustName
            ' The title choice matches the ESC version: the shipping-slip label alone, or the
            ' order title followed by psType.
            If psType = _T("出貨單", "") Then
                vTitle = _T("出貨單", "")
                .Paragraph = vTitle
                .FontBold = False
                .TextAlign = TextAlignSettings.taLeftMiddle
                .FontSize = 12
            Else
                vTitle = _T("客戶訂單", "")
                .Paragraph = vTitle
                .FontBold = False
                .TextAlign = TextAlignSettings.taLeftMiddle
                .FontSize = 12
                .Paragraph = psType
            End If

            '單頭設定
            .FontBold = True
            .MarginLeft = 350
            .LineSpacing = 110
            .SpaceBefore = 60
            .FontSize = 11
            .FontBold = False
            .TextAlign = TextAlignSettings.taLeftMiddle
            If vInvHead2 <> "" Then .Paragraph = vInvHead2
            If vInvHead3 <> "" Then
                vTitle = _T("電話:", "") & vInvHead3
                .Paragraph = vTitle
            End If


            ' These vertical gaps and the field order must stay in step with Print_POESC if both
            ' layouts are meant to look alike.
            .CurrentY = .CurrentY + 200

            vTitle = _T("訂單編號:", "") & rsPOH("OrderNo") & ""
            .Paragraph = vTitle
            vTitle = _T("訂貨日期:", "") & rsPOH("OrderDate") & ""
            .Paragraph = vTitle
            vTitle = _T("交貨日期:", "") & rsPOH("ShipDate") & ""
            .Paragraph = vTitle
            vTitle = "交貨時間:" & rsPOH("ShipTime") & ""
            .Paragraph = vTitle
            vTitle = _T("取貨方式:", "") & rsPOH("ShipTerm") & ""
            .Paragraph = vTitle


            .CurrentY = .CurrentY + 150
            vTitle = _T("客戶姓名:", "") & rsPOH("CustName") & ""
            .Paragraph = vTitle
            vMemo = rsPOH("Tel1") & ""
            If vMemo <> "" Then
                vTitle = _T("電話: ", "") & vMemo
                .Paragraph = vTitle
            End If
            vMemo = rsPOH("Tel2") & ""
            If vMemo <> "" Then
                vTitle = _T("手機: ", "") & vMemo
                .Paragraph = vTitle
            End If

            .CurrentY = .CurrentY + 150
            vMemo = rsPOH("ShipCustName") & ""
            If vMemo <> "" Then
                vTitle = _T("收貨人:", "") & vMemo
                .Paragraph = vTitle
            End If
            vMemo = rsPOH("ShipAddr") & ""
            If vMemo <> "" Then
                vTitle = _T("收貨地址:", "") & vMemo
                .Paragraph = vTitle
            End If
            vMemo = rsPOH("ShipTel1") & ""
            If vMemo <> "" Then
                vTitle = _T("收貨人電話: ", "") & vMemo
                .Paragraph = vTitle
            End If
            vMemo = rsPOH("ShipTel2") & ""
            If vMemo <> "" Then
                vTitle = _T("收貨人手機: ", "") & vMemo
                .Paragraph = vTitle
            End If

            vMemo = rsPOH("PayType") & ""
            If vMemo <> "" Then
                vTitle = _T("付款別: ", "") & vMemo
                .Paragraph = vTitle
            End If
            vMemo = rsPOH("InvType") & ""
            If vMemo <> "" Then
                vTitle = _T("發票別:", "") & vMemo
                .Paragraph = vTitle
            End If

            .CurrentY = .CurrentY + 150
            vTitle = _T("訂金:", "") & FormatFS(rsPOH("PayedAmt") & "", gAmtFmt)
            .Paragraph = vTitle

            vTitle = _T("金額:", "") & FormatFS(rsPOH("Amt") & "", gAmtFmt)
            .Paragraph = vTitle

            vTitle = _T("備註:", "") & rsPOH("Remark") & ""
            .Paragraph = vTitle

            .MarginLeft = 300


            'Title
            .FontSize = 10
            .TableBorder = TableBorderSettings.tbAll
            ' Column widths and alignment are identical to the ESC layout, so changing one table
            ' means changing both.
            vFmt1 = "<1500|>700|^650|<800;"
            vFmt2 = _T("品名|單價|數量|備註;", "")

            .CurrentY = .CurrentY + 200

            vTitle = ""
            .TextAlign = TextAlignSettings.taCenterMiddle
            .TableSep = "|;"


            .AddTable(vFmt1, "", vFmt2, "", Color.Yellow, False)


            vSQL = "Select * From PO_I Where orderno = " & QuotStr(psOrderNo, False)
            vSQL = vSQL & " Order By ListNo "
            rsPOI = goFC.Execute(vSQL, 0)
            ' The loop reads the next item only through MoveNext at the end of each pass.
            ' Returning early from inside it would stop the remaining rows from printing.
            While rsPOI.EOF = False

                Dim vSepPara() As String
                Dim vSepPara1 As String
                Dim vChar As String = ""
                Dim vRemark1 As String
                Dim vShortName As String = ""
                Dim ii As Integer
                Dim ItemName1, CU1, remark1, PriceCap1 As String

                vChar = ""

                ItemName1 = rsPOI("ItemName") & ""
                CU1 = ""
                remark1 = rsPOI("Remark") & ""
                PriceCap1 = rsPOI("PriceCap") & ""
                If PriceCap1 <> "" Then vShortName = ItemName1 & "-" & PriceCap1 Else vShortName = ItemName1

                vRemark1 = remark1

                If remark1 <> "" Then

                    '處理,前面拉到後面去...
                    vSepPara = Split(remark1, "/")
                    remark1 = ""
                    For ii = LBound(vSepPara) To UBound(vSepPara)
                        vSepPara1 = vSepPara(ii)
                        If vSepPara1 = "" Then GoTo NextItem

                        vChar = UCase(Mid(vSepPara1, 1, 1))
                        If vChar >= "A" And vChar <= "Z" Then
                            CU1 = CU1 & "/" & vSepPara1
                        Else
                            remark1 = remark1 & "/" & vSepPara1
                        End If
NextItem:
                    Next

                    If remark1 <> "" Then
                        remark1 = Mid(remark1, 2)
                    End If
                    If CU1 <> "" Then
                        CU1 = Mid(CU1, 2)
                    End If

                End If


                vTitle = ""
                vTitle = vTitle & vShortName & "|"
                vTitle = vTitle & rsPOI("Price") & "|"
                vTitle = vTitle & rsPOI("Qty") & "|"
                ' The row ends with ";", which closes it under the TableSep set above, and the
                ' remark cell again takes the unsplit text.
                vTitle = vTitle & vRemark1 & ";"
                .AddTable(vFmt1, vFmt2, vTitle, "", "", True)
                rsPOI.MoveNext()
            End While

            If Remark <> "" Then
                .FontSize = 12
                .Paragraph = "[" & Remark & "]"
            End If

            ' The document is finished first, and the function returns True only after PrintDoc
            ' has been reached without an error.
            .EndDoc()

            .PrintDoc()

        End With

        Print_PO = True


ExitProc:
        On Error Resume Next
        Exit Function
ErrProc:
        ' Errors are reported under the name Print_PO, and the function then leaves through
        ' ExitProc with its result still False.
        Call ErrorProc("Print_PO")
        Resume ExitProc

    End Function

#End Region

End Class
