Option Strict Off
Option Explicit On

''' <summary>
''' The kiosk's globals: where it runs, the store and POS it is, the business date, and the options
''' the print routines read. InitGlobal reads the ini file; initBK3 reads the database and the
''' settings once goFC is open.
''' </summary>
Module bmBK3

    Public vMsg As String = ""
    Public vRecAffected As Integer = 0

    Public LLID As String = ""
    Public gDateSep As String = "/"
    Public gAP7Path As String = ""
    Public gBK35EXEPATH As String = ""
    Public gsServerID As String = ""
    Public gIDMENUTitle As String = ""
    Public gCntStr As String = ""
    Public gIDMENUCNTSTR As String = ""
    Public gDS As String = ""
    Public gDBPwd As String = ""

    Public gPOSID As String = ""
    Public gStoreID As String = ""
    Public gUserID As String = ""
    Public gCustName As String = ""
    Public gOPDate As String = ""
    Public gvNoByDate As String = ""
    Public gPrintLen As Integer = 42

    Public gvInvE As String = ""
    Public gvICType As String = ""
    Public gvCalAmtMode As String = ""
    Public gvCustApp As String = ""
    Public gvCustCheckType As String = ""
    Public gvHideTimeMark As String = ""
    Public gvHideCheckNo As String = ""
    Public gvInputCardType As String = ""
    Public gvInputServID As String = ""
    Public gvDeductAmtCap As String = ""
    Public gdVIPPointRate As String = ""
    Public gsBatchKey As String = ""
    Public gvPrintPackALL As String = ""
    Public gvKPFontSize As Single = 12
    Public gvKPPrintItemCode As String = ""
    Public gvKPPrintPrice As String = ""
    Public gvKPSplitS1item As String = ""
    Public gvKPSplitS2item As String = ""

    ''' <summary>
    ''' Points gINIFile at App.Path\..\DAT\psIni and the log at gWorkDir, and reads the language,
    ''' amount and date formats from the ini's PARAM section. psLogName names the log (the program
    ''' name when "").
    ''' </summary>
    Public Sub InitGlobal(ByVal psIni As String, ByVal psLogName As String)
        gWorkDir = AddBackslash(gWorkDir, "\")
        gINIFile = App.Path & "\..\DAT\" & psIni
        gLOGFile = gWorkDir & If(psLogName = "", App.EXEName, psLogName) & ".log"
        LLID = getIni("PARAM", "LLID")
        If getIni("PARAM", "AmtFmt") <> "" Then gAmtFmt = getIni("PARAM", "AmtFmt")
        If getIni("PARAM", "Calendar") <> "" Then gCalendar = getIni("PARAM", "Calendar")
        If getIni("PARAM", "DateSep") <> "" Then gDateSep = getIni("PARAM", "DateSep")
    End Sub

    ''' <summary>
    ''' Reads the POS and store ids from the settings (BK3\SYS) and the print and invoice options
    ''' from xxPARAM. A missing parameter leaves its default.
    ''' </summary>
    Public Sub initBK3()
        gPOSID = GetSetting("BK3", "SYS", "POSID", "01")
        gStoreID = GetSetting("BK3", "SYS", "StoreID", "")
        gvInvE = UCase(GetSetting("BK3", "IP", "InvE", ""))
        goFC.GetParamValue("CustName", gCustName)
        Dim sValue As String = ""
        If goFC.GetParamValue("PrintLen", sValue) Then gPrintLen = CInt(ValFS(sValue))
        If goFC.GetParamValue("KPFontSize", sValue) Then gvKPFontSize = CSng(ValFS(sValue))
        goFC.GetParamValue("ICType", gvICType)
        goFC.GetParamValue("CalAmtMode", gvCalAmtMode)
        goFC.GetParamValue("CustApp", gvCustApp)
        goFC.GetParamValue("CustCheckType", gvCustCheckType)
        goFC.GetParamValue("HideTimeMark", gvHideTimeMark)
        goFC.GetParamValue("HideCheckNo", gvHideCheckNo)
        goFC.GetParamValue("InputCardType", gvInputCardType)
        goFC.GetParamValue("InputServID", gvInputServID)
        goFC.GetParamValue("DeductAmtCap", gvDeductAmtCap)
        goFC.GetParamValue("VIPPointRate", gdVIPPointRate)
        goFC.GetParamValue("PrintPackALL", gvPrintPackALL)
        goFC.GetParamValue("KPPrintItemCode", gvKPPrintItemCode)
        goFC.GetParamValue("KPPrintPrice", gvKPPrintPrice)
        goFC.GetParamValue("KPSplitS1item", gvKPSplitS1item)
        goFC.GetParamValue("KPSplitS2item", gvKPSplitS2item)
    End Sub

    ''' <summary>
    ''' Rounds an amount for a whole-number amount format: half up when CalAmtMode is "2", else
    ''' cut; other formats keep their decimals.
    ''' </summary>
    Public Function TrimAmtFS(ByVal pvAmt As Object) As Double
        Dim dAmt As Double = ValFS(pvAmt)
        If gAmtFmt = "#,##0" Then
            If gvCalAmtMode = "2" Then
                Return Int(dAmt + 0.5)
            End If
            Return Int(dAmt)
        End If
        Return dAmt
    End Function

    ''' <summary>The names of pay types 1 to 4 (xxCode PayType).</summary>
    Public Sub getMainPayType(ByRef psPayType1 As String, ByRef psPayType2 As String, ByRef psPayType3 As String, ByRef psPayType4 As String)
        GetCodeDscp("PayType", "1", psPayType1)
        GetCodeDscp("PayType", "2", psPayType2)
        GetCodeDscp("PayType", "3", psPayType3)
        GetCodeDscp("PayType", "4", psPayType4)
    End Sub

    Private moNumKey As LanriVo.frmNumKey

    ''' <summary>
    ''' frmNumKey lives in LanriVo, where RALVENEX's My.Forms makes no default instance of it; this
    ''' stands in for one.
    ''' </summary>
    Public ReadOnly Property frmNumKey As LanriVo.frmNumKey
        Get
            If moNumKey Is Nothing OrElse moNumKey.IsDisposed Then moNumKey = New LanriVo.frmNumKey
            Return moNumKey
        End Get
    End Property

End Module
