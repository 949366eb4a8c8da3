' initForm loads this form's print settings and prepares its printer control, and it must run
' before those fields are read. Most options come from FitsDB.goFC.GetParamValue, which returns a
' Boolean and fills the field it is passed. The rest come from the registry through GetSetting.
' Each value is given a default when it is missing and is usually upper-cased, and the results go
' into class fields. The vsp printer control is then set up with the left margin taken from the
' registry.
Option Strict Off
Option Explicit On
Imports C1.Win.C1FlexGrid
Imports ADODB
Partial Public Class frmTM88
    Inherits Form

    ''' <summary>
    ''' Fills about sixty class fields in one pass and ends by configuring vsp; calling it again
    ''' re-reads every source and overwrites the fields, except where a branch has no default.
    ''' </summary>
    Public Sub initForm()

        ' The handler logs the error and resumes at the statement after the one that failed, so a
        ' bad value skips only that assignment and the remaining settings still load.
        On Error GoTo ErrorHandler

        Dim ss As String
        ' Declared as Object so the registry string can be tested against "" and then passed to
        ' Val without conversion under Option Strict Off.
        Dim vTMXLT As Object

        '初使化各個Control
        Call bmBase.initCaption(Me)

        '初使化其他變數
        ss = ""

        ' These three values are set unconditionally on every call; no parameter or registry key
        ' overrides them.
        mvYLT = 100
        mvWidth = 3680
        mvHeight = 8000

        '是否要印帳單右下角的『帳單列印記錄序號』 2008/2/27
        If Not FitsDB.goFC.GetParamValue("PrintCheckSort", msPrintCheckSort) Then
            ' This pattern repeats throughout: a missing parameter gives "N", and a present one is
            ' upper-cased so a stored "y" becomes "Y".
            msPrintCheckSort = "N"
        Else
            msPrintCheckSort = UCase(msPrintCheckSort)
        End If


        If Not FitsDB.goFC.GetParamValue("PrintOrderNoAmt", msPrintOrderNoAmt) Then
            msPrintOrderNoAmt = "N"
        Else
            msPrintOrderNoAmt = UCase(msPrintOrderNoAmt)
        End If

        '是否要顯示訂單的小計 2008/2/27
        If Not FitsDB.goFC.GetParamValue("PrintOrderTotal", msPrintOrderTotal) Then
            msPrintOrderTotal = "N"
        Else
            msPrintOrderTotal = UCase(msPrintOrderTotal)
        End If

        '是否要顯示訂單的服務費 2008/2/27
        If Not FitsDB.goFC.GetParamValue("PrintOrderSVC", msPrintOrderSVC) Then
            msPrintOrderSVC = "N"
        Else
            msPrintOrderSVC = UCase(msPrintOrderSVC)
        End If

        '結帳帳單是否要印未結帳的訂單 2008/02/29
        If Not FitsDB.goFC.GetParamValue("PrintCheckSkip", msPrintCheckSkip) Then
            msPrintCheckSkip = "N"
        Else
            msPrintCheckSkip = UCase(msPrintCheckSkip)
        End If

        '10/11/07 是否顯示訂單手寫功能
        If Not FitsDB.goFC.GetParamValue("KListRemark", mvKListRemark) Then
            ' Unlike most flags, this value is kept exactly as stored, with no upper-casing, and
            ' defaults to an empty string rather than "N".
            mvKListRemark = ""
        End If

        '10/12/07 是否顯示手動添加表頭功能
        If Not FitsDB.goFC.GetParamValue("KPAddTblName", mvKPAddTblName) Then
            mvKPAddTblName = ""
        Else
            mvKPAddTblName = UCase(mvKPAddTblName)
        End If

        '10/16/07 是否顯示台號
        'PrintOrderNoCustID=Y：訂單顯示台號
        'PrintOrderNoCustID=2：表示顯示 (客數)
        If Not FitsDB.goFC.GetParamValue("PrintOrderNoCustID", mvPrintOrderNoCustID) Then
            ' Upper-casing normalises "y" to "Y" and leaves the numeric option "2" unchanged.
            mvPrintOrderNoCustID = ""
        Else
            mvPrintOrderNoCustID = UCase(mvPrintOrderNoCustID)
        End If

        '10/24/07 是否顯示入帳單的入帳時間
        If Not FitsDB.goFC.GetParamValue("InvPrintPoint", mvInvPrintPoint) Then
            mvInvPrintPoint = ""
        Else
            mvInvPrintPoint = UCase(mvInvPrintPoint)
        End If

        '11/14/07(wd) 排序的順序
        If FitsDB.goFC.GetParamValue("KPSortByType", mvSortByType) Then
            ' There is no Else branch, so when KPSortByType is missing mvSortByType keeps whatever
            ' value it already held.
            mvSortByType = UCase(mvSortByType)
        End If

        '11/27/07 列印外太帳時. 是否要將該張帳單的外帶單號印出來.
        If Not FitsDB.goFC.GetParamValue("PrintTakeOutNo", mvPrintTakeOutNo) Then
            mvPrintTakeOutNo = "N"
        Else
            mvPrintTakeOutNo = UCase(mvPrintTakeOutNo)
        End If

        '11/29/07 結帳帳單的Logo列印 Y/N
        If Not FitsDB.goFC.GetParamValue("PrintCheckLogo", mvPrintCheckLogo) Then
            mvPrintCheckLogo = "N"
        Else
            mvPrintCheckLogo = UCase(mvPrintCheckLogo)
        End If

        '11/29/07 結帳帳單中的點餐總額部分. 不列該張點餐的免費部分.
        If Not FitsDB.goFC.GetParamValue("PrintCheckNoFreeAmt", mvPrintCheckNoFreeAmt) Then
            mvPrintCheckNoFreeAmt = "N"
        Else
            mvPrintCheckNoFreeAmt = UCase(mvPrintCheckNoFreeAmt)
        End If

        '11/29/07 結帳帳單中的點餐總額部分. 不計入NoTransAMT
        If Not FitsDB.goFC.GetParamValue("PrintCheckNTAmt", mvPrintCheckNTAmt) Then
            mvPrintCheckNTAmt = "N"
        Else
            mvPrintCheckNTAmt = UCase(mvPrintCheckNTAmt)
        End If

        '11/29/07 結帳帳單是否要列印手寫條碼.
        If Not FitsDB.goFC.GetParamValue("PrintCheckBarCode", mvPrintCheckBarCode) Then
            mvPrintCheckBarCode = ""
        Else
            mvPrintCheckBarCode = UCase(mvPrintCheckBarCode)
        End If

        '2008/10/02 結帳帳單是否要印單號
        If Not FitsDB.goFC.GetParamValue("PrintCheckNoTblName", mvPrintCheckNoTblName) Then
            mvPrintCheckNoTblName = "N"
        Else
            mvPrintCheckNoTblName = UCase(mvPrintCheckNoTblName)
        End If

        '2008/11/17 結帳帳單是否要印訂單No
        If Not FitsDB.goFC.GetParamValue("PrintCheckNoCheckNo", mvPrintCheckNoCheckNo) Then
            mvPrintCheckNoCheckNo = "N"
        Else
            mvPrintCheckNoCheckNo = UCase(mvPrintCheckNoCheckNo)
        End If

        '13/03/09 是否要印添單的憑條. Y=要印, N=不印.
        If Not FitsDB.goFC.GetParamValue("PrintOrderAddBox", mvPrintOrderAddBox) Then
            mvPrintOrderAddBox = ""
        Else
            mvPrintOrderAddBox = UCase(mvPrintOrderAddBox)
        End If

        '2007/11/01 帳單的字型大小
        If Not FitsDB.goFC.GetParamValue("PrintCheckFontSize", ss) Then
            ' The order and check font sizes default to 13 when missing, and no lower bound is
            ' applied to a stored value, unlike the list and pack font sizes further down.
            miPrintCheckFontSize = 13
        Else
            miPrintCheckFontSize = Convert.ToInt32(ValFS(ss))
        End If

        '06/24/08(wd) 訂點單的標楣字體
        '06/24/08(wd) 訂點單的內容字體
        If Not FitsDB.goFC.GetParamValue("PrintOrderFontSize", ss) Then
            miPrintOrderFontSize = 13
        Else
            miPrintOrderFontSize = Convert.ToInt32(ValFS(ss))
        End If

        If FitsDB.goFC.GetParamValue("PrintOrderFontSizeH", ss) = False Then
            ' The header font defaults to 15, two points larger than the body default of 13 set
            ' just above.
            miPrintOrderFontSizeH = 15
        Else
            miPrintOrderFontSizeH = Convert.ToInt32(ValFS(ss))
        End If

        '是不是要在訂單的添菜/退菜中間畫線 2014/05/07
        If Not FitsDB.goFC.GetParamValue("PrintOrderAddLine", mvPrintOrderAddLine) Then
            mvPrintOrderAddLine = "N"
        Else
            mvPrintOrderAddLine = UCase(mvPrintOrderAddLine)
        End If

        '升級後通用之帳單時間設定
        If FitsDB.goFC.GetParamValue("PrintOrderNoTime", mvPrintOrderNoTime) = False Then
            mvPrintOrderNoTime = "N"
        Else
            mvPrintOrderNoTime = UCase(mvPrintOrderNoTime)
        End If

        '是否列印進銷存調整價
        If FitsDB.goFC.GetParamValue("PrintCheckINV", mvPrintCheckINV) = False Then
            mvPrintCheckINV = "N"
        Else
            ' Trim runs before UCase here, so " y " becomes "Y"; most other flags are not trimmed,
            ' so surrounding spaces survive in them.
            mvPrintCheckINV = UCase(Trim(mvPrintCheckINV))
        End If


        '是否將繁體中文轉為英文
        If FitsDB.goFC.GetParamValue("PrintCheckENG", mvPrintCheckENG) = False Then
            mvPrintCheckENG = "N"
        Else
            mvPrintCheckENG = UCase(Trim(mvPrintCheckENG))
        End If

        '是否打序號
        If FitsDB.goFC.GetParamValue("PrintNoSeqNo", msPrintNoSeqNo) = False Then
            msPrintNoSeqNo = "N"
        Else
            msPrintNoSeqNo = UCase(Trim(msPrintNoSeqNo))
        End If


        '是否訂單上顯示出數量不足的品項
        If FitsDB.goFC.GetParamValue("KPAlertQty", msKPAlertQty) = False Then
            msKPAlertQty = "N"
        Else
            msKPAlertQty = UCase(Trim(msKPAlertQty))
        End If

        '升級後通用之廣播出菜是否插入ESC
        If FitsDB.goFC.GetParamValue("KPPrintESC", mvKPPrintESC) = False Then
            mvKPPrintESC = "N"
        Else
            mvKPPrintESC = UCase(mvKPPrintESC)
        End If

        '是否列印外帶
        If FitsDB.goFC.GetParamValue("KPNoTakeOut", mvKPNoTakeOut) = False Then
            mvKPNoTakeOut = "N"
        Else
            mvKPNoTakeOut = UCase(mvKPNoTakeOut)
        End If

        '升級後通用之是否列印訂點單機表備註
        If FitsDB.goFC.GetParamValue("KPPrintMenuRemark", mvKPPrintMenuRemark) = False Then
            mvKPPrintMenuRemark = "N"
        Else
            mvKPPrintMenuRemark = UCase(mvKPPrintMenuRemark)
        End If

        '升級後通用之是否在列印零點單的時候將調過單的品項也列印出來
        If FitsDB.goFC.GetParamValue("KPChangeItemRed", mvKPChangeItemRed) = False Then
            mvKPChangeItemRed = "N"
        Else
            mvKPChangeItemRed = UCase(mvKPChangeItemRed)
        End If

        '廣播廚房帳單是否要印未結帳的訂單 2008/02/29
        If GetSetting("BK3", "KP", "chkPrintKPortCust", "") = "Y" Then
            ' The comparison is case-sensitive against the raw registry string, so "y" or " Y"
            ' both produce "N".
            mvChkPrintKPortCust = "Y"
        Else
            mvChkPrintKPortCust = "N"
        End If

        ' The key is read from the BK3 registry section rather than AP7, and no fallback is
        ' applied before the numeric conversion.
        ss = GetSetting("BK3", "KP", "lblKPortTopMargin", "")
        miKPortTopMargin = Convert.ToInt32(ValFS(ss))

        '升級後通用之廣播備註Topmargin
        If Not FitsDB.goFC.GetParamValue("KPListTopMargin", ss) Then
            ' When the parameter is absent the top margin is 0.
            miKPListTopMargin = 0
        Else
            miKPListTopMargin = Convert.ToInt32(ValFS(ss))
        End If

        ' These AP7 registry flags are stored raw, with "" when absent; only chkNoDeductDetail is
        ' upper-cased afterwards.
        mvChkPrintCheck455Cut = GetSetting("AP7", "KP", "chkPrintCheck455Cut", "")
        '是否要印免服務費的項目以服務費一起印出來
        mvChkNoServType = GetSetting("AP7", "KP", "chkNoServType", "")

        '是否後台排序 2008/8/7
        mvChkOrderSort = GetSetting("AP7", "KP", "ChkOrderSort", "")

        '是否廣播帳單印備註 2008/8/8
        mvChkPrintKPremark = GetSetting("AP7", "KP", "chkPrintKPremark", "")

        mvChkNoDeductDetail = GetSetting("AP7", "KP", "chkNoDeductDetail", "")
        mvChkNoDeductDetail = UCase(mvChkNoDeductDetail)

        ' This flag is reduced to "Y" or "N", so any stored value other than exactly "Y" becomes
        ' "N".
        If GetSetting("AP7", "KP", "chkCheckPrintHRemark", "") = "Y" Then
            mvChkCheckPrintHRemark = "Y"
        Else
            mvChkCheckPrintHRemark = "N"
        End If

        '列印帳單品項備註 2009/12/22
        If Not FitsDB.goFC.GetParamValue("PrintCheckItemRemark", msPrintCheckItemRemark) Then
            msPrintCheckItemRemark = "N"
        Else
            msPrintCheckItemRemark = UCase(msPrintCheckItemRemark)
        End If

        '列印帳單的內用外帶代表的名字
        If Not FitsDB.goFC.GetParamValue("PrintPackRemark1", mvPrintPackRemark1) Then
            ' The dine-in and take-out labels are kept as entered, with no case change, because
            ' they are printed text rather than flags.
            mvPrintPackRemark1 = ""
        End If
        If Not FitsDB.goFC.GetParamValue("PrintPackRemark2", mvPrintPackRemark2) Then
            mvPrintPackRemark2 = ""
        End If

        '客戶注一和注二的內容 2010/10/06
        If Not FitsDB.goFC.GetParamValue("SlipRemark", mvSlipRemark) Then
            ' The five slip remark texts each default to "" independently, so a missing one does
            ' not affect the others.
            mvSlipRemark = ""
        End If
        If Not FitsDB.goFC.GetParamValue("SlipRemark1", mvSlipRemark1) Then
            mvSlipRemark1 = ""
        End If
        If Not FitsDB.goFC.GetParamValue("SlipRemark2", mvSlipRemark2) Then
            mvSlipRemark2 = ""
        End If
        If Not FitsDB.goFC.GetParamValue("SlipRemark3", mvSlipRemark3) Then
            mvSlipRemark3 = ""
        End If
        If Not FitsDB.goFC.GetParamValue("SlipRemark4", mvSlipRemark4) Then
            mvSlipRemark4 = ""
        End If

        ss = GetSetting("AP7", "KP", "lblTopMarginOrder", "")
        ' Val returns 0 for an empty or non-numeric string, so a missing key gives a top margin of
        ' 0.
        mvTopMarginOrder = Val(ss)

        mvChkLPTRemarkDW = GetSetting("AP7", "KP", "chkLPTRemarkDW", "")

        mvTaxCap = GetSetting("AP7", "KP", "TaxCap", "")
        ' An empty registry value falls back to the built-in caption string below.
        If mvTaxCap = "" Then
            mvTaxCap = "代小加計"
        End If

        If Not FitsDB.goFC.GetParamValue("CalcService", mvCalcService) Then
            mvCalcService = "N"
        Else
            mvCalcService = UCase(mvCalcService)
        End If


        ' The service rate stays a string such as "10%" and is neither upper-cased nor converted
        ' to a number here.
        If Not FitsDB.goFC.GetParamValue("Servicerate", mvServiceRate) Then
            mvServiceRate = "10%"
        End If


        If GetSetting("AP7", "KP", "chkPrintVIPName", "") = "Y" Then
            ' A non-"Y" value becomes "" rather than "N" here and for chkPrintOrderListAll, so
            ' these flags use a different "off" value from the rest.
            mvchkPrintVIPName = "Y"
        Else
            mvchkPrintVIPName = ""
        End If

        '2010/01/05 結帳帳單是否要印訂單別
        If Not FitsDB.goFC.GetParamValue("PrintCheckInvNo", msPrintCheckInvNo) Then
            msPrintCheckInvNo = "N"
        Else
            msPrintCheckInvNo = UCase(msPrintCheckInvNo)
        End If


        '2010/05/12 單獨訂單列印
        If GetSetting("AP7", "KP", "chkPrintOrderListAll", "") = "Y" Then
            mvPrintOrderListAll = "Y"
        Else
            mvPrintOrderListAll = ""
        End If

        If FitsDB.goFC.GetParamValue("PackSumKPTYPE", mvPackSumKPTYPE) = False Then
            mvPackSumKPTYPE = "N"
        Else
            mvPackSumKPTYPE = UCase(mvPackSumKPTYPE)
        End If

        '是否列印來電號
        If FitsDB.goFC.GetParamValue("TakeOutNS", mvTakeOutNS) = False Then
            mvTakeOutNS = "N"
        Else
            mvTakeOutNS = UCase(mvTakeOutNS)
        End If

        '2010/12/20 抬頭印表機設定
        vTMXLT = GetSetting("AP7", "TM", "TMXLT", "")
        ' A missing key gives 90. A non-numeric key makes Val return 0, which passes the range
        ' check below and stays 0.
        If vTMXLT = "" Then vTMXLT = "90"
        mvXLT = Val(vTMXLT)

        ' Values outside 0 to 300 fall back to 90, so "350" and "-5" both give 90. The result
        ' becomes vsp.MarginLeft below.
        If mvXLT < 0 Or mvXLT > 300 Then mvXLT = 90

        '是否需要切割項目
        If Not FitsDB.goFC.GetParamValue("KPListWithAmt", mvKPListWithAmt) Then
            mvKPListWithAmt = ""
        Else
            mvKPListWithAmt = UCase(mvKPListWithAmt)
        End If
        ' This sets only the default list font size, 12 when amounts are listed and 13 otherwise;
        ' KPListFontSize below overrides it when that parameter is present.
        If mvKPListWithAmt = "Y" Then
            miKPListFontSize = 12
        Else
            miKPListFontSize = 13
        End If

        '廣播帳單的字型大小
        If FitsDB.goFC.GetParamValue("KPListFontSize", ss) Then
            miKPListFontSize = Val(ss)
            ' A value under 5, including 0 from a non-numeric string, resets to 13 even when
            ' KPListWithAmt chose 12. For example, KPListWithAmt=Y with KPListFontSize="3" ends at
            ' 13.
            If miKPListFontSize < 5 Then miKPListFontSize = 13
        End If

        ' MarginLeft is assigned while PhysicalPage is True; PhysicalPage is switched to False
        ' right after this block, and the other three margins are set only after that switch, so
        ' this order is kept.
        With vsp
            .PhysicalPage = True
            .Orientation = VSPrinter8Lib.OrientationSettings.orPortrait
            .TableBorder = VSPrinter8Lib.TableBorderSettings.tbBoxColumns
            .MarginLeft = mvXLT
            .Preview = False
            .AbortWindow = False
        End With

        ' This overrides the True set inside the With block, so the control ends with PhysicalPage
        ' off.
        vsp.PhysicalPage = False
        vsp.MarginRight = 0 'According to my testing data ,the parameter must be zero, if not the right-margin maybe display error.
        vsp.MarginTop = 0
        vsp.MarginBottom = 0

        '新零售收銀機專用 20130412
        If Not FitsDB.goFC.GetParamValue("PrintCheckChange", msPrintCheckChange) Then
            ' The remaining print flags, from here down to PrintCheckInvHead, follow the same
            ' pattern of "N" when missing and upper-case otherwise.
            msPrintCheckChange = "N"
        Else
            msPrintCheckChange = UCase(msPrintCheckChange)
        End If
        '升級後通用之星期一不印日期時間
        If FitsDB.goFC.GetParamValue("HideTimeMark", mvHideTimeMark) = False Then
            ' Written with "= False" instead of Not, but it behaves the same as the other flag
            ' checks.
            mvHideTimeMark = "N"
        Else
            mvHideTimeMark = UCase(mvHideTimeMark)
        End If

        If FitsDB.goFC.GetParamValue("PrintCheckNoTime", mvPrintCheckNoTime) = False Then
            mvPrintCheckNoTime = "N"
        Else
            mvPrintCheckNoTime = UCase(mvPrintCheckNoTime)
        End If

        If Not FitsDB.goFC.GetParamValue("PrintCheckNoNo", msPrintCheckNoNo) Then '是否帳單列印隱藏單號
            msPrintCheckNoNo = "N"
        Else
            msPrintCheckNoNo = UCase(msPrintCheckNoNo)
        End If

        If FitsDB.goFC.GetParamValue("PrintCheckEnterTime", mvPrintCheckEnterTime) = False Then '是否帳單列印開檯時間
            mvPrintCheckEnterTime = "N"
        Else
            mvPrintCheckEnterTime = UCase(mvPrintCheckEnterTime)
        End If

        If FitsDB.goFC.GetParamValue("PrintOrderEnterTime", mvPrintOrderEnterTime) = False Then '是否訂單列印進時間
            mvPrintOrderEnterTime = "N"
        Else
            mvPrintOrderEnterTime = UCase(mvPrintOrderEnterTime)
        End If

        If FitsDB.goFC.GetParamValue("PrintCheckCustName", mvPrintCheckCustName) = False Then '客名
            mvPrintCheckCustName = "N"
        Else
            mvPrintCheckCustName = UCase(mvPrintCheckCustName)
        End If

        If FitsDB.goFC.GetParamValue("PrintCheckInvHead", msPrintCheckInvHead) = False Then '是否帳單列印隱藏發票抬頭統一編號
            msPrintCheckInvHead = "N"
        Else
            msPrintCheckInvHead = UCase(msPrintCheckInvHead)
        End If

        '収銀機打印外帶 2012/08/31
        '打包单字体变大大小，预设的字体有点小，新开放该选项可调整大小
        If Not FitsDB.goFC.GetParamValue("PrintPackFontSize", mvPrintPackFontSize) Then
            mvPrintPackFontSize = 14
        Else
            ' The text read from the parameter is converted with Val, so a non-numeric entry
            ' yields 0 and is caught by the check below.
            mvPrintPackFontSize = Val(mvPrintPackFontSize)
        End If
        ' This check runs on both paths, so "0", "3" or any non-numeric entry all end at 14.
        If mvPrintPackFontSize < 5 Then mvPrintPackFontSize = 14
        ' Exit Sub keeps the normal path from falling through into the error handler.
        Exit Sub

ErrorHandler:
        ' The label passed to ErrorProc identifies this routine in the error report; Resume Next
        ' then continues with the next setting.
        Call ErrorProc("frmTM88_initForm")
        Resume Next

    End Sub

End Class
