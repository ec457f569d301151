''' <summary>
''' Executes SQL, returning a record set and the affected-row count through the ByRef argument.
''' </summary>
Public Interface IConnection
Function [Execute](Optional ByVal psSQL As String = "", Optional ByRef piRecAffected As Integer = 0) As IRecordSetBase
End Interface
