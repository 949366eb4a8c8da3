' Sets the contract for an item's quantity, price, display and grid output, where AddOrderTmp
' writes into a FlexGrid passed ByRef.
Imports C1.Win.C1FlexGrid.Classic
Public Interface ISetItem
    ReadOnly Property ItemName() As String
    Property Qty() As Integer
    Property Color() As System.Drawing.Color
    Property Remark As String
    ReadOnly Property ItemType As String
    Property Price() As Decimal
    ''' <summary>
    ''' Amt is read-only, while Qty and Price are settable.
    ''' </summary>
    ReadOnly Property Amt() As Decimal
    Property ItemNote() As String
    ReadOnly Property LVITem() As S1LV

    ReadOnly Property IsGroup() As Boolean
    ReadOnly Property ItemNo() As Integer
    Sub AddOrderTmp(ByVal psTypeNo As String, ByVal piSetQty As Integer, ByRef pGrid As C1FlexGridClassic)

End Interface
