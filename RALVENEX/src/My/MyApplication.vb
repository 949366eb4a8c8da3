' Startup reads the work folder from the registry and the ini into globals. It then chooses the
' menu and main database connection strings by checking the IDE, GCNTPOS and DALBEZO in that
' order, and logs each choice with passwords masked. It opens both connections and ends the
' process if either fails, then sets the operating date and reads the display, timeout and printer
' parameters from the PARAM section. Finally it lays out the list form and the kiosk forms from
' the screen size and shows the welcome form. A second routine builds the menu connection string
' from ini values, asking for any missing provider or server and saving the answer.
Option Explicit On
Option Strict Off
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Text.RegularExpressions

Namespace My

    Partial Class MyApplication
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            ' Any runtime error jumps to SubErr, which logs through ErrorProc and resumes at the
            ' statement after the failing one. Startup therefore keeps going with whatever globals
            ' were set before the error.
            On Error GoTo SubErr
            Dim sIni As String
            Dim sLine As String
            Dim sMsg As String
            Dim lWidth As Integer
            Dim lHeight As Integer
            Dim sIDMenuTitle As Object
            Dim sGetIni As String
            sGetIni = ""

            ' GetSetting reads the VB registry store under application "SYS", section "AP7". An
            ' empty result means no folder is configured, so the default folder is used and
            ' created if it is missing.
            gWorkDir = GetSetting("SYS", "AP7", "WorkDir", "")
            If gWorkDir = "" Then gWorkDir = "C:\APClient"
            If DirExists(gWorkDir) = False Then
                System.IO.Directory.CreateDirectory(gWorkDir)
            End If

            sIni = "AP7.ini"
            ' A missing ini file only raises a warning; InitGlobal and the rest of startup still
            ' run.
            If FileExists(App.Path & "\..\DAT\" & sIni) = False Then
                MsgBox("ini ERROR:" & sIni)
            End If

            Call InitGlobal(sIni, "")
            Call WriteLog("................")
            Call WriteLog("EXE=" & App.EXEName)
            Call WriteLog("INI=" & sIni)
            Call WriteLog("LLID=" & LLID)
            Call WriteLog("AmtFmt=" & gAmtFmt)
            Call WriteLog("Calendar=" & gCalendar)
            Call WriteLog("DateSep=" & gDateSep)

            gsLANRIVO = getIni("PARAM", "LANRIVO")
            If gsLANRIVO <> "" Then
                Call WriteLog("LANRIVO=" & gsLANRIVO)
            End If

            gsAVMMODE = getIni("PARAM", "AVMMODE")
            Call WriteLog("AVMMODE=" & gsAVMMODE)

            sGetIni = getIni("PARAM", "GCNTPOS")
            ' GCNTPOS is trimmed and upper-cased, so " y " counts as "Y". DALBEZO below is
            ' compared exactly as read, so only an exact "Y" selects that branch.
            gsGCNTPOS = UCase(Trim(sGetIni))

            sIDMenuTitle = GetSetting("SYS", "ID", "IDMENUTITLE", "")

            Dim sPsID As String
            Dim sPsOutput As String
            sPsID = ""
            sPsOutput = ""
            ' Every command-line argument is logged in upper case.
            For Each sLine In My.Application.CommandLineArgs
                Call WriteLog("ARGS=" & UCase(sLine))
                If UCase(sLine) = "APS" Then
                    sPsID = "APS"
                End If
            Next

            ' The first argument goes to sPsID and the second to sPsOutput. With no arguments both
            ' stay empty.
            If My.Application.CommandLineArgs.Count > 0 Then
                sPsID = Me.CommandLineArgs.Item(0)
            End If
            If My.Application.CommandLineArgs.Count > 1 Then
                sPsOutput = Me.CommandLineArgs.Item(1)
            End If

            Dim sDALBEZO As String
            sDALBEZO = getIni("PARAM", "DALBEZO")
            ' Branch order matters: the IDE and GCNTPOS=Y both take both connection strings from
            ' the ini even when DALBEZO=Y. Only the last branch falls back to the local SQLite files.
            If CheckIDE() = True Then
                gIDMENUCNTSTR = getIni("PARAM", "GCNTMENU")
                gCntStr = getIni("PARAM", "GCNT")
                gBK35EXEPATH = "C:\BK35\EXE"
                gsServerID = "IDE"
            ElseIf gsGCNTPOS = "Y" Then
                gIDMENUCNTSTR = getIni("PARAM", "GCNTMENU")
                gCntStr = getIni("PARAM", "GCNT")
                gBK35EXEPATH = "C:\BK35\EXE"
                gsServerID = "POSSERVER"
            ElseIf sDALBEZO = "Y" Then
                gIDMENUTitle = "AP7"
                gIDMENUCNTSTR = "PROVIDER=SQLOLEDB;DATA SOURCE=(LOCAL);INITIAL CATALOG=BK35MENU;USER ID=idsa;Password=<DB_PASSWORD>;"
                gCntStr = "PROVIDER=SQLOLEDB;DATA SOURCE=(LOCAL);INITIAL CATALOG=BKSQL;USER ID=idsa;Password=<DB_PASSWORD>;"
                gBK35EXEPATH = "C:\BK35\EXE"
                gsServerID = "DALBEZO"
            Else
                ' These SQLite paths are relative, so they resolve against the process's current
                ' directory rather than App.Path. An empty gBK35EXEPATH and gsServerID mark this
                ' local mode.
                gIDMENUCNTSTR = "DRIVER=SQLite3 ODBC Driver;Database=..\DB\BK35MENU.db;"
                gCntStr = "DRIVER=SQLite3 ODBC Driver;Database=..\DB\BKSQL.db;"
                gBK35EXEPATH = ""
                gsServerID = ""
            End If

            Call WriteLog("IDMENUTITLE=" & sIDMenuTitle)
            ' Connection strings pass through HidePassword before logging, so the log never shows
            ' the password value.
            Call WriteLog("IDMENU=" & HidePassword(gIDMENUCNTSTR))
            Call WriteLog("GCNT=" & HidePassword(gCntStr))
            Call WriteLog("GCNTPOS=" & gsGCNTPOS)
            Call WriteLog("DALBEZO=" & sDALBEZO)

            gAP7Path = App.Path
            Call WriteLog("AP7Path=>" & gAP7Path)
            Call WriteLog("BK35EXEPATH=" & gBK35EXEPATH)
            Call WriteLog("ServerID=" & gsServerID)
            Call WriteLog("App.Title=>" & App.Title)

            ' The menu connection opens first. If it fails, End stops the process at once, and the
            ' error handler never runs.
            goFC_IDMENU = New FitsConnection(gIDMENUCNTSTR)
            If goFC_IDMENU.IsOpen = True Then
                Call WriteLog("IDMENU connect OK. ")
            Else
                sMsg = "IDMENU connect Error:" & HidePassword(gIDMENUCNTSTR)
                Call frmMsg.ShowMsg(sMsg, "", False)
                End
            End If

            ' ConnectADO opens gCnt with a timeout argument of 10. A failure ends the process
            ' after the message.
            If ConnectADO(gCntStr, gCnt, 10) = False Then
                sMsg = _T("連線失敗!", "") & vbCrLf & gDS & vbCrLf
                MsgBox(sMsg)
                End
            End If

            ' The order matters: the database type is set from gCntStr, then the goFC wrapper is
            ' built on the open connection, then initBK3 runs. The SetParamValue calls below need
            ' goFC to exist.
            Call SetDBType(gCntStr)
            goFC = New FitsConnection(gCnt, gCntStr)
            Call initBK3()
            Call WriteLog("InitBK3 OK")
            ' Writes DALBEZO=Y back to the ini. From the next start on, the DALBEZO branch above is taken
            ' unless running in the IDE or with GCNTPOS=Y.
            Call putIni("PARAM", "DALBEZO", "Y")
            goFC.SetParamValue("UseDALBEZO", "Y")
            gUserID = "DALBEZO"
            ' In GCNTPOS mode the operating date comes from the shared parameter. Otherwise
            ' today's date, formatted with gCalendar, is stored. gvNoByDate takes characters 1-4,
            ' 6-7 and 9-10, so "YYYY/MM/DD" becomes "YYYYMMDD". This assumes the format gives a
            ' four-digit year with single separators at positions 5 and 8.
            If gsGCNTPOS = "Y" Then
                gOPDate = goFC.Param("OPDate", "")
            Else
                gOPDate = Format(Now(), gCalendar)
                gvNoByDate = Mid(gOPDate, 1, 4) & Mid(gOPDate, 6, 2) & Mid(gOPDate, 9, 2)
                goFC.SetParamValue("OPDate", gOPDate)

            End If

            ' Setting MainForm inside the Startup event makes fmWelcome the form the application
            ' runs on.
            My.Application.MainForm = fmWelcome

            sGetIni = getIni("PARAM", "DALBEZO_MPO")
            gsDALBEZO_MPO = Trim(sGetIni)
            sMsg = "DALBEZO_MPO:" & gsDALBEZO_MPO
            Call WriteLog(sMsg)

            sGetIni = getIni("PARAM", "DALBEZO_CUST")
            gsDALBEZO_CUST = Trim(sGetIni)

            ' DispTop is the height of the list area in pixels. It defaults to 566 when absent;
            ' otherwise ValFS turns the text into a number.
            sGetIni = getIni("PARAM", "DispTop")
            If sGetIni = "" Then
                giDispTop = 566
            Else
                giDispTop = Convert.ToInt32(ValFS(sGetIni))
            End If
            sMsg = "DispTop:" & giDispTop
            Call WriteLog(sMsg)

            ' An empty value stays empty; any other value is stored in upper case.
            sGetIni = getIni("PARAM", "DALBEZO_NO_COIN")
            If sGetIni = "" Then
                gsDALBEZO_NO_COIN = ""
            Else
                gsDALBEZO_NO_COIN = UCase(sGetIni)
            End If
            sMsg = "DALBEZO_NO_COIN:" & gsDALBEZO_NO_COIN
            Call WriteLog(sMsg)

            sGetIni = getIni("PARAM", "DALBEZO_LINEPAY")
            If sGetIni = "" Then
                gsDALBEZO_LINEPAY = ""
            Else
                gsDALBEZO_LINEPAY = UCase(sGetIni)
            End If
            sMsg = "DALBEZO_LINEPAY:" & gsDALBEZO_LINEPAY
            Call WriteLog(sMsg)

            ' The printer port defaults to COM2, and a configured value keeps its original case.
            sGetIni = getIni("PARAM", "DALBEZO_PRN_PORT")
            If sGetIni = "" Then
                gsDALBEZO_PRN_PORT = "COM2"
            Else
                gsDALBEZO_PRN_PORT = sGetIni
            End If
            sMsg = "DALBEZO_PRN_PORT:" & gsDALBEZO_PRN_PORT
            Call WriteLog(sMsg)

            sGetIni = getIni("PARAM", "DALBEZO_TimeOut")
            If sGetIni = "" Then
                giTimeOut = 120
            Else
                giTimeOut = Convert.ToInt32(ValFS(sGetIni))
            End If
            ' An absent value gives 120, and so does any value outside 20..300. For example, 10
            ' becomes 120, while 300 is kept.
            If giTimeOut < 20 Or giTimeOut > 300 Then
                giTimeOut = 120
            End If
            sMsg = "DALBEZO_TimeOut:" & giTimeOut
            Call WriteLog(sMsg)

            sGetIni = getIni("PARAM", "PayTimeOut")
            If sGetIni = "" Then
                giPayTimeOut = 90
            Else
                giPayTimeOut = Convert.ToInt32(ValFS(sGetIni))
            End If
            ' Same rule as DALBEZO_TimeOut: anything outside 20..300 becomes 90.
            If giPayTimeOut < 20 Or giPayTimeOut > 300 Then
                giPayTimeOut = 90
            End If
            sMsg = "PayTimeOut:" & giPayTimeOut
            Call WriteLog(sMsg)



            lWidth = Screen.PrimaryScreen.Bounds.Width
            lHeight = Screen.PrimaryScreen.Bounds.Height
            ' Landscape splits the screen side by side. For example, 1920x1080 gives the list
            ' 960x566 at 0,0 and fmDALBEZO02 960x1080 at left 960.
            If lWidth > lHeight Then
                'rec
                fmList.Width = lWidth / 2
                fmList.Height = giDispTop
                fmList.Left = 0
                fmList.Top = 0

                'dalbezo
                fmDALBEZO02.Width = lWidth / 2
                fmDALBEZO02.Height = lHeight
                fmDALBEZO02.Top = 0
                ' With Option Strict Off, lWidth / 2 is a Double that is rounded to even when
                ' assigned. On a 1365-pixel screen both halves get 682, and fmDALBEZO02 starts at
                ' 682.
                fmDALBEZO02.Left = lWidth / 2

            Else
                'rec
                fmList.Width = lWidth
                fmList.Height = giDispTop
                fmList.Left = 0
                fmList.Top = 0

                'dalbezo
                fmDALBEZO02.Height = lHeight - giDispTop
                ' In portrait the kiosk form fills whatever space is left below the list. For
                ' example, 1080x1920 with DispTop 566 gives fmDALBEZO02 1080x1354 at top 566.
                fmDALBEZO02.Width = lWidth
                fmDALBEZO02.Top = giDispTop
                fmDALBEZO02.Left = 0


            End If

            ' The welcome, pick and note screens share fmDALBEZO02's area, so they replace each other
            ' in the same place.
            fmWelcome.Bounds = fmDALBEZO02.Bounds
            fmPickBtn.Top = fmDALBEZO02.Top
            fmPickBtn.Left = fmDALBEZO02.Left
            fmPickBtn.Width = fmDALBEZO02.Width
            fmPickBtn.Height = fmDALBEZO02.Height
            fmItemNote.Bounds = fmDALBEZO02.Bounds

            fmWelcome.ShowForm()

            ' Only the non-GCNTPOS path calls DALBEZO_ClearTxnData, with argument 90.
            If gsGCNTPOS = "Y" Then
            Else
                Call DALBEZO_ClearTxnData(90)

            End If

Exit_Sub:
            ' A normal run reaches this label, and the sub simply exits.
            On Error Resume Next
            Exit Sub
SubErr:
            Call ErrorProc("StartUp")
            Resume Next
        End Sub

        ''' <summary>
        ''' Replaces whatever follows Password= or PWD= up to the next semicolon with ***, matching
        ''' case-insensitively and keeping the key's own case. For example, "User ID=idsa;PWD=abc;"
        ''' becomes "User ID=idsa;PWD=***;". The Jet key "Database Password=" is covered by the same
        ''' match. Nothing becomes "".
        ''' </summary>
        Private Shared Function HidePassword(ByVal sCntStr As String) As String
            If sCntStr Is Nothing Then Return ""
            Return Regex.Replace(sCntStr, "(Password|PWD)=[^;]*", "$1=***", RegexOptions.IgnoreCase)
        End Function

        ''' <summary>
        ''' Builds gIDMENUCNTSTR from the PARAM keys IDMENU, DBProvider, DBSource and DBPWD in
        ''' gINIFile. Missing provider or server values are asked for interactively and written
        ''' back, so later runs read them without asking.
        ''' </summary>
        Private Sub InitAP7_IDMENUCNTSTR()
            On Error GoTo ErrHandle
            Dim sDBPwd As String
            Dim sDBType As String
            Dim sDBSrv As String
            Dim sDBName As String
            Dim sMsg As String
            Dim sDef As String

            sMsg = ""
            sDef = ""

            sDBName = getIni(gINIFile, "PARAM", "IDMENU")
            sDBName = UCase(sDBName)
            ' An empty IDMENU falls back to BK35MENU; any configured name is upper-cased.
            If sDBName = "" Then
                sDBName = "BK35MENU"
            End If


            sDBType = getIni(gINIFile, "PARAM", "DBProvider")
            sDBType = UCase(sDBType)
            ' An empty provider falls through to the prompt. A configured provider skips the
            ' prompt and goes straight to validation.
            If sDBType = "" Then
            Else
                GoTo F_DB_TYPE
            End If

F_ASK_DBTYPE:
            sMsg = _T("指定主選單資料庫類別", "") & vbCrLf
            sMsg = sMsg & "  SQL: MS SQLserver" & vbCrLf
            sMsg = sMsg & "  PGSQL: PostgreSQL" & vbCrLf
            sMsg = sMsg & "  JET: MS Access資料庫"


            ' The answer is saved before it is checked, so an invalid entry is written to the ini
            ' and the prompt repeats. Cancel makes InputBox return "", which leads to the empty
            ' case and ends the process.
            sDBType = InputBox(sMsg, "DBProvider", "SQL")
            sDBType = UCase(sDBType)
            Call putIni(gINIFile, "PARAM", "DBProvider", sDBType)

F_DB_TYPE:
            Select Case sDBType
                ' SQ3 is accepted here even though the prompt does not list it.
                Case "JET", "SQL", "PGSQL", "SQ3"
                    'OK
                Case ""
                    sMsg = _T("必須指定主選單資料庫類別", "")
                    Call frmMsg.ShowMsg(sMsg, "", False)
                    End
                Case Else
                    sMsg = _T("主選單資料庫類別錯誤", "") & "(" & sDBType & ")"
                    Call frmMsg.ShowMsg(sMsg, "", False)
                    GoTo F_ASK_DBTYPE
            End Select


            ' The server is asked for only when DBSource is empty. The suggested default depends
            ' on the type; SQ3 and JET both suggest ".\" plus the database name plus ".MDB". An
            ' empty answer ends the process, and any other answer is upper-cased before it is
            ' saved.
            sDBSrv = getIni(gINIFile, "PARAM", "DBSource")
            If sDBSrv = "" Then
                Select Case sDBType
                    Case "SQ3"
                        sMsg = _T("請輸入主選單MDB檔存放主機路徑", "")
                        sDBSrv = InputBox(sMsg, _T("指定主選單資料庫", ""), ".\" & sDBName & ".MDB")
                    Case "SQL"
                        sMsg = _T("請輸入SQL伺服器名稱(SQL)", "")
                        sDBSrv = InputBox(sMsg, _T("指定主選單資料庫", ""), "ServerName")
                    Case "JET"
                        sMsg = _T("請輸入主選單MDB檔存放主機路徑", "")
                        sDBSrv = InputBox(sMsg, _T("指定主選單資料庫", ""), ".\" & sDBName & ".MDB")
                    Case "PGSQL"
                        sMsg = _T("請輸入資料庫伺服器位置(IP)", "")
                        sDBSrv = InputBox(sMsg, _T("指定主選單資料庫", ""), "DB server IP")
                End Select
                If sDBSrv = "" Then
                    sMsg = _T("必須指定主選單資料庫伺服器", "")
                    Call frmMsg.ShowMsg(sMsg, "", False)
                    End
                End If
                sDBSrv = UCase(sDBSrv)
                Call putIni(gINIFile, "PARAM", "DBSource", sDBSrv)
            End If

            sDBPwd = getIni(gINIFile, "PARAM", "DBPWD")
            If sDBPwd = "" Then
                sDBPwd = "<DEFAULT_DB_PASSWORD>"
            End If
            ' The configured or default password goes through Encrypt, and the result is appended
            ' after each string's password key below.
            gDBPwd = Encrypt(sDBPwd, "<ENCRYPT_KEY>")

            Select Case sDBType
                Case "SQ3"
                    gDS = "DRIVER=SQLite3 ODBC Driver;"
                    gDS = gDS & "Database=" & sDBSrv & ";"
                    gDS = gDS & "Password="
                Case "JET"
                    gDS = "Provider=Microsoft.Jet.OLEDB.4.0;"
                    gDS = gDS & "Data Source=" & sDBSrv & ";"
                    gDS = gDS & "Jet OLEDB:Database Password="
                Case "PGSQL"
                    ' PostgreSQL always uses port 5432 and user IDSA; only the server comes from
                    ' the ini.
                    gDS = "DRIVER={PostgreSQL Unicode};PORT=5432;"
                    gDS = gDS & "SERVER=" & sDBSrv & ";"
                    gDS = gDS & "DATABASE=" & sDBName & ";"
                    gDS = gDS & "UID=IDSA;"
                    gDS = gDS & "PWD="
                ' Validation lets only JET, SQL, PGSQL and SQ3 reach this point, so Case Else
                ' builds the SQL Server string.
                Case Else
                    gDS = "Provider=SQLOLEDB;"
                    gDS = gDS & "Data Source=" & sDBSrv & ";"
                    gDS = gDS & "Initial Catalog=" & sDBName & ";"
                    gDS = gDS & "User ID=idsa;"
                    gDS = gDS & "Password="
            End Select
            ' gDS keeps the connection string without the password, and gIDMENUCNTSTR gets the
            ' full string.
            gIDMENUCNTSTR = gDS & gDBPwd

ExitSub:
            On Error Resume Next
            Exit Sub
ErrHandle:
            Call ErrorProc("ProcessName")
            Resume Next
        End Sub

    End Class

End Namespace
