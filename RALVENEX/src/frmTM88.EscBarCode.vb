' Turns a store code, check amount and check number into barcode content chosen by a type code,
' and sends it to a printer handle as command strings starting with Chr(29) through EscP_Text and
' EscP_Line. Each branch first sends height, width and text-position settings, then the barcode
' data, then an empty write. Only the CS8 branch reads the database, to total item quantities for
' the check. Any runtime error in either method goes to ErrorProc with a tag naming the routine.
' IsPrinterInstalled checks a printer name against the device list of vsp.
Imports System.Math
Partial Public Class frmTM88
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Prints nothing when pvBarCodeType matches none of the Case labels, because the Select has no
    ''' Case Else. Both the amount and the store code are taken as strings, so padding and
    ''' formatting below work on text.
    ''' </summary>
    Private Sub EscBarCode(phPrinter As IntPtr, pvBarCodeType As String, pvStoreCode As String, psCheckAmt As String, pvCheckNo As String)
        ' Any error, whether from the query, Mid or a printer write, jumps to ErrProc, so the
        ' commands already sent stay sent and the rest of the barcode is skipped.
        On Error GoTo ErrProc
        Dim I As Integer
        Dim rs As FitsRS
        Dim sSQL As String = ""
        Dim ret As String = ""
        Dim iOdd As String = ""
        Dim vAmt As Object
        Dim SumOdd As Integer
        Dim SumEven As Integer
        Dim sCode As String = ""
        Dim sSeq As Object
        Dim vQty As Object
        Dim vSeq As Object
        Dim vStore As Object

        vAmt = psCheckAmt

        vStore = pvStoreCode
        Select Case pvBarCodeType
            Case "CSA"
                ' Packs the store code to 6 characters, then the amount to 6 with zero fill, then
                ' a literal "0" that ends the barcode.
                sCode = FixLenLeft(vStore, 6) & FixLenRightWith0(vAmt, 6) & "0"
                ' The character after "h" carries the height value by its character code, so the
                ' "X" used by the SGB, SK and SKS branches asks for a taller barcode than "P".
                ret = Chr(29) & "h" & "P"
                EscP_Text(phPrinter, ret) '條碼高度
                ret = Chr(29) & "w" & Chr(1)
                EscP_Text(phPrinter, ret) '條碼寬度
                ret = Chr(29) & "H" & Chr(2)
                EscP_Text(phPrinter, ret) '條碼下方字行
                ret = Chr(29) & "f" & "1" '條碼密度
                EscP_Text(phPrinter, ret)
                ' In this form of the print command the data ends at Chr(0), so the content must
                ' not contain that character.
                ret = Chr(29) & "k" & Chr(4) & sCode & Chr(0)
                EscP_Text(phPrinter, ret) '條碼印表機編條碼
                ret = ""
                EscP_Text(phPrinter, ret) '換行指令
            Case "CS9"
                ret = Chr(29) & "h" & "P"
                EscP_Text(phPrinter, ret) '條碼高度
                ret = Chr(29) & "w" & Chr(2)
                EscP_Text(phPrinter, ret) '條碼寬度
                ret = Chr(29) & "H" & Chr(2)
                EscP_Text(phPrinter, ret) '條碼下方字行
                ret = Chr(29) & "f" & "1" '條碼密度
                EscP_Text(phPrinter, ret)
                ' Only the amount is encoded here, padded to at least seven digits; an amount of
                ' 123 becomes 0000123, and longer amounts keep all their digits.
                ret = Format(vAmt, "0000000")
                ret = Chr(29) & "k" & Chr(4) & ret & Chr(0)
                EscP_Text(phPrinter, ret) '條碼印表機編條碼
                ret = ""
                EscP_Text(phPrinter, ret) '換行指令
                ret = ""
                EscP_Text(phPrinter, ret) '換行指令
            Case "CS8"
                ret = Chr(29) & "h" & "P"
                EscP_Text(phPrinter, ret) '條碼高度
                ret = Chr(29) & "w" & Chr(2)
                EscP_Text(phPrinter, ret) '條碼寬度
                ret = Chr(29) & "H" & Chr(2)
                EscP_Text(phPrinter, ret) '條碼下方字行
                ' The quantity defaults to 1 before the query runs.
                vQty = 1
                vSQL = "SELECT sum(i.Qty) as Qty "
                vSQL = vSQL & " FROM ORDERI i "
                vSQL = vSQL & " WHERE i.RefCheckNo = " & QuotStr(pvCheckNo, False)
                vSQL = vSQL & "   AND i.Price >= 0 "
                ' A SUM with no matching rows still returns one row holding NULL, so rs.EOF is
                ' false and Val of the empty text gives 0. The default of 1 survives only if the
                ' recordset is empty. Rows with a negative price are left out of the total.
                rs = gCnt.Execute(vSQL)
                If Not rs.EOF Then
                    vQty = Val(rs!Qty & "")
                End If
                ' The content is "{A", the amount padded to four digits, a carriage return, then
                ' the quantity padded to three digits; amount 25 with quantity 3 gives "{A0025",
                ' Chr(13), "003".
                sCode = "{A" & Format(vAmt, "0000") & Chr(13) & Format(vQty, "000")
                ' This form of the print command sends the data length as a single character
                ' before the data instead of ending with Chr(0). The length is counted after
                ' formatting, so an amount longer than four digits still gets a matching length.
                ret = Chr(29) & "kI" & Chr(Len(sCode)) & sCode
                EscP_Text(phPrinter, ret) '條碼印表機編條碼I&後加十一個數字
                ret = ""
                EscP_Line(phPrinter, ret) '換行指令
            Case "SGB"
                ret = Chr(29) & "h" & "X"
                EscP_Text(phPrinter, ret) '條碼高度
                ret = Chr(29) & "w" & Chr(1)
                EscP_Text(phPrinter, ret) '條碼寬度
                ret = Chr(29) & "H" & Chr(2)
                EscP_Text(phPrinter, ret) '條碼下方字行
                ret = Chr(29) & "f" & "1" '條碼密度
                EscP_Text(phPrinter, ret)
                ' An empty store code is replaced by "000", so the content keeps the same "A+"
                ' prefix and layout with or without a store.
                If vStore = "" Then
                    sCode = "A+000" & FixLenRightWith0(vAmt, 6) & "000"
                Else
                    sCode = "A+" & vStore & FixLenRightWith0(vAmt, 6) & "000"
                End If
                ret = Chr(29) & "k" & Chr(4) & sCode & Chr(0) '條碼印表機編條碼
                EscP_Text(phPrinter, ret)
                ret = ""
                EscP_Line(phPrinter, ret) '換行指令
            Case "SG1"
                ret = Chr(29) & "h" & "X"
                EscP_Text(phPrinter, ret) '條碼高度
                ret = Chr(29) & "w" & Chr(1)
                EscP_Text(phPrinter, ret) '條碼寬度
                ret = Chr(29) & "H" & Chr(2)
                EscP_Text(phPrinter, ret) '條碼下方字行
                ret = Chr(29) & "f" & "1" '條碼密度
                EscP_Text(phPrinter, ret)
                ' Concatenating with "" first makes the result text even when the store code is
                ' empty.
                sCode = "" & vStore & FixLenRightWith0(vAmt, 5)
                ret = Chr(29) & "k" & Chr(4) & sCode & Chr(0) '條碼印表機編條碼
                EscP_Text(phPrinter, ret)
                ret = ""
                EscP_Line(phPrinter, ret) '換行指令

            Case "SCB"
                ret = Chr(29) & "h" & "P"
                EscP_Text(phPrinter, ret) '條碼高度
                ret = Chr(29) & "w" & Chr(2)
                EscP_Text(phPrinter, ret) '條碼寬度
                ret = Chr(29) & "H" & Chr(2)
                EscP_Text(phPrinter, ret) '條碼下方字行
                ret = Chr(29) & "f" & "1" '條碼密度
                EscP_Text(phPrinter, ret)
                ' This formatted amount is overwritten two lines later; the barcode carries the
                ' store code and a 6-wide amount.
                ret = Format(vAmt, "000000")
                sCode = vStore & FixLenRightWith0(vAmt, 6)
                ret = Chr(29) & "k" & Chr(4) & sCode & Chr(0)
                EscP_Text(phPrinter, ret)
                ret = ""
                EscP_Text(phPrinter, ret) '換行指令
                ret = ""
                EscP_Text(phPrinter, ret) '換行指令
            Case "TMC"
                ret = Chr(29) & "h" & "P"
                EscP_Text(phPrinter, ret) '條碼高度
                ret = Chr(29) & "w" & Chr(2)
                EscP_Text(phPrinter, ret) '條碼寬度
                ret = Chr(29) & "H" & Chr(2)
                EscP_Text(phPrinter, ret) '條碼下方字行
                ret = Chr(29) & "f" & "1" '條碼密度
                EscP_Text(phPrinter, ret)
                ret = Format(vAmt, "000000")
                ret = Chr(29) & "k" & Chr(4) & ret & Chr(0)
                EscP_Text(phPrinter, ret) '條碼印表機編條碼
                ret = ""
                EscP_Text(phPrinter, ret) '換行指令
                ret = ""
                EscP_Text(phPrinter, ret) '換行指令

            Case "SKM", "SK2", "SKA", "SK3" '店舖貨幣 Agent Barcode
                '   1) 條碼機器編號: 0(Store Code)
                '   2) 數值的長度為雙數.(補0後7碼)
                '   3) Barcode: Code 128 , 尺寸3,
                '   4) 人可閱: 否
                '   5) 設定條碼機器編號:
                '       前置碼: +
                '       餘數: 4
                '       最少碼數: 0
                '       最大碼數: 20
                '       字元集: 全字集
                '   6) 設定金額數值:
                '       前置碼 :A
                '       餘數: 1
                '       最少碼數:7
                '       最大碼數 :7
                '       字元集:0-9
                ret = Chr(29) & "h" & "X"
                EscP_Text(phPrinter, ret) '條碼高度
                ret = Chr(29) & "w" & Chr(1)
                EscP_Text(phPrinter, ret) '條碼寬度
                ret = Chr(29) & "H" & Chr(2)
                EscP_Text(phPrinter, ret) '條碼下方字行
                ret = Chr(29) & "f" & "1" '條碼密度
                EscP_Text(phPrinter, ret)

                ' The outer Case has already sent the shared settings, so this inner Select only
                ' picks the prefix; SKM and SK2 produce identical content.
                Select Case pvBarCodeType
                    Case "SKM", "SK2"
                        sCode = "A+" & vStore & FixLenRightWith0(vAmt, 7)
                    Case "SK3"
                        sCode = "K2" & vStore & FixLenRightWith0(vAmt, 7)
                    Case "SKA"
                        sCode = "" & vStore & FixLenRightWith0(vAmt, 7)
                End Select

                ret = Chr(29) & "k" & Chr(4) & sCode & Chr(0) '條碼印表機編條碼
                EscP_Text(phPrinter, ret)
                ret = ""
                EscP_Line(phPrinter, ret) '換行指令

            Case "SKB"
                '     1) 條碼機器編號: 0(Store Code)
                '   2) 數值的長度為雙數.(補0後7碼)
                '   3) Barcode: Code 128 , 尺寸3,
                '   4) 人可閱: 否
                '   5) 設定條碼機器編號:
                '       前置碼: +
                '       餘數: 4
                '       最少碼數: 0
                '       最大碼數: 20
                '       字元集: 全字集
                '     6) 設定金額數值:
                '       前置碼 :A
                '       餘數: 1
                '       最少碼數:7
                '       最大碼數 :7
                '       字元集:0-9
                ret = Chr(29) & "h" & "P"
                EscP_Text(phPrinter, ret) '條碼高度
                ret = Chr(29) & "w" & Chr(2)
                EscP_Text(phPrinter, ret) '條碼寬度
                ret = Chr(29) & "H" & Chr(2)
                EscP_Text(phPrinter, ret) '條碼下方字行
                ' Only the first seven characters of the store code are used, followed by a
                ' carriage return and the amount padded to four digits.
                sCode = "{A" & Mid(vStore, 1, 7) & Chr(13) & Format(vAmt, "0000")
                ret = Chr(29) & "kI" & Chr(Len(sCode)) & sCode
                EscP_Text(phPrinter, ret) '條碼印表機編條碼I&後加十三個數字
                ret = ""
                EscP_Line(phPrinter, ret) '換行指令

            Case "SKS"
                '    1) 條碼機器編號: 0(Store Code)
                '   2) 數值的長度為雙數.
                '   3) Barcode: Code 128 , 尺寸3,
                '   4) 人可閱: 否,
                '   5) 設定條碼機器編號:前置碼: +
                '       餘數: 3
                '       最少碼數: 0
                '       最大碼數: 20
                '       字元集: 全字集
                '   6) 設定金額數值:
                '       前置碼 : A
                '       餘數: 4
                '       最少碼數:5
                '       最大碼數 :5
                '       字元集:0-9
                ret = Chr(29) & "h" & "X"
                EscP_Text(phPrinter, ret) '條碼高度
                ret = Chr(29) & "w" & Chr(1)
                EscP_Text(phPrinter, ret) '條碼寬度
                ret = Chr(29) & "H" & Chr(2)
                EscP_Text(phPrinter, ret) '條碼下方字行
                ret = Chr(29) & "f" & "1" '條碼密度
                EscP_Text(phPrinter, ret)
                ' Only the amount, padded to at least five digits, is encoded; the store code is
                ' not used by this branch.
                sCode = Format(vAmt, "00000")

                ret = Chr(29) & "k" & Chr(4) & sCode & Chr(0) '條碼印表機編條碼
                EscP_Text(phPrinter, ret)
                ret = ""
                EscP_Line(phPrinter, ret) '換行指令
            Case "CS4"
                ' Builds a store, constant "01", amount and "00" string; the check digit below is
                ' computed over every character of it.
                sCode = FixLenRightWith0(vStore, 9) & "01" & FixLenRightWith0(vAmt, 6) & "00"
                SumOdd = 0 : SumEven = 0
                ' Odd positions count from 1, so the first, third and fifth characters go to
                ' SumOdd. Val of a non-digit character adds 0.
                For I = 1 To Len(sCode)
                    iOdd = Mid(sCode, I, 1)
                    If I Mod 2 = 1 Then
                        SumOdd = SumOdd + Val(iOdd)
                    Else
                        SumEven = SumEven + Val(iOdd)
                    End If
                Next
                ' The check digit is the absolute difference of the two sums, modulo 10; for
                ' "12345" the odd sum is 9, the even sum is 6, and the digit is 3.
                iOdd = Abs(SumOdd - SumEven) Mod 10
                sCode = sCode & iOdd

                ' The sequence number starts at character 9 when the check number contains "P",
                ' otherwise at character 7. A single leading non-digit left after that is dropped.
                ' With "ABCDEF12345" the result is "12345".
                If InStr(1, pvCheckNo, "P") > 0 Then
                    iOdd = Mid(pvCheckNo, 9)
                Else
                    iOdd = Mid(pvCheckNo, 7)
                End If
                If Not IsNumeric(Mid(iOdd, 1, 1)) Then
                    iOdd = Mid(iOdd, 2)
                End If

                ' Val stops at the first non-digit, so trailing letters are ignored, and text with
                ' no leading digits gives 0.
                vSeq = Val(iOdd)
                ' The second barcode joins the operating date as yyMMdd, the last two characters
                ' of gPOSID and the sequence padded to 8. A gPOSID shorter than two characters
                ' makes Mid raise an error, which ends in ErrProc before either barcode is
                ' printed.
                sSeq = Format(gOPDate, "yyMMdd") & Mid(gPOSID, Len(gPOSID) - 1, 2) & FixLenRightWith0(vSeq, 8)

                ret = Chr(29) & "h" & "P"
                EscP_Text(phPrinter, ret) '條碼高度
                ret = Chr(29) & "w" & Chr(1)
                EscP_Text(phPrinter, ret) '條碼寬度
                ret = Chr(29) & "H" & Chr(2)
                EscP_Text(phPrinter, ret) '條碼下方字行
                ret = Chr(29) & "f" & "1" '條碼密度
                EscP_Text(phPrinter, ret)
                ret = sCode
                ret = Chr(29) & "k" & Chr(4) & ret & Chr(0) '條碼印表機編條碼
                EscP_Text(phPrinter, ret)
                ret = ""
                EscP_Line(phPrinter, ret) '換行指令

                ' The sequence barcode reuses the settings sent for the first barcode and follows
                ' it after the EscP_Line call.
                ret = sSeq
                ret = Chr(29) & "k" & Chr(4) & ret & Chr(0) '條碼印表機編條碼
                EscP_Text(phPrinter, ret)

            Case "CS5"
                ret = Chr(29) & "h" & "P"
                EscP_Text(phPrinter, ret) '條碼高度
                ret = Chr(29) & "w" & Chr(2)
                EscP_Text(phPrinter, ret) '條碼寬度
                ret = Chr(29) & "H" & Chr(2)
                EscP_Text(phPrinter, ret) '條碼下方字行
                ret = Chr(29) & "f" & "1" '條碼密度
                EscP_Text(phPrinter, ret)
                ' The amount is padded to at least four digits and encoded on its own.
                ret = Format(vAmt, "0000")
                ret = Chr(29) & "k" & Chr(4) & ret & Chr(0)
                EscP_Text(phPrinter, ret)
                ret = ""
                EscP_Text(phPrinter, ret) '換行指令
                ret = ""
                EscP_Text(phPrinter, ret) '換行指令

            Case "CS7"
                '2) 數值的長度為雙數(不補0)
                '3) Barcode: Code 128 , 尺寸3,
                '4) 人可閱: 否
                '5) 設定條碼機器編號:
                '       前置碼: +
                '       餘數: 4
                '       最少碼數: 0
                '       最大碼數: 20
                '       字元集: 全字集
                sCode = "2" & FixLenRightWith0(vStore, 5) & FixLenRightWith0(vAmt, 6)
                SumOdd = 0 : SumEven = 0
                For I = 1 To Len(sCode)
                    iOdd = Mid(sCode, I, 1)
                    If I Mod 2 = 1 Then
                        SumOdd = SumOdd + Val(iOdd)
                    Else
                        SumEven = SumEven + Val(iOdd)
                    End If
                Next
                ' The weighted sum gives odd positions weight 1 and even positions weight 3. The
                ' digit is 10 minus the sum modulo 10, and 10 becomes 0. For "200123" this is
                ' 2+0+2 plus 3×(0+1+3), which is 16, giving 4.
                iOdd = (SumOdd + (SumEven * 3))
                iOdd = (iOdd Mod 10)
                iOdd = 10 - iOdd
                If iOdd = 10 Then iOdd = 0
                sCode = sCode & iOdd
                ret = Chr(29) & "h" & "P"
                EscP_Text(phPrinter, ret) '條碼高度
                ret = Chr(29) & "w" & Chr(1)
                EscP_Text(phPrinter, ret) '條碼寬度
                ret = Chr(29) & "H" & Chr(2)
                EscP_Text(phPrinter, ret) '條碼下方字行
                ret = Chr(29) & "f" & "1" '條碼密度
                EscP_Text(phPrinter, ret)
                ret = sCode
                ret = Chr(29) & "k" & Chr(4) & ret & Chr(0)
                EscP_Text(phPrinter, ret) '條碼印表機編條碼
        End Select
' Both the normal path and the error path leave through here. On Error Resume Next keeps the exit
' itself from raising again.
ExitProc:
        On Error Resume Next
        Exit Sub
ErrProc:
        ' Reports the error under a fixed routine tag, then jumps back to ExitProc so the method
        ' returns normally to its caller.
        ErrorProc("frmTM88II_EscBarCode")
        GoTo ExitProc
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns True only when some entry in the device list of vsp equals pvPrinter exactly, using
    ''' the default string comparison.
    ''' </summary>
    Public Function IsPrinterInstalled(pvPrinter As Object) As Object
        On Error GoTo ErrProc
        Dim I As Integer
        ' Set before the loop, so an error while reading the device list returns False unless a
        ' match was already found.
        IsPrinterInstalled = False
        ' Device indexes run from 0 to NDevices - 1. When the count is 0 the loop body never runs
        ' and the result stays False.
        For I = 0 To vsp.NDevices - 1
            If vsp.Devices(I) = pvPrinter Then
                IsPrinterInstalled = True
                ' Stops at the first match; later duplicates of the same name do not change the
                ' result.
                Exit For
            End If
        Next
ExitProc:
        On Error Resume Next
        Exit Function
ErrProc:
        ' An error while reading vsp is reported under this tag and the function still returns its
        ' current value.
        ErrorProc("IsPrinterInstalled")
        GoTo ExitProc
        Resume Next
    End Function
End Class
