' Defines a cursor over query rows: callers move with MoveFirst, MoveNext and the like, test EOF,
' read the current row's values as strings by index or field name, and export rows to files or a
' delimited line.
Imports System.Text
Public Interface IRecordSetBase
Default ReadOnly Property Item(ByVal Index As Integer) As String
Default ReadOnly Property Item(ByVal FieldName As String) As String
ReadOnly Property EOF As Boolean
Function MoveNext() As Boolean
Function MovePrevious() As Boolean
Function MoveLast() As Boolean
Function MoveFirst() As Boolean
ReadOnly Property FieldCount As Integer
ReadOnly Property DataType(ByVal Index As Integer) As FitsDataType
ReadOnly Property IndexOf(ByVal psFieldName As String) As Integer
ReadOnly Property IsNull As Boolean
Function WriteToFile(ByVal psFileName As String, Optional ByVal psTableName As String = "", Optional ByVal pbAppend As Boolean = False, Optional ByVal pbQuot As Boolean = True, Optional ByVal psSeparator As String = ",") As Boolean
''' <summary>
''' Same export as the overload above, but with an explicit text encoding from System.Text, which is
''' why that namespace is imported.
''' </summary>
Function WriteToFile(ByVal psFileName As String, ByVal pEncoding As Encoding, Optional ByVal psTableName As String = "", Optional ByVal pbAppend As Boolean = False, Optional ByVal pbQuot As Boolean = True, Optional ByVal psSeparator As String = ",") As Boolean
Function WriteToLine(Optional ByVal pbQuot As Boolean = True, Optional ByVal psSeparator As String = ",") As String
Function WriteToCSV(ByVal psFileName As String, Optional ByVal psTableName As String = "", Optional ByVal pbAppend As Boolean = False) As Boolean
End Interface
