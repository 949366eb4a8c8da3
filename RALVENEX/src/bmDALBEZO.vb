' Holds public settings and state that other code shares: feature strings, table and area numbers,
' idle-timeout values, and invoice and IC amounts. It also provides two maintenance routines.
' ClearPOSONfile removes the C:\Image\POS.ON marker file. DALBEZO_ClearTxnData purges order,
' check, invoice, monthly, slip and log rows dated before a cutoff a given number of days back.
#Region " Imports "

Imports Microsoft.Win32
Imports System.IO
Imports System.Math
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports QREncrypter
Imports AxVSPrinter8Lib
Imports ADODB

#End Region


Module bmDALBEZO

    Public gsGCNTPOS As String '測試
    Public gsDALBEZO_LINEPAY As String = ""
    Public gsDALBEZO_MPO As String
    Public gsDALBEZO_CUST As String
    Public gsDALBEZO_NO_COIN As String = ""
    Public gsDALBEZO_PRN_PORT As String = ""
    Public gsLANRIVO As String = ""  ''########## 測試 可刪除
    Public gsAVMMODE As String = ""

    Public giDispTop As Integer = 0
    ''' <summary>
    ''' Declared without As, so these fields are typed Object and hold boxed values. The same
    ''' applies to the area, table and take-out fields below.
    ''' </summary>
    Public mvIC_ADDAMT = 0
    Public mvIC_DEDUCT = 0

    Public mvTakeOutNS = ""
    Public msAreaNo = 0
    Public msTblNo = 0
    Public msTblName = ""
    Public msCHECKID = "A"
    Public gsBNo As String = ""

    Public gbPrintInv As Boolean = False

    Public giTimeOut As Integer = 120 ''超過幾秒即無客人使用
    ''' <summary>
    ''' Set once, when the module is first initialised. Other code is expected to refresh it.
    ''' </summary>
    Public gsTime As Date = Now
    Public gTimeEnable As Boolean = False

    Public msAreaNo1 = 0   ''取餐模式共桌時會使用
    Public msTblNo1 = 0
    Public msTblName1 = ""

    Public msAreaNo2 = 0
    Public msTblNo2 = 0    ''取餐模式共桌時會使用
    Public msTblName2 = ""


    Public Sub ClearPOSONfile()
        ' Errors are ignored, so a missing file or a failed delete passes silently.
        On Error Resume Next
        Dim lsFile As String
        lsFile = "C:\Image\POS.ON"
        If bmBase.FileExists(lsFile) Then
            ' MONO_IOMAP does not reach Mono's File.Delete: "\" becomes this machine's separator.
            System.IO.File.Delete(lsFile.Replace("\"c, IO.Path.DirectorySeparatorChar))
        End If
    End Sub

    ''' <summary>
    ''' The cutoff is today minus piDays, and rows dated strictly earlier are deleted. For example,
    ''' piDays 90 keeps the last 90 days plus today, and piDays 0 removes everything before today.
    ''' </summary>
    Public Sub DALBEZO_ClearTxnData(ByVal piDays As Integer)
        On Error GoTo ErrorHandler
        Dim lsDelDate

        Dim lsMsg As String, lsSql As String
        lsDelDate = DateAdd("d", piDays * -1, Date.Today)
        ' The cutoff is formatted through bmBase.FormatFS using bmBase.gCalendar, then quoted by
        ' goFC.QuotDate in each statement.
        lsDelDate = bmBase.FormatFS(lsDelDate, bmBase.gCalendar)

        lsSql = "Delete FROM ORDERH"
        lsSql = lsSql & " WHERE OPDate < " & goFC.QuotDate(lsDelDate)
        Call goFC.Execute(lsSql, vRecAffected)
        ' Each count message is replaced by the next one. Only the completion message built at the
        ' end is written to the logs.
        lsMsg = bmBase._T("點單記錄檔清除資料筆數:", "") & vRecAffected
        DoEvents()

        '點菜明細檔
        lsSql = "Delete FROM ORDERI"
        lsSql = lsSql & " WHERE OPDate < " & goFC.QuotDate(lsDelDate)
        Call goFC.Execute(lsSql, vRecAffected)
        lsMsg = bmBase._T("點單明細檔清除資料筆數:", "") & vRecAffected
        DoEvents()

        '帳單檔
        lsSql = "Delete FROM OCHECK"
        lsSql = lsSql & " WHERE OPDate < " & goFC.QuotDate(lsDelDate)
        Call goFC.Execute(lsSql, vRecAffected)
        lsMsg = bmBase._T("帳單檔清除資料筆數:", "") & vRecAffected
        DoEvents()


        '發票明細檔
        lsSql = "Delete FROM INVOICE  "
        lsSql = lsSql & " WHERE OPDate < " & goFC.QuotDate(lsDelDate)
        Call goFC.Execute(lsSql, vRecAffected)
        DoEvents()

        '發票檔
        If goFC.TableExists("InvE") Then
            lsSql = "DELETE FROM INVE "
            lsSql = lsSql & " WHERE OPDate < " & goFC.QuotDate(lsDelDate)
            Call goFC.Execute(lsSql, vRecAffected)
            DoEvents()
        End If

        '月結檔
        lsSql = "Delete FROM M_CHECK"
        lsSql = lsSql & " WHERE OPDate < " & goFC.QuotDate(lsDelDate)
        Call goFC.Execute(lsSql, vRecAffected)
        lsMsg = bmBase._T("月結檔清除資料筆數:", "") & vRecAffected
        DoEvents()


        '收支帳檔
        lsSql = "Delete FROM M_SLIP"
        ' M_SLIP filters on SlipDate and xxAPLog on FileDate instead of OPDate.
        lsSql = lsSql & " WHERE SlipDate < " & goFC.QuotDate(lsDelDate)
        Call goFC.Execute(lsSql, vRecAffected)
        lsMsg = bmBase._T("收支檔清除資料筆數:", "") & vRecAffected
        DoEvents()

        '-----APLog----
        lsSql = "DELETE FROM xxAPLog"
        lsSql = lsSql & " WHERE FileDate < " & goFC.QuotDate(lsDelDate)
        Call goFC.Execute(lsSql, vRecAffected)
        lsMsg = bmBase._T("作業記錄檔清除資料筆數:", "") & vRecAffected
        DoEvents()

        lsMsg = bmBase._T("作業完成, 清除資料日期:", "") & lsDelDate
        Call bmADODB.WriteAPLog(App.EXEName, "清檔作業", lsMsg, Nothing)
        Call bmBase.WriteLog(lsMsg)

EXIT_SUB:
        On Error Resume Next
        Exit Sub

' Each delete runs as its own statement. A failure stops the remaining deletes, but tables already
' purged stay purged.
ErrorHandler:
        Call bmBase.ErrorSave("DALBEZO_ClearTxnData", "")
        GoTo EXIT_SUB
        Resume Next

    End Sub

End Module
