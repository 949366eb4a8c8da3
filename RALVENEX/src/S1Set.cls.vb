' Builds a set item's choice levels and keeps their quantities in step with the number of sets
' ordered. The constructor reads the set's own MENUITEM row for its slash-separated limit list and
' item type. It then creates one S1LV per CtrlFlag group, giving the i-th group the i-th limit.
' Levels with several choices are stepped through with NextLevel, PrevLevel and CurrentLevel,
' while single-choice levels are filled by the Qty setter. OutputOrder writes the main row's
' quantity and amount and each chosen item into the order grid, moving A1 surcharges onto the main
' row.
Imports System.Collections.Generic
Public Class S1Set

    ''' <summary>
    ''' Rows with TypeNo at or above this value join every set's levels besides the set's own
    ''' TypeNo, in both this class's query and S1LV's.
    ''' </summary>
    Public Const AUTOSET_TYPE As Integer = 1101

    ''' <summary>
    ''' Every level in CtrlFlag order; the Qty setter and OutputOrder walk all of them.
    ''' </summary>
    Private _list As List(Of S1LV)
    ''' <summary>
    ''' Only levels with more than one choice; the level navigation indexes this list.
    ''' </summary>
    Private _displayList As List(Of S1LV)

    ''' <summary>
    ''' Starts at -1, so NextLevel must run once before CurrentLevel reads an entry.
    ''' </summary>
    Private _currentLV As Integer = -1
    Private _typeNo As String = ""
    Private _itemName As String = ""
    ''' <summary>
    ''' Read when the Qty setter or OutputOrder runs, so changing it alone does not alter quantities
    ''' already assigned.
    ''' </summary>
    Private _orderS2 As Boolean = False
    Private _itemType As String = ""

    Private _Qty As Integer = 0


    Property OrderS2 As Boolean
        Set(value As Boolean)
            _orderS2 = value
        End Set
        Get
            Return _orderS2
        End Get
    End Property

    ReadOnly Property ItemName As String
        Get
            Return _itemName
        End Get
    End Property

    ReadOnly Property TypeNo As String
        Get
            Return _typeNo
        End Get
    End Property

    ReadOnly Property ItemType As String
        Get
            Return _itemType
        End Get
    End Property

    Public Sub New(ByVal psTypeNo As String, ByVal psItemName As String)

        _list = New List(Of S1LV)()
        _displayList = New List(Of S1LV)

        _typeNo = psTypeNo
        _itemName = psItemName

        ''S1 的類別

        goFC.SQL = "Select * from menuitem " & _
                    " Where TypeNo = " & Val(psTypeNo) & "  " & _
                    " AND itemname = " & QuotStr(psItemName, False)
        Dim loRS As FitsRS = goFC.Execute("", 0)
        Dim lsCtrlflag As String = ""
        If Not loRS.EOF Then
            lsCtrlflag = loRS("ctrlflag")
            _itemType = loRS("ItemType")
        End If
        ' The set row's CtrlFlag lists the limits per level separated by "/"; "2/1" gives the
        ' first level 2, the second 1 and any later level 0.
        Dim lsCtrlFlagArr() As String = Split(lsCtrlflag, "/")

        ' Groups this set's candidate rows by CtrlFlag, LV-prefixed or empty, sorted so the level
        ' order lines up with the limit list.
        goFC.SQL = "SELECT CtrlFlag ,count(*) as RecCnt " & _
                    " From MENUITEM " & _
                    " WHERE ( TypeNo = " & Val(psTypeNo) & _
                    "       OR TypeNo >= " & AUTOSET_TYPE & " ) " & _
                    "    AND ItemType <> 'S1' " & _
                    "    AND ItemType <> 'SN' " & _
                    "    And ( CtrlFlag like 'LV%' or CtrlFlag = '' )" & _
                    "    AND ( Remark = " & QuotStr(psItemName, False) & _
                    "       OR Remark IN ('V', 'X') ) group by CtrlFlag " & _
                    " order by CtrlFlag "


        loRS = goFC.Execute("", 0)
        Dim liIdx As Integer = 0

        While Not loRS.EOF
            Dim lsLVCtrlFlag As String = loRS("CtrlFlag")
            Dim liCount As Integer = Val(loRS("RecCnt"))
            Dim loS1LV As New S1LV(lsLVCtrlFlag, Me)

            If liIdx < lsCtrlFlagArr.Count Then
                loS1LV.LimitsCount = Val(lsCtrlFlagArr(liIdx))
            Else
                loS1LV.LimitsCount = 0
            End If

            _list.Add(loS1LV)

            ' Single-choice levels stay out of the navigable list and get their quantity
            ' automatically.
            If loS1LV.OrderItems.Count > 1 Then
                _displayList.Add(loS1LV)
            End If

            liIdx += 1
            loRS.MoveNext()
        End While

        ' Runs the Qty setter once so every level starts with quantities for one set.
        Me.Qty = 1
    End Sub

    '所有套餐單數掃出來....也可以不用掃全部.....
    '因為在點其他之前需要know他有幾樣...
    ReadOnly Property DisplayItems As Integer
        Get
            Return _displayList.Count
        End Get
    End Property

    ''' <summary>
    ''' Advances and clamps at the last navigable level, returning False once there; with two levels
    ''' the first call selects level 0 and returns True, the second selects level 1 and returns
    ''' False.
    ''' </summary>
    Public Function NextLevel() As Boolean
        _currentLV += 1
        If _currentLV >= _displayList.Count - 1 Then
            _currentLV = _displayList.Count - 1
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Clamps at level 0 and returns False once the first level is reached.
    ''' </summary>
    Public Function PrevLevel() As Boolean
        _currentLV -= 1
        If _currentLV <= 0 Then
            _currentLV = 0
            Return False
        End If
        Return True
    End Function

    ReadOnly Property CurrentLevel As S1LV
        Get

            Return _displayList.Item(_currentLV)
        End Get
    End Property


    ''' <summary>
    ''' Setting rescales every level for the new set count: a single-choice level gets LimitsCount ×
    ''' Qty, with limit 0 counted as 1, or 0 under OrderS2; then each nonzero AutoQty item becomes
    ''' InitQty × Qty, so a Q2 item with 3 sets gets 6, while items at 0 stay 0.
    ''' </summary>
    Property Qty As Integer
        Get
            Return _Qty
        End Get
        Set(value As Integer)
            _Qty = value

            Dim loS1LV As S1LV
            Dim liQty As Integer

            For idx As Integer = 0 To _list.Count - 1
                loS1LV = _list(idx)

                ''自動帶入自動的數量
                If loS1LV.OrderItems.Count = 1 Then

                    If _orderS2 = True Then
                        loS1LV.OrderItems(0).Qty = 0
                    Else
                        liQty = loS1LV.LimitsCount
                        If liQty = 0 Then
                            liQty = 1
                        End If

                        loS1LV.OrderItems(0).Qty = liQty * Me.Qty
                    End If

                End If

                '''指定數量.若為限制數量改為實際數量
                ''有設定！！！才代表他指定的數量，
                ''例如：優惠卷->單1人或單2人......
                For iI As Integer = 0 To loS1LV.OrderItems.Count - 1
                    If loS1LV.OrderItems(iI).Qty <> 0 Then
                        Dim loOI As OrderItem = loS1LV.OrderItems(iI)
                        If loOI.AutoQty = True Then
                            loOI.Qty = loOI.InitQty * _Qty
                        End If
                    End If
                Next

            Next
        End Set
    End Property

    ''' <summary>
    ''' Expects the set's main row to be the grid's last row on entry; its index is kept in liTopRow
    ''' for the surcharge step at the end.
    ''' </summary>
    Public Sub OutputOrder(ByRef pGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic)

        '''取得主品項
        Dim liTopRow As Integer = pGrid.Rows - 1
        ''最後一個是ctrlflag 先remove 之後再加上主品項!...

        Dim ldUP As Decimal
        Dim ldTotal As Decimal

        ' With OrderS2 the set row is removed. Otherwise column FGTMP_Price holds the unit
        ' price: Qty goes to column FGTMP_Qty and price × Qty to column FGTMP_Amt.
        If Me.OrderS2 Then
            pGrid.RemoveItem(pGrid.Rows - 1) '''ctrlflag and QTY
        Else
            ldUP = ValFS(pGrid(pGrid.Rows - 1, fmList.FGTMP_Price)) ''順便去掉加價的錢....qty 先給0
            ldTotal = ldUP * Me.Qty

            pGrid(pGrid.Rows - 1, fmList.FGTMP_Qty) = Me.Qty
            pGrid(pGrid.Rows - 1, fmList.FGTMP_Amt) = ldTotal
        End If

        Dim ldMItemAddAmt As Decimal = 0

        ''''產生子品項資料
        For idx As Integer = 0 To _list.Count - 1
            Dim loS1LV As S1LV = _list(idx)

            ''自動帶入自動的數量
            If loS1LV.OrderItems.Count = 1 Then
                If _orderS2 = True Then
                    loS1LV.OrderItems(0).Qty = 0
                Else
                    ' With limit 0 the quantity the Qty setter gave for Qty sets stands; scaling
                    ' it by Qty again would count each set Qty times.
                    Dim liQty As Integer = loS1LV.LimitsCount
                    If liQty = 0 Then
                    Else
                        loS1LV.OrderItems(0).Qty = liQty * Me.Qty
                    End If
                End If

            End If


            ''先做主品項的加價動作....
            For jdx As Integer = 0 To loS1LV.OrderItems.Count - 1
                ''指定數量.若為限制數量改為實際數量
                If loS1LV.OrderItems(jdx).Qty <> 0 Then
                    ' An A1 choice is a surcharge. Its amount for one set is moved onto the main
                    ' row's price, and the choice itself is written with price 0.
                    If loS1LV.OrderItems(jdx).ItemType = "A1" Then
                        ' Dividing by the set count gives the surcharge for one set; an A1 amount
                        ' of 40 across 2 sets adds 20 to the unit price.
                        ldMItemAddAmt += loS1LV.OrderItems(jdx).Amt / Me.Qty
                        loS1LV.OrderItems(jdx).Price = 0
                    End If

                    ' Only items with a nonzero quantity are written, each with the set's type
                    ' number and set count.
                    loS1LV.OrderItems(jdx).AddOrderTmp(Me._typeNo, Me._Qty, pGrid)
                End If
            Next
        Next

        If ldMItemAddAmt <> 0 Then
            ' Adds the surcharge to the main row's unit price and recomputes its total from column
            ' FGTMP_Qty. For example, 100 + 20 with quantity 2 gives 240.
            ldUP = ValFS(pGrid(liTopRow, fmList.FGTMP_Price)) + ldMItemAddAmt
            pGrid(liTopRow, fmList.FGTMP_Price) = ldUP
            pGrid(liTopRow, fmList.FGTMP_Amt) = ldUP * ValFS(pGrid(liTopRow, fmList.FGTMP_Qty))        '帶入主品項的加價錢...
        End If

    End Sub

End Class
