' Prints kitchen item labels through the vsp printer control, one page per label. initForm must
' run first: it sets the page margins from the registry and loads the label parameters into the mv
' fields. WINP35 and WINP40 then read those fields as they draw. The callers pass pvPrintCount and
' pvTotalCount so that a batch of labels split over several calls keeps running numbers and page
' breaks. IsPrinterInstalled checks a printer name against the control's device list.
Imports CASBase.clsTool
Imports CASBase.clsWin
Imports System.Math
Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports C1.Win.C1FlexGrid.Classic

Public Class frmL90
    '//列印KP Label加入[座號-品項-數]
    Dim mvPrintLabelAddSeq As String
    Dim mvPrintLabelTakeOut
    Dim mvKPLabelFontSize
    Dim mvHRemark
    Dim mvKPLabelNoPrice
    Dim mvSlipRemark1
    Dim mvBELL_FLAG
    ''' <summary>
    ''' mvXLT is the left margin read from the registry and limited to 0–300. initForm gives the
    ''' other three fixed values.
    ''' </summary>
    Dim mvXLT, mvYLT, mvWidth, mvHeight
    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        ' Hides the form instead of closing it, so the same instance keeps its vsp settings and
        ' can print again.
        Me.Hide()
    End Sub

    Private Sub frmL90_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo Form_Load_Err
        initForm()
        Exit Sub
Form_Load_Err:
        ErrorProc("Form_Load") : Exit Sub : Resume Next
    End Sub
    ''' <summary>
    ''' Draws pvCount labels. Each label has a header line with the table, the time and the check
    ''' number, a rule, the item line with its price, and a footer at a fixed height. Returns True
    ''' only if the loop completes without an error.
    ''' </summary>
    Public Function WINP35(pvCount, pvItemName, pvPrice, pvPriceCap, pvItemNote, pvCheckNo, pvTotalCount, pvPrintCount, pvTblName)
        '//傳入視窗輸出
        On Error GoTo PROC_ERR
        Dim xi As Integer, iCount As Integer
        Dim LabelTitle, ItemNote
        Dim vItemText, vLine, vCapSuffix
        WINP35 = False
        ' A non-empty pvPriceCap is added after a dash, for example "Rice" and "L" give "Rice-L".
        vCapSuffix = "" : If pvPriceCap = "" Then vCapSuffix = "" Else vCapSuffix = "-" & pvPriceCap
        vItemText = pvItemName & vCapSuffix
        vsp.TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterMiddle
        iCount = CInt(pvCount)
        For xi = 1 To iCount
            ' Breaks the page before every label except the very first of the whole batch. With
            ' pvPrintCount=2, even xi=1 gives 3 > 1 and starts a new page.
            If (xi + pvPrintCount) > 1 Then vsp.NewPage()
            vsp.CurrentY = 0 : vsp.CurrentX = 0 : vsp.FontBold = False
            ' Running number within the batch, for example pvPrintCount=2 and pvTotalCount=5 give
            ' "3/5", "4/5" and "5/5".
            LabelTitle = CStr(xi + pvPrintCount) & "/" & pvTotalCount
            vLine = pvTblName & " " & Format(Now, "HHmm") & "-"
            If pvCheckNo = "" Then
                vLine = vLine + pvCheckNo
            Else
                vLine = vLine + pvCheckNo & " " & _T("數", "") & "." & LabelTitle
            End If
            vsp.FontSize = 7
            vsp.CtlText = vLine & vbCrLf
            vsp.DrawLine(vsp.CurrentX, vsp.CurrentY, vsp.CurrentX + 1600, vsp.CurrentY)
            vsp.CurrentY = vsp.CurrentY + 50
            ' Removes the 外帶 text from the note, then drops a leading slash, so "外帶/less ice"
            ' becomes "less ice".
            ItemNote = Replace(pvItemNote, _T("外帶", ""), "")
            If LeftFS(CStr(ItemNote), 1) = "/" Then ItemNote = Mid(CStr(ItemNote), 2)
            If ItemNote = "" Then vLine = vItemText Else vLine = vItemText & " [" & ItemNote & "]"
            vLine = vLine & " $" & pvPrice
            ' Long item lines drop to size 10 to fit. A 26-character line prints at 10, and a
            ' 15-character line uses the configured mvKPLabelFontSize.
            If Len(vLine) > 22 Then vsp.FontSize = 10 Else vsp.FontSize = mvKPLabelFontSize
            vsp.Paragraph = vLine
            ' The footer always sits at Y=1100, however far the item text ran.
            vsp.CurrentY = 1100
            vsp.CurrentX = 0 : vsp.FontSize = 10 : vsp.TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterMiddle
            ' Footer priority: the table plus check number when AddSeq is "Y", otherwise
            ' SlipRemark1 if it is set, otherwise the table alone.
            If mvPrintLabelAddSeq = "Y" Then
                vLine = "[" & pvTblName & "] " & pvCheckNo
                vsp.CtlText = CStr(vLine)
            ElseIf mvSlipRemark1 = "" Then
                vLine = "[" & pvTblName & "]"
                vsp.CtlText = CStr(vLine)
            Else
                vLine = mvSlipRemark1
                vsp.CtlText = CStr(vLine)
            End If
        Next
        WINP35 = True
PROC_EXIT:
        On Error Resume Next : Exit Function
PROC_ERR:
        ErrorProc("frmL90_WINP35") : GoTo PROC_EXIT : Resume Next
    End Function
    ''' <summary>
    ''' Same label layout as WINP35 on a wider rule (2050 against 1600). The item name goes on its
    ''' own line, and the note and price go in a borderless two-column row at Y=567.
    ''' </summary>
    Function WINP40(pvCount, pvItemName, pvPrice, pvPriceCap, pvItemNote, pvCheckNo, pvTotalCount, pvPrintCount, pvTblName)
        '//傳入視窗輸出
        On Error GoTo PROC_ERR
        Dim xi As Integer
        Dim LabelTitle, ItemNote, vItemText, vLine, vCapSuffix
        WINP40 = False
        vCapSuffix = "" : If pvPriceCap = "" Then vCapSuffix = "" Else vCapSuffix = "-" & pvPriceCap
        vItemText = pvItemName & vCapSuffix
        vsp.FontName = _T("新細明體", "")
        For xi = 1 To CInt(pvCount)
            vsp.TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterMiddle
            If (xi + pvPrintCount) > 1 Then vsp.NewPage()
            vsp.CurrentY = 50 : vsp.CurrentX = 0 : vsp.FontBold = False
            ' Lets the window process pending messages between labels.
            DoEvents()
            LabelTitle = CStr(xi + pvPrintCount) & "/" & pvTotalCount
            vLine = pvTblName & " " & Format(Now, " HH:mm") & "-"
            If pvCheckNo = "" Then
                vLine = vLine + pvCheckNo
            Else
                vLine = vLine + pvCheckNo + " " & _T("數", "") & LabelTitle
            End If
            vsp.FontSize = 7
            vsp.CtlText = vLine & vbCrLf
            vsp.DrawLine(vsp.CurrentX, vsp.CurrentY, vsp.CurrentX + 2050, vsp.CurrentY)
            vsp.CurrentY = vsp.CurrentY + 50

            ItemNote = Replace(pvItemNote, _T("外帶", ""), "")
            If LeftFS(CStr(ItemNote), 1) = "/" Then ItemNote = Mid(CStr(ItemNote), 2)
            vLine = vItemText
            vsp.CurrentX = 50
            vsp.FontSize = mvKPLabelFontSize
            vsp.CtlText = vLine & vbCrLf
            vsp.TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterMiddle
            Dim myTop
            myTop = vsp.CurrentY
            vsp.CurrentY = 567
            vsp.FontSize = 10
            vsp.TableBorder = VSPrinter8Lib.TableBorderSettings.tbNone
            vLine = ItemNote & "|" & "$" & pvPrice & ";"
            ' The format gives a left-aligned 1500-wide cell for the note and a right-aligned
            ' 550-wide cell for the price. The "|" and ";" in vLine split the cells and end the
            ' row.
            vsp.AddTable("<1500|>550;", "", CStr(vLine), "", "", False)
            vsp.CurrentY = 1100
            vsp.CurrentX = 0 : vsp.FontSize = 11 : vsp.TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterMiddle
            If mvPrintLabelAddSeq = "Y" Then
                vLine = "[" & pvTblName & "] " & pvCheckNo
                vsp.CtlText = CStr(vLine)
            ElseIf mvSlipRemark1 = "" Then
                vLine = "[" & pvTblName & "]"
                vsp.CtlText = CStr(vLine)
            Else
                vLine = mvSlipRemark1
                vsp.CtlText = CStr(vLine)
            End If
        Next
        WINP40 = True
PROC_EXIT:
        On Error Resume Next : Exit Function
PROC_ERR:
        ErrorProc("frmL90_WINP40") : GoTo PROC_EXIT : Resume Next
    End Function
    ''' <summary>
    ''' Returns True on an exact match with any entry in vsp.Devices. It returns False when nothing
    ''' matches or an error occurs.
    ''' </summary>
    Public Function IsPrinterInstalled(pvPrinter)
        On Error GoTo PROC_ERR
        Dim xi As Integer
        IsPrinterInstalled = False
        For xi = 0 To vsp.NDevices - 1 Step 1
            If vsp.Devices(xi) = pvPrinter Then
                IsPrinterInstalled = True : Exit For
            End If
        Next
PROC_EXIT:
        On Error Resume Next : Exit Function
PROC_ERR:
        ErrorProc("IsPrinterInstalled") : GoTo PROC_EXIT : Resume Next
    End Function
    ''' <summary>
    ''' Runs from both the constructor and Load, so the settings are in place as soon as the form
    ''' exists.
    ''' </summary>
    Sub initForm()
        On Error GoTo PROC_ERR
        Dim mPrintLabelFontSize As String, XLT
        initCaption(Me)
        mPrintLabelFontSize = "" : mvYLT = 100 : mvWidth = 3680 : mvHeight = 8000
        XLT = GetSetting("AP7", "TM", "TMXLT", "")
        ' An empty registry value falls back to 90.
        If XLT = "" Then XLT = 90
        mvXLT = ValFS(CStr(XLT))
        ' Values outside 0–300 also reset to 90. For example, 350 gives 90.
        If mvXLT < 0 Or mvXLT > 300 Then mvXLT = 90
        With vsp
            .PhysicalPage = False
            .Orientation = VSPrinter8Lib.OrientationSettings.orPortrait
            .TableBorder = CType(10, VSPrinter8Lib.TableBorderSettings)
            .MarginLeft = mvXLT
            .FontName = "Arial"
            .FontBold = False
            .Preview = False
            .AbortWindow = False
            .MarginBottom = 0
            .MarginTop = 0
            .MarginLeft = mvXLT
            .MarginRight = 0
        End With
        ' Each Y/N parameter defaults to "N" when it cannot be read, and is upper-cased otherwise,
        ' so "y" still matches "Y" in WINP35 and WINP40.
        If Not goFC.GetParamValue("PrintLabelAddSeq", mvPrintLabelAddSeq) Then mvPrintLabelAddSeq = "N" Else mvPrintLabelAddSeq = UCase(mvPrintLabelAddSeq)
        If Not goFC.GetParamValue("KPLabelNoPrice", mvKPLabelNoPrice) Then mvKPLabelNoPrice = "N" Else mvKPLabelNoPrice = UCase(mvKPLabelNoPrice)
        If Not goFC.GetParamValue("PrintLabelTakeOut", mvPrintLabelTakeOut) Then mvPrintLabelTakeOut = "N" Else mvPrintLabelTakeOut = UCase(mvPrintLabelTakeOut)
        If goFC.GetParamValue("SlipRemark1", mvSlipRemark1) Then mvSlipRemark1 = Trim(mvSlipRemark1) Else mvSlipRemark1 = ""
        mvKPLabelFontSize = 12 : If goFC.GetParamValue("PrintLabelFontSize", mPrintLabelFontSize) Then mvKPLabelFontSize = ValFS(mPrintLabelFontSize)
        ' A missing, unparsable or too small size (below 5) falls back to 12.
        If mvKPLabelFontSize < 5 Then mvKPLabelFontSize = 12
PROC_EXIT:
        On Error Resume Next : Exit Sub
PROC_ERR:
        ErrorProc("initForm") : GoTo PROC_EXIT : Resume Next
    End Sub

    ''' <summary>
    ''' Calls initForm directly after InitializeComponent, so the printer setup is ready before the
    ''' form is ever shown.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        initForm()
    End Sub
End Class
