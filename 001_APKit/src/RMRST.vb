Option Compare Text
Imports System.Text
''' <summary>
''' The result set of an RMDB query, read from the server's reply text: one line a row, the
''' first line holding the field names, the fields of a line separated by tabs. Every value is
''' text. FitsRS is its ADO-backed sibling.
''' </summary>
Public Class RMRST
    Implements IRecordSetBase

    ''' <summary>
    ''' Field names from the reply's first line; their count sets FieldCount and the width of every
    ''' row in _rows.
    ''' </summary>
    Private ReadOnly _names As New List(Of String)
    Private ReadOnly _rows As New List(Of String())
    ''' <summary>
    ''' Index of the current row in _rows; it equals _rows.Count at EOF and starts at 0, so a
    ''' freshly parsed set sits on its first row.
    ''' </summary>
    Private _pos As Integer = 0

    Public Property ReturnCode As String = ""
    Public Property Message As String = ""
    Public Property RecordCount As Integer = 0

    Public Sub New()
    End Sub

    Public Sub New(ByVal psData As String)
        ' Empty entries are dropped, so blank lines never become rows; an empty reply gives no
        ' lines at all.
        Dim lsLines() As String = psData.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        ' With no lines, _names stays empty, so IsNull is True and EOF is True from the start.
        If lsLines.Length = 0 Then Exit Sub
        _names.AddRange(lsLines(0).Split(vbTab))
        For liLine As Integer = 1 To lsLines.Length - 1
            Dim lsRow() As String = lsLines(liLine).Split(vbTab)
            ' Each row is made exactly as wide as the header. For example, a line with 2 fields
            ' under 3 names gets a Nothing third cell, and a line with 4 fields loses its 4th.
            ReDim Preserve lsRow(_names.Count - 1)
            _rows.Add(lsRow)
        Next
        ' Set only here; the constructor with no arguments leaves it at 0.
        RecordCount = _rows.Count
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As String Implements IRecordSetBase.Item
        Get
            ' An out-of-range index or the EOF position gives "" rather than an error; an unknown
            ' field name arrives here as -1 from IndexOf.
            If EOF OrElse Index < 0 OrElse Index >= _names.Count Then Return ""
            ' Appending "" turns the Nothing cells left by the padding in New into "".
            Return _rows(_pos)(Index) & ""
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal FieldName As String) As String Implements IRecordSetBase.Item
        Get
            Return Item(IndexOf(FieldName))
        End Get
    End Property

    Public ReadOnly Property EOF As Boolean Implements IRecordSetBase.EOF
        Get
            Return _pos >= _rows.Count
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IRecordSetBase.MoveNext
        ' Never moves past _rows.Count. Returns whether a row is current after the move, so it
        ' gives False both on stepping past the last row and when already at EOF.
        If Not EOF Then _pos += 1
        Return Not EOF
    End Function

    Public Function MovePrevious() As Boolean Implements IRecordSetBase.MovePrevious
        ' Stops at row 0 and returns False only there. From EOF (_pos = Count) it steps back onto
        ' the last row.
        If _pos > 0 Then _pos -= 1 Else Return False
        Return True
    End Function

    Public Function MoveLast() As Boolean Implements IRecordSetBase.MoveLast
        ' The result is EOF, which is True only for an empty set (_pos 0 = Count 0). So True here
        ' means "no rows", the opposite sense of MoveNext's result.
        _pos = Math.Max(_rows.Count - 1, 0)
        Return EOF
    End Function

    Public Function MoveFirst() As Boolean Implements IRecordSetBase.MoveFirst
        _pos = 0
        Return EOF
    End Function

    Public ReadOnly Property FieldCount As Integer Implements IRecordSetBase.FieldCount
        Get
            Return _names.Count
        End Get
    End Property

    Public ReadOnly Property DataType(ByVal Index As Integer) As FitsDataType Implements IRecordSetBase.DataType
        Get
            ' The reply carries no types, so every column reports Text.
            Return FitsDataType.Text
        End Get
    End Property

    Public ReadOnly Property IndexOf(ByVal psFieldName As String) As Integer Implements IRecordSetBase.IndexOf
        Get
            ' Only the searched name is trimmed, not the stored names, and case is ignored; gives
            ' -1 when nothing matches.
            Return _names.FindIndex(Function(s) String.Equals(s, psFieldName.Trim, StringComparison.OrdinalIgnoreCase))
        End Get
    End Property

    ''' <summary>A reply with no field names: an error or a statement that returns no rows.</summary>
    Public ReadOnly Property IsNull As Boolean Implements IRecordSetBase.IsNull
        Get
            Return _names.Count = 0
        End Get
    End Property

    ''' <summary>The current row by lower-case field name, as FitsData keeps its values; Nothing at EOF.</summary>
    Public Function GetRecord() As Dictionary(Of String, String)
        If EOF Then Return Nothing
        Dim lRow As New Dictionary(Of String, String)
        For liCol As Integer = 0 To _names.Count - 1
            ' Keys are lower-cased, so two field names differing only in case share one key, and
            ' the later column wins.
            lRow(_names(liCol).ToLower) = Item(liCol)
        Next
        Return lRow
    End Function

    Public Function WriteToFile(ByVal psFileName As String, Optional ByVal psTableName As String = "", Optional ByVal pbAppend As Boolean = False, Optional ByVal pbQuot As Boolean = True, Optional ByVal psSeparator As String = ",") As Boolean Implements IRecordSetBase.WriteToFile
        Return WriteToFile(psFileName, Encoding.Default, psTableName, pbAppend, pbQuot, psSeparator)
    End Function

    ''' <summary>Writes the table marker if named, the field names, then the rows from the current one on.</summary>
    Public Function WriteToFile(ByVal psFileName As String, ByVal pEncoding As Encoding, Optional ByVal psTableName As String = "", Optional ByVal pbAppend As Boolean = False, Optional ByVal pbQuot As Boolean = True, Optional ByVal psSeparator As String = ",") As Boolean Implements IRecordSetBase.WriteToFile
        If IsNull Then Return False
        ' A Nothing encoding falls back to Encoding.Default. With pbAppend False an existing file
        ' is overwritten.
        Using lwFile As New IO.StreamWriter(psFileName, pbAppend, If(pEncoding, Encoding.Default))
            If psTableName.Trim <> "" Then lwFile.WriteLine("TABLECSV_" & psTableName)
            ' The field names are written unquoted, even when pbQuot is True.
            lwFile.WriteLine(String.Join(psSeparator, _names))
            ' Writing starts at the current row and leaves the set at EOF. Call MoveFirst before
            ' this to write every row, and again afterwards to read the rows again.
            While Not EOF
                lwFile.WriteLine(WriteToLine(pbQuot, psSeparator))
                MoveNext()
            End While
        End Using
        Return True
    End Function

    Public Function WriteToLine(Optional ByVal pbQuot As Boolean = True, Optional ByVal psSeparator As String = ",") As String Implements IRecordSetBase.WriteToLine
        If EOF Then Return ""
        ' Nothing cells become "" before optional quoting through QuotStr, so a padded row still
        ' yields one field per name.
        Return String.Join(psSeparator, _rows(_pos).Select(Function(s) If(pbQuot, QuotStr(s & "", False), s & "")))
    End Function

    Public Function WriteToCSV(ByVal psFileName As String, Optional ByVal psTableName As String = "", Optional ByVal pbAppend As Boolean = False) As Boolean Implements IRecordSetBase.WriteToCSV
        Return WriteToFile(psFileName, psTableName, pbAppend, True, ",")
    End Function
End Class
