Option Strict Off
Option Explicit On

''' <summary>
''' The invoice of one paid check: PrintInv takes NextInvNo, writes the INVOICE row (and, with
''' e-invoicing on, the InvE row and the ADD file InvPost uploads), moves NextInvNo on and prints
''' the invoice on the invoice printer (BK3\IP InvPrintPort).
''' </summary>
Public Class BKInvoice

    Dim _checkNo As String = ""
    Dim _bNo As String = ""
    Dim _cardNo As String = ""
    Dim _vipNo As String = ""
    Dim _procMsg As String = ""
    Dim _errorMsg As String = ""

    Private msPrinter As String = ""
    Private mhPrinter As IntPtr = IntPtr.Zero

    Property CheckNo As String
        Get
            Return _checkNo
        End Get
        Set(value As String)
            _checkNo = value
        End Set
    End Property
    ''' <summary>The buyer's tax id; "" for none.</summary>
    Property BNo As String
        Get
            Return _bNo
        End Get
        Set(value As String)
            _bNo = value
        End Set
    End Property
    ''' <summary>Kept in INVOICE.Remark as "C/N:" and the number.</summary>
    Property CardNo As String
        Get
            Return _cardNo
        End Get
        Set(value As String)
            _cardNo = value
        End Set
    End Property
    Property VIPNo As String
        Get
            Return _vipNo
        End Get
        Set(value As String)
            _vipNo = value
        End Set
    End Property
    ''' <summary>Printed under the total in brackets (the change message).</summary>
    Property ProcMsg As String
        Get
            Return _procMsg
        End Get
        Set(value As String)
            _procMsg = value
        End Set
    End Property
    ''' <summary>Why the last PrintInv returned False.</summary>
    ReadOnly Property ErrorMsg As String
        Get
            Return _errorMsg
        End Get
    End Property

    ''' <summary>
    ''' Issues and prints the invoice of CheckNo. Nothing is issued when the number is missing,
    ''' out of range or already used, the check is not found or the printer won't open. After the
    ''' last number of the range NextInvNo is left empty (the caller then runs ChangeNextInvNo).
    ''' </summary>
    Public Function PrintInv() As Boolean
        On Error GoTo ErrorHandler
        PrintInv = False
        _errorMsg = ""
        Dim lsSql As String
        Dim loRS As FitsRS
        Dim lbTrans As Boolean = False
        Dim liRec As Integer = 0
        Dim lbInvE As Boolean = (gvInvE = "Y")
        Dim lsInvNo As String = GetSetting("BK3", "IP", "NextInvNo", "")
        Dim lsMaxInvNo As String = GetSetting("BK3", "IP", "MaxInvNo", "")
        Dim lsSeller As String = GetSetting("BK3", "IP", "BNO", "")
        Dim lvDate As Object = ""

        If lbInvE And lsInvNo = "" Then
            ' The range ran out earlier and InvPost may have brought the next one since.
            ChangeNextInvNo()
            lsInvNo = GetSetting("BK3", "IP", "NextInvNo", "")
            lsMaxInvNo = GetSetting("BK3", "IP", "MaxInvNo", "")
        End If
        If Len(lsInvNo) <> 10 Then
            _errorMsg = _T("發票號碼已用完或未設定", "")
            GoTo Exit0
        End If
        If lbInvE Then
            If LeftFS(lsInvNo, 2) <> LeftFS(lsMaxInvNo, 2) Or ValFS(Mid(lsInvNo, 3)) > ValFS(Mid(lsMaxInvNo, 3)) Then
                _errorMsg = _T("發票號碼超出區間:", "") & lsInvNo & "/" & lsMaxInvNo
                GoTo Exit0
            End If
        End If
        If CheckNextNoDup(lsInvNo, lvDate) Then
            _errorMsg = _T("發票號碼重覆:", "") & lsInvNo & ", " & lvDate
            GoTo Exit0
        End If

        ' The check and its items.
        lsSql = "SELECT * FROM OCHECK"
        lsSql &= " WHERE CheckNo = ?"
        loRS = goFC.ExecuteParam(lsSql, 0, _checkNo)
        If loRS.EOF Then
            _errorMsg = _T("無法讀取帳單資料:", "") & _checkNo
            GoTo Exit0
        End If
        Dim ldeTotal As Decimal = ValFS(loRS("CheckAmt"))
        Dim ldeDiscount As Decimal = ValFS(loRS("Discount"))
        Dim lsPayType As String = loRS("PayType") & ""
        Dim lsOPDate As String = loRS("OPDate") & ""
        If lsOPDate = "" Then lsOPDate = gOPDate

        ' Each item: name, quantity, unit price, amount, "NT" for a tax-free item.
        Dim loItems As New List(Of String())
        Dim ldeFree As Decimal = 0
        lsSql = "SELECT * FROM ORDERI"
        lsSql &= " WHERE RefCheckNo = ?"
        lsSql &= " ORDER BY OrderPID, OrderTime, ListNo"
        loRS = goFC.ExecuteParam(lsSql, 0, _checkNo)
        Do While Not loRS.EOF
            If ValFS(loRS("Amt")) <> 0 Then
                Dim lsMark As String = ""
                If loRS("ItemType") & "" = "NT" Then
                    lsMark = "NT"
                    ldeFree += ValFS(loRS("Amt"))
                End If
                loItems.Add(New String() {Replace(loRS("ItemName") & "", ":", " "), CStr(ValFS(loRS("Qty"))), CStr(ValFS(loRS("Price"))), CStr(ValFS(loRS("Amt"))), lsMark})
            End If
            loRS.MoveNext()
        Loop
        If ldeDiscount <> 0 Then
            loItems.Add(New String() {_T("折扣", ""), "1", CStr(-ldeDiscount), CStr(-ldeDiscount), ""})
        End If

        ' A buyer with a tax id gets the 5% tax shown apart; otherwise the sale holds the tax.
        Dim ldeSale As Decimal = ldeTotal - ldeFree
        Dim ldeTax As Decimal = 0
        If _bNo <> "" Then
            ldeSale = Math.Round((ldeTotal - ldeFree) / 1.05D, 0, MidpointRounding.AwayFromZero)
            ldeTax = ldeTotal - ldeFree - ldeSale
        End If
        Dim lsRandom As String = ""
        If lbInvE Then
            Randomize()
            lsRandom = Format(Int(Rnd() * 10000), "0000")
        End If

        msPrinter = GetSetting("BK3", "IP", "InvPrintPort", "")
        If Not EP_Open(msPrinter, mhPrinter) Then
            mhPrinter = IntPtr.Zero
            _errorMsg = _T("無法開啟發票機:", "") & msPrinter
            GoTo Exit0
        End If

        Dim ldNow As Date = Now
        Dim lsInvDate As String = Format(ldNow, gCalendar)
        Dim lsInvTime As String = Format(ldNow, "HH:mm:ss")
        goFC.BeginTrans()
        lbTrans = True
        lsSql = "INSERT INTO INVOICE (InvNo, InvDate, OPDate, CheckNo, BNo, InvAmt, Remark, VIPNo, DelMark, POSID, UserID)"
        lsSql &= " VALUES (?, ?, ?, ?, ?, ?, ?, ?, '', ?, ?)"
        goFC.ExecuteParam(lsSql, liRec, lsInvNo, lsInvDate, lsOPDate, _checkNo, _bNo, CStr(ldeTotal), _
            If(_cardNo = "", "", "C/N:" & _cardNo), _vipNo, gPOSID, gUserID)
        If liRec < 1 Then
            _errorMsg = _T("新增發票失敗:", "") & lsInvNo
            GoTo Exit0
        End If
        If lbInvE Then
            lsSql = "INSERT INTO InvE (InvNo, InvDate, InvTime, OPDate, CheckNo, BuyerID, RandomNo, SaleAmt, TaxAmt, FreeAmt, TotalAmt)"
            lsSql &= " VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
            liRec = 0
            goFC.ExecuteParam(lsSql, liRec, lsInvNo, lsInvDate, lsInvTime, lsOPDate, _checkNo, _bNo, lsRandom, _
                CStr(ldeSale), CStr(ldeTax), CStr(ldeFree), CStr(ldeTotal))
            If liRec < 1 Then
                _errorMsg = _T("新增電子發票失敗:", "") & lsInvNo
                GoTo Exit0
            End If
        End If
        goFC.CommitTrans()
        lbTrans = False

        ' The number is used now, whatever happens to the file or the printout.
        Dim lsNext As String = NextInvNoOf(lsInvNo)
        If lbInvE And ValFS(Mid(lsNext, 3)) > ValFS(Mid(lsMaxInvNo, 3)) Then
            lsNext = ""
        End If
        SaveSetting("BK3", "IP", "NextInvNo", lsNext)
        WriteLog("PrintInv: " & lsInvNo & " " & _checkNo & " " & ldeTotal & ", NextInvNo=" & lsNext)

        If lbInvE Then
            ' The header's date reads yyyy-MM-dd; InvPost turns it into yyyy/MM/dd.
            Dim lsText As String = Format(ldNow, "yyyy-MM-dd") & "," & lsInvTime & "," & _checkNo & "," & _bNo
            lsText &= ",,," & lsRandom & "," & CStr(ldeSale) & "," & CStr(ldeTax) & "," & CStr(ldeTotal)
            lsText &= "," & If(lsPayType = "", "1", lsPayType) & ",,," & CStr(ldeFree)
            For Each laItem As String() In loItems
                lsText &= vbCrLf & laItem(0) & ":" & laItem(1) & ":" & laItem(2) & If(laItem(4) = "", "", ":" & laItem(4))
            Next
            WriteInvFile(lsText, If(lsSeller = "", "", lsSeller & "_") & lsInvNo & ".txt")
        End If

        PrintText(lbInvE, lsInvNo, ldNow, lsRandom, lsSeller, ldeTotal, ldeSale, ldeTax, loItems)
        PrintInv = True
Exit0:
        On Error Resume Next
        If lbTrans Then goFC.RollbackTrans()
        If mhPrinter <> IntPtr.Zero Then EP_Close(msPrinter, mhPrinter)
        mhPrinter = IntPtr.Zero
        Exit Function
ErrorHandler:
        _errorMsg = Err.Description
        ErrorSave("BKInvoice.PrintInv", _checkNo)
        Resume Exit0
        Resume Next
    End Function

    ''' <summary>
    ''' Writes InvE_Dir\ADD\psName as InvPost reads it (the system's ANSI code page), first as .tmp
    ''' so InvPost never sends half a file, with a copy in InvE_BakDir when that is set.
    ''' </summary>
    Private Sub WriteInvFile(ByVal psText As String, ByVal psName As String)
        Dim lsDir As String = AddBackslash(GetSetting("BK3", "IP", "InvE_Dir", ""), "\") & "ADD\"
        Dim lsBakDir As String = GetSetting("BK3", "IP", "InvE_BakDir", "")
        Dim lsTmp As String = lsDir & GetFileNameNoExt(psName) & ".tmp"
        If Not DirExists(lsDir) Then IO.Directory.CreateDirectory(lsDir)
        WriteText(psText, lsTmp, System.Text.Encoding.Default)
        If lsBakDir <> "" Then
            lsBakDir = AddBackslash(lsBakDir, "\")
            If Not DirExists(lsBakDir) Then IO.Directory.CreateDirectory(lsBakDir)
            IO.File.Copy(lsTmp, lsBakDir & psName, True)
        End If
        If FileExists(lsDir & psName) Then IO.File.Delete(lsDir & psName)
        IO.File.Move(lsTmp, lsDir & psName)
    End Sub

    ''' <summary>
    ''' The printout in the receipts' ESC/POS layout, 28 columns: title, term, number, date, random
    ''' code, seller and buyer, items, total.
    ''' </summary>
    Private Sub PrintText(ByVal pbInvE As Boolean, ByVal psInvNo As String, ByVal pdNow As Date, ByVal psRandom As String, _
        ByVal psSeller As String, ByVal pdeTotal As Decimal, ByVal pdeSale As Decimal, ByVal pdeTax As Decimal, ByVal poItems As List(Of String()))
        Dim lsLine As String
        ' The term is the one the number was taken for (the operating date's).
        Dim ldTerm As Date = InvOPDate()
        Dim liMonth As Integer = ((Month(ldTerm) - 1) \ 2) * 2 + 1
        Put(Chr(&H1B) & "@")
        Put(Chr(&H1B) & "a" & Chr(1))
        Put(Chr(&H1B) & "!" & "0")
        Put(Chr(&H1C) & "!" & Chr(12))
        If pbInvE Then
            Put(_T("電子發票證明聯", "") & vbCrLf)
        Else
            Put(_T("統一發票", "") & vbCrLf)
        End If
        Put(CStr(Year(ldTerm) - 1911) & _T("年", "") & Format(liMonth, "00") & "-" & Format(liMonth + 1, "00") & _T("月", "") & vbCrLf)
        Put(LeftFS(psInvNo, 2) & "-" & Mid(psInvNo, 3) & vbCrLf)
        Put(Chr(&H1B) & "!" & Chr(0))
        Put(Chr(&H1C) & "!" & Chr(0))
        Put(Chr(&H1B) & "a" & Chr(0))
        Put(Format(pdNow, "yyyy-MM-dd HH:mm:ss") & vbCrLf)
        If pbInvE Then
            Put(_T("隨機碼", "") & ":" & psRandom & "    " & _T("總計", "") & ":" & FormatFS(pdeTotal, gAmtFmt) & vbCrLf)
        End If
        lsLine = _T("賣方", "") & ":" & psSeller
        If _bNo <> "" Then lsLine &= "  " & _T("買方", "") & ":" & _bNo
        Put(lsLine & vbCrLf)
        Put(_T("單號", "") & ":" & _checkNo & vbCrLf)
        Put("----------------------------" & vbCrLf)
        For Each laItem As String() In poItems
            lsLine = laItem(0) & " x" & laItem(1)
            If LenB(lsLine) <= 22 Then
                Put(FixLenLeft(lsLine, 22) & " " & FixLenRight(laItem(3), 5) & vbCrLf)
            Else
                Put(lsLine & vbCrLf)
                Put(Space(22) & " " & FixLenRight(laItem(3), 5) & vbCrLf)
            End If
        Next
        Put("----------------------------" & vbCrLf)
        Put(_T("總計", "") & ":" & FixLenRight(FormatFS(pdeTotal, gAmtFmt), 8) & _T("元", "") & vbCrLf)
        If _bNo <> "" Then
            Put(_T("銷售額", "") & ":" & FixLenRight(FormatFS(pdeSale, gAmtFmt), 8) & vbCrLf)
            Put(_T("稅額", "") & ":" & FixLenRight(FormatFS(pdeTax, gAmtFmt), 8) & vbCrLf)
        End If
        If _procMsg <> "" Then
            Put("  [" & _procMsg & "]" & vbCrLf)
        End If
        Put(Chr(&H1B) & Chr(&H64) & Chr(6))
        Put(Chr(&H1D) & "V" & Chr(0))
    End Sub

    Private Sub Put(ByVal psText As String)
        EP_Put(msPrinter, mhPrinter, psText)
    End Sub

End Class
