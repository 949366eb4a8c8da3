' Fills the fgTmp grid with one row for each main order item of one order that has A1 or T1 add-on
' lines after it. It reads ORDERI lines whose item name ends in "..", sorted by list number. Each
' line of another item type starts a new group, and the A1/T1 lines after it are joined into one
' remark and their amounts are summed. A group is written as a tab-separated row only when it has
' a remark. The method depends on the shared vSQL, goFC, fgTmp and mvPrintOrderListAll.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports AxVSPrinter8Lib
Imports C1.Win.C1FlexGrid

Partial Public Class frmTM88
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When this equals "Y", the order time filter is skipped and every matching line of the order
    ''' is read.
    ''' </summary>
    Dim mvPrintOrderListAll As Object

#Region "GetA1T1Remark"
    Private Sub GetA1T1Remark(ByVal pvOrderPID As Object, ByVal pvPrintDate As Object, ByVal pvOrderTime As Object)
        On Error GoTo ErrPart
        ' Leaves only the header row, so the grid holds just this call's results.
        fgTmp.Rows = 1
        vSQL = " SELECT *"
        vSQL = vSQL & " From ORDERI"
        vSQL = vSQL & " Where OrderPID = " & QuotStr(pvOrderPID, False)
        ' An empty print date selects lines that have not been printed yet (OPDate is null);
        ' otherwise lines are matched on OrderDate.
        If pvPrintDate = "" Then
            vSQL = vSQL & "   AND OPDate Is Null"
        Else
            vSQL = vSQL & "   AND OrderDate = " & QuotDate(pvPrintDate)
        End If
        vSQL = vSQL & "   AND itemname like '%..' "
        'Fix for Cash - No Need Sort by OrderTime
        If mvPrintOrderListAll = "Y" Or pvOrderTime = "" Then
            vSQL = vSQL & "   ORDER BY FileDate, ListNo "
        Else
            ' Only lines of this order time are read, so one call covers a single order round.
            vSQL = vSQL & "   AND OrderTime = " & QuotStr(pvOrderTime, False)
            vSQL = vSQL & "   ORDER BY ListNO"
        End If
        Dim RDO As FitsRS = goFC.Execute(vSQL, 0)

        If RDO.EOF Then
        Else
            Dim vRemark As String = ""
            Dim vPriceTotal As Double = 0

            Dim vRNo As Object
            Dim vAmt As Object
            Dim vRefKPType As Object
            Dim vItemType As Object
            Dim vItemCode As Object
            Dim vItemName As Object
            Dim vPriceCap As Object
            Dim vPrice As Object
            Dim vQty As Object
            Dim vItemRemark As Object
            Dim vRowData As Object

            Dim vMainItemName As Object = ""
            Dim vMainQty As Object = 0
            Dim vMainAmt As Object = 0
            Dim vMainRowData As Object

            Dim vMainRemark As Object = """"

            While Not RDO.EOF
                vRNo = Val(RDO("RNo") & "")
                vRefKPType = RDO("RefKPType") & ""
                vItemType = RDO("ItemType") & ""
                vItemCode = Val(RDO("ItemCode") & "")
                vItemName = RDO("ItemName") & ""
                vPriceCap = RDO("PriceCap") & ""
                vItemRemark = RDO("Remark") & ""
                vPrice = RDO("Price") & ""
                vQty = Val(RDO("Qty") & "")
                vAmt = Val(RDO("Amt") & "")
                ' The first line read opens the first group; if it is itself A1/T1, it serves as
                ' the main item and also adds to the remark.
                If vMainItemName = "" Then
                    vMainItemName = vItemName

                    vMainRowData = ""

                    vRemark = ""
                    vPriceTotal = 0

                    vMainQty = vQty
                    vMainAmt = vAmt
                    vMainRemark = vItemRemark

                End If

                Select Case vItemType
                    Case "A1", "T1"
                        If vRemark = "" Then
                            vRemark = vItemName
                        Else
                            vRemark = vRemark + "/" + vItemName
                        End If
                        ' Quantities over 1 and positive amounts are appended, e.g. Cheese (Qty 2,
                        ' Amt 5) then Bacon (Qty 1, Amt 0) gives "Cheesex2(5)/Bacon".
                        If vQty > 1 Then
                            vRemark = vRemark & "x" & vQty
                        End If
                        If vAmt > 0 Then
                            vRemark = vRemark & "(" & vAmt & ")"
                        End If
                        vPriceTotal = vPriceTotal + vAmt
                    Case Else
                        ' A main item with no A1/T1 lines after it never produces a row.
                        If Trim(vRemark) <> "" Then
                            vRowData = vMainItemName & vbTab
                            vRowData = vRowData & vMainQty & vbTab
                            vRowData = vRowData & vMainAmt & vbTab
                            vRowData = vRowData & vMainRemark + "" + vRemark & vbTab
                            ' The last column is the main amount plus the add-on sum, e.g. 30 + 5
                            ' = 35; the values are numeric from Val, so + adds rather than joins.
                            vRowData = vRowData & (vMainAmt) + vPriceTotal
                            fgTmp.AddItem(vRowData)
                        End If
                        vMainItemName = vItemName

                        vMainRowData = ""

                        vRemark = ""
                        vPriceTotal = 0

                        vMainQty = vQty
                        vMainAmt = vAmt
                        vMainRemark = vItemRemark

                End Select
                RDO.MoveNext()
            End While
            ' Writes the last group, which has no following main item to close it.
            If Trim(vRemark) <> "" Then
                vRowData = vMainItemName & vbTab
                vRowData = vRowData & vMainQty & vbTab
                vRowData = vRowData & vMainAmt & vbTab
                vRowData = vRowData & vMainRemark + "" + vRemark & vbTab
                vRowData = vRowData & (vMainAmt) + vPriceTotal
                fgTmp.AddItem(vRowData)
            End If
        End If
ExitPart:
        On Error Resume Next
        Exit Sub
ErrPart:
        ' Reports the error and leaves; rows added before the failure stay in the grid.
        ErrorProc("frmTM88_GetA1T1Remark")
        Resume ExitPart
        Resume Next
    End Sub
#End Region

End Class
