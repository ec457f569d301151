' Stand-in for ComponentOne's C1FlexGridClassic grid (C1.Win.C1FlexGrid.Classic), which is not to
' be had here. It keeps the cells as text, with the members the program calls, and draws them
' plainly; a click selects the row under the mouse.
Namespace C1FlexGrid
    Public Enum TextAlignEnum
        LeftCenter = 1
        CenterCenter = 4
        RightCenter = 7
    End Enum

    Public Enum AutoSearchEnum
        None = 0
        FromTop = 1
    End Enum

    Public Enum AggregateEnum
        None = 0
        Sum = 1
    End Enum

    Public Enum VisualStyle
        Custom = 0
    End Enum

    Public Class Column
        Private ReadOnly _grid As Classic.C1FlexGridClassic
        Private ReadOnly _index As Integer

        ''' <summary>
        ''' Both alignments are only stored, and OnPaint draws every cell left-aligned, unlike
        ''' C1FlexGrid, which aligns cells and fixed cells by them.
        ''' </summary>
        Public Property TextAlign As TextAlignEnum = TextAlignEnum.LeftCenter
        Public Property TextAlignFixed As TextAlignEnum = TextAlignEnum.LeftCenter

        Friend Sub New(ByVal pGrid As Classic.C1FlexGridClassic, ByVal piIndex As Integer)
            _grid = pGrid
            _index = piIndex
        End Sub

        ''' <summary>The column's text in the first fixed row.</summary>
        Public Property Caption As String
            Get
                Return _grid(0, _index)
            End Get
            Set(ByVal value As String)
                _grid(0, _index) = value
            End Set
        End Property
    End Class

    Public Class ColumnCollection
        Private ReadOnly _grid As Classic.C1FlexGridClassic
        Private ReadOnly _columns As New Dictionary(Of Integer, Column)

        Friend Sub New(ByVal pGrid As Classic.C1FlexGridClassic)
            _grid = pGrid
        End Sub

        Default Public ReadOnly Property Item(ByVal piCol As Integer) As Column
            Get
                If piCol < 0 OrElse piCol >= _grid.Cols Then Throw New ArgumentOutOfRangeException("piCol")
                If Not _columns.ContainsKey(piCol) Then _columns(piCol) = New Column(_grid, piCol)
                Return _columns(piCol)
            End Get
        End Property
    End Class
End Namespace

Namespace C1FlexGrid.Classic
    Public Enum RedrawSettings
        flexRDNone = 0
        flexRDDirect = 1
        flexRDBuffered = 2
    End Enum

    Public Enum CellPropertySettings
        flexcpBackColor = 6
    End Enum

    Public Enum SelModeSettings
        flexSelectionFree = 0
        flexSelectionByRow = 1
    End Enum

    Public Class C1FlexGridClassic
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly _cells As New List(Of String())
        Private ReadOnly _rowData As New List(Of Object)
        Private ReadOnly _colWidth As New Dictionary(Of Integer, Integer)
        Private ReadOnly _colHidden As New Dictionary(Of Integer, Boolean)
        Private ReadOnly _rowBackColor As New Dictionary(Of Integer, Color)
        Private _cols As Integer = 2
        Private _row As Integer = -1
        Private _redraw As RedrawSettings = RedrawSettings.flexRDDirect
        Private _columns As ColumnCollection

        Public Property FixedRows As Integer = 1
        ''' <summary>
        ''' FixedCols is only stored: OnPaint shades fixed rows alone, whereas C1FlexGrid also
        ''' shades the first FixedCols columns and keeps them from scrolling.
        ''' </summary>
        Public Property FixedCols As Integer = 1
        Public Property RowHeightMin As Integer
        ''' <summary>
        ''' From here to VisualStyle the settings are only stored and change nothing drawn or done,
        ''' unlike C1FlexGrid, where they drive search as you type, the alternate row colour,
        ''' stretching the last column, the tree outline and styles.
        ''' </summary>
        Public Property AutoSearch As AutoSearchEnum
        Public Property BackColorAlternate As Color
        Public Property ExtendLastCol As Boolean
        Public Property GridColorFixed As Color
        Public Property NodeClosedPicture As Image
        Public Property NodeOpenPicture As Image
        Public Property OutlineCol As Integer
        Public Property SelectionMode As SelModeSettings
        Public Property StyleInfo As String
        Public Property TreeColor As Color
        Public Property VisualStyle As VisualStyle

        Public Sub New()
            Rows = 1
            DoubleBuffered = True
        End Sub

        ''' <summary>Its first number is the column count, as the designer writes it.</summary>
        Public Property ColumnInfo As String
            Get
                ' The getter gives the column count with a fixed tail and the setter reads only
                ' the count, while C1FlexGrid keeps each column's settings in this string.
                Return _cols & ",0,0,0,0,130,Columns:"
            End Get
            Set(ByVal value As String)
                Cols = CInt(value.Split(","c)(0))
            End Set
        End Property

        Public ReadOnly Property ColumnCollection As ColumnCollection
            Get
                If _columns Is Nothing Then _columns = New ColumnCollection(Me)
                Return _columns
            End Get
        End Property

        Public Property Rows As Integer
            Get
                Return _cells.Count
            End Get
            Set(ByVal value As Integer)
                While _cells.Count > value
                    RemoveItem(_cells.Count - 1)
                End While
                While _cells.Count < value
                    AddItem("")
                End While
            End Set
        End Property

        Public Property Cols As Integer
            Get
                Return _cols
            End Get
            Set(ByVal value As Integer)
                _cols = value
                For liRow As Integer = 0 To _cells.Count - 1
                    Dim lsRow() As String = _cells(liRow)
                    ReDim Preserve lsRow(value - 1)
                    _cells(liRow) = lsRow
                Next
                Repaint()
            End Set
        End Property

        ''' <summary>The selected row, or -1 where none is.</summary>
        Public Property Row As Integer
            Get
                Return _row
            End Get
            Set(ByVal value As Integer)
                If value >= _cells.Count Then Throw New ArgumentOutOfRangeException("Row")
                _row = value
                Repaint()
            End Set
        End Property

        Default Public Property Item(ByVal piRow As Integer, ByVal piCol As Integer) As String
            Get
                Return If(_cells(piRow)(piCol), "")
            End Get
            Set(ByVal value As String)
                _cells(piRow)(piCol) = value
                Repaint()
            End Set
        End Property

        Public Property RowData(ByVal piRow As Integer) As Object
            Get
                Return _rowData(piRow)
            End Get
            Set(ByVal value As Object)
                _rowData(piRow) = value
            End Set
        End Property

        Public Property ColWidth(ByVal piCol As Integer) As Integer
            Get
                If _colWidth.ContainsKey(piCol) Then Return _colWidth(piCol)
                Return 80
            End Get
            Set(ByVal value As Integer)
                _colWidth(piCol) = value
                Repaint()
            End Set
        End Property

        Public Property ColHidden(ByVal piCol As Integer) As Boolean
            Get
                Return _colHidden.ContainsKey(piCol) AndAlso _colHidden(piCol)
            End Get
            Set(ByVal value As Boolean)
                _colHidden(piCol) = value
                Repaint()
            End Set
        End Property

        ''' <summary>Sets a property of the cells from (piRow1, piCol1) to (piRow2, piCol2); rows take the back colour whole.</summary>
        Public WriteOnly Property Cell(ByVal pSetting As CellPropertySettings, ByVal piRow1 As Integer, ByVal piCol1 As Integer, ByVal piRow2 As Integer, ByVal piCol2 As Integer) As Object
            Set(ByVal value As Object)
                ' The setting and both column bounds are ignored, and every row in range takes the
                ' colour whole, whereas C1FlexGrid sets only the named property, and only on the
                ' cells in the range.
                For liRow As Integer = piRow1 To piRow2
                    _rowBackColor(liRow) = CType(value, Color)
                Next
                Repaint()
            End Set
        End Property

        Public Property Redraw As RedrawSettings
            Get
                Return _redraw
            End Get
            Set(ByVal value As RedrawSettings)
                _redraw = value
                Repaint()
            End Set
        End Property

        ''' <summary>Adds a row of tab-separated cells, at the end or before row piIndex.</summary>
        Public Sub AddItem(ByVal psItem As String, Optional ByVal piIndex As Integer = -1)
            Dim lsRow(_cols - 1) As String
            Dim lsParts() As String = psItem.Split(ControlChars.Tab)
            For liCol As Integer = 0 To Math.Min(_cols, lsParts.Length) - 1
                lsRow(liCol) = lsParts(liCol)
            Next
            If piIndex < 0 OrElse piIndex >= _cells.Count Then
                _cells.Add(lsRow)
                _rowData.Add(Nothing)
            Else
                _cells.Insert(piIndex, lsRow)
                _rowData.Insert(piIndex, Nothing)
            End If
            Repaint()
        End Sub

        Public Sub RemoveItem(ByVal piRow As Integer)
            _cells.RemoveAt(piRow)
            _rowData.RemoveAt(piRow)
            If _row >= _cells.Count Then _row = _cells.Count - 1
            Repaint()
        End Sub

        ''' <summary>The first row from piRowStart on whose cell in piCol is the whole text, or -1.</summary>
        Public Function FindRow(ByVal psFind As String, ByVal piRowStart As Integer, ByVal piCol As Integer, Optional ByVal pbCaseSensitive As Boolean = False) As Integer
            Dim lCompare As StringComparison = If(pbCaseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            For liRow As Integer = Math.Max(piRowStart, 0) To _cells.Count - 1
                If String.Equals(Item(liRow, piCol), psFind, lCompare) Then Return liRow
            Next
            Return -1
        End Function

        ''' <summary>The sum of the numbers in the cells from (piRow1, piCol1) to (piRow2, piCol2).</summary>
        Public Function Aggregate(ByVal pFunction As AggregateEnum, ByVal piRow1 As Integer, ByVal piCol1 As Integer, ByVal piRow2 As Integer, ByVal piCol2 As Integer) As Double
            ' pFunction is ignored, so this always sums, whereas C1FlexGrid also counts, averages
            ' and so on by the AggregateEnum it is given.
            Dim ldSum As Double = 0
            For liRow As Integer = piRow1 To piRow2
                For liCol As Integer = piCol1 To piCol2
                    Dim ldValue As Double
                    If Double.TryParse(Item(liRow, liCol), ldValue) Then ldSum += ldValue
                Next
            Next
            Return ldSum
        End Function

        ''' <summary>Widens columns piCol1 to piCol2 to their longest text.</summary>
        Public Shadows Sub AutoSize(ByVal piCol1 As Integer, ByVal piCol2 As Integer)
            For liCol As Integer = piCol1 To piCol2
                Dim liWidth As Integer = 20
                For Each lsRow() As String In _cells
                    liWidth = Math.Max(liWidth, TextRenderer.MeasureText(If(lsRow(liCol), ""), Font).Width + 8)
                Next
                _colWidth(liCol) = liWidth
            Next
            Repaint()
        End Sub

        Private ReadOnly Property RowHeight As Integer
            Get
                Return Math.Max(RowHeightMin, Font.Height + 6)
            End Get
        End Property

        Private Sub Repaint()
            If _redraw <> RedrawSettings.flexRDNone Then Invalidate()
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            ' The row comes from Y alone. This stub draws every row from the top and has no scroll
            ' bars, unlike C1FlexGrid.
            Dim liRow As Integer = e.Y \ RowHeight
            If liRow >= FixedRows AndAlso liRow < _cells.Count Then Row = liRow
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim liY As Integer = 0
            For liRow As Integer = 0 To _cells.Count - 1
                Dim liX As Integer = 0
                Dim lBack As Color = If(liRow < FixedRows, SystemColors.Control, If(liRow = _row, SystemColors.Highlight, If(_rowBackColor.ContainsKey(liRow), _rowBackColor(liRow), BackColor)))
                For liCol As Integer = 0 To _cols - 1
                    If ColHidden(liCol) Then Continue For
                    Dim lRect As New Rectangle(liX, liY, ColWidth(liCol), RowHeight)
                    Using lBrush As New SolidBrush(lBack)
                        e.Graphics.FillRectangle(lBrush, lRect)
                    End Using
                    e.Graphics.DrawRectangle(SystemPens.ControlDark, lRect)
                    TextRenderer.DrawText(e.Graphics, Item(liRow, liCol), Font, lRect, ForeColor, TextFormatFlags.VerticalCenter)
                    liX += lRect.Width
                Next
                liY += RowHeight
            Next
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
