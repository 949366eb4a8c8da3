' Works out an order's service charge from its stored line items. CalcOrderService reads the
' order's ORDERI rows, adds every amount to the order total, and collects in a separate sum the
' amounts that carry no service charge. It then applies the rate in mvServiceRate to the
' difference, doubling it for some tables. The form fields mvCalcService, mvServiceRate and
' mvTakeOutNS must be set before the call.
Partial Public Class frmTM88 : Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Compared against "Y"; when it holds, the table's TblType in TBLINFO decides the charge,
    ''' otherwise only "+S" tables are charged.
    ''' </summary>
    Private mvCalcService As Object
    ''' <summary>
    ''' Percentage read through Val, so an empty or non-numeric value gives a charge of 0.
    ''' </summary>
    Private mvServiceRate As Object
    ''' <summary>
    ''' "Y" makes ordinary item types skip the service base for take-out orders.
    ''' </summary>
    Private mvTakeOutNS As Object

    Public Function CalcOrderService(pvOPDate, pvOrderPID, pvAreaNo, pvTblNo, pvTblName, ByRef pvService, ByRef pvOrderAmt, ByRef pvDeductAmt) As Object
        '-----------------------------
        'pvTBLName : Common, NotTake
        '-----------------------------
        On Error GoTo ErrorHandler
        ' Stays False if an error jumps to ErrorHandler, and then the ByRef outputs are left
        ' unassigned.
        CalcOrderService = False

        Dim mvRS As FitsRS
        Dim mvPrice, mvAmt, mvItemType

        Dim vServiceAmt, mvNoSvcAmt, mvOrderAmt, mvDeduct, mvCalcAmt
        Dim mvServType, mvRefKPType, vRemarkHead

        Dim vTblType As String


        bmADODB.vSQL = "SELECT * FROM ORDERI"
        ' An empty date selects rows whose OPDate is null instead of filtering on OrderDate.
        If pvOPDate = "" Then
            bmADODB.vSQL = bmADODB.vSQL & "  Where OPDate Is Null"
        Else
            bmADODB.vSQL = bmADODB.vSQL & "  Where OrderDate = " & bmBase.QuotStr(CStr(bmBase.QuotDate(pvOPDate)), False)
        End If

        '20161012 - Fix 得到的資料與前台一樣
        bmADODB.vSQL = bmADODB.vSQL & "   AND ORDERPID = " & bmBase.QuotStr(CStr(pvOrderPID), False)
        bmADODB.vSQL = bmADODB.vSQL & " ORDER BY RNo "

        mvRS = FitsDB.goFC.Execute(bmADODB.vSQL, 0)
        mvNoSvcAmt = 0
        mvCalcAmt = 0
        mvOrderAmt = 0

        mvDeduct = 0
        While Not mvRS.EOF
            mvServType = ""
            mvItemType = mvRS.Item("ItemType") & ""
            mvPrice = Val(mvRS.Item("Price") & "")
            mvAmt = Val(mvRS.Item("Amt") & "")
            mvServType = mvRS.Item("ServType") & ""
            mvRefKPType = mvRS.Item("RefKPType") & ""
            ' A remark that starts with the same marker string as the take-out service type is
            ' treated as take-out too.
            vRemarkHead = Mid(mvRS.Item("Remark") & "", 1, 2)
            If vRemarkHead = bmBase._T("外帶", "") Then
                mvServType = bmBase._T("外帶", "")
            End If
            ' Every line counts toward the order total; mvNoSvcAmt collects only amounts left out
            ' of the service base.
            mvOrderAmt = mvOrderAmt + mvAmt

            Select Case mvItemType
                Case "NI"
                    mvNoSvcAmt = mvNoSvcAmt + mvAmt
                    mvCalcAmt = mvCalcAmt + mvAmt


                Case "NM" '納入小計 但不計算服務費
                    mvNoSvcAmt = mvNoSvcAmt + mvAmt
                    mvCalcAmt = mvCalcAmt + mvAmt
                    '2015/07/30 - TakeOutService
                Case "NS", "SN", "SX", "AN", "TN"
                    mvNoSvcAmt = mvNoSvcAmt + mvAmt
                    '2011/11/16: Calculate II for returning Food and Bev
                Case "IA"
                    mvNoSvcAmt = mvNoSvcAmt + mvAmt
                    '2015/07/30 - TakeOutService
                    '2016/02/02 - TakeOutNotService, TakeOutNS
                Case Else
                    ' Area 90 or above, or table 0, makes the whole line charge-free; otherwise
                    ' only take-out lines are.
                    If mvTakeOutNS = "Y" Then
                        If Val(pvAreaNo) >= 90 Or (pvTblNo = 0) Then
                            mvNoSvcAmt = mvNoSvcAmt + mvAmt
                        Else
                            If mvServType = bmBase._T("外帶", "") Then
                                mvNoSvcAmt = mvNoSvcAmt + mvAmt
                            End If
                        End If
                    End If
            End Select
            mvRS.MoveNext()
        End While
        vServiceAmt = 0
        If mvCalcService = "Y" Then
            vTblType = ""
            bmADODB.vSQL = "Select * From TBLINFO"
            bmADODB.vSQL = bmADODB.vSQL & " WHERE TblName = " & bmBase.QuotStr(CStr(pvTblName), False)
            bmADODB.vSQL = bmADODB.vSQL & "   AND AreaNo = " & Val(pvAreaNo)
            mvRS = FitsDB.goFC.Execute(bmADODB.vSQL, 0)
            ' With no matching table row, vTblType stays empty and the Case Else branch applies.
            If Not mvRS.EOF Then
                vTblType = mvRS.Item("TblType") & ""
            End If
            Select Case vTblType
                Case "DS"
                    ' Int(x + 0.5) rounds half up, for example a total of 1000 with 200
                    ' charge-free at rate 10 gives 800*10*2/100 = 160.
                    vServiceAmt = Int((mvOrderAmt - mvNoSvcAmt) * Val(mvServiceRate) * 2 / 100 + 0.5)
                Case "NS"
                    vServiceAmt = 0
                Case Else
                    '2015/09/02 - Fix S. tbl ServRate
                    If Strings.Right(CStr(pvTblName), 2) = "+S" Then
                        vServiceAmt = Int((mvOrderAmt - mvNoSvcAmt) * Val(mvServiceRate) * 2 / 100 + 0.5)
                    Else
                        vServiceAmt = Int((mvOrderAmt - mvNoSvcAmt) * Val(mvServiceRate) / 100 + 0.5)
                    End If

            End Select
        Else
            '2015/09/02 - Fix S. tbl ServRate
            If Strings.Right(CStr(pvTblName), 2) = "+S" Then
                ' Without mvCalcService, only a "+S" table is charged, at the single rate, for
                ' example 800*10/100 = 80.
                vServiceAmt = Int((mvOrderAmt - mvNoSvcAmt) * Val(mvServiceRate) / 100 + 0.5)
            Else
                vServiceAmt = 0
            End If

        End If
        pvService = vServiceAmt
        pvOrderAmt = mvOrderAmt
        pvDeductAmt = mvDeduct
        ' Outputs are assigned before True so a caller can rely on them only when the result is
        ' True.
        CalcOrderService = True
ExitHandler:
        ' Resume Next stops cleanup from raising again while the function exits.
        On Error Resume Next
        Exit Function
ErrorHandler:
        bmBase.ErrorProc("frmTM88II_CalcOrderService")
        Resume ExitHandler
    End Function



End Class
