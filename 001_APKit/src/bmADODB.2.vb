Imports bmNUM
Imports bmADO
Imports ADODB
Imports Microsoft.Win32

Partial Public Class bmADODB
    Public Shared vRS As ADODB.Recordset
    Public Shared vCnt As ADODB.Connection
    Public Shared vSQL As String
    Public Shared vRecCount As Int32
    Public Shared bNEwSchema As Boolean
    Public Shared bCDEFormat As Boolean
    Public Shared bDBExcept As Boolean
End Class
