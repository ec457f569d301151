Option Compare Text
Imports C1.Win.C1FlexGrid.Classic
''' <summary>
''' A C1FlexGridClassic with one fixed header row, seen as a table: columns by index or by
''' name, rows loaded from a record set or added as tab-separated text. The free functions in
''' GridFunc do the same on a bare grid.
''' </summary>
Public Class FitsGrid
    Private ReadOnly _grid As C1FlexGridClassic
    Private _colNames As New List(Of String)

    Public Sub New(ByVal pGrid As C1FlexGridClassic)
        _grid = pGrid
    End Sub

    Public ReadOnly Property Grid As C1FlexGridClassic
        Get
            Return _grid
        End Get
    End Property

    Public Property Row As Integer
        Get
            Return _grid.Row
        End Get
        Set(ByVal value As Integer)
            _grid.Row = value
        End Set
    End Property

    Public Property Rows As Integer
        Get
            Return _grid.Rows
        End Get
        Set(ByVal value As Integer)
            _grid.Rows = value
        End Set
    End Property

    Public Property FixedCols As Integer
        Get
            Return _grid.FixedCols
        End Get
        Set(ByVal value As Integer)
            _grid.FixedCols = value
        End Set
    End Property

    ''' <summary>The header, as GridFunc.FGSetHeader takes it: "&lt;Name|&gt;Amount|^Flag".</summary>
    Public WriteOnly Property FormatString As String
        Set(ByVal value As String)
            FGSetHeader(_grid, value)
        End Set
    End Property

    ''' <summary>The columns' field names, separated by "|"; an empty name leaves its column unnamed.</summary>
    Public WriteOnly Property ColNames As String
        Set(ByVal value As String)
            _colNames = value.Split("|"c).ToList
        End Set
    End Property

    Public ReadOnly Property ColumnName(ByVal piCol As Integer) As String
        Get
            If piCol < 0 OrElse piCol >= _colNames.Count Then Return ""
            Return _colNames(piCol)
        End Get
    End Property

    Public ReadOnly Property LastRow As Integer
        Get
            Return _grid.Rows - 1
        End Get
    End Property

    Public ReadOnly Property LastCol As Integer
        Get
            Return _grid.Cols - 1
        End Get
    End Property

    Public Property RowData(ByVal piRow As Integer) As Object
        Get
            Return _grid.RowData(piRow)
        End Get
        Set(ByVal value As Object)
            _grid.RowData(piRow) = value
        End Set
    End Property

    Default Public Property Item(ByVal piRow As Integer, ByVal piCol As Integer) As String
        Get
            Return _grid(piRow, piCol)
        End Get
        Set(ByVal value As String)
            _grid(piRow, piCol) = value
        End Set
    End Property

    ''' <summary>A cell by its column's field name.</summary>
    Default Public Property Item(ByVal piRow As Integer, ByVal psColName As String) As String
        Get
            Return _grid(piRow, _colNames.IndexOf(psColName))
        End Get
        Set(ByVal value As String)
            _grid(piRow, _colNames.IndexOf(psColName)) = value
        End Set
    End Property

    ''' <summary>Widens columns piCol1 to piCol2 to their text; -1 stands for the last column.</summary>
    Public Sub AutoSize(ByVal piCol1 As Integer, ByVal piCol2 As Integer)
        If piCol2 < 0 Then piCol2 = LastCol
        _grid.AutoSize(piCol1, piCol2)
    End Sub

    Public Sub AddRow(ByVal psItem As String)
        _grid.AddItem(psItem)
    End Sub

    ''' <summary>
    ''' Adds a row for each record from the current one on. Unless appending, the grid is first
    ''' cut back to its header and the columns take the record set's field names.
    ''' </summary>
    Public Sub LoadRecordSet(ByVal pRS As FitsRS, ByVal pbAppend As Boolean)
        If Not pbAppend Then
            _grid.Rows = _grid.FixedRows
            _colNames.Clear()
            For liCol As Integer = 0 To pRS.FieldCount - 1
                _colNames.Add(pRS.FieldName(liCol))
            Next
        End If
        If pRS.FieldCount > _grid.Cols Then _grid.Cols = pRS.FieldCount
        While Not pRS.EOF
            Dim lsItem(pRS.FieldCount - 1) As String
            For liCol As Integer = 0 To pRS.FieldCount - 1
                lsItem(liCol) = pRS(liCol)
            Next
            AddRow(Join(lsItem, vbTab))
            pRS.MoveNext()
        End While
    End Sub

    Public Sub SetRowBackColor(ByVal piRow As Integer, ByVal pColor As Color)
        _grid.Cell(CellPropertySettings.flexcpBackColor, piRow, 0, piRow, LastCol) = pColor
    End Sub
End Class
