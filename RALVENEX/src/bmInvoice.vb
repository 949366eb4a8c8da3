Option Strict Off
Option Explicit On

''' <summary>
''' Invoice number ranges and the files shared with InvPost.exe, all under BK3\IP: NextInvNo to
''' MaxInvNo is the range in use (two letters and 8 digits), InvTerm the term it belongs to
''' ("114,05": ROC year and the term's first month). InvPost writes a further range of the same
''' term to InvE_Dir\invNOBENext.txt ("getnext"), one of a given term to invNextTerm.txt
''' ("getterm"), each as "first,last,applyNo,ROCyear,term" and also in NextBatch.
''' </summary>
Module bmInvoice

    Private Const INV_NEXT_FILE As String = "invNOBENext.txt"
    Private Const INV_TERM_FILE As String = "invNextTerm.txt"

    ''' <summary>Makes the InvE table (one row per e-invoice) when the database lacks it.</summary>
    Public Sub Create_InvE()
        On Error GoTo ErrorHandler
        Dim lsSql As String
        If goFC.TableExists("InvE") Then Exit Sub
        lsSql = "CREATE TABLE InvE ("
        lsSql &= " InvNo varchar(10) NOT NULL PRIMARY KEY,"
        lsSql &= " InvDate varchar(10), InvTime varchar(8), OPDate varchar(10),"
        lsSql &= " CheckNo varchar(20), BuyerID varchar(10), RandomNo varchar(4),"
        lsSql &= " SaleAmt decimal(12,2), TaxAmt decimal(12,2), FreeAmt decimal(12,2), TotalAmt decimal(12,2))"
        goFC.Execute(lsSql, 0)
        WriteLog("Create_InvE: InvE")
Exit0:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("Create_InvE")
        Resume Exit0
        Resume Next
    End Sub

    ''' <summary>
    ''' Switches to the new term's range when the operating date has left the term of the range in
    ''' use: from invNextTerm.txt, or invNOBENext.txt when that one is of the new term. False when
    ''' neither is there (InvPost is then started with "getterm" for the next start). An empty
    ''' NextInvNo takes the next range of the term (ChangeNextInvNo).
    ''' </summary>
    Public Function CheckINVTerm(ByVal psInvE_Dir As String) As Boolean
        On Error GoTo ErrorHandler
        CheckINVTerm = False
        Dim lsDir As String = AddBackslash(psInvE_Dir, "\")
        Dim lsNow As String = InvTermOf(InvOPDate())
        Dim lsTerm As String = GetSetting("BK3", "IP", "InvTerm", "")
        Dim lsFirst As String = "", lsLast As String = "", lsFileTerm As String = ""
        If lsTerm = "" Then
            ' The range in the settings was set without a term: it is taken as this term's.
            SaveSetting("BK3", "IP", "InvTerm", lsNow)
        ElseIf lsTerm <> lsNow Then
            WriteLog("CheckINVTerm: " & lsTerm & " -> " & lsNow)
            If ReadInvRange(ReadInvFile(lsDir & INV_TERM_FILE), lsFirst, lsLast, lsFileTerm) AndAlso lsFileTerm = lsNow Then
                UseInvRange(lsFirst, lsLast, lsNow, lsDir & INV_TERM_FILE)
            ElseIf GetNextBatch(lsDir, lsNow, lsFirst, lsLast) Then
                UseInvRange(lsFirst, lsLast, lsNow, lsDir & INV_NEXT_FILE)
            Else
                WriteLog("CheckINVTerm: no range of " & lsNow)
                StartInvPost("getterm " & InvPostTerm(InvOPDate()))
                GoTo Exit0
            End If
        End If
        If GetSetting("BK3", "IP", "NextInvNo", "") = "" Then
            ChangeNextInvNo()
        End If
        CheckINVTerm = True
Exit0:
        On Error Resume Next
        Exit Function
ErrorHandler:
        ErrorSave("CheckINVTerm", psInvE_Dir)
        Resume Exit0
        Resume Next
    End Function

    ''' <summary>
    ''' Keeps a copy of each invoice still waiting in ADD in InvE_BakDir (InvPost deletes the ADD
    ''' files it has sent). True when no backup folder is set; False when it can't be made.
    ''' </summary>
    Public Function CheckInvBackupData(ByVal psInvE_Dir As String) As Boolean
        On Error GoTo ErrorHandler
        CheckInvBackupData = False
        Dim lsBakDir As String = GetSetting("BK3", "IP", "InvE_BakDir", "")
        Dim lsAddDir As String = AddBackslash(psInvE_Dir, "\") & "ADD"
        Dim lsBak As String
        If lsBakDir = "" Then
            CheckInvBackupData = True
            GoTo Exit0
        End If
        lsBakDir = AddBackslash(lsBakDir, "\")
        If Not DirExists(lsBakDir) Then
            IO.Directory.CreateDirectory(lsBakDir)
        End If
        If DirExists(lsAddDir) Then
            For Each lsFile As String In IO.Directory.GetFiles(lsAddDir, "*.txt")
                lsBak = lsBakDir & GetFileName(lsFile)
                If Not FileExists(lsBak) Then
                    IO.File.Copy(lsFile, lsBak)
                    WriteLog("CheckInvBackupData: " & lsBak)
                End If
            Next
        End If
        CheckInvBackupData = True
Exit0:
        On Error Resume Next
        Exit Function
ErrorHandler:
        ErrorSave("CheckInvBackupData", psInvE_Dir)
        Resume Exit0
        Resume Next
    End Function

    ''' <summary>
    ''' True when psInvNo is already in INVOICE; pvLastInvDate then holds that invoice's date.
    ''' </summary>
    Public Function CheckNextNoDup(ByVal psInvNo As String, ByRef pvLastInvDate As Object) As Boolean
        On Error GoTo ErrorHandler
        CheckNextNoDup = False
        Dim lsSql As String
        Dim loRS As FitsRS
        pvLastInvDate = ""
        lsSql = "SELECT InvDate FROM INVOICE"
        lsSql &= " WHERE InvNo = ?"
        loRS = goFC.ExecuteParam(lsSql, 0, psInvNo)
        If Not loRS.EOF Then
            pvLastInvDate = loRS("InvDate") & ""
            CheckNextNoDup = True
        End If
Exit0:
        On Error Resume Next
        Exit Function
ErrorHandler:
        ErrorSave("CheckNextNoDup", psInvNo)
        Resume Exit0
        Resume Next
    End Function

    ''' <summary>
    ''' Asks InvPost for the range to come: the next one of this term when none is held, else, in
    ''' the term's second month, the next term's when invNextTerm.txt doesn't hold it. One InvPost
    ''' at a time, since both take the apply number from the same setting.
    ''' </summary>
    Public Sub CheckInvE_Next()
        On Error GoTo ErrorHandler
        Dim lsDir As String = AddBackslash(GetSetting("BK3", "IP", "InvE_Dir", ""), "\")
        Dim ldDate As Date = InvOPDate()
        Dim lsFirst As String = "", lsLast As String = "", lsTerm As String = ""
        If Not GetNextBatch(lsDir, InvTermOf(ldDate), lsFirst, lsLast) Then
            StartInvPost("getnext " & InvPostTerm(ldDate))
            Exit Sub
        End If
        If Month(ldDate) Mod 2 = 0 Then
            ldDate = DateAdd(DateInterval.Month, 2, ldDate)
            If Not (ReadInvRange(ReadInvFile(lsDir & INV_TERM_FILE), lsFirst, lsLast, lsTerm) AndAlso lsTerm = InvTermOf(ldDate)) Then
                StartInvPost("getterm " & InvPostTerm(ldDate))
            End If
        End If
Exit0:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorSave("CheckInvE_Next", "")
        Resume Exit0
        Resume Next
    End Sub

    ''' <summary>
    ''' Counts the invoices waiting in ADD for InvPost; any older than 48 hours (the upload limit)
    ''' are shown to staff.
    ''' </summary>
    Public Sub CheckUnSendInv(ByVal psDir As String)
        On Error GoTo ErrorHandler
        Dim liCount As Integer = 0
        Dim liOld As Integer = 0
        Dim lsMsg As String
        If Not DirExists(psDir) Then
            IO.Directory.CreateDirectory(psDir)
            Exit Sub
        End If
        For Each lsFile As String In IO.Directory.GetFiles(psDir, "*.txt")
            liCount += 1
            If IO.File.GetLastWriteTime(lsFile) < DateAdd(DateInterval.Hour, -48, Now) Then
                liOld += 1
            End If
        Next
        WriteLog("CheckUnSendInv: " & psDir & " " & liCount)
        If liOld > 0 Then
            lsMsg = _T("發票超過48小時未上傳:", "") & liOld & _T("張", "") & vbNewLine
            lsMsg &= _T("請檢查網路連線或通知管理人員", "")
            WriteLog("CheckUnSendInv: " & lsMsg)
            frmMsg.ShowMsg(lsMsg, "", False)
        End If
Exit0:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorSave("CheckUnSendInv", psDir)
        Resume Exit0
        Resume Next
    End Sub

    ''' <summary>
    ''' Puts the invoice files left in ERR back into ADD (its sibling folder), so that the next
    ''' InvPost run sends them again.
    ''' </summary>
    Public Sub CheckSendInvERR(ByVal psDir As String)
        On Error GoTo ErrorHandler
        Dim lsAddDir As String
        Dim lsTarget As String
        If Not DirExists(psDir) Then Exit Sub
        lsAddDir = psDir.TrimEnd("\"c, "/"c)
        lsAddDir = Left(lsAddDir, Len(lsAddDir) - Len(GetFileName(lsAddDir))) & "ADD\"
        If Not DirExists(lsAddDir) Then
            IO.Directory.CreateDirectory(lsAddDir)
        End If
        For Each lsFile As String In IO.Directory.GetFiles(psDir, "*.txt")
            lsTarget = lsAddDir & GetFileName(lsFile)
            If FileExists(lsTarget) Then
                IO.File.Delete(lsFile)
            Else
                IO.File.Move(lsFile, lsTarget)
            End If
            WriteLog("CheckSendInvERR: " & lsTarget)
        Next
Exit0:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorSave("CheckSendInvERR", psDir)
        Resume Exit0
        Resume Next
    End Sub

    ''' <summary>
    ''' Moves NextInvNo/MaxInvNo to the next range of this term (invNOBENext.txt, else NextBatch).
    ''' When none is held, starts InvPost "getnext" and returns False; NextInvNo stays as it was.
    ''' </summary>
    Public Function ChangeNextInvNo() As Boolean
        On Error GoTo ErrorHandler
        ChangeNextInvNo = False
        Dim lsInvE_Dir As String = GetSetting("BK3", "IP", "InvE_Dir", "")
        Dim lsDir As String = AddBackslash(lsInvE_Dir, "\")
        Dim ldDate As Date = InvOPDate()
        Dim lsFirst As String = "", lsLast As String = ""
        If lsInvE_Dir = "" Then
            WriteLog("ChangeNextInvNo: InvE_Dir")
            GoTo Exit0
        End If
        If GetNextBatch(lsDir, InvTermOf(ldDate), lsFirst, lsLast) Then
            UseInvRange(lsFirst, lsLast, InvTermOf(ldDate), lsDir & INV_NEXT_FILE)
            ChangeNextInvNo = True
        Else
            StartInvPost("getnext " & InvPostTerm(ldDate))
        End If
Exit0:
        On Error Resume Next
        Exit Function
ErrorHandler:
        ErrorSave("ChangeNextInvNo", "")
        Resume Exit0
        Resume Next
    End Function

    ''' <summary>
    ''' True when the next range of this term is already held, so InvPost may be started to send
    ''' the invoices. Otherwise starts InvPost "getnext" itself and returns False.
    ''' </summary>
    Public Function CheckInvNOBENext() As Boolean
        On Error GoTo ErrorHandler
        CheckInvNOBENext = False
        Dim lsInvE_Dir As String = GetSetting("BK3", "IP", "InvE_Dir", "")
        Dim ldDate As Date = InvOPDate()
        Dim lsFirst As String = "", lsLast As String = ""
        If lsInvE_Dir = "" Then GoTo Exit0
        If GetNextBatch(AddBackslash(lsInvE_Dir, "\"), InvTermOf(ldDate), lsFirst, lsLast) Then
            CheckInvNOBENext = True
        Else
            StartInvPost("getnext " & InvPostTerm(ldDate))
        End If
Exit0:
        On Error Resume Next
        Exit Function
ErrorHandler:
        ErrorSave("CheckInvNOBENext", "")
        Resume Exit0
        Resume Next
    End Function

    ''' <summary>The invoice number after psInvNo: AB00000009 gives AB00000010.</summary>
    Friend Function NextInvNoOf(ByVal psInvNo As String) As String
        Return LeftFS(psInvNo, 2) & Format(ValFS(Mid(psInvNo, 3)) + 1, "00000000")
    End Function

    ''' <summary>The term of a date as InvPost writes it: 2025/06/10 gives "114,05".</summary>
    Friend Function InvTermOf(ByVal pdDate As Date) As String
        Return CStr(Year(pdDate) - 1911) & "," & Format(((Month(pdDate) - 1) \ 2) * 2 + 1, "00")
    End Function

    ''' <summary>The operating date, or today when gOPDate isn't set.</summary>
    Friend Function InvOPDate() As Date
        If gOPDate = "" Then Return Today
        Return CVDate(gOPDate)
    End Function

    ' The term as InvPost's getnext/getterm take it: 2025/06/10 gives "2025,05".
    Private Function InvPostTerm(ByVal pdDate As Date) As String
        Return CStr(Year(pdDate)) & "," & Format(((Month(pdDate) - 1) \ 2) * 2 + 1, "00")
    End Function

    ''' <summary>
    ''' Starts InvPost for a range, unless an InvPost is still running: two at once would take
    ''' ranges with the one apply number they share (BK35\IP\ApplyNo) and write over each other's file.
    ''' </summary>
    Private Sub StartInvPost(ByVal psArgs As String)
        If IsProcessRunning("InvPost.exe") Then
            WriteLog("StartInvPost: InvPost running, " & psArgs & " later")
            Exit Sub
        End If
        WriteLog("StartInvPost: " & psArgs)
        StartProg("InvPost.exe", psArgs, 0)
    End Sub

    Private Function ReadInvFile(ByVal psFile As String) As String
        If Not FileExists(psFile) Then Return ""
        Return IO.File.ReadAllText(psFile)
    End Function

    ''' <summary>
    ''' Reads "first,last,applyNo,ROCyear,term": True when first and last are numbers of one
    ''' prefix in order; psTerm comes back as "114,05".
    ''' </summary>
    Private Function ReadInvRange(ByVal psText As String, ByRef psFirst As String, ByRef psLast As String, ByRef psTerm As String) As Boolean
        Dim laField() As String = Split(Trim(Replace(Replace(psText, vbCr, ""), vbLf, "")), ",")
        If UBound(laField) < 4 Then Return False
        psFirst = Trim(laField(0))
        psLast = Trim(laField(1))
        psTerm = CStr(ValFS(laField(3))) & "," & Format(ValFS(laField(4)), "00")
        If Len(psFirst) <> 10 Or Len(psLast) <> 10 Then Return False
        If LeftFS(psFirst, 2) <> LeftFS(psLast, 2) Then Return False
        Return ValFS(Mid(psFirst, 3)) <= ValFS(Mid(psLast, 3))
    End Function

    ''' <summary>
    ''' Finds a further range of term psTerm not yet used: invNOBENext.txt (dropped when it is of
    ''' another term), else the NextBatch setting.
    ''' </summary>
    Private Function GetNextBatch(ByVal psDir As String, ByVal psTerm As String, ByRef psFirst As String, ByRef psLast As String) As Boolean
        Dim lsTerm As String = ""
        Dim lvDate As Object = ""
        Dim lsFile As String = psDir & INV_NEXT_FILE
        If ReadInvRange(ReadInvFile(lsFile), psFirst, psLast, lsTerm) Then
            If lsTerm = psTerm And Not CheckNextNoDup(psFirst, lvDate) Then Return True
            WriteLog("GetNextBatch: " & lsFile & " dropped: " & psFirst & "-" & psLast & " (" & lsTerm & ")")
            IO.File.Delete(lsFile)
        End If
        If ReadInvRange(GetSetting("BK3", "IP", "NextBatch", ""), psFirst, psLast, lsTerm) Then
            If lsTerm = psTerm And Not CheckNextNoDup(psFirst, lvDate) Then Return True
        End If
        Return False
    End Function

    ''' <summary>Makes psFirst..psLast the range in use and drops the file and setting it came from.</summary>
    Private Sub UseInvRange(ByVal psFirst As String, ByVal psLast As String, ByVal psTerm As String, ByVal psFile As String)
        Dim lsFirst As String = "", lsLast As String = "", lsTerm As String = ""
        SaveSetting("BK3", "IP", "NextInvNo", psFirst)
        SaveSetting("BK3", "IP", "MaxInvNo", psLast)
        SaveSetting("BK3", "IP", "InvTerm", psTerm)
        WriteLog("UseInvRange: " & psFirst & "-" & psLast & " (" & psTerm & ")")
        If ReadInvRange(ReadInvFile(psFile), lsFirst, lsLast, lsTerm) AndAlso lsFirst = psFirst Then
            IO.File.Delete(psFile)
        End If
        If ReadInvRange(GetSetting("BK3", "IP", "NextBatch", ""), lsFirst, lsLast, lsTerm) AndAlso lsFirst = psFirst Then
            SaveSetting("BK3", "IP", "NextBatch", "")
        End If
    End Sub

End Module
