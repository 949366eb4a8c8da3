' Holds one order being rung up, kept as rows in the fgTmp grid, and saves it as an order plus a
' check. AddOrderTmp looks up a menu item, prices it and appends it through AddFgTmp. AddOrderMPO
' loads rows from a PO_I order instead. ClearOrderItem removes rows, and CalcTotal sums the Amt
' column into lblSubTotal.Tag, which getTotal, AddAutoDiscount and SaveOrderCheck read.
' SaveOrderCheck calls SaveNewOrder to write the header and item rows in a transaction and print
' kitchen slips, then writes the check from the grid total, CHK_DISCOUNT and the public cash
' counters, and prints an invoice and receipt. ClearWorkData resets all of that state, hides the
' form and shows fmWelcome; the constructor ends with it through initForm.
Imports C1.Win.C1FlexGrid
Imports VB = Microsoft.VisualBasic
''   fmlist
Public Class fmList
#Region "Design"
    ''' <summary>
    ''' Loaded in initForm from the DALBEZO_NoBase ini entry and added to the daily check sequence
    ''' in SaveOrderCheck when positive.
    ''' </summary>
    Dim miCheckNoBase As Integer

    ''' <summary>
    ''' Loaded in initForm from the DALBEZO_Discount database parameter and used by AddAutoDiscount
    ''' as the rate when positive.
    ''' </summary>
    Dim miDALBEZO_Discount As Integer
#End Region
#Region "AllVariables"
    ''' <summary>
    ''' Cash counters set by other code, zeroed in ClearWorkData and copied onto the check in
    ''' SaveOrderCheck: ACCEPT_BILL to PrePayAmt, ACCEPT_COIN to DOAmt, PAY_BILL to RoomAmt,
    ''' PAY_COIN to MiscAmt.
    ''' </summary>
    Public ACCEPT_BILL As Integer
    Public ACCEPT_COIN As Integer
    Public ORDERH_REMARK As String
    Public PAY_BILL As Integer
    Public PAY_COIN As Integer
    ''' <summary>
    ''' The IN_ counters go onto the order header in SaveNewOrder: IN_01 to CustCount01, IN_05 to
    ''' CustCount02, IN_10 to CustCount03 and IN_50 to CustCount04.
    ''' </summary>
    Public IN_50 As Integer
    Public IN_10 As Integer
    Public IN_05 As Integer
    Public IN_01 As Integer
    ''' <summary>
    ''' The OUT_ counters go onto the check in SaveOrderCheck with the same mapping: OUT_01 to
    ''' CustCount01 through OUT_50 to CustCount04.
    ''' </summary>
    Public OUT_50 As Integer
    Public OUT_10 As Integer
    Public OUT_05 As Integer
    Public OUT_01 As Integer
    ''' <summary>
    ''' Set by AddAutoDiscount and subtracted from the order amount to give CheckAmt in
    ''' SaveOrderCheck; ClearWorkData does not reset it.
    ''' </summary>
    Public CHK_DISCOUNT As Integer

    ''' <summary>
    ''' Column indexes of fgTmp. They must match the order of the tab-separated fields that AddFgTmp
    ''' builds, and initForm sets Cols to 24, so FGTMP_RNo (23) is the last column; adding a column
    ''' needs all three changed together.
    ''' </summary>
    Public Const FGTMP_ListNo As Integer = 0
    Public Const FGTMP_ItemName As Integer = 1
    Public Const FGTMP_PriceCap As Integer = 2
    Public Const FGTMP_Qty As Integer = 3
    Public Const FGTMP_Amt As Integer = 4
    Public Const FGTMP_Price As Integer = 5
    Public Const FGTMP_PriceType As Integer = 6
    Public Const FGTMP_ItemType As Integer = 7
    Public Const FGTMP_TypeNo As Integer = 8
    Public Const FGTMP_KPType As Integer = 9
    Public Const FGTMP_ItemNote As Integer = 10
    Public Const FGTMP_DelMark As Integer = 11
    Public Const FGTMP_MenuRemark As Integer = 12
    Public Const FGTMP_AvailQty As Integer = 13
    Public Const Fgtmp_ItemCode As Integer = 14
    Public Const Fgtmp_CtrlFlag As Integer = 15
    Public Const FGTMP_Price1 As Integer = 16
    Public Const FGTMP_Price2 As Integer = 17
    Public Const FGTMP_Price3 As Integer = 18
    Public Const FGTMP_Price1Cap As Integer = 19
    Public Const FGTMP_Price2Cap As Integer = 20
    Public Const FGTMP_Price3Cap As Integer = 21
    Public Const FGTMP_ServType As Integer = 22
    Public Const FGTMP_RNo As Integer = 23
#End Region
    ''' <summary>
    ''' An empty message clears and hides lblMsg; any other text is shown in it.
    ''' </summary>
    Public Sub ShowMsg(ByVal psMsg As String)
        On Error GoTo L1

        If psMsg = "" Then
            lblMsg.Text = ""
            lblMsg.Visible = False
        Else
            lblMsg.Text = psMsg
            lblMsg.Visible = True
        End If

L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("fmList_ShowMsg")
        Resume Next
    End Sub
    ''' <summary>
    ''' When gsLANRIVO is "Y", a test-mode notice is put in lblMsg first. Passing "Y" for psMPO
    ''' starts the MPO order import after the form is shown.
    ''' </summary>
    Public Sub ShowForm(Optional ByVal psMPO As String = "")
        On Error GoTo L1
        If gsLANRIVO = "Y" Then
            Dim vMsg As String
            vMsg = "測試模式"
            vMsg = vMsg & vbCrLf & "(不連接收款模組)"
            ShowMsg(vMsg)
        End If

        lblTbl.Text = "[" & msTblName & "] 小計:"

        Me.Show()

        If psMPO = "Y" Then
            AddOrderMPO()
        End If

L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("fmList_ShowForm")
        Resume Next
    End Sub
    ''' <summary>
    ''' Runs once from the constructor. It disables the sizer and shows a wait cursor while it reads
    ''' width and rate settings and lays out fgTmp, then ends with ClearWorkData so the form starts
    ''' empty and hidden.
    ''' </summary>
    Private Sub initForm()
        On Error GoTo L1
        C1SizerLight1.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        DoEvents()

        Dim avTmp() As String
        Dim ToolTip1 As New System.Windows.Forms.ToolTip()
        ' Timer1 drives the clock in lblMode once per second.
        Timer1.Interval = 1000
        Timer1.Enabled = True
        Dim vMsg As String
        vMsg = ""
        Dim vIni As String
        vIni = ""
        initCaption(Me)

        ' Default widths of the six visible columns, used when DALBEZO_TmpFmt is missing or does
        ' not split into exactly six parts.
        Dim xListNo, xItemName, xPrice1, xQty, xAmt, xItemNote As Integer
        xListNo = 24
        xItemName = 180
        xPrice1 = 45
        xQty = 30
        xAmt = 60
        xItemNote = 150

        vIni = getIni("PARAM", "DALBEZO_NoBase")
        miCheckNoBase = ValFS(vIni)
        WriteLog("DALBEZO_NoBase=" & miCheckNoBase)

        Dim vDALBEZO_Discount As String
        vDALBEZO_Discount = ""
        ' If the parameter cannot be read, it is treated as empty before conversion.
        If Not FitsDB.goFC.GetParamValue("DALBEZO_Discount", vDALBEZO_Discount) Then
            vDALBEZO_Discount = ""
        End If
        miDALBEZO_Discount = ValFS(vDALBEZO_Discount)

        Dim sTmp As String
        sTmp = ""
        sTmp = getIni("PARAM", "DALBEZO_TmpFmt")
        avTmp = Split(sTmp, "/")
        ' DALBEZO_TmpFmt must have exactly 6 "/"-separated widths. A field of 0 or less keeps its
        ' default, so "30/200/0/40/70/160" leaves the price column at 45.
        If UBound(avTmp) = 5 Then
            If ValFS(avTmp(0)) > 0 Then
                xListNo = ValFS(avTmp(0))
            End If
            If ValFS(avTmp(1)) > 0 Then
                xItemName = ValFS(avTmp(1))
            End If
            If ValFS(avTmp(2)) > 0 Then
                xPrice1 = ValFS(avTmp(2))
            End If
            If ValFS(avTmp(3)) > 0 Then
                xQty = ValFS(avTmp(3))
            End If
            If ValFS(avTmp(4)) > 0 Then
                xAmt = ValFS(avTmp(4))
            End If
            If ValFS(avTmp(5)) > 0 Then
                xItemNote = ValFS(avTmp(5))
            End If
        End If
        ' Row 0 is the header and the grid starts with no order rows. The ListNo column gets no
        ' caption.
        With fgTmp
            .Cols = 24
            .Rows = 1
            .FontSize = 13
            .Item(0, FGTMP_ItemName) = _T("品名", "")
            .Item(0, FGTMP_PriceCap) = _T("價別", "")
            .Item(0, FGTMP_Qty) = _T("數", "")
            .Item(0, FGTMP_Amt) = _T("金額", "")
            .Item(0, FGTMP_ItemNote) = _T("口味", "")

            ' The hidden columns carry the data that SaveNewOrder writes and that ClearOrderItem
            ' and CheckOrderData inspect, so they must stay in the grid even though they are not
            ' shown.
            .ColHidden(FGTMP_TypeNo) = True
            .ColHidden(FGTMP_Price) = True
            .ColHidden(FGTMP_PriceType) = True
            .ColHidden(FGTMP_ItemType) = True
            .ColHidden(FGTMP_KPType) = True

            .ColHidden(FGTMP_DelMark) = True
            .ColHidden(FGTMP_MenuRemark) = True
            .ColHidden(FGTMP_AvailQty) = True
            .ColHidden(Fgtmp_ItemCode) = True
            .ColHidden(Fgtmp_CtrlFlag) = True
            .ColHidden(FGTMP_Price1) = True
            .ColHidden(FGTMP_Price2) = True
            .ColHidden(FGTMP_Price3) = True
            .ColHidden(FGTMP_Price1Cap) = True
            .ColHidden(FGTMP_Price2Cap) = True
            .ColHidden(FGTMP_Price3Cap) = True
            .ColHidden(FGTMP_ServType) = True
            .ColHidden(FGTMP_RNo) = True

            .ColWidth(FGTMP_ListNo) = xListNo
            .ColWidth(FGTMP_ItemName) = xItemName
            .ColWidth(FGTMP_PriceCap) = xPrice1
            .ColWidth(FGTMP_Qty) = xQty
            .ColWidth(FGTMP_Amt) = xAmt
            .ColWidth(FGTMP_ItemNote) = xItemNote
            .ExtendLastCol = True
        End With
        ' For customer code S11 the list-number column is hidden as well.
        If gsDALBEZO_CUST = "S11" Then
            fgTmp.ColHidden(FGTMP_ListNo) = True
        End If

        ' ClearWorkData also hides this form and shows fmWelcome, so a freshly constructed form is
        ' not left on screen.
        ClearWorkData()

        Me.Cursor = Cursors.Default
        DoEvents()
        C1SizerLight1.Enabled = True
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("initForm")
        Resume Next
    End Sub
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Refreshes the clock label every second while Timer1 is enabled.
        lblMode.Text = Format(Now, "HH:mm:ss")
    End Sub
    ''' <summary>
    ''' initForm must run after InitializeComponent because it configures fgTmp, Timer1 and the
    ''' labels created there.
    ''' </summary>
    Sub New()

        ' Initialize Forms Designer generated code.  
        InitializeComponent()

        ' Call initForm to initialize the form and set up the order grid.
        initForm()

    End Sub

#Region "Public"
    ''' <summary>
    ''' Payment mode set by other code. In SaveOrderCheck, "2" puts the whole order amount in
    ''' PayAmt2 with CashAmt 0; ClearWorkData resets it to empty.
    ''' </summary>
    Public PAY_TYPE As String = ""
    '//-----------------------------------------------------------------
    ' CheckOrderData
    '//-----------------------------------------------------------------
    Public Function CheckOrderData(ByRef pvPayAdjustAmt As Decimal, ByRef pvAmtIA As Decimal, ByRef pvNoServiceAmt As Decimal, ByRef pvAmt_NP As Decimal)
        ' Walks every grid row and accumulates the four ByRef totals plus the module-level IC
        ' amounts. It returns False as soon as a row fails its sellable-quantity check, which
        ' leaves the totals partly summed, and returns True after the last row.
        On Error GoTo L5
        'Start Script
        Dim pvStatus As Object = False
        Dim i As Integer
        Dim pvListNo As Integer
        Dim pvAmt As Decimal
        Dim pvAmtD As Object
        Dim pvAvail As Integer
        Dim pvDelMark As String
        Dim pvKPType As String
        Dim pvItemName As String
        Dim pvItemType As String
        Dim pvServType As String
        Dim pvReason As String
        Dim pvPriceType As String
        Dim pvPrice As Decimal
        Dim pvQty As Decimal
        Dim pvAmtT As Object = 0
        Dim pvAmtSPT As Object = 0
        Dim pvAmtSPTDO As Object = 0
        Dim pvAmtDO As Object = 0
        ' The ByRef outputs are zeroed first, so earlier values held by the caller are never added
        ' to.
        pvPayAdjustAmt = 0
        pvAmtIA = 0
        pvNoServiceAmt = 0
        pvAmt_NP = 0

        Dim vPricecut As Object = False
        Dim vOutDiscount As Object = 0
        Dim pvAmtT_MinusSC As Object = 0
        ' The IC top-up and deduction totals are module-level, so they are reset here and rebuilt
        ' from the grid on every call.
        mvIC_ADDAMT = 0
        mvIC_DEDUCT = 0

        For i = 1 To fgTmp.Rows - 1
            pvItemName = fgTmp(i, FGTMP_ItemName)
            pvItemType = fgTmp(i, FGTMP_ItemType)
            pvPriceType = fgTmp(i, FGTMP_PriceType)
            pvPrice = ValFS(fgTmp(i, FGTMP_Price))
            pvAmt = ValFS(fgTmp(i, FGTMP_Amt))
            pvQty = ValFS(fgTmp(i, FGTMP_Qty))
            pvAvail = CInt(ValFS(fgTmp(i, FGTMP_AvailQty)))
            pvDelMark = fgTmp(i, FGTMP_DelMark)
            pvKPType = fgTmp(i, FGTMP_KPType)

            Select Case pvItemType
                Case "S1"
                Case "SN"
                Case "S2", "SX"
                    pvAmtT = pvAmtT + pvAmtD
                Case "DO"
                    pvAmtDO = pvAmtDO + pvAmtD
                ' NP and ND rows add their Amt to pvAmt_NP.
                Case "NP", "ND"
                    pvAmt_NP = pvAmt_NP + pvAmt
            End Select

            Select Case fgTmp(i, FGTMP_PriceCap)
                Case "S2", "SX"
                    vPricecut = True
                    pvAmtT = pvAmtT + pvAmtD
            End Select

            ' A zero or negative AvailQty skips the database check, so such items have no sales
            ' limit here.
            If pvAvail > 0 Then
                If CheckAvailQty(fgTmp(i, FGTMP_TypeNo), pvItemName, pvAvail, pvQty) = False Then
                    GoTo L4
                End If
            End If

            ''' v5.5  20150720   S1-31:Punch out     S2:pack
            Dim vNOTE As String = ""
            ' A row counts as take-out when its note contains the translated 外帶 text anywhere.
            If InStr(fgTmp(i, FGTMP_ItemNote), _T("外帶", "")) > 0 Then
                vNOTE = _T("外帶", "")
            End If

            ' NS, NI, SN, SX and EV rows are always exempt from service charge. IA rows are exempt
            ' too and are also subtracted into pvAmtIA, so pvAmtIA ends as the negative sum of
            ' their amounts. Other rows are exempt only when mvTakeOutNS is "Y" and the area is 90
            ' or above, the table is 0, or the note holds the take-out text; for example, a 120
            ' row at area 92 adds 120.
            Select Case pvItemType
                Case "NS", "NI", "SN", "SX", "EV"
                    pvNoServiceAmt = pvNoServiceAmt + pvAmt
                Case "IA"
                    pvNoServiceAmt = pvNoServiceAmt + pvAmt
                    pvAmtIA = pvAmtIA - pvAmt
                Case Else
                    If mvTakeOutNS = "Y" Then
                        If ValFS(msAreaNo) >= 90 Or ValFS(msTblNo) = 0 Then
                            pvNoServiceAmt = pvNoServiceAmt + pvAmt
                        ElseIf vNOTE = _T("外帶", "") Then
                            pvNoServiceAmt = pvNoServiceAmt + pvAmt
                        End If
                    End If
            End Select

            ' Rows with a negative unit price build a positive adjustment; a row priced -50 with
            ' quantity 1 has Amt -50 and adds 50 to pvPayAdjustAmt.
            If pvPrice < 0 Then
                pvPayAdjustAmt = pvPayAdjustAmt - pvAmt
            End If
            ' IC rows are counted only when gvICType is set. For a top-up row whose PriceType is
            ' not "N", the value is read from the item name starting at the sixth character and
            ' multiplied by the quantity, so a name like "IC加值-500" with quantity 2 adds 1000.
            ' PriceType "N" uses the row Amt instead.
            If gvICType <> "" Then
                If LeftFS(pvItemName, 4) = _T("IC加值", "") Then
                    If pvPriceType = "N" Then
                        mvIC_ADDAMT = mvIC_ADDAMT + pvAmt
                    Else
                        Dim vVal As Decimal
                        vVal = ValFS(Mid(pvItemName, 6))
                        vVal = vVal * pvQty
                        mvIC_ADDAMT = mvIC_ADDAMT + vVal
                    End If
                End If
                ' Deduction rows, recognized by their four-character prefix, add their row Amt.
                If LeftFS(pvItemName, 4) = _T("IC抵扣", "") Then
                    mvIC_DEDUCT = mvIC_DEDUCT + pvAmt
                End If
            End If
        Next i
        ' pvStatus becomes True only after every row has passed.
        pvStatus = True
        DoEvents()
L4:
        On Error Resume Next
        Return pvStatus
L5:
        ErrorProc("fmAP03_CheckOrderData")
        Resume Next
        Return pvStatus
    End Function
    '//-----------------------------------------------------------------
    ' CheckAvailQty
    '//-----------------------------------------------------------------
    Public Function CheckAvailQty(ByVal pvTypeNo As String, ByVal pvItemName As String, ByVal pvAvailQty As Decimal, ByVal pvQty As Decimal) As Boolean
        ' Sums Qty over all OrderI rows with a null Opdate that share this item name, so the match
        ' is by name regardless of type. It fails when those plus the requested quantity exceed
        ' the limit: limit 10, 8 already ordered and 3 requested gives 11, which shows the warning
        ' and returns False.
        On Error GoTo L1
        Dim pvStatus As Boolean = False
        Dim rs As FitsRS
        Dim vSQL As String
        vSQL = "Select Sum(Qty) as SumQty "
        vSQL = vSQL & " From OrderI"
        vSQL = vSQL & " Where Opdate is NULL"
        vSQL = vSQL & "  and ItemName = " & QuotStr(pvItemName, False)
        rs = FitsDB.goFC.Execute(vSQL)

        Dim vMsg As String
        Dim vOrder As Decimal
        vOrder = 0
        ' With no result row or a null sum, vOrder stays at the 0 set above.
        If Not rs.EOF Then
            vOrder = ValFS(rs("SumQTy") & "")
        End If
        ' A total equal to the limit is still accepted.
        If pvQty + vOrder > pvAvailQty Then
            vMsg = ""
            vMsg = vMsg & pvItemName & _T(" 可售數量(", "") & pvAvailQty & ")" & vbCrLf
            vMsg = vMsg & _T("當日已點:", "") & vOrder & vbCrLf
            vMsg = vMsg & _T("本次要點:", "") & pvQty & vbCrLf
            vMsg = vMsg & vbCrLf
            vMsg = vMsg & _T("  !!超過可售數量!!", "")
            frmMsg.ShowMsg(vMsg, "", False)
        Else
            pvStatus = True
        End If
L0:
        On Error Resume Next
        Return pvStatus
L1:
        ErrorProc("CheckAvailQty")
        Resume Next
        Return pvStatus
    End Function
    '//-----------------------------------------------------------------
    ' CalcCheckAmt
    '//-----------------------------------------------------------------
    Public Sub CalcCheckAmt()
        On Error GoTo L1
        'Start Script
        Dim pvCleanAmt, pvDiscount, pvDFAmt, pvDOAmt As Decimal
        Dim pvAmt As Decimal
        pvAmt = 0
        pvAmt = pvCleanAmt - pvDiscount + pvDFAmt + pvDOAmt

L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("CalcCheckAmt")
        Resume Next
    End Sub

    '//-----------------------------------------------------------------
    ' ClearOrderALL
    '//-----------------------------------------------------------------
    Public Sub ClearOrderALL()
        ' Empties the grid back to its header row and zeroes the subtotal and the fgTmp.Tag
        ' counter. Unlike ClearWorkData, it keeps the cash counters and table fields and leaves
        ' the form visible.
        On Error GoTo L1
        fgTmp.Tag = 0
        fgTmp.Rows = 1
        lblSubTotal.Text = ""
        lblSubTotal.Tag = 0
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("ClearOrderALL")
        Resume Next
    End Sub
    '//-----------------------------------------------------------------
    ' getTotal
    '//-----------------------------------------------------------------
    Public Function getTotal() As Integer
        ' Returns the numeric subtotal stored by CalcTotal, converted to Integer on return.
        On Error Resume Next
        Return lblSubTotal.Tag
    End Function
    '//-----------------------------------------------------------------
    ' getFGTmpRow
    '//-----------------------------------------------------------------
    Public Function getFGTmpRow() As Integer
        ' Returns the grid's current row; 0 means the header row, which SetItemNote and
        ' ClearOrderItem treat as no selection.
        On Error GoTo L1
        Dim pvStatus As Integer = 0
        pvStatus = fgTmp.Row
L0:
        On Error Resume Next
        Return pvStatus
L1:
        ErrorProc("getFGTmpRow")
        Resume Next
        Return pvStatus
    End Function
    '//-----------------------------------------------------------------
    ' SetItemNote
    '//-----------------------------------------------------------------
    Public Sub SetItemNote(ByVal psItemNote As String)
        ' Adds a note to the selected row. An empty cell takes the new note as is, a non-empty
        ' cell gets it appended after a "." ("A" then "B" gives "A.B"), and an empty psItemNote
        ' leaves an existing note unchanged.
        On Error GoTo L1
        Dim iCurRow As Integer
        Dim vNote As String
        Dim vCh As String
        iCurRow = fgTmp.Row
        If iCurRow >= 1 Then
            vNote = fgTmp(iCurRow, FGTMP_ItemNote)
            If vNote = "" Then
                fgTmp(iCurRow, FGTMP_ItemNote) = psItemNote
            Else
                If psItemNote = "" Then
                Else
                    fgTmp(iCurRow, FGTMP_ItemNote) = vNote & "." & psItemNote
                End If
            End If
        End If
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("SetItemNote")
        Resume Next
    End Sub
    '//-----------------------------------------------------------------
    ' ClearOrderItem
    '//-----------------------------------------------------------------
    Public Sub ClearOrderItem()
        ' Deletes the selected row. Deleting an S1 or SN set also removes the S2 and SX rows
        ' directly under it, while an S2 or SX row on its own is refused with a message. The
        ' remaining rows are then renumbered 1 to n and the total is recalculated.
        On Error GoTo L2
        Dim iCurRow As Integer
        Dim vMsg As String
        iCurRow = fgTmp.Row
        If iCurRow >= 1 Then
            Select Case fgTmp(iCurRow, FGTMP_ItemType)
                Case "S1", "SN"
                    fgTmp.RemoveItem(iCurRow)
                    DoEvents()
                    ' After RemoveItem the next row moves up into iCurRow, so the loop keeps
                    ' reading the same index. With rows 3 S1, 4 S2, 5 SX and 6 S1, deleting row 3
                    ' removes three rows and the old row 6 becomes row 3.
                    Do While iCurRow <= fgTmp.Rows - 1
                        Select Case fgTmp(iCurRow, FGTMP_ItemType)
                            Case "S2", "SX"
                                fgTmp.RemoveItem(iCurRow)
                                DoEvents()
                            Case Else
                                Exit Do
                        End Select
                    Loop
                Case "S2", "SX"
                    vMsg = "附餐項無法單獨刪除, 請刪除套餐項, 或清除重點"
                    frmMsg.ShowMsg(vMsg, "", False)
                    ' Jumping to L1 skips the renumbering and total, because nothing was removed.
                    GoTo L1
                Case Else
                    fgTmp.RemoveItem(iCurRow)
                    DoEvents()
            End Select

            Dim i As Integer
            For i = 1 To fgTmp.Rows - 1
                ' List numbers are rewritten to match grid positions after any removal.
                fgTmp(i, FGTMP_ListNo) = i
            Next

            CalcTotal()
        End If
L1:
        On Error Resume Next
        ' Brings the form back to the front after any message box raised above.
        Me.BringToFront()
        Exit Sub
L2:
        ErrorProc("ClearOrderItem")
        Resume Next
    End Sub
    '//-----------------------------------------------------------------
    ' ClearWorkData
    '//-----------------------------------------------------------------
    Public Sub ClearWorkData()
        ' Resets the form for the next customer: it clears the POS file, payment fields, counters,
        ' grid, labels and the table and area globals, and clears gsBNo, which SaveOrderCheck
        ' passes to the invoice. It then hides this form and fmDALBEZO02 and shows fmWelcome.
        On Error GoTo L1
        Dim vKey As String
        Dim vVal As String
        vKey = ""
        vVal = ""

        ClearPOSONfile()
        ORDERH_REMARK = ""
        PAY_TYPE = ""
        ACCEPT_BILL = 0
        ACCEPT_COIN = 0
        PAY_BILL = 0
        PAY_COIN = 0
        IN_50 = 0
        IN_10 = 0
        IN_05 = 0
        IN_01 = 0
        OUT_50 = 0
        OUT_10 = 0
        OUT_05 = 0
        OUT_01 = 0

        fgTmp.Tag = 0
        fgTmp.Rows = 1
        lblSubTotal.Text = ""
        lblSubTotal.Tag = 0
        lblMsg.Text = ""
        lblMsg.Visible = False

        msTblName = ""
        msAreaNo = ""
        msTblNo = ""

        gsBNo = ""
        gTimeEnable = False
        Me.Hide()
        fmDALBEZO02.Hide()
        fmWelcome.ShowForm()
        Timer1.Enabled = True
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("ClearWorkData")
        Resume Next
    End Sub
    '//-----------------------------------------------------------------
    '  SaveOrderCheck
    '//-----------------------------------------------------------------
    Public Function SaveOrderCheck(ByRef psChangeMsg As String) As Boolean
        ' Saves the grid as an order and a check. It requires a table name and at least one row,
        ' takes the next CK number, has SaveNewOrder write and print the order, adds the check,
        ' then prints the invoice and receipt. It returns True once the receipt step is reached,
        ' even when the invoice print reported an error.
        On Error GoTo L2
        Dim pvStatus As Boolean = False
        Dim pvMsg As String = ""
        Dim pvCardNo As String
        Dim pvChgMsg As String
        Dim pvCHK_NO As String = ""
        pvStatus = False

        If msTblName = "" Then
            pvMsg = _T("請先選擇桌號...", "")
            frmMsg.ShowMsg(pvMsg, "", False)
            GoTo L1
        End If

        If fgTmp.Rows <= 1 Then
            pvMsg = _T("請先點菜...", "")
            frmMsg.ShowMsg(pvMsg, "", False)
            GoTo L1
        End If

        Dim aoCheck As New OCHECK
        Dim nCheckNo As Integer
        DoEvents()
        pvChgMsg = psChangeMsg
        pvCardNo = ""
        aoCheck.CheckDate = gOPDate
        ' nCheckNo receives the day's next CK sequence number; failure stops the save before
        ' anything is written.
        If Not FitsDB.goFC.GetNextXXNo("CK", gvNoByDate, nCheckNo, pvCHK_NO) Then
            pvMsg = _T("取號錯誤", "")
            frmSure.ShowMsg(pvMsg, "", True)
            GoTo L1
        End If
        ' DALBEZO_NoBase offsets the daily check sequence. For example, sequence 37 with base 500
        ' gives 537.
        If miCheckNoBase > 0 Then
            nCheckNo = nCheckNo + miCheckNoBase
        End If

        ' With a POSID shorter than two characters, msCHECKID keeps whatever value it already had.
        If gPOSID.Length >= 2 Then
            msCHECKID = RightFS(gPOSID, 2)
        End If

        ' The check number is gvNoByDate from its third character, then msCHECKID, then the
        ' sequence padded to four digits. "AB1234" with ID "07" and sequence 537 gives
        ' "1234070537"; a sequence above 9999 gives five digits.
        aoCheck.CheckNo = Mid(gvNoByDate, 3) & msCHECKID & Format(nCheckNo, "0000")
        aoCheck.BillTime = Format(Now, "HH:mm")
        aoCheck.Tax = 0
        ' OrderAmt comes from lblSubTotal.Tag, so CalcTotal must have run. CheckAmt subtracts
        ' CHK_DISCOUNT, so AddAutoDiscount has to be called first for a discount to apply: 200
        ' less 10 gives 190, which is also the default CashAmt.
        aoCheck.OrderAmt = Me.lblSubTotal.Tag
        aoCheck.Discount = CHK_DISCOUNT
        aoCheck.CheckAmt = aoCheck.OrderAmt - aoCheck.Discount
        aoCheck.VIPNO = ""
        aoCheck.CustTotal = "1"
        aoCheck.Remark = ""
        aoCheck.UserID = gUserID
        aoCheck.POSID = gPOSID
        aoCheck.StoreID = gStoreID
        aoCheck.CashAmt = aoCheck.CheckAmt
        ' When gsGCNTPOS is "Y", OPDate is left empty on both the check and the order.
        If gsGCNTPOS = "Y" Then
            aoCheck.OPDate = ""
        Else
            aoCheck.OPDate = gOPDate
        End If
        aoCheck.ShiftID = "M"
        aoCheck.ShiftName = "DALBEZO"
        aoCheck.PrePayAmt = ACCEPT_BILL
        aoCheck.DOAmt = ACCEPT_COIN
        aoCheck.RoomAmt = PAY_BILL
        aoCheck.MiscAmt = PAY_COIN
        aoCheck.CustCount01 = OUT_01
        aoCheck.CustCount02 = OUT_05
        aoCheck.CustCount03 = OUT_10
        aoCheck.CustCount04 = OUT_50
        If PAY_TYPE = "2" Then
            aoCheck.PayAmt2 = aoCheck.OrderAmt
            aoCheck.CashAmt = 0
            aoCheck.PayType = "2"
        End If

        ' Order rows are written before the check. SaveNewOrder commits its own transaction, so
        ' those rows remain even when the check insert below does not succeed.
        If Not SaveNewOrder(aoCheck.CheckDate, nCheckNo, aoCheck.CheckNo, aoCheck.BillTime) Then
            pvMsg = _T("點單資料錯誤", "")
            frmSure.ShowMsg(pvMsg, "", True)
            WriteAPLog(App.EXEName, "SaveOrderCheck", "SaveNewOrder Error", Nothing)
            GoTo L1
        End If

        If Not aoCheck.AddNew(FitsDB.goFC) Then
            pvMsg = _T("新增帳單失敗", "")
            frmMsg.ShowMsg(pvMsg, "", False)
            GoTo L1
        End If
        Dim avBK_INV As BKInvoice
        Dim vNextInvNo As String
        ' The invoice step needs gbPrintInv. The connection string and user ID are stored in
        ' settings just before PrintInv runs, and a print failure is logged and shown without
        ' stopping the save.
        If gbPrintInv Then
            avBK_INV = New BKInvoice
            avBK_INV.CheckNo = aoCheck.CheckNo
            avBK_INV.BNo = gsBNo
            avBK_INV.CardNo = pvCardNo
            avBK_INV.VIPNo = ""
            avBK_INV.ProcMsg = pvChgMsg

            SaveSetting("ID_KIT", "ADOCntStr", "AP7", gCntStr)
            SaveSetting("SYS", "ID", "UserID", gUserID)

            If Not avBK_INV.PrintInv() Then
                pvMsg = _T("發票列印錯誤:", "") & avBK_INV.ErrorMsg
                WriteLog(pvMsg)
                frmMsg.ShowMsg(pvMsg, "", False)
            Else
                ' With electronic invoices on (gvInvE "Y"), an empty NextInvNo setting triggers
                ' ChangeNextInvNo, starts InvPost.exe and shows a 20-second wait message.
                ' Otherwise InvPost.exe is started only when CheckInvNOBENext returns True.
                Select Case gvInvE
                    Case ""
                    Case "Y"
                        vNextInvNo = GetSetting("BK3", "IP", "NextInvNo", "")
                        If vNextInvNo = "" Then
                            ChangeNextInvNo()
                            StartProg("InvPost.exe", "", 0)
                            pvMsg = "發票號碼用完了, 系統取號中, 請等待20秒後再進行作業"
                            WriteLog(pvMsg)
                            frmMsg.ShowMsg(pvMsg, 20, True)
                        Else
                            If CheckInvNOBENext() Then
                                StartProg("InvPost.exe", "", 0)
                            End If
                        End If
                End Select
            End If
        End If

        DoEvents()
        pvMsg = ""
        Dim KP_PRINTER As String

        Dim vNetMsg As String
        Dim vCheckPrinterIP As String
        Dim vMsg As String
        Dim vPrinter As String
        vPrinter = ""
        ' In mode "U" the receipt goes to the BillPrinter setting as a 58mm print and is skipped
        ' when that setting is empty.
        Select Case gsAVMMODE
            Case "U"
                vPrinter = GetSetting("AP7", "KP", "BillPrinter", "")
        End Select

        vNetMsg = ""
        ' When CheckPrinterIP is configured and the printer cannot be reached, a warning is added
        ' to pvMsg. pvMsg is also passed to the receipt routines and shown afterward if it is not
        ' empty.
        vCheckPrinterIP = getIni("CheckPrinterIP")
        If vCheckPrinterIP <> "" Then
            If CheckNetPrinter(vCheckPrinterIP, vNetMsg) = False Then
                WriteLog("CheckPrinterIP: " & vNetMsg)
                If pvMsg = "" Then
                    pvMsg = _T("無法連線廚房出單, 請通知櫃台!!", "")
                Else
                    pvMsg = pvMsg & vbCrLf & _T("無法連線廚房出單, 請通知櫃台!!", "")
                End If
            End If
        End If
        If gsAVMMODE = "U" Then
            If vPrinter <> "" Then
                frmTM88.PrintCheck58mm(vPrinter, aoCheck.CheckNo, "", "")
            End If
        Else
            Dim vWP_KRCP As String
            vWP_KRCP = GetSetting("BK3", "IP", "WP-K650", "")
            ' The WP-K650 setting "Y" selects the K650 receipt routine; any other value uses the
            ' DALBEZO one.
            If vWP_KRCP = "Y" Then
                frmTM88.PrintCheck_K650(aoCheck.CheckNo, pvChgMsg, gsDALBEZO_PRN_PORT, pvMsg)
            Else
                frmTM88.DALBEZO_PrintCheck(aoCheck.CheckNo, pvChgMsg, gsDALBEZO_PRN_PORT, pvMsg)
            End If
        End If
        If pvMsg <> "" Then
            frmMsg.ShowMsg(pvMsg, 7, False)
        End If
        Me.Show()
        pvStatus = True
L1:
        On Error Resume Next
        Return pvStatus
L2:
        ErrorProc("SaveOrderCheck")
        Resume Next
        Return pvStatus
    End Function
    Private Function SaveNewOrder(ByVal psOrderDate As String, ByVal piSeqNo As Integer, ByVal psCheckNo As String, ByVal psBillTime As String) As Boolean
        ' Writes the header and any unsaved grid rows in one transaction, then prints the kitchen,
        ' checklist and pack slips. piSeqNo becomes TblSeq and part of OrderPID unless the
        ' customer is S11, which draws its own "9100" sequence. A failure before the commit rolls
        ' back and returns False.
        On Error GoTo L1
        Dim pvStatus As Boolean
        Dim pvMsg As String = ""
        Dim pvCHK_NO As String = ""
        Dim aoOrderH As New ORDERH
        Dim aoOrderI As New ORDERI
        Dim pvErrorSave As Boolean
        Dim pvSeqNO_new As Integer
        Dim bNewOrder As Boolean
        pvStatus = False
        pvSeqNO_new = piSeqNo
        If gsDALBEZO_CUST = "S11" Then
            ' This exit happens before BeginTrans while pvErrorSave is still False, so no rollback
            ' is attempted.
            If Not FitsDB.goFC.GetNextXXNo("9100", gvNoByDate, pvSeqNO_new, pvCHK_NO) Then
                pvMsg = _T("取號錯誤", "")
                frmSure.ShowMsg(pvMsg, "", True)
                GoTo L0
            End If
        End If

        aoOrderH.OrderDate = psOrderDate
        aoOrderH.CheckNo = psCheckNo
        aoOrderH.BillTime = psBillTime

        aoOrderH.AreaNo = Val(msAreaNo)
        aoOrderH.TblNo = Val(msTblNo)
        aoOrderH.TblName = msTblName
        aoOrderH.OrderAmt = Me.lblSubTotal.Tag
        aoOrderH.CustTotal = "1"

        aoOrderH.Remark = ORDERH_REMARK
        aoOrderH.ServID = "DALBEZO"
        aoOrderH.CustCount01 = IN_01
        aoOrderH.CustCount02 = IN_05
        aoOrderH.CustCount03 = IN_10
        aoOrderH.CustCount04 = IN_50
        aoOrderH.StoreID = gStoreID
        aoOrderH.UserID = gUserID
        aoOrderH.POSID = gPOSID
        If gsGCNTPOS = "Y" Then
            aoOrderH.OPDate = ""
        Else
            aoOrderH.OPDate = psOrderDate
        End If
        bNewOrder = False
        ' OrderPID joins the table name and sequence, so table "A5" with sequence 37 gives
        ' "A5-37".
        aoOrderH.OrderPID = msTblName & "-" & CStr(pvSeqNO_new)
        aoOrderH.TblSeq = pvSeqNO_new
        bNewOrder = True
        ' From here until the commit, pvErrorSave is True, so any jump to L0 rolls the transaction
        ' back.
        FitsDB.goFC.BeginTrans()

        pvErrorSave = True
        If bNewOrder = True Then
            If Not aoOrderH.AddNew(FitsDB.goFC) Then
                GoTo L0
            End If
        End If
        ' One ORDERI object is reused for every row. These shared fields are set once and the
        ' per-row fields below are overwritten each pass.
        aoOrderI.OPDate = aoOrderH.OPDate
        aoOrderI.RefCheckNo = aoOrderH.CheckNo
        aoOrderI.OrderPID = aoOrderH.OrderPID
        aoOrderI.TblName = aoOrderH.TblName
        aoOrderI.OrderDate = aoOrderH.OrderDate
        aoOrderI.TblSeq = pvSeqNO_new
        aoOrderI.POSID = gPOSID
        aoOrderI.OrderUserID = gUserID
        aoOrderI.StoreID = aoOrderH.StoreID
        aoOrderI.OrderTime = DateTime.Now.ToString("HH:mm:ss")

        Dim vRNo As Integer
        Dim iRow As Integer
        For iRow = 1 To fgTmp.Rows - 1
            vRNo = ValFS(fgTmp(iRow, FGTMP_RNo))
            ' Only rows with RNo 0 are inserted. Each one is then marked -1, so calling this again
            ' does not insert it twice.
            If vRNo = 0 Then
                aoOrderI.ListNo = ValFS(fgTmp(iRow, FGTMP_ListNo))
                aoOrderI.TypeNo = Val(fgTmp(iRow, FGTMP_TypeNo))
                aoOrderI.ListNo = Val(fgTmp(iRow, FGTMP_ListNo))
                aoOrderI.ItemName = fgTmp(iRow, FGTMP_ItemName)
                aoOrderI.ItemType = fgTmp(iRow, FGTMP_ItemType)
                aoOrderI.Price = fgTmp(iRow, FGTMP_Price)
                aoOrderI.Qty = fgTmp(iRow, FGTMP_Qty)
                aoOrderI.Amt = fgTmp(iRow, FGTMP_Amt)
                aoOrderI.PriceType = fgTmp(iRow, FGTMP_PriceType)
                aoOrderI.PriceCap = fgTmp(iRow, FGTMP_PriceCap)
                aoOrderI.KPort = "P" & fgTmp(iRow, FGTMP_KPType)
                aoOrderI.RefKPType = fgTmp(iRow, FGTMP_KPType)
                aoOrderI.Remark = fgTmp(iRow, FGTMP_ItemNote)
                aoOrderI.DelMark = fgTmp(iRow, FGTMP_DelMark)
                aoOrderI.ServType = ""
                aoOrderI.ItemCode = fgTmp(iRow, Fgtmp_ItemCode)
                ' A row is saved as take-out when its note starts with the take-out text, the area
                ' is 90 or above, or the table name starts with the take-out or delivery text.
                If LeftFS(aoOrderI.Remark, 2) = _T("外帶", "") Then
                    aoOrderI.ServType = _T("外帶", "")
                Else
                    If Val(aoOrderH.AreaNo) >= 90 Then
                        aoOrderI.ServType = _T("外帶", "")
                    Else
                        Select Case LeftFS(aoOrderH.TblName, 2)
                            Case _T("外帶", ""), _T("外送", "")
                                aoOrderI.ServType = "外帶"
                        End Select
                    End If
                End If
                If Not aoOrderI.AddNew(FitsDB.goFC) Then
                    GoTo L0
                End If
                ' The saved service type and the -1 marker are written back to the grid so it
                ' matches the database.
                fgTmp(iRow, FGTMP_ServType) = aoOrderI.ServType
                fgTmp(iRow, FGTMP_RNo) = -1
            End If
        Next
        FitsDB.goFC.CommitTrans()
        pvErrorSave = False

        ' aoOrderI.ListNo holds the last inserted row's number, and stays at its initial value
        ' when every row was already saved. In that case nothing is printed and the result is
        ' still True.
        If aoOrderI.ListNo < 1 Then
            pvStatus = True
        Else
            '   開始出單PRINTER
            Dim vPrinter As String
            Dim vPrinter2 As String
            Dim vPrinter3 As String

            ' Each printer setting that is empty skips its print. OK_Printer and OB_Printer both
            ' use Print_KList and differ only in the Boolean passed.
            vPrinter = GetSetting("AP7", "KP", "OrderPrinter", "")
            Select Case vPrinter
                Case ""
                Case Else
                    frmTM88.PrintOrderS1(aoOrderH.OrderPID, aoOrderI.OrderTime, vPrinter, "", gOPDate, Nothing)
            End Select

            vPrinter2 = GetSetting("AP7", "KP", "OK_Printer", "")
            Select Case vPrinter2
                Case ""
                Case Else
                    frmTM88.Print_KList(aoOrderH.OrderPID, aoOrderI.OrderTime, vPrinter2, False, gOPDate, Nothing)
                    DoEvents()
            End Select
            vPrinter3 = GetSetting("AP7", "KP", "OB_Printer", "")
            Select Case vPrinter3
                Case ""
                Case Else
                    frmTM88.Print_KList(aoOrderH.OrderPID, aoOrderI.OrderTime, vPrinter3, True, gOPDate, Nothing)
                    DoEvents()
            End Select

            Dim avOrderTime As Object
            ' With gvPrintPackALL "Y", the pack print gets an empty order time instead of this
            ' batch's OrderTime.
            If gvPrintPackALL = "Y" Then
                avOrderTime = ""
            Else
                avOrderTime = aoOrderI.OrderTime
            End If
            Dim vPackPrt As String
            vPackPrt = GetSetting("AP7", "KP", "PackPrinter", "")
            Select Case vPackPrt
                Case ""
                Case Else
                    frmTM88.PrintPack(aoOrderH.OrderPID, avOrderTime, vPackPrt)
            End Select

            pvStatus = True

        End If
L0:
        On Error Resume Next
        ' Rolls back only when the commit was not reached.
        If pvErrorSave Then
            FitsDB.goFC.RollbackTrans()
        End If
        Return pvStatus
L1:
        ErrorProc("SaveNewOrder")
        Resume Next
        Return pvStatus
    End Function


    Public Sub AddOrderTmp(ByVal piTypeNo As Integer, ByVal psItemName As String)
        ' Adds one menu item to the grid. It loads the item with its type, refuses paused or
        ' out-of-hours items, asks for quantity and note, applies the type's discount, picks a
        ' usable price level and appends the row. Sets (S1 or SN) then open fmSetAuto, and
        ' cancelling it removes the set again.
        On Error GoTo L3
        Dim trs As FitsRS
        Dim nrs As FitsRS
        Dim vAvailTime As String
        Dim vMsg As String = ""
        Dim vItemCode As String
        Dim piDiscount As Integer
        Dim vAskNote As String = ""
        Dim voItem As New fmList.OrderItem
        FitsDB.goFC.SQL = "SELECT t.TypeName, t.Price1Cap,t.Price2Cap,t.Price3Cap, t.Discount, i.*  From MENUITEM i LEFT JOIN MENUTYPE t On  i.TypeNo = t.TypeNo  WHERE i.TypeNo = " & piTypeNo & " and i.Itemname = " & QuotStr(psItemName, False)
        trs = FitsDB.goFC.Execute()
        ' A missing item shows a message and adds nothing.
        If trs.EOF Then
            vMsg = _T("本品項已經被刪除了,請跳出POS收銀作業,重新進入!", "")
            frmSure.ShowMsg(vMsg, "", True)
            Exit Sub
        End If
        Const DEFAULT_Qty = "1"
        Dim vQty As String = DEFAULT_Qty
        Dim vItemNote As String = ""
        vItemCode = trs("ItemCode") & ""
        voItem.ItemName = trs("ItemName")
        voItem.TypeNo = CInt(trs("TypeNo"))
        voItem.Remark = trs("Remark")
        voItem.ItemCode = trs("ItemCode")
        voItem.CtrlFlag = trs("CtrlFlag")
        voItem.KPType = trs("KPtype")
        voItem.ItemType = trs("ItemType")

        ' A KPType starting with "-" marks the item as not for sale.
        If Mid(voItem.KPType, 1, 1) = "-" Then
            vMsg = "本品項已暫停銷售"
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo L2
        End If

        ' "AN" in either Remark or CtrlFlag makes a note mandatory.
        If voItem.Remark = "AN" Or voItem.CtrlFlag = "AN" Then
            vAskNote = "AN"
        Else
            vAskNote = ""
        End If
        ' Cancelling the input dialog leaves the grid untouched.
        If fmDALBEZOInput.ShowInput(vQty, vItemNote, piTypeNo, psItemName, vItemCode, vAskNote) = False Then
            Exit Sub
        End If
        voItem.ItemNote = vItemNote
        Dim iQty As Decimal
        iQty = ValFS(vQty)
        ' When a note is required but none was typed, notes are loaded for the user to pick. Rows
        ' with TypeNo above 1000 whose remark equals the item name come first; otherwise the
        ' item's own type is used, skipping remarks containing "POS".
        If vAskNote = "AN" And vItemNote = "" Then
            vSQL = "Select * from menunote"
            vSQL = vSQL & " where TypeNo > 1000 and remark = " & QuotStr(psItemName, False)
            vSQL = vSQL & " order by typeno, listno"

            nrs = FitsDB.goFC.Execute(vSQL)
            If nrs.EOF Then
                vSQL = "Select * from menunote"
                vSQL = vSQL & " where TypeNo = " & piTypeNo
                vSQL = vSQL & " and not ( remark like '%POS%'  ) "
                vSQL = vSQL & " order by listno"
                nrs = FitsDB.goFC.Execute(vSQL)
            End If
            Dim vArray As New List(Of String)

            Do While Not nrs.EOF
                vArray.Add(nrs("ItemNote") & "")
                nrs.MoveNext()
            Loop
            ' With no notes found, no pick is offered and the item is added without a note.
            If vArray.Count > 0 Then
                vItemNote = ""
                If Not fmPickBtn.ShowPick(vItemNote, _T("請指定口味(必選)", ""), vArray) Then
                    Exit Sub
                End If
                If voItem.ItemNote = "" Then
                    voItem.ItemNote = vItemNote
                Else
                    voItem.ItemNote = vItemNote & "." & voItem.ItemNote
                End If
            End If
        End If

        vAvailTime = trs("AvailTime")
        Dim vOpenCode As String = UCase(trs("OpenCode"))
        piDiscount = Val(trs("Discount"))
        voItem.Price1 = trs("Price1")
        voItem.Price2 = trs("Price2")
        voItem.Price3 = trs("Price3")
        voItem.Price1Cap = trs("Price1Cap")
        voItem.Price2Cap = trs("Price2Cap")
        voItem.Price3Cap = trs("Price3Cap")
        voItem.DelMark = ""
        ' The first price level is the default before discount and fallback.
        voItem.Price = voItem.Price1
        voItem.PriceCap = voItem.Price1Cap
        voItem.PriceType = "1"
        voItem.Qty = iQty
        voItem.AvailQty = CInt(ValFS(trs("AvailQty")))

        ' An empty AvailTime means no time or day restriction.
        If vAvailTime <> "" Then
            If OrderTimeCheck(vAvailTime) = False Then
                GoTo L2
            End If
        End If

        If Mid(voItem.KPType, 1, 1) = "-" Then
            vMsg = _T("本品項已暫停出售...", "")
            frmSure.ShowMsg(vMsg, "", True)
            GoTo L2
        End If
        '計算折扣後的單價
        '	1).用予折扣時, 先將各價別 計算折扣後的單價, 然後再計算各折扣後價別中, 那一個比較便宜
        If piDiscount > 0 And piDiscount < 100 Then
            If voItem.Price1 <> 0.01D Then
                voItem.Price1 = Int(voItem.Price1 * (piDiscount / 100) + 0.5)
                voItem.Price = voItem.Price1
            End If
            If voItem.Price2 <> 0.01D Then
                voItem.Price2 = Int(voItem.Price2 * (piDiscount / 100) + 0.5)
            End If
            If voItem.Price3 <> 0.01D Then
                voItem.Price3 = Int(voItem.Price3 * (piDiscount / 100) + 0.5)
            End If
        End If
        '計算最優惠單價 
        If voItem.Price1 = 0.01D Then
            If voItem.Price2 <> 0.01D Then
                voItem.Price = voItem.Price2
                voItem.PriceType = "2"
                voItem.PriceCap = voItem.Price2Cap
            Else
                If voItem.Price3 <> 0.01D Then
                    voItem.Price = voItem.Price3
                    voItem.PriceType = "3"
                    voItem.PriceCap = voItem.Price3Cap
                End If
            End If
        End If

        ' The amount is the unit price times the quantity, so 102 times 2 gives 204.
        voItem.Amt = voItem.Price * voItem.Qty
        Select Case voItem.CtrlFlag
            Case "WS"
            Case "BR"
            Case "QQ"
        End Select
        '   依MENUITEM.ItemType 不同決定如何處理
        '   S1: 主項/單點, S2: 跟隨主項, S3單點.附加,  	NA: 點餐服務費 /   NP: 自取餐折讓	PD: 促銷折扣金額 
        Select Case piTypeNo
            Case Else
                Select Case voItem.ItemType
                    ' The set row is added and selected before fmSetAuto runs. Cancelling then
                    ' calls ClearOrderItem on that row, which also removes any S2 or SX rows added
                    ' under it.
                    Case "S1", "SN"
                        AddFgTmp(voItem)
                        fgTmp.Row = fgTmp.Rows - 1

                        If fmSetAuto.ShowForm(voItem.TypeNo, voItem.ItemName, voItem.Qty, fgTmp) = False Then
                            ClearOrderItem()
                            GoTo L2
                        End If
                    Case Else
                        AddFgTmp(voItem)
                        fgTmp.Row = fgTmp.Rows - 1
                End Select
        End Select

        CalcTotal()
        ' Scrolls so the newly added last row is visible.
        If fgTmp.RowIsVisible(fgTmp.Rows - 1) = False Then
            fgTmp.TopRow = fgTmp.Rows - 1
        End If
L2:
        On Error Resume Next
        Exit Sub
L3:
        ErrorProc("AddOrderTmp")
        Resume Next
        Exit Sub
    End Sub
    '//-----------------------------------------------------------------
    ' AddAutoDiscount
    '//-----------------------------------------------------------------
    Public Sub AddAutoDiscount(ByRef piAutoDiscount As Integer)
        ' Works out the automatic discount from the subtotal and stores it in both piAutoDiscount
        ' and CHK_DISCOUNT.
        On Error GoTo L1
        Dim pvDis As Integer
        Dim pvMsg As String = ""
        Dim pvCardNo As String = ""
        Dim pvDiscount As Integer
        pvDiscount = 95
        If miDALBEZO_Discount > 0 Then
            pvDiscount = miDALBEZO_Discount
        End If

        ' The rate defaults to 95 and DALBEZO_Discount replaces it only when positive. A rate of 50 or
        ' less, or 100 or more, gives no discount.
        If pvDiscount <= 50 Or pvDiscount >= 100 Then
            pvDis = 0
            piAutoDiscount = pvDis
            CHK_DISCOUNT = pvDis
        Else
            ' The discount is the subtotal minus the rounded discounted subtotal: 300 at rate 95
            ' gives 300 - 285 = 15, and 299 gives 299 - Int(284.55) = 15.
            pvDis = Me.lblSubTotal.Tag - Int(Me.lblSubTotal.Tag * (pvDiscount / 100) + 0.5)
            piAutoDiscount = pvDis
            CHK_DISCOUNT = pvDis
        End If
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("AddAutoDiscount")
        Resume Next
    End Sub
    '//-----------------------------------------------------------------
    ' OrderTimeCheck
    '//-----------------------------------------------------------------
    Public Function OrderTimeCheck(ByVal psAvailTime As String)
        ' Accepts two formats. "[DC]" followed by weekday digits checks gOPDate's weekday, where
        ' Monday is 1 and Sunday is 7, so "[DC]135" allows Monday, Wednesday and Friday. Otherwise
        ' it takes "/"-separated 9-character windows of start and end HHmm, compared as text
        ' against the current time. It returns True when any window matches and shows a message
        ' and returns False when none does.
        On Error GoTo L1
        Dim pvStatus As Object = False
        Dim vMsg As String = ""
        Dim vTimeSet As String = ""
        Dim aTimeSet() As String
        Dim i As Object
        Dim pvOK As Boolean
        Dim vBT, vET As String
        Dim vTime As String
        If LeftFS(psAvailTime, 4) = "[DC]" Then

            Dim vOCode, vW As String
            vOCode = Mid(psAvailTime, 5)
            vW = Weekday(gOPDate, FirstDayOfWeek.Monday)
            If InStr(1, vOCode, vW) < 1 Then
                vMsg = "本品項可點日期:" & psAvailTime & vbCrLf & "請檢查設定."
                frmMsg.ShowMsg(vMsg, "", False)
                GoTo L0
            End If
        Else
            aTimeSet = Split(psAvailTime, "/")
            vTime = FormatFS(Now, "HHmm")
            pvOK = False

            ' Entries that are not exactly 9 characters get a message and are skipped, so a list
            ' with no valid entries fails.
            For i = 0 To UBound(aTimeSet)
                If Len(aTimeSet(i)) <> 9 Then
                    vMsg = _T("可點時間設定錯誤:", "") & aTimeSet(i)
                    frmMsg.ShowMsg(vMsg, "", False)
                    Continue For
                End If
                vBT = LeftFS(aTimeSet(i), 4)
                vET = RightFS(aTimeSet(i), 4)

                ' When start is before end, the time must fall inside, ends included: "1100-1400"
                ' accepts 1230.
                If vBT < vET Then
                    '如: 14001100~2100
                    If vTime < vBT Or vTime > vET Then
                        Continue For
                    Else
                        pvOK = True
                        Exit For
                    End If
                Else
                    '	如: 0001 	~		1100    或 2101   ~	2400
                    If vTime < vBT And vTime > vET Then
                        Continue For
                    Else
                        pvOK = True
                        Exit For
                    End If
                End If
            Next

            If pvOK = False Then
                vMsg = _T("本品項可點時段:", "") & psAvailTime & vbCrLf & _T("請檢查時間", "")
                frmMsg.ShowMsg(vMsg, "", False)
                GoTo L0
            End If
        End If
        pvStatus = True
L0:
        On Error Resume Next
        Return pvStatus
L1:
        ErrorProc("OrderTimeCheck")
        Resume Next
        Return pvStatus
    End Function
#End Region

#Region "Private"
    ''' <summary>
    ''' One grid row in field form; AddFgTmp writes it into the FGTMP columns in order, and Remark
    ''' goes to the MenuRemark column. RNo above 0 makes AddFgTmp keep ListNo as given and shade the
    ''' row grey, while 0 leaves the row for SaveNewOrder to insert.
    ''' </summary>
    Public Structure OrderItem
        Public ListNo As Integer
        Public ItemName As String
        Public PriceCap As String
        Public Qty As Decimal
        Public Amt As Decimal
        Public Price As Decimal
        Public PriceType As String
        Public ItemType As String
        Public TypeNo As Integer
        Public KPType As String
        Public ItemNote As String
        Public DelMark As String
        Public Remark As String
        Public AvailQty As Integer
        Public ItemCode As String
        Public CtrlFlag As String
        Public ServType As String
        Public Price1 As Decimal
        Public Price2 As Decimal
        Public Price3 As Decimal
        Public Price1Cap As String
        Public Price2Cap As String
        Public Price3Cap As String
        Public RNo As Long
        Public RowData As String
    End Structure
    ''' <summary>
    ''' Builds one tab-separated row in FGTMP column order and appends it, or inserts it at piRow
    ''' when that is positive. The first field is the list number: new rows get Rows minus the
    ''' fgTmp.Tag count, so with Tag 0 and a header plus three rows the new row is numbered 4.
    ''' </summary>
    Private Sub AddFgTmp(ByVal puOrderItem As OrderItem, Optional ByVal piRow As Integer = 0)
        On Error GoTo L1
        Dim vCount As Integer = ValFS(fgTmp.Tag)
        ' A count larger than the number of data rows shows a warning, but the row is still added.
        If vCount > fgTmp.Rows - 1 Then
            Dim vMsg As String
            vMsg = _T("計數錯誤, 請重新進入系統", "")
            frmMsg.ShowMsg(vMsg, "", False)
        End If

        Dim vRowData As String
        If puOrderItem.RNo > 0 Then
            vRowData = puOrderItem.ListNo
        Else
            vRowData = fgTmp.Rows - vCount
        End If
        Dim vQty, vAmt As Decimal
        ' A numeric DelMark is subtracted from the quantity and the amount is recomputed: quantity
        ' 3, DelMark 1 and price 50 give quantity 2 and amount 100.
        If ValFS(puOrderItem.DelMark) > 0 Then
            vQty = ValFS(puOrderItem.Qty) - ValFS(puOrderItem.DelMark)
            vAmt = vQty * ValFS(puOrderItem.Price)
        Else
            vQty = puOrderItem.Qty
            vAmt = puOrderItem.Amt
        End If

        vRowData = vRowData & vbTab & puOrderItem.ItemName _
                        & vbTab & puOrderItem.PriceCap _
                        & vbTab & vQty _
                        & vbTab & vAmt _
                        & vbTab & puOrderItem.Price _
                        & vbTab & puOrderItem.PriceType _
                        & vbTab & puOrderItem.ItemType _
                        & vbTab & puOrderItem.TypeNo _
                        & vbTab & puOrderItem.KPType _
                        & vbTab & puOrderItem.ItemNote _
                        & vbTab & puOrderItem.DelMark _
                        & vbTab & puOrderItem.Remark _
                        & vbTab & puOrderItem.AvailQty _
                        & vbTab & puOrderItem.ItemCode _
                        & vbTab & puOrderItem.CtrlFlag _
                        & vbTab & puOrderItem.Price1 _
                        & vbTab & puOrderItem.Price2 _
                        & vbTab & puOrderItem.Price3 _
                        & vbTab & puOrderItem.Price1Cap _
                        & vbTab & puOrderItem.Price2Cap _
                        & vbTab & puOrderItem.Price3Cap _
                        & vbTab & puOrderItem.ServType _
                        & vbTab & puOrderItem.RNo
        If piRow > 0 Then
            fgTmp.AddItem(vRowData, piRow)
        Else
            fgTmp.AddItem(vRowData)
            If puOrderItem.RNo > 0 Then
                ' Grey shading is applied only to appended rows with RNo above 0, not to rows
                ' inserted at piRow.
                fgTmp.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpBackColor, fgTmp.Rows - 1, 0, fgTmp.Rows - 1, fgTmp.Cols - 1) = System.Drawing.Color.LightGray
            End If
        End If
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("AddFgTmp")
        Resume Next
        Exit Sub
    End Sub

    '//-----------------------------------------------------------------
    ' CalcTotal
    '//-----------------------------------------------------------------
    Private Sub CalcTotal()
        ' Sums the Amt column over all data rows, passes it through TrimAmtFS and stores it twice:
        ' formatted in lblSubTotal.Text for display and as a number in lblSubTotal.Tag for
        ' getTotal, AddAutoDiscount, SaveOrderCheck and SaveNewOrder.
        On Error GoTo L1
        Dim i As Integer
        Dim preTotal, vPrice As Decimal
        Dim preSubTotal, preVipDis As Decimal
        preSubTotal = 0
        preVipDis = 0
        preTotal = 0
        vPrice = 0
        For i = 1 To fgTmp.Rows - 1
            preTotal = preTotal + ValFS(fgTmp(i, FGTMP_Amt))
            vPrice = fgTmp(i, FGTMP_Price)
            If vPrice < 0 Then
                preVipDis = preVipDis + ValFS(fgTmp(i, FGTMP_Amt))
            Else
                preSubTotal = preSubTotal + ValFS(fgTmp(i, FGTMP_Amt))
            End If
        Next
        preTotal = TrimAmtFS(preTotal)
        lblSubTotal.Text = Format(preTotal, gAmtFmt)
        lblSubTotal.Tag = preTotal
L0:
        On Error Resume Next
        ' Focus goes back to the grid even when an error was handled.
        fgTmp.Focus()
        Exit Sub
L1:
        ErrorProc("CalcTotal")
        Resume Next
        Exit Sub
    End Sub

    ''' <summary>
    ''' Clears the whole working order and returns to the welcome screen, then reselects the grid.
    ''' </summary>
    Private Sub cmdClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error GoTo L1
        ClearWorkData()
L0:
        On Error Resume Next
        fgTmp.[Select]()
        Exit Sub
L1:
        ErrorProc("cmdClearAll_Click")
        Resume Next
    End Sub

    Private Sub AddOrderMPO()
        ' Imports a stored order. It asks for an order number, finds a PO_H row with today's
        ' ShipDate whose OrderNo ends in "-" plus the number formatted with "0000", asks for
        ' confirmation with the amount, pay type and tax ID, then appends each PO_I row in ListNo
        ' order to the grid and totals it.
        On Error GoTo L1
        Dim rs, rs2 As FitsRS
        Dim vMsg As String = ""
        Dim vNo As String
        vNo = ""
        If Not frmNumKey.ShowInput(vNo, "請輸入MPO訂單號", "") Then
            Exit Sub
        End If
        If vNo = "" Then
            vMsg = "沒有輸入單號, 請清除重點"
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo L0
        End If

        Dim vDate, vMPOno As String
        Dim oItem As OrderItem
        vDate = ""
        vDate = Format(DateTime.Now, gCalendar)
        vMPOno = FormatFS(vNo, "0000")

        vSQL = "Select * From PO_H"
        vSQL = vSQL & " Where ShipDate = " & QuotStr(vDate, False)
        ' The LIKE match can hit several orders; only the first row returned is used, and its full
        ' OrderNo is read below.
        vSQL = vSQL & "  And OrderNo like " & QuotStr("%-" & vMPOno, False)
        rs = FitsDB.goFC.Execute(vSQL)
        If rs.EOF Then
            vMsg = "沒有找到訂單號, 請清除重點" & vbCrLf & vMPOno
            frmSure.ShowMsg(vMsg, "", True)
            GoTo L0
        End If
        vMPOno = rs("OrderNo") & ""
        DoEvents()
        Dim vCustName, vAmt, vMSG1, vMSG2, vTel1, vTel2 As String
        Dim avPayAmt, avPayType, vDiscount, vVIPNo, vUBNO As String
        Dim avMiscAmt As Decimal
        Dim avRemark As Object
        vCustName = rs("CustName") & ""
        vVIPNo = rs("VIPNo") & ""
        vMSG1 = rs("ShipCustName") & ""
        vMSG2 = rs("Status") & ""
        vTel1 = rs("Tel1") & ""
        vTel2 = rs("Tel2") & ""
        avPayAmt = ValFS(rs("Payedamt") & "")  ' 定金
        vAmt = ValFS(rs("Amt") & "")
        avMiscAmt = ValFS(rs("MiscAmt") & "")
        vDiscount = rs("Discount") & ""
        avPayType = rs("PayType") & ""
        vUBNO = rs("UBNo") & ""
        avRemark = rs("Remark") & ""

        vMsg = "訂單:" & vMPOno & vbCrLf
        vMsg = vMsg & "金額:" & vAmt
        If avPayType <> "" Then
            vMsg = vMsg & "[" & avPayType & "]"
        End If
        If vUBNO <> "" Then
            vMsg = vMsg & vbCrLf & "統編:" & vUBNO
        End If
        ' Declining the confirmation adds nothing to the grid.
        If Not frmSure.ShowMsg(vMsg, "訂單確認", True) Then
            GoTo L0
        End If
        vSQL = "Select * from PO_I "
        vSQL = vSQL & " Where OrderNo = " & QuotStr(vMPOno, False)
        vSQL = vSQL & " Order by ListNo "
        rs2 = FitsDB.goFC.Execute(vSQL)

        ' An order with no item rows adds nothing.
        If rs2.EOF Then
            GoTo L0
        End If
        ' One OrderItem is reused for every row. The three price levels are 0.01 so the rows carry
        ' only the PO_I price, and RNo stays 0 so SaveNewOrder inserts them.
        oItem = New fmList.OrderItem
        oItem.Price1 = 0.01
        oItem.Price2 = 0.01
        oItem.Price3 = 0.01
        oItem.Price1Cap = ""
        oItem.Price2Cap = ""
        oItem.Price3Cap = ""
        oItem.Remark = ""
        oItem.CtrlFlag = ""
        Do While Not rs2.EOF

            oItem.TypeNo = CInt(rs2("TypeNo") & "")
            oItem.ItemName = rs2("ItemName") & ""
            oItem.PriceType = rs2("PriceType") & ""
            oItem.PriceCap = rs2("PriceCap") & ""
            oItem.ItemType = rs2("ItemType") & ""
            oItem.KPType = rs2("KPType") & ""
            oItem.ItemCode = rs2("ItemCode") & ""
            oItem.Qty = ValFS(rs2("Qty") & "")
            oItem.Price = ValFS(rs2("Price") & "")
            oItem.Amt = ValFS(rs2("Amt") & "")
            oItem.ItemNote = rs2("Remark") & ""
            ' Notes are cut to their first 40 characters.
            If Len(oItem.ItemNote) > 40 Then
                oItem.ItemNote = Mid(oItem.ItemNote, 1, 40)
            End If
            AddFgTmp(oItem)
            rs2.MoveNext()

        Loop
        ' The last imported row is selected and the subtotal recalculated.
        fgTmp.Row = fgTmp.Rows - 1
        CalcTotal()
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorSave("AddOrderMPO", "")
        Resume Next
    End Sub
#End Region
End Class
