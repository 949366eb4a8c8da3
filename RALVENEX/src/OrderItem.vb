''' <summary>
''' Holds one item of a set, keeping its fields as text and exposing them through ISetItem, and
''' writes itself as rows into a temporary order grid. The constructor sets the identifying and
''' pricing fields and the list item link. Qty, Price, Remark, Color and ItemNote can change
''' afterwards. AddOrderTmp reads the current quantity and price to build tab-separated rows, and it
''' can change the item's own type and quantity as it does so.
''' </summary>
Public Class OrderItem
    Implements ISetItem

    Private _LVItem As S1LV
    Dim _itemName As String = ""
    Dim _qty As Integer = 0
    Dim _itemNo As Integer = 0
    Dim _kpType As String = ""
    Dim _itemType As String = ""
    Dim _itemCode As String = ""
    ''' <summary>
    ''' Prices are held as strings, so Amt, Price and Price2 rely on implicit conversion to Decimal
    ''' when read, and the Price setter turns the Decimal back into text.
    ''' </summary>
    Dim _price As String = ""
    Dim _price2 As String = ""
    Dim _color As Color
    Dim _remark As String = ""
    Dim _ctrlFlag As String = ""
    Dim _autoQty As Boolean
    Dim _InitQty As Integer
    Property InitQty As Integer
        Get
            Return _InitQty
        End Get
        Set(value As Integer)
            _InitQty = value
        End Set
    End Property
    Property AutoQty As Boolean
        Get
            Return _autoQty
        End Get
        Set(value As Boolean)
            _autoQty = value
        End Set
    End Property
    Public Sub New(piItemNo As Integer, psItemName As String, psItemType As String, _
    psKPType As String, psItemCode As String, psPrice As String, psPrice2 As String, _
    psRemark As String, psCtrlFlag As String, ByRef pLVItem As S1LV)
        _itemCode = psItemCode
        _itemName = psItemName
        _itemNo = piItemNo
        _itemType = psItemType
        _kpType = psKPType
        _price = psPrice
        _price2 = psPrice2
        _remark = psRemark
        _LVItem = pLVItem
        _ctrlFlag = psCtrlFlag
    End Sub
    ReadOnly Property ItemType As String Implements ISetItem.ItemType
        Get
            Return _itemType
        End Get
    End Property
    ReadOnly Property Amt As Decimal Implements ISetItem.Amt
        Get
            ' For example, price text "35" and quantity 2 give 70.
            Return _price * _qty
        End Get
    End Property
    Property Price As Decimal Implements ISetItem.Price
        Get
            Return _price
        End Get
        Set(value As Decimal)
            _price = value
        End Set
    End Property
    ReadOnly Property Price2 As Decimal
        Get
            Return _price2
        End Get
    End Property
    ReadOnly Property ItemCode As String
        Get
            Return _itemCode
        End Get
    End Property
    Property Remark As String Implements ISetItem.Remark
        Get
            Return _remark
        End Get
        Set(value As String)
            _remark = value
        End Set
    End Property
    ReadOnly Property IsGroup As Boolean Implements ISetItem.IsGroup
        Get
            Return False
        End Get
    End Property
    ReadOnly Property ItemName As String Implements ISetItem.ItemName
        Get
            Return _itemName
        End Get
    End Property
    ReadOnly Property ItemNo As Integer Implements ISetItem.ItemNo
        Get
            Return _itemNo
        End Get
    End Property
    Property Qty As Integer Implements ISetItem.Qty
        Get
            Return _qty
        End Get
        Set(value As Integer)
            ' Zero and negative quantities are always stored. A positive one is dropped, keeping
            ' the old quantity, when the KP type starts with "-", after a message is shown to the
            ' user.
            If value > 0 Then
                If Left(_kpType, 1) = "-" Then
                    Dim lsMsg As String = "本品項已暫停出售..."
                    frmSure.ShowMsg(lsMsg, "", "N", "", "")
                    Exit Property
                End If
            End If
            _qty = value
        End Set
    End Property

    Property Color As Color Implements ISetItem.Color
        Get
            Return _color
        End Get
        Set(value As Color)
            _color = value
        End Set
    End Property
    ReadOnly Property KPType As String
        Get
            Return _kpType
        End Get
    End Property
    ReadOnly Property CtrlFlag As String
        Get
            Return _ctrlFlag
        End Get
    End Property
    ReadOnly Property LVITem As S1LV Implements ISetItem.LVITem
        Get
            Return _LVItem
        End Get
    End Property

    Sub AddOrderTmp(ByVal psTypeNo As String, piSetQty As Integer, _
        ByRef pGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic) Implements ISetItem.AddOrderTmp

        ' The grid's Tag holds the row index where this set's rows start, and the numbers in the
        ' first column are counted from it.
        Dim liSetStart As Integer = ValFS(pGrid.Tag)
        ' Any type other than S2 or SX is rewritten to S2 on the item itself, so ItemType reads S2
        ' after this call.
        Select Case _itemType.ToUpper
            Case "S2", "SX"

            Case Else
                _itemType = "S2"
        End Select
        Dim lsItem As String
        Dim i As Integer
        Dim liRestQty As Integer = 0

        '組合品項報缺時，因鍵入數量太多，且組合明細鍵入太多會當掉，故作此修正 97/12/09
        If LeftFS(_itemName, 2) = _T("稍後", "") And _qty > 1 Then liRestQty = _qty - 1 : _qty = 1
        ' Rows is read before the row is added, so it equals the new row's index. With Tag 5 and 8
        ' existing rows, the row is numbered 3.
        lsItem = pGrid.Rows - liSetStart
        lsItem &= vbTab & _itemName
        lsItem &= vbTab & _T("(附)", "")
        ' The values follow the grid's column order, because AddItem fills columns left to right
        ' from the tab-separated text. Inserting or removing a value shifts every later column.
        lsItem &= vbTab & _qty
        lsItem &= vbTab & _qty * _price
        lsItem &= vbTab & _price
        lsItem &= vbTab & "1"
        lsItem &= vbTab & _itemType
        lsItem &= vbTab & psTypeNo
        lsItem &= vbTab & _kpType
        lsItem &= vbTab & _itemNote
        lsItem &= vbTab
        lsItem &= vbTab & _remark
        lsItem &= vbTab
        lsItem &= vbTab & _itemCode
        lsItem &= vbTab & _ctrlFlag
        lsItem &= vbTab & _price
        lsItem &= vbTab & _price2
        lsItem &= vbTab & "0.01"
        lsItem &= vbTab & _T("(附)", "")
        ' The last labelled column gets text only when the second price is non-zero.
        If ValFS(_price2) <> 0 Then
            lsItem &= vbTab & _T("原價", "")
        Else
            lsItem &= vbTab
        End If
        lsItem &= vbTab
        pGrid.AddItem(lsItem)
        ' For a split item, each extra row is a copy with quantity 1 and is then renumbered.
        ' Quantity 3 yields three rows numbered 3, 4 and 5 in the example above, and the item
        ' keeps quantity 1.
        For i = 1 To liRestQty
            pGrid.AddItem(lsItem)
            pGrid(pGrid.Rows - 1, fmList.FGTMP_ListNo) = pGrid.Rows - 1 - liSetStart
        Next
    End Sub

    Property ItemNote As String Implements ISetItem.ItemNote
        Get
            Return _itemNote
        End Get
        Set(value As String)
            _itemNote = value
        End Set
    End Property
    Dim _itemNote As String = ""
End Class
