Imports bmNUM
Imports bmADO
Imports ADODB
Imports Microsoft.Win32

Partial Module bmADODB
    ''' <summary>
    ''' Public module fields shared across the program; any code can replace them, and their values
    ''' persist between calls.
    ''' </summary>
    Public vRS As ADODB.Recordset
    Public vCnt As ADODB.Connection
    Public vRecCount As Int32
    Public bNEwSchema As Boolean
    Public bCDEFormat As Boolean
    Public bDBExcept As Boolean
End Module
