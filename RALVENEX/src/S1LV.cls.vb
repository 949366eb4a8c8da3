''' <summary>
''' Loads one level of a set's choices from MENUITEM and pages them for display, thirty slots per
''' page. The constructor queries the rows for the level's CtrlFlag and the parent S1Set's type and
''' name. It turns each row into an OrderItem with a default quantity and color, and indexes it by
''' its item number relative to the first row. The indexer, NextPage, PrevPage and GotoFirstPage
''' share _currentPage to read slots of the shown page. Qty and CheckQty compare the level's chosen
''' total with LimitsCount times the parent set's quantity.
''' </summary>
Public Class S1LV

    ''' <summary>
    ''' Parent set that supplies TypeNo, ItemName and ItemType for the query and defaults, and Qty
    ''' for the limit check.
    ''' </summary>
    Private _S1Item As S1Set
    Private _displayList As List(Of ISetItem)
    ''' <summary>
    ''' Choices allowed per set unit, assigned by S1Set from its slash-separated list; 0 makes
    ''' CheckQty report small whatever the total.
    ''' </summary>
    Private _limitsCount As Integer
    Private _lvID As String = ""
    ''' <summary>
    ''' Maps each relative item number to its position in _displayList; a later row with the same
    ''' number replaces the earlier entry in place rather than adding one.
    ''' </summary>
    Private _map As Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Count of 30-slot pages, computed at the end of the constructor from the highest item number.
    ''' </summary>
    Private _pages As Integer = 0
    Private _currentPage As Integer = 0

    ReadOnly Property Pages As Integer
        Get
            Return _pages
        End Get
    End Property

    ReadOnly Property OrderItems As List(Of ISetItem)
        Get
            Return _displayList
        End Get
    End Property

    ''' <summary>
    ''' Slot piIndex of the current page maps to item number page × 30 + piIndex + 1, so page 1,
    ''' index 4 reads item number 35; a number with no loaded row gives Nothing.
    ''' </summary>
    Default ReadOnly Property Items(ByVal piIndex As Integer) As ISetItem
        Get
            Dim liKey As Integer = (_currentPage * 30) + piIndex + 1
            If _map.ContainsKey(liKey) Then
                Return _displayList(_map(liKey))
            End If
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' Moves forward but clamps to the last page, returning False once that page is reached, so
    ''' True means another page still follows; with 3 pages, page 0 moves to 1 with True, then to 2
    ''' with False.
    ''' </summary>
    Public Function NextPage() As Boolean
        _currentPage += 1
        If _currentPage >= _pages - 1 Then
            _currentPage = _pages - 1
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Mirrors NextPage: clamps at page 0 and returns False once the first page is reached.
    ''' </summary>
    Public Function PrevPage() As Boolean
        _currentPage -= 1
        If _currentPage <= 0 Then
            _currentPage = 0
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Resets to page 0 and reports whether there is a further page to move to.
    ''' </summary>
    Public Function GotoFirstPage() As Boolean
        _currentPage = 0
        If _pages > 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    Property LimitsCount As Integer
        Get
            Return _limitsCount
        End Get
        Set(value As Integer)
            _limitsCount = value
        End Set
    End Property

    Public Sub New(ByVal psLVID As String, ByVal psParent As S1Set)
        _lvID = psLVID
        _displayList = New List(Of ISetItem)()
        _S1Item = psParent
        _map = New Dictionary(Of Integer, Integer)()

        ' Takes rows of the set's own type or any auto-set type, skips S1 and SN rows, and keeps
        ' only rows for this CtrlFlag whose Remark is this set's name, V or X; ordering by itemno
        ' makes the first row the base and the last appended entry the highest number.
        goFC.SQL = "SELECT *  " & _
                    " From MENUITEM " & _
                    " WHERE ( TypeNo = " & Val(_S1Item.TypeNo) & _
                    "       OR TypeNo >= " & S1Set.AUTOSET_TYPE & " ) " & _
                    "  AND ItemType <> 'S1' " & _
                    "   AND ItemType <> 'SN' " & _
                    "   AND CtrlFlag  = " & QuotStr(psLVID, False) & _
                    "   AND ( Remark = " & QuotStr(_S1Item.ItemName, False) & _
                    "       OR Remark IN ('V', 'X') )" & _
                    " Order by itemno "

        Dim loRs As FitsRS = goFC.Execute("", 0)
        Dim liItemNo As Integer = 0
        Dim lsItemType As String = ""
        Dim lsItemCode As String = ""
        Dim lsItemName As String = ""
        Dim lsKPType As String = ""
        Dim lsRemark As String = ""
        Dim lsPrice1 As String = ""
        Dim lsPrice2 As String = ""
        Dim liQty As Integer = 0

        Dim liBaseItemNo As Integer = -1
        Dim lsImgFile As String = ""
        Dim lsCtrlFlag As String = ""

        While Not loRs.EOF
            liItemNo = Val(loRs("ItemNo"))
            lsItemType = loRs("ItemType")
            lsItemCode = loRs("ItemCode")
            lsItemName = loRs("ItemName")
            lsKPType = loRs("KPType")
            lsRemark = loRs("Remark")
            lsPrice1 = loRs("Price1")
            lsPrice2 = loRs("Price2")
            lsImgFile = loRs("ImgFile")
            lsCtrlFlag = loRs("CtrlFlag")

            ' The base is the first row's ItemNo rounded down to a multiple of 6; a first ItemNo
            ' of 14 gives base 12, so item numbers 14 and 20 become 2 and 8.
            If liBaseItemNo = -1 Then
                liBaseItemNo = Int(liItemNo / 6) * 6
            End If

            liItemNo -= liBaseItemNo

            ' Keeps the row's own remark for the quantity rules below, because the OrderItem is
            ' given the set's name as its remark instead.
            Dim lsRowRemark As String = lsRemark
            lsRemark = _S1Item.ItemName

            Dim loOI As OrderItem
            loOI = New OrderItem(liItemNo, lsItemName, lsItemType, lsKPType, lsItemCode, lsPrice1, lsPrice2, lsRemark, _
                                 lsCtrlFlag, Me)


            liQty = 0
            ' The row's remark picks the default: rows for this set or marked V take it from the
            ' item type unless the set's type is MM, and X rows start at 0.
            Select Case lsRowRemark
                Case _S1Item.ItemName, "V"
                    If _S1Item.ItemType = "MM" Then
                        liQty = 0
                    Else
                        Select Case lsItemType
                            ' These types start at 0 and are not marked AutoQty, so the Qty setter
                            ' leaves them alone.
                            Case "-", "", "S3", "Q0", "A1"
                                liQty = 0
                            ' Quantity codes: Q1 to Q9 give their digit, "10" to "50" their own
                            ' value, QA to QF give 10 to 15, and each is marked AutoQty for
                            ' scaling by set count.
                            Case "Q1", "Q2", "Q3", "Q4", "Q5", "Q6", "Q7", "Q8", "Q9"
                                liQty = Val(Right(lsItemType, 1))
                                loOI.AutoQty = True
                            Case "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", _
                                 "21", "22", "23", "24", "25", "26", "27", "28", "29"
                                loOI.AutoQty = True
                                liQty = Val(lsItemType)
                            Case "30", "31", "32", "33", "34", "35", "36", "37", "38", "39", "40", "41", "42", "43", "44", "45", "46", "47", "48", "49", "50"
                                loOI.AutoQty = True
                                liQty = Val(lsItemType)
                            Case "QA"
                                loOI.AutoQty = True
                                liQty = 10
                            Case "QB"
                                loOI.AutoQty = True
                                liQty = 11
                            Case "QC"
                                loOI.AutoQty = True
                                liQty = 12
                            Case "QD"
                                loOI.AutoQty = True
                                liQty = 13
                            Case "QE"
                                loOI.AutoQty = True
                                liQty = 14
                            Case "QF"
                                loOI.AutoQty = True
                                liQty = 15
                            Case Else
                                ' Any other type counts one per set unless the name ends with "-"
                                ' or the type begins with "G".
                                If RightFS(lsItemName, 1) <> "-" And LeftFS(lsItemType, 1) <> "G" Then
                                    liQty = 1
                                    loOI.AutoQty = True
                                End If
                        End Select
                    End If
                Case "F"
                    liQty = 1                       '"蛋餅的蛋 數量會自動帶1
                Case "X"
                    liQty = 0
            End Select

            loOI.Qty = liQty
            ' InitQty keeps the per-set amount, which S1Set's Qty setter multiplies by the number
            ' of sets for AutoQty items.
            loOI.InitQty = liQty

            ' An ImgFile starting with "&" holds a color for TranslateColor, with yellow as
            ' fallback. Otherwise the ItemCode letter picks the color.
            If LeftFS(lsImgFile, 1) = "&" Then
                loOI.Color = TranslateColor(lsImgFile, Color.Yellow, True)
            Else
                ''程式出菜色處理........
                Select Case lsItemCode
                    Case "R"
                        loOI.Color = Color.Red
                    Case "G"
                        loOI.Color = Color.Green
                    Case "Y"
                        loOI.Color = Color.Yellow
                    Case "B"
                        loOI.Color = Color.Blue
                    Case "W"
                        loOI.Color = Color.White
                    Case "C"
                        loOI.Color = Color.Cyan
                    Case "M"
                        loOI.Color = Color.Magenta
                    Case Else
                        loOI.Color = Color.Yellow
                End Select

            End If


            Dim liTmpIdx As Integer
            If _map.ContainsKey(loOI.ItemNo) Then
                liTmpIdx = _map(loOI.ItemNo)
                _displayList(liTmpIdx) = loOI
            Else
                _displayList.Add(loOI)
                _map.Add(loOI.ItemNo, _displayList.Count - 1)
            End If

            loRs.MoveNext()
        End While


        ' Pages follow the highest relative number: 45 gives Int(1.5) = 1 plus one for the
        ' remainder 15, so 2 pages, while 60 gives exactly 2.
        Dim liMaxLVNo = _displayList(_displayList.Count - 1).ItemNo
        _pages = Int(liMaxLVNo / 30)

        If liMaxLVNo Mod 30 > 0 Then
            _pages += 1
        End If
    End Sub


    ''' <summary>
    ''' Sum of the quantities of every item in this level, chosen or defaulted.
    ''' </summary>
    ReadOnly Property Qty As Integer
        Get

            Dim liQty As Integer = 0

            For idx As Integer = 0 To _displayList.Count - 1
                liQty += _displayList(idx).Qty
            Next

            Return liQty
        End Get
    End Property

    ''' <summary>
    ''' Adds piAddQty to the level total and compares it with LimitsCount × set quantity; with limit
    ''' 2 and 3 sets the cap is 6, so a total of 5 plus 2 shows the message and returns big, while
    ''' plus 1 returns equal.
    ''' </summary>
    Function CheckQty(piAddQty As Integer) As CompareResult
        If Me.LimitsCount = 0 Then
            Return CompareResult.small
        End If

        Dim liQty As Integer
        Dim liLimits As Integer

        liQty = Me.Qty + piAddQty
        liLimits = _limitsCount * _S1Item.Qty

        If liQty > liLimits Then                        ' if >
            ' The message states the sets ordered, the allowance per set and the requested total,
            ' each label passed through _T.
            Dim lsMsg As String = ""
            lsMsg += _T("輸入的數量不符", "") & vbNewLine
            lsMsg += _T("您點的套餐共", "") & _S1Item.Qty & _T("份", "") & vbNewLine
            lsMsg += _T("每份套餐可點的附餐為", "") & LimitsCount & _T("份", "") & vbNewLine
            lsMsg += _T("您點的附餐為", "") & liQty & _T("份", "") & vbNewLine
            My.Forms.frmSure.ShowMsg(lsMsg, "", "N", "", "")
            Return CompareResult.big
        ElseIf liQty = liLimits Then

            Return CompareResult.equal
        Else
            Return CompareResult.small
        End If

    End Function


End Class
