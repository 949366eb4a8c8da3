' Stands in for ComponentOne's C1.Win.C1FlexGrid.Classic.C1FlexGridClassic grid, which no
' registry serves. A small grid control with only the members the kiosk calls: it holds its cells,
' paints them (row 0 is the fixed header row) and scrolls.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Text.RegularExpressions

Namespace C1.Win.C1FlexGrid.Classic

    Public Enum ExplorerBarSettings
        flexExNone = 0
    End Enum

    Public Enum SelModeSettings
        flexSelectionListBox = 3
    End Enum

    Public Enum CellPropertySettings
        flexcpBackColor = 6
    End Enum

    ''' <summary>
    ''' A grid of Rows x Cols cells. The first FixedRows rows and FixedCols columns are painted grey
    ''' (the header); the current row (Row) is highlighted; TopRow is the first scrolled row shown.
    ''' </summary>
    Public Class C1FlexGridClassic
        Inherits Control
        Implements ISupportInitialize

        Private Class GridRow
            Public Data() As Object
            Public BackColor() As Color
        End Class

        Private Const DEFAULT_COL_WIDTH As Integer = 64

        Private ReadOnly moRows As New List(Of GridRow)
        Private miCols As Integer = 0
        Private miColWidth() As Integer = New Integer() {}
        Private mbColHidden() As Boolean = New Boolean() {}
        Private miFixedRows As Integer = 1
        Private miFixedCols As Integer = 1
        Private miRow As Integer = -1
        Private miTopRow As Integer = 1
        Private miRowHeightMin As Integer = 0
        Private mbExtendLastCol As Boolean = False
        Private msColumnInfo As String = ""
        Private msStyleInfo As String = ""
        Private mcNormalBack As Color = SystemColors.Window
        Private mcNormalFore As Color = SystemColors.WindowText
        Private mcFixedBack As Color = SystemColors.Control
        Private mcFixedFore As Color = SystemColors.ControlText
        Private mcHighBack As Color = SystemColors.Highlight
        Private mcHighFore As Color = SystemColors.HighlightText
        Private mcGridColorFixed As Color = SystemColors.ControlDark
        Private ReadOnly moScroll As New VScrollBar

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            moScroll.Dock = DockStyle.Right
            moScroll.Visible = False
            AddHandler moScroll.ValueChanged, Sub() TopRow = moScroll.Value
            Controls.Add(moScroll)
            Cols = 10
            Rows = 50
        End Sub

#Region " Designer properties "

        ''' <summary>"cols,fixedCols,...": the first two fields set Cols and FixedCols.</summary>
        Public Property ColumnInfo As String
            Get
                Return msColumnInfo
            End Get
            Set(ByVal value As String)
                msColumnInfo = value
                Dim asInfo() As String = Split(value & "", ",")
                If asInfo.Length >= 2 AndAlso IsNumeric(asInfo(0)) AndAlso IsNumeric(asInfo(1)) Then
                    Cols = CInt(asInfo(0))
                    FixedCols = CInt(asInfo(1))
                End If
            End Set
        End Property

        ''' <summary>Styles as "Name{BackColor:c;ForeColor:c;}": Normal, Fixed and Highlight are painted.</summary>
        Public Property StyleInfo As String
            Get
                Return msStyleInfo
            End Get
            Set(ByVal value As String)
                msStyleInfo = value
                For Each oStyle As Match In Regex.Matches(value & "", "(\w+)\{([^}]*)\}")
                    For Each sItem As String In Split(oStyle.Groups(2).Value, ";")
                        Dim iColon As Integer = InStr(sItem, ":")
                        If iColon > 0 Then SetStyleColor(oStyle.Groups(1).Value, Trim(Mid(sItem, 1, iColon - 1)), Trim(Mid(sItem, iColon + 1)))
                    Next
                Next
                Invalidate()
            End Set
        End Property

        Private Sub SetStyleColor(ByVal psStyle As String, ByVal psKey As String, ByVal psValue As String)
            Dim cColor As Color
            Try
                cColor = CType(TypeDescriptor.GetConverter(GetType(Color)).ConvertFromInvariantString(psValue), Color)
            Catch ex As Exception
                Exit Sub
            End Try
            Select Case psStyle & "." & psKey
                Case "Normal.BackColor" : mcNormalBack = cColor
                Case "Normal.ForeColor" : mcNormalFore = cColor
                Case "Fixed.BackColor" : mcFixedBack = cColor
                Case "Fixed.ForeColor" : mcFixedFore = cColor
                Case "Highlight.BackColor" : mcHighBack = cColor
                Case "Highlight.ForeColor" : mcHighFore = cColor
            End Select
        End Sub

        Public Property ExplorerBar As ExplorerBarSettings = ExplorerBarSettings.flexExNone
        Public Property SelectionMode As SelModeSettings = SelModeSettings.flexSelectionListBox
        Public Property NodeClosedPicture As Image
        Public Property NodeOpenPicture As Image
        Public Property OutlineCol As Integer = -1
        Public Property TreeColor As Color = Color.DarkGray

        Public Property ForeColorSel As Color
            Get
                Return mcHighFore
            End Get
            Set(ByVal value As Color)
                mcHighFore = value
                Invalidate()
            End Set
        End Property

        Public Property GridColorFixed As Color
            Get
                Return mcGridColorFixed
            End Get
            Set(ByVal value As Color)
                mcGridColorFixed = value
                Invalidate()
            End Set
        End Property

        Public Property RowHeightMin As Integer
            Get
                Return miRowHeightMin
            End Get
            Set(ByVal value As Integer)
                miRowHeightMin = value
                RowsChanged()
            End Set
        End Property

        Public Property FixedRows As Integer
            Get
                Return miFixedRows
            End Get
            Set(ByVal value As Integer)
                miFixedRows = value
                RowsChanged()
            End Set
        End Property

        Public Property FixedCols As Integer
            Get
                Return miFixedCols
            End Get
            Set(ByVal value As Integer)
                miFixedCols = value
                Invalidate()
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            RowsChanged()
        End Sub

#End Region

#Region " Cells "

        Public Property Rows As Integer
            Get
                Return moRows.Count
            End Get
            Set(ByVal value As Integer)
                Do While moRows.Count > Math.Max(value, 0)
                    moRows.RemoveAt(moRows.Count - 1)
                Loop
                Do While moRows.Count < value
                    moRows.Add(NewRow())
                Loop
                RowsChanged()
            End Set
        End Property

        Public Property Cols As Integer
            Get
                Return miCols
            End Get
            Set(ByVal value As Integer)
                Dim iOld As Integer = miCols
                miCols = Math.Max(value, 0)
                For Each oRow As GridRow In moRows
                    ReDim Preserve oRow.Data(miCols - 1)
                    ReDim Preserve oRow.BackColor(miCols - 1)
                Next
                ReDim Preserve miColWidth(miCols - 1)
                ReDim Preserve mbColHidden(miCols - 1)
                For i As Integer = iOld To miCols - 1
                    miColWidth(i) = -1
                Next
                Invalidate()
            End Set
        End Property

        ''' <summary>The cell's value; the grid's default indexer, fgTmp(row, col).</summary>
        Default Public Property Item(ByVal piRow As Integer, ByVal piCol As Integer) As Object
            Get
                Return moRows(piRow).Data(piCol)
            End Get
            Set(ByVal value As Object)
                moRows(piRow).Data(piCol) = value
                Invalidate()
            End Set
        End Property

        ''' <summary>Only flexcpBackColor: the back colour of the cells row1..row2 x col1..col2.</summary>
        Public Property Cell(ByVal piSetting As CellPropertySettings, ByVal piRow1 As Integer, ByVal piCol1 As Integer, ByVal piRow2 As Integer, ByVal piCol2 As Integer) As Object
            Get
                Return moRows(piRow1).BackColor(piCol1)
            End Get
            Set(ByVal value As Object)
                For iRow As Integer = piRow1 To piRow2
                    For iCol As Integer = piCol1 To piCol2
                        moRows(iRow).BackColor(iCol) = CType(value, Color)
                    Next
                Next
                Invalidate()
            End Set
        End Property

        ''' <summary>Adds a row from tab-separated text (column 0 first), at piRow or at the end.</summary>
        Public Sub AddItem(ByVal psItem As String, Optional ByVal piRow As Integer = -1)
            Dim oRow As GridRow = NewRow()
            Dim asItem() As String = Split(psItem & "", vbTab)
            For i As Integer = 0 To Math.Min(asItem.Length, miCols) - 1
                oRow.Data(i) = asItem(i)
            Next
            If piRow < 0 OrElse piRow >= moRows.Count Then
                moRows.Add(oRow)
            Else
                moRows.Insert(piRow, oRow)
            End If
            RowsChanged()
        End Sub

        Public Sub RemoveItem(ByVal piRow As Integer)
            moRows.RemoveAt(piRow)
            RowsChanged()
        End Sub

        ''' <summary>The first row from piRowStart whose cell in piCol reads psItem exactly; -1 if none.</summary>
        Public Function FindRow(ByVal psItem As String, ByVal piRowStart As Integer, ByVal piCol As Integer) As Integer
            For iRow As Integer = Math.Max(piRowStart, 0) To moRows.Count - 1
                If CellText(iRow, piCol) = psItem Then Return iRow
            Next
            Return -1
        End Function

        Private Function NewRow() As GridRow
            Dim oRow As New GridRow
            ReDim oRow.Data(miCols - 1)
            ReDim oRow.BackColor(miCols - 1)
            Return oRow
        End Function

        Private Function CellText(ByVal piRow As Integer, ByVal piCol As Integer) As String
            Dim oValue As Object = moRows(piRow).Data(piCol)
            If oValue Is Nothing Then Return ""
            Return CStr(oValue)
        End Function

#End Region

#Region " Layout "

        Public Property ColHidden(ByVal piCol As Integer) As Boolean
            Get
                Return mbColHidden(piCol)
            End Get
            Set(ByVal value As Boolean)
                mbColHidden(piCol) = value
                Invalidate()
            End Set
        End Property

        ''' <summary>Column width in pixels.</summary>
        Public Property ColWidth(ByVal piCol As Integer) As Integer
            Get
                Return If(miColWidth(piCol) < 0, DEFAULT_COL_WIDTH, miColWidth(piCol))
            End Get
            Set(ByVal value As Integer)
                miColWidth(piCol) = value
                Invalidate()
            End Set
        End Property

        ''' <summary>The last shown column takes the width left over.</summary>
        Public Property ExtendLastCol As Boolean
            Get
                Return mbExtendLastCol
            End Get
            Set(ByVal value As Boolean)
                mbExtendLastCol = value
                Invalidate()
            End Set
        End Property

        Public Property FontSize As Single
            Get
                Return Font.SizeInPoints
            End Get
            Set(ByVal value As Single)
                Font = New Font(Font.FontFamily, value, Font.Style)
                RowsChanged()
            End Set
        End Property

        ''' <summary>The current row; -1 when no row lies below the fixed rows.</summary>
        Public Property Row As Integer
            Get
                Return miRow
            End Get
            Set(ByVal value As Integer)
                miRow = value
                RowsChanged()
            End Set
        End Property

        Public Property TopRow As Integer
            Get
                Return miTopRow
            End Get
            Set(ByVal value As Integer)
                miTopRow = value
                RowsChanged()
            End Set
        End Property

        Public ReadOnly Property RowIsVisible(ByVal piRow As Integer) As Boolean
            Get
                If piRow < 0 OrElse piRow >= moRows.Count Then Return False
                If piRow < miFixedRows Then Return True
                Return piRow >= miTopRow AndAlso piRow < miTopRow + VisibleRows()
            End Get
        End Property

        Private Function RowHeight() As Integer
            Return Math.Max(miRowHeightMin, Font.Height + 4)
        End Function

        ''' <summary>How many scrolled rows fit below the fixed rows.</summary>
        Private Function VisibleRows() As Integer
            Return Math.Max(1, (ClientSize.Height - miFixedRows * RowHeight()) \ RowHeight())
        End Function

        ''' <summary>Keeps Row and TopRow inside the rows and sets the scroll bar after any change.</summary>
        Private Sub RowsChanged()
            Dim iCount As Integer = moRows.Count
            If miRow >= iCount Then miRow = iCount - 1
            If miRow < miFixedRows Then miRow = If(iCount > miFixedRows, miFixedRows, -1)
            miTopRow = Math.Max(miFixedRows, Math.Min(miTopRow, iCount - VisibleRows()))
            moScroll.Visible = iCount - miFixedRows > VisibleRows()
            If moScroll.Visible Then
                moScroll.Minimum = miFixedRows
                moScroll.Maximum = iCount - 1
                moScroll.LargeChange = VisibleRows()
                moScroll.Value = miTopRow
            End If
            Invalidate()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            RowsChanged()
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Focus()
            Dim iRow As Integer = e.Y \ RowHeight()
            If iRow >= miFixedRows Then iRow = iRow - miFixedRows + miTopRow
            If iRow >= miFixedRows AndAlso iRow < moRows.Count Then Row = iRow
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            Dim iWidth As Integer = ClientSize.Width - If(moScroll.Visible, moScroll.Width, 0)
            Dim iHeight As Integer = RowHeight()
            Dim iLastCol As Integer = -1
            For iCol As Integer = 0 To miCols - 1
                If Not mbColHidden(iCol) Then iLastCol = iCol
            Next
            g.Clear(mcNormalBack)
            Using oFormat As New StringFormat(StringFormatFlags.NoWrap), oGridPen As New Pen(Color.LightGray), oFixedPen As New Pen(mcGridColorFixed)
                oFormat.LineAlignment = StringAlignment.Center
                oFormat.Trimming = StringTrimming.EllipsisCharacter
                Dim iY As Integer = 0
                For iRow As Integer = 0 To moRows.Count - 1
                    If iRow >= miFixedRows AndAlso iRow < miTopRow Then Continue For
                    If iY >= ClientSize.Height Then Exit For
                    Dim iX As Integer = 0
                    For iCol As Integer = 0 To iLastCol
                        If mbColHidden(iCol) Then Continue For
                        Dim iW As Integer = If(iCol = iLastCol AndAlso mbExtendLastCol, Math.Max(iWidth - iX, ColWidth(iCol)), ColWidth(iCol))
                        Dim oRect As New Rectangle(iX, iY, iW, iHeight)
                        Dim bFixed As Boolean = iRow < miFixedRows OrElse iCol < miFixedCols
                        Dim cBack, cFore As Color
                        If bFixed Then
                            cBack = mcFixedBack : cFore = mcFixedFore
                        ElseIf iRow = miRow Then
                            cBack = mcHighBack : cFore = mcHighFore
                        Else
                            cBack = If(moRows(iRow).BackColor(iCol).IsEmpty, mcNormalBack, moRows(iRow).BackColor(iCol))
                            cFore = mcNormalFore
                        End If
                        Using oBrush As New SolidBrush(cBack)
                            g.FillRectangle(oBrush, oRect)
                        End Using
                        Dim sText As String = CellText(iRow, iCol)
                        oFormat.Alignment = If(IsNumeric(sText), StringAlignment.Far, StringAlignment.Near)
                        Using oBrush As New SolidBrush(cFore)
                            g.DrawString(sText, Font, oBrush, New RectangleF(oRect.X + 2, oRect.Y, oRect.Width - 4, oRect.Height), oFormat)
                        End Using
                        g.DrawRectangle(If(bFixed, oFixedPen, oGridPen), oRect.X, oRect.Y, oRect.Width - 1, oRect.Height - 1)
                        iX += iW
                    Next
                    iY += iHeight
                Next
            End Using
        End Sub

#End Region

    End Class

End Namespace
