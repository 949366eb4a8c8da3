' Prints one kitchen slip on the vsp printer control for the order row that pRST currently points
' at, then pulls in the add-on rows that follow it. Fields are read from the current row and can
' be enriched from MENUITEM. The slip is then laid out in order: header, the item table, any
' add-on lines and a footer, and EndDoc sends it. The recordset cursor is shared with the caller,
' because the add-on scan advances it and leaves it on the last row it consumed. The form-level
' mvBELL_FLAG lets the bell command be sent only while it is False.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Public Class frmTM88
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Text placed between the slip number and the table label in the header when pvSplitCount is
    ''' zero or negative.
    ''' </summary>
    Dim mvTblPreFix As Object

#Region "2014-06-14 Counter 4"
    ''' <summary>
    ''' pRST must sit on the main item row. When pvSplitCount is above zero, the slip prints a
    ''' quantity of 1 and skips the add-on scan. pvCustTotal is printed only where the layout asks
    ''' for it. The function returns True when it runs to its end or hands off to the TK slip.
    ''' </summary>
    Function PrintKPortShortSize(ByRef pRST As FitsRS, pvPrintSNo As String, pvSplitCount As Integer, pvCustTotal As Integer, pvKPName As String) As Object
        On Error GoTo Err_Label
        Dim rs As FitsRS
        Dim aStr As String
        Dim sNo, sTbl, sOID, sOTime, aQty, bQty
        Dim aItem, aType, aCap, aCapTail, GType, aDelMark
        Dim aTypeNo, aKPPrice, aRefKPType, aRemark, aAmt, aQty1
        Dim aFmt
        PrintKPortShortSize = False
        sNo = pRST!RNo
        sOID = "" & pRST!OrderPID
        sTbl = "" & pRST!TblName
        sOTime = "" & pRST!OrderTime
        bQty = pRST!ListNo
        aItem = pRST!ItemName
        aType = pRST!ItemType
        ' Prefixing an empty string turns a null field into text before ValFS converts it, so a
        ' null Qty or Amt becomes a number instead of raising an error.
        aQty = ValFS("" & pRST!Qty)
        aCap = pRST!PriceCap
        aRemark = pRST!Remark
        aAmt = ValFS("" & pRST!Amt)
        aTypeNo = pRST!TypeNo
        aDelMark = "" & pRST!DelMark
        aKPPrice = ValFS("" & pRST!Price)
        aRefKPType = "" & pRST!RefKPType
        ' When both the row and the application are TK, the whole slip is handed to
        ' PrintKPortTKSlip and nothing below runs.
        If aRefKPType = "TK" And gvCustApp = "TK" Then
            PrintKPortTKSlip(pRST, pvPrintSNo, pvSplitCount, pvCustTotal, pvKPName)
            PrintKPortShortSize = True
            Exit Function
        End If

        ' If the item name already ends in ")", two specific cap values are cleared, so they are
        ' not added again later as "-cap" or as a quantity tail.
        If RightFS(aItem, 1) = ")" Then
            Select Case aCap
                Case _T("例", ""), _T("小", "")
                    aCap = ""
            End Select
        End If

        Dim aOUser
        Dim aTbl
        aOUser = "" & pRST!OrderUserID
        Dim aMenuRemark, aItemCode
        aMenuRemark = ""
        If mvKPPrintMenuRemark = "Y" Then
            ' Set types S2, SX and S3 are matched by item name alone, taking the first match in
            ' TypeNo order. Other types must match TypeNo as well. The remark found is appended to
            ' the printed item text.
            Select Case aType
                Case "S2", "SX", "S3"
                    vSQL = "Select * FROM MENUITEM"
                    vSQL = vSQL & " WHERE ItemName = " & QuotStr(aItem, False)
                    vSQL = vSQL & "  Order By TypeNo "
                    rs = goFC.Execute(vSQL)
                    If Not rs.EOF Then
                        aMenuRemark = "" & rs!Remark
                    End If
                Case Else
                    vSQL = "Select * FROM MENUITEM"
                    vSQL = vSQL & " WHERE TypeNo = " & aTypeNo
                    vSQL = vSQL & "   AND ItemName = " & QuotStr(aItem, False)
                    rs = goFC.Execute(vSQL)
                    If Not rs.EOF Then
                        aMenuRemark = "" & rs!Remark
                    End If
            End Select

        End If

        ' A non-empty ItemCode replaces the item name on the slip. Price, cap and remark are still
        ' added to it later.
        If gvKPPrintItemCode = "Y" Then
            vSQL = "Select * FROM MENUITEM"
            vSQL = vSQL & " WHERE TypeNo = " & aTypeNo
            vSQL = vSQL & "   AND ItemName = " & QuotStr(aItem, False)
            rs = goFC.Execute(vSQL)
            aItemCode = ""
            If Not rs.EOF Then
                aItemCode = "" & rs!ItemCode
                If aItemCode <> "" Then
                    aItem = aItemCode
                End If
            End If
        End If

        vsp.Preview = False

        ' The document name holds device, department, order ID and slip number, and it is written
        ' to the log after EndDoc.
        vsp.DocName = _T("[出單機_", "") & vsp.Device & "]" & _T("[部門_", "") & pvKPName & "]" & _T("[桌次_", "") & sOID & "]" & _T(" 菜條號: ", "") & pvPrintSNo

        vsp.StartDoc()
        vsp.SpaceBefore = 30
        vsp.LineSpacing = 110

        ' In red mode CurrentY is not set to mvSlipTopMargin, so the header starts wherever the
        ' red marker paragraph leaves it.
        If Me.mvChkPrintKPItemRED = "Y" Then
            vsp.TextAlign = VSPrinter8Lib.TextAlignSettings.taLeftTop
            vsp.FontBold = 0
            vsp.FontName = "8 cpi (RED)"
            vsp.FontSize = 7
            vsp.Paragraph = "<RED>"        '先讓機器自動走左(再走右), 重設寫入/讀取位置
            vsp.FontName = "Arial"
            vsp.FontSize = 16
            vsp.CurrentX = 0
        Else
            vsp.FontName = "Arial"
            vsp.TextAlign = VSPrinter8Lib.TextAlignSettings.taLeftTop
            vsp.FontBold = 0
            vsp.FontSize = 16
            vsp.CurrentX = 0
            vsp.CurrentY = mvSlipTopMargin
        End If

        '# 2014-04-25 HideTimeKPSysMark
        Select Case gvHideTimeMark
            ' Hide-time modes Y and P always show the table name. Otherwise msPrintNoSeqNo picks
            ' between the table name and the order ID.
            Case "Y", "P"
                aTbl = sTbl         '出原TableName
            Case Else
                If msPrintNoSeqNo = "Y" Then
                    aTbl = sTbl
                Else
                    aTbl = sOID       '出原OrderID
                End If
        End Select

        ' Example: department "K1", slip "12", split 2 and table "A3" give "K1-12-2  A3".
        If pvSplitCount > 0 Then
            aStr = pvKPName & "-" & pvPrintSNo & "-" & CStr(pvSplitCount) & "  " & aTbl
        Else
            aStr = pvKPName & "-" & pvPrintSNo & " " & mvTblPreFix & " " & aTbl     '2014-06-11 V7.2.1 add ;
        End If

        vsp.Text = aStr

        vsp.FontBold = 0
        vsp.TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterMiddle
        vsp.CurrentX = 0
        vsp.CurrentY = vsp.CurrentY + 420

        ' Return lines (quantity below zero) and rush lines (quantity zero) switch to the red
        ' font, unless red mode has already set up the red output.
        If aQty <= 0 Then
            If Me.mvChkPrintKPItemRED <> "Y" Then
                vsp.FontName = "8 cpi (RED)"
            End If
        End If

        '# ShowCustAppTitle 2015-06-23
        If gvCustApp = "SVCSE" Then
            vsp.FontSize = 12
            vsp.Paragraph = _T("點單時間: ", "") & sOTime
            Select Case "" & pRST!RefKPType
                Case "K3"
                Case Else
                    ' The print time shown is the order time plus 15 minutes, except on K3 rows,
                    ' which show only the order time.
                    vsp.Paragraph = _T("出單時間: ", "") & FormatFS(DateAdd("n", 15, sOTime), "HH:mm:ss")
            End Select
        Else
            If mvChkKPortItemTime = "Y" Then
                vsp.FontSize = 14
                aStr = _T("點單: ", "") & LeftFS(sOTime, 5)
                ' The customer count is added only when it is above zero.
                If ValFS(pvCustTotal) > 0 Then
                    aStr = aStr & "           客數: " & pvCustTotal
                End If
                vsp.Text = aStr & Chr(13) & Chr(10)
            Else
                vsp.FontSize = 9
                aStr = FixLenLeft(_T(" 點單: ", "") & aOUser, 20)
                aStr = aStr & _T("印單時間:", "") & FormatFS(Now(), "HH:mm:ss")
                vsp.Text = aStr & Chr(13) & Chr(10)
            End If
        End If

        If mvChkPrintKPremark = "Y" Then
            If mvHRemark <> "" Then
                vsp.FontSize = 10
                vsp.CurrentY = vsp.CurrentY + 30
                aStr = "   [" & mvHRemark & "]"
                vsp.Paragraph = aStr
            End If
        End If

        If mvChkPrintKPItemRED = "Y" Then
            ' In red mode a positive-quantity slip prints a blank line in a small font and then
            ' moves back 200 units. This resets the print head without using up slip length.
            If aQty > 0 Then
                vsp.FontName = "8 cpi"
                vsp.FontSize = 8
                vsp.Text = " " & Chr(13) & Chr(10)
                vsp.CurrentY = vsp.CurrentY - 200
                vsp.FontName = "Arial"
            End If
        End If

        vsp.CurrentY = vsp.CurrentY + 20
        If aRemark <> "" Then
            aRemark = " <" & aRemark & ">"
        End If

        vsp.FontBold = 1
        vsp.FontSize = mvKPItemFontSize
        vsp.TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterMiddle
        ' There are two columns: the item is left-aligned at width 2800 and the quantity is
        ' centred at width 850.
        aFmt = "<2800|^850;"
        vsp.TableBorder = VSPrinter8Lib.TableBorderSettings.tbTopBottom

        vsp.SpaceBefore = 30
        vsp.LineSpacing = 110
        aCapTail = ""
        ' With the cap-tail option on, the cap is printed after the quantity in a wider quantity
        ' column. With it off, the cap is joined to the name as "name-cap".
        If Me.mvKPPriceCapTail = "Y" Then
            aFmt = "<2750|^900;"       '初爐2.0加大至900
            If aCap <> "" Then
                aCapTail = aCap
            End If
        Else
            If aCap <> "" Then
                aItem = aItem & "-" & aCap
            End If
        End If

        ' The unit price is put in brackets after the name for one specific cap value, or for
        ' every item when gvKPPrintPrice is Y.
        If aCap = _T("時價", "") Or gvKPPrintPrice = "Y" Then
            aItem = aItem & "(" & aKPPrice & ")"
        End If
        aItem = aItem & aMenuRemark & ""
        ' A zero amount together with DelMark F adds a marker to the item text.
        If aAmt = 0 And UCase(aDelMark) = "F" Then
            aItem = aItem & _T("[招待]", "")
        End If
        ' A negative quantity prints with markers and still goes on to scan add-ons. A zero
        ' quantity prints a rush line and jumps to the footer. A positive split slip prints
        ' quantity 1 and jumps to the footer. A positive unsplit slip prints the real quantity and
        ' goes on to scan add-ons.
        Select Case aQty
            Case Is < 0
                aStr = _T("[退]", "") & aItem & " " & aRemark & " " & aQty & aCapTail & _T("|[退];", "")
                vsp.AddTable(aFmt, "", aStr)
            Case 0
                aStr = _T("[快]", "") & aItem & aRemark & _T("|快上;", "")
                vsp.AddTable(aFmt, "", aStr)
                GoTo Exit_Label
            Case Is > 0
                If pvSplitCount > 0 Then
                    aStr = aItem & aRemark & "|" & "1" & aCapTail & ";"
                    vsp.AddTable(aFmt, "", aStr)
                    GoTo Exit_Label
                Else
                    aStr = aItem & aRemark & "|" & aQty & aCapTail & ";"
                    '2013-04-03
                    vsp.AddTable(aFmt, "", aStr)
                End If

        End Select


        ' An add-on row printed as a main item has no add-ons of its own. For any other type, the
        ' following rows are consumed while they are A1, T1, AN or TN.
        Select Case aType
            Case "A1", "T1", "AN", "TN"
                '# Do Nothing because A1 have been printed
            Case Else
                Dim aStr1, aNo
                aStr1 = ""
                Do While Not pRST.EOF
                    pRST.MoveNext()
                    If pRST.EOF Then
                        ' At the end of the recordset the cursor goes back to the last row, so the
                        ' caller's next MoveNext reaches EOF again instead of failing.
                        pRST.MoveLast() '# Move back to previous record
                        Exit Do
                    End If
                    GType = "" & pRST!ItemType
                    Select Case GType
                        Case "A1", "T1", "AN", "TN" '# Check A1, T1, AN, TN Only
                            aNo = ValFS("" & pRST!RNo)
                            aQty1 = ValFS("" & pRST!Qty)
                            aCap = "" & pRST!Remark
                            If aCap <> "" Then
                                aCap = "-" & aCap
                            End If
                            ' Example: add-on "Egg", quantity 2, no remark. In line mode it prints
                            ' "Egg*2 " on its own line. Otherwise "/Egg*2" is appended to the
                            ' running text. A quantity of 1 prints no count.
                            If mvKPSlipA1Line = "Y" Then
                                If aQty1 > 1 Then
                                    aQty1 = "*" & aQty1
                                Else
                                    aQty1 = "" '2012-01-30
                                End If
                                If aStr1 = "" Then
                                    aStr1 = pRST!ItemName & aQty1 & " " & aCap
                                Else
                                    aStr1 = aStr1 & Chr(13) & Chr(10) & pRST!ItemName & aQty1 & " " & aCap
                                End If

                            Else
                                If aQty1 > 1 Then
                                    aStr1 = aStr1 & "/" & pRST!ItemName & "*" & aQty1 & aCap
                                Else
                                    aStr1 = aStr1 & "/" & pRST!ItemName & aCap
                                End If
                            End If

                            '2012-01-11 To Flag Kitchen Slipped         '2012-02-15 Remark ' X Ticket - Not Print KitchenCode
                            If LeftFS(pvPrintSNo, 1) <> _T("補", "") Then
                                vSQL = "UPDATE ORDERI SET KSMark = " & QuotStr(pvPrintSNo, False)
                                vSQL = vSQL & " WHERE RNo = " & ValFS(aNo)
                                goFC.Execute(vSQL, vRecAffected)
                            End If
                        Case Else
                            ' The first row that is not an add-on is stepped back over, so the
                            ' caller's next MoveNext lands on it.
                            pRST.MovePrevious()
                            Exit Do
                    End Select
                Loop
                If aStr1 <> "" Then
                    ' The narrow empty first column indents the add-on text under the item.
                    vsp.AddTable("150|3500;", "", "|" & aStr1 & ";")
                End If
        End Select

Exit_Label:
        vsp.FontName = "Arial"

        vsp.FontBold = 0
        ' The footer is pushed down to at least mvKPSlipMinLen, so short slips keep a minimum
        ' length.
        If vsp.CurrentY <= mvKPSlipMinLen Then
            vsp.CurrentY = mvKPSlipMinLen
        End If

        If mvChkKPortItemTime = "Y" Then
            vsp.FontSize = 10
            aStr = " (" & gOPDate & _T(")  [人員: ", "") & aOUser & "]"
            vsp.Text = aStr
        Else
            vsp.FontSize = 10
            aStr = " (" & gOPDate & _T(")  [客數: ", "") & pvCustTotal & "]"
            vsp.Text = aStr       '如果用vps.paragraph會因加大時(mvkpitemfontsize)我所在位置不變, 使桌號堆在客數上, 無法看見
        End If
        ' The table name is repeated in a larger bold font, after a blank paragraph and a gap of
        ' 300.
        If mvKPAddTblName = "Y" Then
            vsp.FontSize = mvKPItemFontSize + 2
            vsp.FontBold = 1

            vsp.Paragraph = ""

            vsp.CurrentY = vsp.CurrentY + 300

            aStr = _T("   桌: ", "") & sTbl
            vsp.Paragraph = aStr
        End If

        ' The bell command goes out in the control font only while the form flag is False. Nothing
        ' here sets the flag back to False.
        If mvBELL_FLAG = False Then
            vsp.FontName = "control"
            vsp.Text = "C" 'epson Cash Bell
            DoEvents()
            mvBELL_FLAG = True 'but only once
        End If

        vsp.EndDoc()
        ' DocName is logged before it is reset to the executable name.
        If mvLogMode = "Y" Then
            sMsg = vsp.DocName
            WriteLog(sMsg, vsp.Device & ".log")
        End If
        vsp.DocName = App.EXEName
        PrintKPortShortSize = True
        On Error Resume Next
        Exit Function

Err_Label:
        ' The error is recorded and execution goes on at the statement after the one that failed.
        ' The slip can still be finished and the function can still return True.
        ErrorSave("PrintKPortShortSize", "")
        Resume Next
    End Function
#End Region
End Class
