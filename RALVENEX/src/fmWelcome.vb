''' <summary>
''' Welcome screen that starts an ordering session and runs start-up checks. The constructor calls
''' initForm, which makes sure the two table records exist in tblinfo and then runs initInvSetting.
''' initInvSetting checks the invoice printer and the electronic-invoice settings, and sets
''' gbPrintInv to True only if it runs to its end. The table-type and pre-order buttons copy one of
''' the two stored name/area/number sets into msTblName, msAreaNo and msTblNo, write
''' C:\Image\POS.ON, hide this form and open fmDALBEZO02 and then fmList. miExit is shared state
''' between the two corner exit labels, and every start button resets it to 0.
''' </summary>
Public Class fmWelcome
    Private msVERSION_ID As String = "R.181218"
    ''' <summary>
    ''' Exit-click counter: the right label adds 1 and the left label adds 10, so a value of 11
    ''' means one of each was clicked in a row.
    ''' </summary>
    Private miExit As Integer = 0

    '=====[ START CODE SECTION ]============================================================
    Public Sub ShowForm()
        On Error GoTo ErrorHandler
        DoEvents()
        ' Shown again each time, so the pre-order buttons are only ever switched on here. A form
        ' that had them visible keeps them visible until the customer check below hides one.
        bmDALBEZO.ClearPOSONfile()
        If bmDALBEZO.gsDALBEZO_MPO = "Y" Then
            cmdMPO_Pick1.Visible = True
            cmdMPO_Pick2.Visible = True
        End If
        ' Runs after the pre-order check, so for S11 the dine-in pre-order button stays hidden
        ' even when gsDALBEZO_MPO is "Y".
        If bmDALBEZO.gsDALBEZO_CUST = "S11" Then
            cmdMPO_Pick1.Visible = False
            cmdTblType1.Visible = False
        End If
        Me.Show()
Exit0:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("ShowForm")
        Resume Exit0
        Resume Next
    End Sub

    ''' <summary>
    ''' ErrorProc reports any failure, and the cursor is restored at Exit0 on both the normal path
    ''' and the error path.
    ''' </summary>
    Private Sub initForm()
        On Error GoTo ErrorHandler
        Dim ls_TblNo As String = ""
        Cursor = Cursors.WaitCursor
        Me.C1SizerLight1.Enabled = False
        Me.KeyPreview = True
        initCaption(Me)
        Me.lblVersion.Text = msVERSION_ID
        Me.picImage.Load(IO.Path.Combine(App.Path, "Welcome.jpg"))
        ' CheckTbl takes the area and table numbers ByRef. If a record with this name exists, its
        ' stored numbers replace the "88"/"99" defaults. Otherwise the defaults are used to create
        ' the record.
        msTblName1 = _T("內用AM", "")
        msAreaNo1 = "88"
        msTblNo1 = "88"
        Call CheckTbl(msTblName1, msAreaNo1, msTblNo1)
        msTblName2 = _T("外帶AM", "")
        msAreaNo2 = "99"
        msTblNo2 = "99"
        Call CheckTbl(msTblName2, msAreaNo2, msTblNo2)
        'Top/Bottom/Left/Right
        lblExitL.Top = 0
        lblExitL.Left = 0
        lblExitR.Top = 0
        lblExitR.Left = Me.Width - lblExitR.Width
        Me.C1SizerLight1.Enabled = True
        ClearPOSONfile()
        initInvSetting()
Exit0:
        Cursor = Cursors.Default
        Exit Sub
ErrorHandler:
        ErrorProc("fmWelcom.initForm()")
        Resume Exit0
        Resume Next
    End Sub
    ''' <summary>
    ''' initForm runs only after InitializeComponent, because it reads and sets controls that the
    ''' designer code creates.
    ''' </summary>
    Public Sub New()
        'This call is required by the designer.
        InitializeComponent()
        initForm()
    End Sub

    ''' <summary>
    ''' Looks a table up by name. If no row is found, it inserts one whose TblType is also the name.
    ''' CInt turns the area and table numbers into integers, and a non-numeric value jumps to the
    ''' error handler without inserting.
    ''' </summary>
    Private Sub CheckTbl(ByVal psTblName As String, ByRef psAreaNo As String, ByRef psTblNo As String)
        On Error GoTo ErrorHandler
        goFC.SQL = " select * from tblinfo where tblname  = " & QuotStr(psTblName, False)
        Dim loTbl As TBLINFO
        Dim loRS As FitsRS = goFC.Execute("", 0)
        If Not loRS.EOF Then
            ' Appending an empty string turns the field value into a string before it goes back
            ' through the ByRef parameter.
            psAreaNo = loRS("AreaNO") & ""
            psTblNo = loRS("TblNo") & ""
        Else
            loTbl = New TBLINFO()
            loTbl.AreaNo = CInt(psAreaNo)
            loTbl.TblNo = CInt(psTblNo)
            loTbl.TblName = psTblName
            loTbl.TblType = psTblName
            loTbl.AddNew(goFC)

        End If
Exit0:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("CheckTbl")
        Resume Exit0
        Resume Next
    End Sub

    ''' <summary>
    ''' Handles both table-type buttons, so sender decides which of the two stored table sets
    ''' becomes current. fmList is opened with an empty string, whereas the pre-order buttons pass
    ''' "Y".
    ''' </summary>
    Private Sub cmdTblType1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTblType1.Click, cmdTblType2.Click
        On Error GoTo ErrorHandler
        If sender Is cmdTblType1 Then
            msTblName = msTblName1
            msTblNo = msTblNo1
            msAreaNo = msAreaNo1
        Else
            msTblName = msTblName2
            msTblNo = msTblNo2
            msAreaNo = msAreaNo2
        End If
        miExit = 0
        ' The steps run in this order: the marker file is written, this form hides, the timer flag
        ' is set, fmDALBEZO02 opens, and then fmList opens.
        WriteText("S", "C:\Image\POS.ON", Nothing)
        Me.Hide()
        gTimeEnable = True
        fmDALBEZO02.ShowForm()
        fmList.ShowForm("")
Exit0:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("cmdTblType1_Click")
        Resume Exit0
        Resume Next
    End Sub

    Private Sub lblExitL_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblExitL.Click, lblExitR.Click
        On Error GoTo ErrorHandler
        Dim liNext As Integer = 0
        ''' 等於1或10代表剛剛按過了   到了11表示左右都按過了
        If Not (miExit = 1) And Not (miExit = 10) Then
            miExit = 0
        End If

        If sender Is lblExitL Then
            liNext = 10
        Else
            liNext = 1
        End If
        miExit = miExit + liNext
        Select Case miExit
            Case 11
                miExit = 0


                ' The application shuts down only after a successful login. A failed login leaves
                ' the welcome screen open with miExit already back at 0.
                If fmAPLogin.ShowLoginDALBEZO(goFC_IDMENU, False) Then
                    Call WriteLog("DALBEZO LogOff")
                    Call KillProcessFS("PSDemo")
                    End
                End If
        End Select
Exit0:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorSave("lblExitL_Click", "")
        Resume Exit0
        Resume Next
    End Sub


    ''' <summary>
    ''' gbPrintInv is cleared first and set again only on the last line. Every early exit, and every
    ''' failure caught by the handler, leaves invoice printing disabled.
    ''' </summary>
    Private Sub initInvSetting()
        Dim ls_LastInvDate As Object
        On Error GoTo ErrorHandler
        Dim ls_Msg As String = ""
        Dim ls_InvE_Dir As String = ""
        Dim ls_InvE_BakDir As String = ""
        Dim ls_DailyCheck_InvE As String = ""
        Dim ls_NextInvNo As String = ""
        gbPrintInv = False
        Dim ls_InvPrintType As String = GetSetting("BK3", "IP", "InvPrintType", "")
        Dim ls_InvPrintPort As String = GetSetting("BK3", "IP", "InvPrintPort", "")
        ' With no printer type or port configured, the method leaves at once, before any database
        ' update.
        If ls_InvPrintType = "" Or ls_InvPrintPort = "" Then
            Exit Sub
        End If
        ls_NextInvNo = GetSetting("BK3", "IP", "NextInvNo", "")
        ' A failed printer-status check only warns and logs; the setup still continues.
        If CheckPrinterStatus(ls_InvPrintType, ls_InvPrintPort) = False Then
            ls_Msg = "發票機無法連線" & vbNewLine
            ls_Msg &= "紙卷位置不正常或其它狀態錯誤"
            ls_Msg &= "請把發票機關機重開"
            frmMsg.ShowMsg(ls_Msg, "", False)
            ls_Msg = "發票機無法連線" & ls_InvPrintPort
            WriteLog(ls_Msg)
        End If
        ls_Msg = "發票機型別:" & ls_InvPrintType
        WriteLog(ls_Msg)
        ls_Msg = "發票機Port:" & ls_InvPrintPort
        WriteLog(ls_Msg)
        ' Fills in a missing operation date on invoices by copying it from their invoice date.
        vSQL = "Update invoice set OPDate = InvDate  "
        vSQL &= " Where OPDate is NULL   "
        goFC.Execute(vSQL, 0)
        ' Electronic-invoice checks. Each failure shows a message, logs it and jumps to Exit0, so
        ' every later check and the InvPost.exe start are skipped.
        If gvInvE = "Y" Then
            Call Create_InvE()
            ls_InvE_Dir = GetSetting("BK3", "IP", "InvE_Dir", "")
            ls_InvE_BakDir = GetSetting("BK3", "IP", "InvE_BakDir", "")
            If ls_InvE_Dir = "" Then
                ls_Msg = _T("未設定發票資料路徑,無法開立發票", "")
                frmMsg.ShowMsg(ls_Msg, "", False)
                WriteLog("initInvSetting:" & ls_Msg)
                GoTo Exit0
            End If
            If DirExists(ls_InvE_Dir) = False Then
                ls_Msg = _T("發票資料路徑不存在,無法開立發票", "")
                frmMsg.ShowMsg(ls_Msg, "", False)
                WriteLog("initInvSetting:" & ls_Msg)
                GoTo Exit0
            End If
            If CheckINVTerm(ls_InvE_Dir) = False Then
                ls_Msg = _T("發票期別切換作業錯誤,無法開立發票", "")
                frmMsg.ShowMsg(ls_Msg, "", False)
                WriteLog("CheckINVTerm:" & ls_Msg)
                GoTo Exit0
            End If
            Dim ls_MaxInvNo As String = GetSetting("BK3", "IP", "MaxInvNo", "")
            ' Read again here so the checks below use the stored value at this point rather than
            ' the one read at the start.
            ls_NextInvNo = GetSetting("BK3", "IP", "NextInvNo", "")
            If CheckInvBackupData(ls_InvE_Dir) = False Then
                WriteLog("CheckInvBackupData Fail")
                GoTo Exit0
            End If
            ' The maximum number must be exactly 10 characters. The code treats the first 2 as the
            ' prefix and the rest as the numeric part.
            If Len(ls_MaxInvNo) <> 10 Then
                ls_Msg = "尚未取得發票區間號碼"
                WriteLog("initInvSetting:" & ls_Msg)
                frmMsg.ShowMsg(ls_Msg, "", False)
                GoTo Exit0
            End If
            If Not LeftFS(ls_NextInvNo, 2) = LeftFS(ls_MaxInvNo, 2) Then
                ls_Msg = "發票字軌不合:本機(" & LeftFS(ls_NextInvNo, 2) & ")，reg(" & LeftFS(ls_MaxInvNo, 2) & ")"
                WriteLog("initInvSetting:" & ls_Msg)
                frmMsg.ShowMsg(ls_Msg, "", False)
                GoTo Exit0

            End If
            ' Compares only the numeric parts. Example: next "AB00000101" against max "AB00000100"
            ' gives 101 > 100, so the range is used up and setup stops.
            If ValFS(Mid(ls_NextInvNo, 3)) > ValFS(Mid(ls_MaxInvNo, 3)) Then
                ls_Msg = "下一張發票號碼:" & ls_NextInvNo & vbNewLine & "超出取號最大號:" & ls_MaxInvNo
                WriteLog("initInvSetting:" & ls_Msg)
                frmMsg.ShowMsg(ls_Msg, "", False)
                GoTo Exit0
            End If
            ' CheckNextNoDup fills ls_LastInvDate, which is then added to both the log line and
            ' the message shown.
            If CheckNextNoDup(ls_NextInvNo, ls_LastInvDate) Then
                ls_Msg = "下一張發票號碼重覆!! 無法開立發票!!"
                WriteLog("initInvSetting:" & ls_Msg & "號碼:" & ls_NextInvNo & ", 開立日期:" & ls_LastInvDate)
                ls_Msg = ls_Msg & vbNewLine & "號碼:" & ls_NextInvNo & ", 開立日期:" & ls_LastInvDate

                frmMsg.ShowMsg(ls_Msg, "", False)
                GoTo Exit0
            End If
            CheckInvE_Next()
            CheckUnSendInv(ls_InvE_Dir & "\ADD")
            CheckSendInvERR(ls_InvE_Dir & "\ERR")
            Call StartProg("InvPost.exe", "DU", 0)
        End If
        ls_Msg = _T("下一張發票號:", "") & ls_NextInvNo
        WriteLog(ls_Msg)
        ' Runs only on day 1 of an odd month: month 3 passes because 3 Mod 2 = 1, while month 4
        ' gives 0 and is skipped.
        If DateAndTime.Day(gOPDate) = 1 Then
            If Month(gOPDate) Mod 2 = 1 Then
                ls_Msg = _T("月初檢查發票字軌是否有修改.", "")
                WriteLog(ls_Msg)
                ' Going back one day with a strict ">" means the query covers invoices from the
                ' operation date onward.
                Dim ldOPDate As Date = DateAdd(DateInterval.Day, -1, CVDate(gOPDate))
                Dim ls_NextPrefix As String = LeftFS(ls_NextInvNo, 2)
                Dim ls_LastPrefix As String = ""
                vSQL = "Select max(invno) as MaxNo "
                vSQL &= " from invoice"
                vSQL &= " Where OPDate > " & goFC.QuotDate(ldOPDate)
                Dim loRS As FitsRS = goFC.Execute(vSQL, 0)
                If Not loRS.EOF Then
                    ls_LastPrefix = LeftFS(loRS("MaxNo") & "", 2)
                End If
                ' If the next number still has the same prefix as the invoices already issued from
                ' this date on, the user is asked to confirm that the new numbers were set. This
                ' only warns and does not stop setup.
                If ls_NextPrefix = ls_LastPrefix Then
                    ls_Msg = _T("發票字軌檢查..", "") & vbNewLine
                    ls_Msg &= _T("請用[系統維護/發票印表設定]作業", "") & vbNewLine
                    ls_Msg &= _T("確定本月份新的發票號碼已設定!", "")
                    frmMsg.ShowMsg(ls_Msg, "", False)
                    ls_Msg = _T("發票字軌檢查錯誤..", "")
                    WriteLog(ls_Msg)

                End If
            End If
        End If
        If gvInvE = "Y" Then
            ls_DailyCheck_InvE = GetSetting("BK3", "IP", "DailyCheck_InvE", "")
            ' The stored date is compared with gOPDate, so this block runs once per operation
            ' date. When no date has been stored yet, it only records the date; otherwise it
            ' starts InvPost.exe again before saving the date.
            If ls_DailyCheck_InvE <> gOPDate Then
                If ls_DailyCheck_InvE = "" Then
                Else
                    Call StartProg("InvPost.exe", "DU", 0)
                End If
                Call SaveSetting("BK3", "IP", "DailyCheck_InvE", gOPDate)
            End If
        End If
        gbPrintInv = True
Exit0:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("initInvSetting")
        Resume Exit0
        Resume Next
    End Sub

    ''' <summary>
    ''' Needs a login first. Each check after that only logs and shows its message and does not stop
    ''' the others, so ResetCoin still runs after earlier problems.
    ''' </summary>
    Private Sub cmdSysTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSysTest.Click
        On Error GoTo ErrorHandler
        Dim ls_IPPrinter As String

        Dim ls_Msg As String = ""
        Dim ls_DBName As String = ""
        If fmAPLogin.ShowLoginDALBEZO(goFC_IDMENU, False) = False Then
            GoTo Exit0
        End If

        If CheckPrinterStatus("T70E2", gsDALBEZO_PRN_PORT) = False Then
            WriteLog("CheckPrinterStatus:Error")
            ls_Msg = "發票機無法連線" & vbNewLine
            ls_Msg &= "紙卷位置不正常或其它狀態錯誤"
            ls_Msg &= "請把發票機關機重開"
            frmMsg.ShowMsg(ls_Msg, "", False)
        End If
        ' A non-empty return value describes a problem with the receipt printer.
        ls_Msg = CheckEpsonERR(gsDALBEZO_PRN_PORT)
        If ls_Msg <> "" Then
            WriteLog("CheckEpsonERR:" & ls_Msg)
            ls_Msg = "出單機狀態有問題:" & vbNewLine & ls_Msg
            frmMsg.ShowMsg(ls_Msg, "", False)
        End If
        ' Prints a test note on the receipt printer port.
        frmTM88.DALBEZO_RefundNote(0, "系統測試", gsDALBEZO_PRN_PORT)
        ' ls_Msg is shown as a system error when the query reports failure. On success it is shown
        ' only if it is non-empty.
        If QryDALBEZOStatus(ls_Msg) = False Then
            WriteLog("QryDALBEZOStatus:" & ls_Msg)
            frmMsg.ShowMsg("系統錯誤:" & ls_Msg, "", False)

        Else
            If ls_Msg <> "" Then
                frmMsg.ShowMsg(ls_Msg, "", False)
            End If
        End If
        ' The network printer check runs only when CheckPrinterIP is set in the ini.
        ls_IPPrinter = getIni("CheckPrinterIP")
        If ls_IPPrinter <> "" Then
            If CheckNetPrinter(ls_IPPrinter, ls_Msg) = False Then
                ''出單機無法連線
                WriteLog("CheckPrinterIP:" & ls_Msg)
                ls_Msg = _T("無法連線廚房出單, 請通知櫃台!!", "")
                frmMsg.ShowMsg(ls_Msg, "", False)
            End If
        End If
        Call ResetCoin()
Exit0:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("cmdSysTest_Click")
        Resume Exit0
        Resume Next
    End Sub

    ''' <summary>
    ''' The Pick1 button selects the first table set and opens fmList with "Y".
    ''' </summary>
    Private Sub cmdMPO_Pick1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdMPO_Pick1.Click
        On Error GoTo ErrorHandler
        If sender Is cmdMPO_Pick1 Then
            msTblName = msTblName1
            msTblNo = msTblNo1
            msAreaNo = msAreaNo1
        Else
            msTblName = msTblName2
            msTblNo = msTblNo2
            msAreaNo = msAreaNo2
        End If
        miExit = 0
        WriteText("S", "C:\Image\POS.ON", Nothing)
        Me.Hide()
        gTimeEnable = True
        fmDALBEZO02.ShowForm()
        fmList.ShowForm("Y")
Exit0:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("cmdMPO_Pick1_Click")
        Resume Exit0
        Resume Next
    End Sub

    ''' <summary>
    ''' The Pick2 button selects the second table set and opens fmList with "Y". Apart from that, it
    ''' follows the same sequence as the Pick1 handler.
    ''' </summary>
    Private Sub cmdMPO_Pick2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdMPO_Pick2.Click
        On Error GoTo ErrorHandler
        If sender Is cmdMPO_Pick1 Then
            msTblName = msTblName1
            msTblNo = msTblNo1
            msAreaNo = msAreaNo1
        Else
            msTblName = msTblName2
            msTblNo = msTblNo2
            msAreaNo = msAreaNo2
        End If
        miExit = 0
        WriteText("S", "C:\Image\POS.ON", Nothing)
        Me.Hide()
        gTimeEnable = True
        fmDALBEZO02.ShowForm()
        fmList.ShowForm("Y")
Exit0:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("cmdMPO_Pick2_Click")
        Resume Exit0
        Resume Next
    End Sub
End Class
'=====[ END OF FILE ]===================================================================
