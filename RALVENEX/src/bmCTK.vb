' Runs one ticket or payment exchange with the external C:\CTK\CTK.EXE program, passing data
' through text files. ProcCTK is the entry point. It calls WriteCTK_IN to replace IN.txt with a
' fixed-layout request, starts CTK.EXE unless it is already running, and polls CheckCTKOUT until
' OUT.txt holds text. It then calls ReadCTK_Out to parse the reply back into the same UDT_CTK. A
' reply code of 0000 counts as success, and a successful LPAY reply is also recorded as a VCardLog
' row. Every call uses the same fixed paths under C:\CTK, so a second exchange started before the
' first finishes would overwrite the same files.
Option Explicit On
#Region " Imports "

Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.IO
Imports QREncrypter
Imports System.Net.HttpWebRequest
Imports System.Net.HttpWebResponse
Imports System.Text

#End Region

Module bmCTK

    ''' <summary>
    ''' Holds the request fields (TKAPID, TxnType, TKNo, CTK_Request, TxnAmt), the reply fields that
    ''' ReadCTK_Out fills (CTK_RCode, RMSG, CTK_RData, CTK_TxnID, TKPrice, LINE_PayInfo,
    ''' LINE_CardNo), and the results that ProcCTK adds (ErrorMsg, VCardLog_RNo).
    ''' </summary>
    Public Structure UDT_CTK
        Dim TKAPID As String
        Dim StoreNo As String
        Dim TxnType As String
        Dim TxnAmt As String
        Dim TKNo As String
        Dim CTK_RCode As String
        Dim RMSG As String
        Dim CTK_TxnID As String 'CTK_TEN
        Dim TKType As String
        Dim Quantity As Integer
        Dim StoreID As String
        Dim CTK_RData As String
        Dim TKPrice As Decimal
        Dim CTK_Request As String
        Dim ErrorMsg As String
        Dim VCardLog_RNo As Long
        Dim LINE_PayInfo As String
        Dim LINE_CardNo As String

    End Structure

    ''' <summary>
    ''' Returns True only when IN.txt was written. Old IN.txt and OUT.txt are removed first, so a
    ''' reply left from an earlier exchange cannot be read as the answer to this request.
    ''' </summary>
    Public Function WriteCTK_IN(ByVal puData As UDT_CTK) As Boolean
        On Error GoTo ErrorHandler
        Dim lsText As String
        Dim lbFlag As Boolean = False

        ' Errors are ignored here so that files which do not exist do not send control to the
        ' error handler.
        On Error Resume Next
        Kill("C:\CTK\IN.txt")
        Kill("C:\CTK\OUT.txt")

        On Error GoTo ErrorHandler
        ' Builds a 16-character header: 4 characters of TKAPID, 8 of TxnType, then "0000" in the
        ' slot where the reply carries its result code. These are the same positions ReadCTK_Out
        ' reads (1-4, 5-12, 13-16).
        lsText = bmBase.FixLenLeft(puData.TKAPID, 4)
        lsText = lsText & bmBase.FixLenLeft(puData.TxnType, 8)
        lsText = lsText & "0000"

        ' The body after the header depends on TKAPID. For example, OCBS with REDEEM and TKNo "A1"
        ' sends "A1,1", and MOHT sends TKNo, a comma and gUserID.
        Select Case puData.TKAPID
            Case "OCBS"
                Select Case puData.TxnType
                    Case "REDEEM"
                        ' puData is passed ByVal, so this assignment changes only the local copy.
                        ' The caller's CTK_Request stays as it was.
                        puData.CTK_Request = puData.TKNo & ",1"
                End Select

                lsText = lsText & puData.CTK_Request

            Case "VOLK", "LPAY", "TF_M"
                lsText = lsText & puData.CTK_Request

            Case "MOHT"
                lsText = lsText & puData.TKNo & "," & gUserID
            Case Else
                lsText = lsText & puData.TKNo
        End Select

        Call bmBase.WriteText(lsText, "C:\CTK\IN.txt", Nothing)
        lbFlag = True
EXIT_SUB:
        On Error Resume Next
        Return lbFlag

' Any failure is logged through ErrorSave, and the function returns False.
ErrorHandler:
        Call bmBase.ErrorSave("WriteCTK_IN", "")
        GoTo EXIT_SUB
        Resume Next

    End Function

    ''' <summary>
    ''' puData is passed ByRef, so the parsed fields land in the caller's structure. Returns True
    ''' only when a line of at least 16 characters was parsed.
    ''' </summary>
    Public Function ReadCTK_Out(ByRef puData As UDT_CTK) As Boolean
        On Error GoTo ErrorHandler
        Dim lsParam() As String
        Dim lbFlag As Boolean = False
        Dim loObj As StreamReader
        Dim lcFileOut As String = "C:\CTK\OUT.txt"
        Dim lsText As String = ""

        ' When the file is missing, RMSG carries the reason and the function returns its default,
        ' False.
        If bmBase.FileExists(lcFileOut) = False Then
            vMsg = gPOSID & " : 找不到檔案" & lcFileOut
            puData.RMSG = vMsg
            Call bmBase.WriteLog(vMsg)
            Exit Function

        End If

        '讀取檔案
        loObj = New StreamReader(lcFileOut, System.Text.Encoding.Default)
        ' The first non-blank line is taken as the reply, and any later lines are ignored.
        Do While Not loObj.EndOfStream
            lsText = loObj.ReadLine
            If lsText.Trim <> "" Then Exit Do
        Loop

        ' NUL characters are removed before the length check, so a NUL-padded line is measured by
        ' its remaining characters.
        lsText = lsText.Replace(Chr(0), "") '處理0
        Call bmBase.WriteLog(bmBase.HexDump(lsText, 10))

        If lsText = "" Then
            vMsg = gPOSID & " : 讀不到資料"
            puData.RMSG = vMsg
            Call bmBase.WriteLog(vMsg)
            GoTo EXIT_SUB

        ElseIf Len(lsText) < 16 Then
            vMsg = gPOSID & " : 資料錯誤長度小於16"
            puData.RMSG = vMsg
            Call bmBase.WriteLog(vMsg)
            GoTo EXIT_SUB

        Else
            ' TKAPID is not trimmed, so the Select below matches only exact 4-character codes.
            puData.TKAPID = Mid(lsText, 1, 4)
            puData.TxnType = Trim(Mid(lsText, 5, 8))
            puData.CTK_RCode = Mid(lsText, 13, 4)
            puData.RMSG = Mid(lsText, 17)
            puData.CTK_RData = lsText

            ' Reset so that a price from an earlier reply cannot carry over.
            puData.TKPrice = 0
            With puData
                Select Case .TKAPID
                    Case "GOTK" '114.10.02
                        ' Takes the number after the first colon as a positive price. For example,
                        ' "AMT:-120.5" gives 120.5.
                        If InStr(1, .RMSG, ":") > 0 Then
                            Dim lsTmp As String = Mid(.RMSG, InStr(1, .RMSG, ":") + 1)
                            puData.TKPrice = Math.Abs(CDec(Val(lsTmp)))
                        End If
                    Case "MOHT" '114.08.16
                        ' For example, "X,T55,Y,300" sets TKNo to T55 and TKPrice to 300. Fewer
                        ' fields leave those values unchanged.
                        lsParam = Split(.RMSG, ",")
                        If UBound(lsParam) > 0 Then .TKNo = lsParam(1)
                        If UBound(lsParam) > 2 Then .TKPrice = Val(lsParam(3))
                    ' For example, "LPAY"+"PAYMENT "+"0000"+"T99,INFO,C1" gives TxnType PAYMENT,
                    ' CTK_TxnID T99, LINE_PayInfo INFO and LINE_CardNo C1.
                    Case "LPAY"
                        lsParam = Split(.RMSG, ",")
                        .CTK_TxnID = lsParam(0)
                        If UBound(lsParam) > 0 Then .LINE_PayInfo = lsParam(1)
                        If UBound(lsParam) > 1 Then .LINE_CardNo = lsParam(2)
                End Select
            End With


            lbFlag = True
        End If

EXIT_SUB:
        ' Errors are ignored here so that Close can run even when the reader was never opened.
        On Error Resume Next
        loObj.Close()
        Return lbFlag

ErrorHandler:
        Call bmBase.ErrorSave("ReadCTK_Out", "")
        GoTo EXIT_SUB
        Resume Next

    End Function

    ''' <summary>
    ''' Returns True once a copy of OUT.txt contains text. Returns False when OUT.txt is absent.
    ''' </summary>
    Public Function CheckCTKOUT() As Boolean
        On Error GoTo ErrorHandler
        Dim lsText As String = "", lbFlag As Boolean = False
        Dim loObj As StreamReader
        Dim lcFileOut As String = "C:\CTK\OUT.txt"
        If bmBase.FileExists(lcFileOut) = False Then
            Exit Function
        End If

        Dim lsNewFile As String = "C:\CTK\OUT_2.txt"
        ' Reading a copy leaves OUT.txt itself unopened by this reader. If the copy fails, the
        ' handler returns False and the polling loop simply tries again.
        FileCopy(lcFileOut, lsNewFile)

        lsText = ""
        loObj = New StreamReader(lsNewFile, System.Text.Encoding.Default)
        Do While Not loObj.EndOfStream
            lsText = loObj.ReadLine
            If lsText.Trim <> "" Then Exit Do
        Loop

        If lsText = "" Then

        Else
            lbFlag = True
        End If

EXIT_SUB:
        On Error Resume Next
        loObj.Close()
        Return lbFlag

ErrorHandler:
        Call bmBase.ErrorSave("bmCTK_CheckCTKOUT", "")
        GoTo EXIT_SUB
        Resume Next

    End Function

    ''' <summary>
    ''' Returns True only when the request was written, a reply was read, and the reply code is
    ''' 0000.
    ''' </summary>
    Public Function ProcCTK(ByRef puData As UDT_CTK, Optional pbWriteVCardLog As Boolean = False) As Boolean
        On Error GoTo ErrorHandler

        Dim loVCardLog As VCardLog, lsStep As String
        ProcCTK = False
        lsStep = ""

        Call bmBase.DoEvents()

        If Not bmCTK.WriteCTK_IN(puData) Then
            vMsg = "寫入票券系統資料檔失敗"
            Call frmSure.ShowMsg(vMsg, "", "N", "", "")
            Call bmBase.WriteLog("寫入IN.txt失敗", gLOGFile)
            Exit Function
        Else
            lsStep = "WriteCTK_IN OK"
        End If


        ' Cleared so that values from a previous exchange cannot survive into this one.
        puData.RMSG = ""
        puData.CTK_TxnID = ""
        puData.CTK_RCode = ""

        ' When CTK.EXE is already running, the code only waits one second. Otherwise it removes
        ' any OUT file and starts the program.
        If IsProcessRunning("CTK.EXE") Then
            Call bmBase.Pause(1)
            Call bmBase.DoEvents()
        Else
            On Error Resume Next
            Kill("C:\CTK\Out.txt")
            On Error GoTo ErrorHandler
            Call bmBase.StartDoc("C:\CTK\CTK.EXE", 0) ''啟動CTK
        End If

        Dim liDs As Integer
        lsStep = "CheckCTKOUT"
        ' Polls up to 60 times with 0.5-second pauses, which is roughly 30 seconds of waiting.
        For liDs = 1 To 60
            If bmCTK.CheckCTKOUT() Then Exit For
            Call bmBase.Pause(0.5)
            Call bmBase.DoEvents()
        Next

        lsStep = "CheckCTKOUT 2"
        If Not bmCTK.CheckCTKOUT() Then
            If puData.RMSG = "" Then
                vMsg = "呼叫票券系統失敗."
            Else
                vMsg = "呼叫票券系統失敗."
                vMsg = vMsg & puData.RMSG
            End If
            ' On timeout, CTK.EXE is killed. Processing continues only when ShowMsg returns True,
            ' and ReadCTK_Out then reports the missing file.
            Call bmBase.StartProg("taskkill /F /IM CTK.EXE", "", 0)
            Call bmBase.WriteLog(vMsg, gLOGFile)
            Call bmADODB.WriteAPLog(App.EXEName, "CTK", vMsg, Nothing)
            If Not frmSure.ShowMsg(vMsg, "", True) Then
                Exit Function
            End If
        End If
        lsStep = "CheckCTKOUT Done"


        If Not bmCTK.ReadCTK_Out(puData) Then
            vMsg = "CTK資料讀取有問題: " & puData.RMSG
            Call bmBase.WriteLog(vMsg, gLOGFile)
            Call bmADODB.WriteAPLog(App.EXEName, "CTK", vMsg, Nothing)
            Call frmSure.ShowMsg(vMsg, "", "N", "", "")
            Exit Function
        End If

        lsStep = "CTK_RCode: " & puData.CTK_RCode
        Select Case puData.CTK_RCode
            Case "0000"


            ' For example, code E012 with the message "NO TICKET" gives "HOST_ERROR:E012,NO
            ' TICKET". This path only logs and returns False, without showing a message box.
            Case Else
                puData.ErrorMsg = "HOST_ERROR:" & puData.CTK_RCode & "," & puData.RMSG
                Call bmBase.WriteLog(puData.ErrorMsg, gLOGFile)
                Call bmADODB.WriteAPLog(App.EXEName, "CTK", puData.ErrorMsg, Nothing)
                Exit Function

        End Select


        '# 點數記帳...
        loVCardLog = New VCardLog

        ' Only LPAY is recorded. The CTK transaction ID is stored as CardNo, and TxnPoint is 0.
        Select Case puData.TKAPID
            Case "LPAY"
                loVCardLog.TxnType = puData.TxnType
                loVCardLog.Remark = "LPAY:" & puData.LINE_PayInfo
                loVCardLog.CardNo = puData.CTK_TxnID
                loVCardLog.POSID = bmBK3.gPOSID
                loVCardLog.TxnPoint = 0
                loVCardLog.TxnAmt = puData.TxnAmt
                loVCardLog.RefCheckNo = bmBK3.gPOSID
                loVCardLog.TxnDate = bmBK3.gOPDate
                loVCardLog.TxnDept = bmBK3.gStoreID
                loVCardLog.UserID = gUserID

                ' A failed AddNew is only logged. ProcCTK still returns True, and VCardLog_RNo
                ' keeps its earlier value.
                If loVCardLog.AddNew(goFC) = False Then
                    vMsg = "TK作業, " & bmBK3.gPOSID & " : 寫入VCardLog失敗"
                    Call bmBase.WriteLog(vMsg, gLOGFile)
                Else
                    puData.VCardLog_RNo = loVCardLog.RNo
                End If


        End Select


        ProcCTK = True
EXIT_SUB:
        On Error Resume Next
        Exit Function

ErrorHandler:
        ' lsStep records which stage was reached, so the log shows where the failure occurred.
        Call bmBase.ErrorProc("bmCTK_ProcCTK:" & lsStep)
        GoTo EXIT_SUB
        Resume Next

    End Function

End Module
