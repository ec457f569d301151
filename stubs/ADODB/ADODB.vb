' Stand-in for the ADODB COM library (ADO), which cannot be had here: there is no COM and no SQL
' Server. It keeps the members the program calls and hands the work on to PostgreSQL through
' Npgsql: connections open the database named in the connection string on the server of the
' setting ADODB_SERVER ("host:port", default 127.0.0.1:5432), recordsets are read whole on the
' client, and the SQL Server dialect the program sends is carried over to PostgreSQL.
Imports System.Text.RegularExpressions
Imports Npgsql

Public Enum CursorLocationEnum
    adUseServer = 2
    adUseClient = 3
End Enum

Public Enum CursorTypeEnum
    adOpenForwardOnly = 0
    adOpenKeyset = 1
    adOpenDynamic = 2
    adOpenStatic = 3
End Enum

Public Enum LockTypeEnum
    adLockReadOnly = 1
    adLockPessimistic = 2
    adLockOptimistic = 3
End Enum

Public Enum CommandTypeEnum
    adCmdText = 1
    adCmdStoredProc = 4
End Enum

Public Enum ExecuteOptionEnum
    adExecuteNoRecords = 128
End Enum

Public Enum ConnectOptionEnum
    adConnectUnspecified = -1
End Enum

Public Enum ParameterDirectionEnum
    adParamInput = 1
    adParamOutput = 2
    adParamInputOutput = 3
    adParamReturnValue = 4
End Enum

Public Enum DataTypeEnum
    adSmallInt = 2
    adInteger = 3
    adSingle = 4
    adDouble = 5
    adCurrency = 6
    adDate = 7
    adBSTR = 8
    adBoolean = 11
    adVariant = 12
    adDecimal = 14
    adTinyInt = 16
    adUnsignedTinyInt = 17
    adUnsignedSmallInt = 18
    adUnsignedInt = 19
    adBigInt = 20
    adUnsignedBigInt = 21
    adFileTime = 64
    adChar = 129
    adWChar = 130
    adNumeric = 131
    adDBDate = 133
    adDBTime = 134
    adDBTimeStamp = 135
    adVarNumeric = 139
    adVarChar = 200
    adLongVarChar = 201
    adVarWChar = 202
    adLongVarWChar = 203
End Enum

Public Class Connection
    Private _cn As NpgsqlConnection
    Private _tx As NpgsqlTransaction

    Public Property ConnectionString As String = ""
    Public Property CommandTimeout As Integer = 30
    Public Property ConnectionTimeout As Integer = 15
    Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer

    ''' <summary>The connection string's Provider; an ODBC string (DRIVER=) goes through MSDASQL.</summary>
    Public ReadOnly Property Provider As String
        Get
            Dim lsProvider As String = Part("Provider")
            If lsProvider = "" AndAlso Part("Driver") <> "" Then lsProvider = "MSDASQL"
            Return lsProvider
        End Get
    End Property

    ''' <summary>1 while open, 0 while closed.</summary>
    Public ReadOnly Property State As Integer
        Get
            Return If(_cn IsNot Nothing AndAlso _cn.State = ConnectionState.Open, 1, 0)
        End Get
    End Property

    Private Function Part(ByVal psKey As String) As String
        For Each lsPair As String In ConnectionString.Split(";"c)
            Dim liAt As Integer = lsPair.IndexOf("="c)
            If liAt > 0 AndAlso String.Equals(lsPair.Substring(0, liAt).Trim(), psKey, StringComparison.OrdinalIgnoreCase) Then
                Return lsPair.Substring(liAt + 1).Trim()
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' piOptions is ignored, and calling Open again just replaces the connection. ADO raises an
    ''' error when Open is called on a connection that is already open.
    ''' </summary>
    Public Sub Open(Optional ByVal psConnectionString As String = "", Optional ByVal psUserID As String = "", Optional ByVal psPassword As String = "", Optional ByVal piOptions As Integer = -1)
        If psConnectionString <> "" Then ConnectionString = psConnectionString
        Dim lsServer() As String = (If(Environment.GetEnvironmentVariable("ADODB_SERVER"), "") & ":").Split(":"c)
        Dim lBuilder As New NpgsqlConnectionStringBuilder()
        lBuilder.Host = If(lsServer(0) = "", "127.0.0.1", lsServer(0))
        lBuilder.Port = If(lsServer(1) = "", 5432, CInt(lsServer(1)))
        lBuilder.Database = If(Part("Initial Catalog") <> "", Part("Initial Catalog"), Part("Database"))
        lBuilder.Username = If(psUserID <> "", psUserID, If(Part("User ID") <> "", Part("User ID"), Part("UID")))
        lBuilder.Password = If(psPassword <> "", psPassword, If(Part("Password") <> "", Part("Password"), Part("PWD")))
        lBuilder.Timeout = Math.Max(ConnectionTimeout, 1)
        lBuilder.Pooling = False
        If lBuilder.Database = "" Then Throw New InvalidOperationException("No database is named in the connection string.")
        _cn = New NpgsqlConnection(lBuilder.ConnectionString)
        _cn.Open()
    End Sub

    Public Sub Close()
        If _cn Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
        _cn.Dispose()
        _cn = Nothing
        _tx = Nothing
    End Sub

    Public Function Execute(ByVal psCommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal piOptions As Integer = -1) As Recordset
        Dim liAffected As Integer
        Execute = Run(psCommandText, New List(Of Object), liAffected)
        RecordsAffected = liAffected
    End Function

    Public Sub BeginTrans()
        ' A Sub here, whereas ADO's BeginTrans returns the new transaction's nesting level.
        _tx = Opened().BeginTransaction()
    End Sub

    Public Sub CommitTrans()
        ' With no transaction begun, _tx is Nothing and this throws NullReferenceException, where
        ' ADO raises its own error.
        _tx.Commit()
        _tx = Nothing
    End Sub

    Public Sub RollbackTrans()
        _tx.Rollback()
        _tx = Nothing
    End Sub

    Private Function Opened() As NpgsqlConnection
        If State <> 1 Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
        Return _cn
    End Function

    ''' <summary>Runs one statement with positional values ($1, $2 …); rows come back in an open recordset, else a closed one.</summary>
    Friend Function Run(ByVal psSQL As String, ByVal pValues As List(Of Object), ByRef piAffected As Integer) As Recordset
        Using lCmd As New NpgsqlCommand(ToPostgres(psSQL), Opened(), _tx)
            lCmd.CommandTimeout = CommandTimeout
            For Each lValue As Object In pValues
                lCmd.Parameters.Add(New NpgsqlParameter() With {.Value = If(lValue, DBNull.Value)})
            Next
            Using lReader As NpgsqlDataReader = lCmd.ExecuteReader()
                Dim lRS As New Recordset
                If lReader.FieldCount > 0 Then lRS.Load(lReader, Me, psSQL)
                While lReader.NextResult()
                End While
                piAffected = lReader.RecordsAffected
                Return lRS
            End Using
        End Using
    End Function

    ''' <summary>Carries SQL Server's dialect over: TOP n, @@IDENTITY, getDate(), quoted aliases.</summary>
    Friend Shared Function ToPostgres(ByVal psSQL As String) As String
        Dim lsSQL As String = psSQL
        Dim lTop As Match = Regex.Match(lsSQL, "^(\s*select\s+(?:distinct\s+)?)top\s+(\d+)\s+", RegexOptions.IgnoreCase)
        If lTop.Success Then
            lsSQL = lTop.Groups(1).Value & lsSQL.Substring(lTop.Length).TrimEnd().TrimEnd(";"c) & " limit " & lTop.Groups(2).Value
        End If
        lsSQL = Regex.Replace(lsSQL, "@@identity", "lastval()", RegexOptions.IgnoreCase)
        lsSQL = Regex.Replace(lsSQL, "\bgetdate\s*\(\s*\)", "localtimestamp", RegexOptions.IgnoreCase)
        lsSQL = Regex.Replace(lsSQL, "\bas\s+'(\w+)'", "AS ""$1""", RegexOptions.IgnoreCase)
        Return lsSQL
    End Function
End Class

''' <summary>ADO's creatable class behind Connection.</summary>
Public Class ConnectionClass
    Inherits Connection
End Class

Public Class Recordset
    Friend Names As New List(Of String)
    Friend Types As New List(Of DataTypeEnum)
    Friend Rows As New List(Of Object())
    Private _original As New List(Of Object())
    Private _changed As New HashSet(Of Integer)
    Private _pos As Integer
    Private _open As Boolean
    Private _cn As Connection
    Private _source As String = ""

    Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer

    Public ReadOnly Property State As Integer
        Get
            Return If(_open, 1, 0)
        End Get
    End Property

    Public ReadOnly Property Fields As Fields
        Get
            Return New Fields(Me)
        End Get
    End Property

    Public ReadOnly Property EOF As Boolean
        Get
            Return Opened()._pos >= Rows.Count
        End Get
    End Property

    Public ReadOnly Property BOF As Boolean
        Get
            Return Opened()._pos < 0 OrElse Rows.Count = 0
        End Get
    End Property

    Friend ReadOnly Property Current As Object()
        Get
            If BOF OrElse EOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
            Return Rows(_pos)
        End Get
    End Property

    Private Function Opened() As Recordset
        If Not _open Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
        Return Me
    End Function

    Friend Sub Load(ByVal pReader As NpgsqlDataReader, ByVal pCn As Connection, ByVal psSource As String)
        _cn = pCn
        _source = psSource
        For liCol As Integer = 0 To pReader.FieldCount - 1
            Names.Add(pReader.GetName(liCol))
            Types.Add(AdoType(pReader.GetFieldType(liCol), pReader.GetDataTypeName(liCol)))
        Next
        While pReader.Read()
            Dim lValues(pReader.FieldCount - 1) As Object
            pReader.GetValues(lValues)
            Rows.Add(lValues)
            _original.Add(CType(lValues.Clone(), Object()))
        End While
        _pos = 0
        _open = True
    End Sub

    Private Shared Function AdoType(ByVal pType As Type, ByVal psName As String) As DataTypeEnum
        Select Case Type.GetTypeCode(pType)
            Case TypeCode.Int16 : Return DataTypeEnum.adSmallInt
            Case TypeCode.Int32 : Return DataTypeEnum.adInteger
            Case TypeCode.Int64 : Return DataTypeEnum.adBigInt
            Case TypeCode.Single : Return DataTypeEnum.adSingle
            Case TypeCode.Double : Return DataTypeEnum.adDouble
            Case TypeCode.Decimal : Return DataTypeEnum.adNumeric
            Case TypeCode.Boolean : Return DataTypeEnum.adBoolean
            Case TypeCode.DateTime : Return If(psName = "date", DataTypeEnum.adDBDate, DataTypeEnum.adDBTimeStamp)
            Case TypeCode.String : Return If(psName.StartsWith("character(") OrElse psName = "character", DataTypeEnum.adWChar, DataTypeEnum.adVarWChar)
            Case Else : Return DataTypeEnum.adVariant
        End Select
    End Function

    Public Sub Open(ByVal pSource As Object, ByVal pActiveConnection As Connection, Optional ByVal pCursorType As CursorTypeEnum = CursorTypeEnum.adOpenForwardOnly, Optional ByVal pLockType As LockTypeEnum = LockTypeEnum.adLockReadOnly, Optional ByVal piOptions As Integer = -1)
        ' Cursor type, lock type and options are ignored, so every recordset is client-side,
        ' scrollable and updatable. It is also marked open even when the statement returned no
        ' rows, where ADO leaves such a recordset closed.
        Dim lRS As Recordset = pActiveConnection.Execute(CStr(pSource))
        Names = lRS.Names : Types = lRS.Types : Rows = lRS.Rows : _original = lRS._original
        _cn = pActiveConnection
        _source = CStr(pSource)
        _changed.Clear()
        _pos = 0
        _open = True
    End Sub

    Public Sub Close()
        Opened()._open = False
    End Sub

    Public Sub MoveNext()
        If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True.")
        _pos += 1
    End Sub

    Public Sub MovePrevious()
        If BOF Then Throw New InvalidOperationException("Either BOF or EOF is True.")
        _pos -= 1
    End Sub

    Public Sub MoveFirst()
        Opened()._pos = 0
    End Sub

    Public Sub MoveLast()
        Opened()._pos = Math.Max(Rows.Count - 1, 0)
    End Sub

    ''' <summary>Starts a new row, written by Update.</summary>
    Public Sub AddNew()
        ' Edits are held across moves until Update. ADO writes an edited row when the cursor
        ' leaves it. A row started here is written only if some field is then set, since only
        ' SetValue marks it changed.
        Dim lValues(Names.Count - 1) As Object
        For liCol As Integer = 0 To lValues.Length - 1
            lValues(liCol) = DBNull.Value
        Next
        Opened().Rows.Add(lValues)
        _original.Add(Nothing)
        _pos = Rows.Count - 1
    End Sub

    Friend Sub SetValue(ByVal piCol As Integer, ByVal pValue As Object)
        Current(piCol) = If(pValue, DBNull.Value)
        _changed.Add(_pos)
    End Sub

    ''' <summary>Drops what Update has not written yet: rows AddNew started go, changed rows get their read values back.</summary>
    Public Sub CancelUpdate()
        ' Reverts every unwritten row, whereas ADO's CancelUpdate affects only the current record.
        For liRow As Integer = Opened().Rows.Count - 1 To 0 Step -1
            If _original(liRow) Is Nothing Then
                Rows.RemoveAt(liRow)
                _original.RemoveAt(liRow)
            ElseIf _changed.Contains(liRow) Then
                Rows(liRow) = CType(_original(liRow).Clone(), Object())
            End If
        Next
        _changed.Clear()
        _pos = Math.Min(_pos, Rows.Count)
    End Sub

    ''' <summary>Writes the changed rows to the table the source selects from: an insert for a new row, else an update of the row as it was read.</summary>
    Public Sub Update()
        ' Writes all changed rows in one call, whereas ADO's Update writes only the current
        ' record.
        Dim lTable As Match = Regex.Match(_source, "\bfrom\s+([\w\.""\[\]]+)", RegexOptions.IgnoreCase)
        If Not lTable.Success Then Throw New InvalidOperationException("The source names no table to update.")
        For Each liRow As Integer In _changed
            Dim lValues As New List(Of Object)
            Dim lsSQL As String
            If _original(liRow) Is Nothing Then
                Dim lsCols As New List(Of String)
                For liCol As Integer = 0 To Names.Count - 1
                    If Rows(liRow)(liCol) Is DBNull.Value Then Continue For
                    lsCols.Add(Names(liCol))
                    lValues.Add(Rows(liRow)(liCol))
                Next
                lsSQL = "INSERT INTO " & lTable.Groups(1).Value & " (" & String.Join(", ", lsCols) & ") VALUES (" &
                        String.Join(", ", lsCols.Select(Function(s, i) "$" & (i + 1))) & ")"
            Else
                Dim lsSets As New List(Of String), lsKeys As New List(Of String)
                For liCol As Integer = 0 To Names.Count - 1
                    lValues.Add(Rows(liRow)(liCol))
                    lsSets.Add(Names(liCol) & " = $" & lValues.Count)
                Next
                For liCol As Integer = 0 To Names.Count - 1
                    lValues.Add(_original(liRow)(liCol))
                    lsKeys.Add(Names(liCol) & " IS NOT DISTINCT FROM $" & lValues.Count)
                Next
                lsSQL = "UPDATE " & lTable.Groups(1).Value & " SET " & String.Join(", ", lsSets) & " WHERE ctid = (SELECT ctid FROM " &
                        lTable.Groups(1).Value & " WHERE " & String.Join(" AND ", lsKeys) & " LIMIT 1)"
            End If
            _cn.Run(lsSQL, lValues, 0)
            _original(liRow) = CType(Rows(liRow).Clone(), Object())
        Next
        _changed.Clear()
    End Sub
End Class

Public Class Fields
    Private ReadOnly _rs As Recordset

    Friend Sub New(ByVal pRS As Recordset)
        _rs = pRS
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return _rs.Names.Count
        End Get
    End Property

    ''' <summary>A field by position, or by name in any case.</summary>
    Default Public ReadOnly Property Item(ByVal pIndex As Object) As Field
        Get
            Dim liCol As Integer
            If TypeOf pIndex Is String Then
                liCol = _rs.Names.FindIndex(Function(s) String.Equals(s, CStr(pIndex), StringComparison.OrdinalIgnoreCase))
            Else
                liCol = CInt(pIndex)
            End If
            If liCol < 0 OrElse liCol >= Count Then Throw New IndexOutOfRangeException("Item cannot be found in the collection: " & CStr(pIndex))
            Return New Field(_rs, liCol)
        End Get
    End Property
End Class

Public Class Field
    Private ReadOnly _rs As Recordset
    Private ReadOnly _col As Integer

    Friend Sub New(ByVal pRS As Recordset, ByVal piCol As Integer)
        _rs = pRS
        _col = piCol
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return _rs.Names(_col)
        End Get
    End Property

    Public ReadOnly Property Type As DataTypeEnum
        Get
            Return _rs.Types(_col)
        End Get
    End Property

    ''' <summary>The current row's value; DBNull for NULL.</summary>
    Public Property Value As Object
        Get
            Return _rs.Current(_col)
        End Get
        Set(ByVal value As Object)
            _rs.SetValue(_col, value)
        End Set
    End Property
End Class

Public Class Parameter
    Public Property Name As String = ""
    Public Property Type As DataTypeEnum
    Public Property Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput
    Public Property Size As Integer
    Public Property Value As Object
End Class

Public Class Parameters
    Private ReadOnly _list As New List(Of Parameter)
    Private ReadOnly _command As Command

    Friend Sub New(ByVal pCommand As Command)
        _command = pCommand
    End Sub

    Friend ReadOnly Property List As List(Of Parameter)
        Get
            Return _list
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal piIndex As Integer) As Parameter
        Get
            Return _list(piIndex)
        End Get
    End Property

    Public Sub Append(ByVal pParameter As Parameter)
        _list.Add(pParameter)
    End Sub

    ''' <summary>Reads the stored procedure's parameters from the server: the return value first, then its arguments in order.</summary>
    Public Sub Refresh()
        ' Parameters get only a name and a direction. Type and Size keep their defaults, where ADO
        ' fills them from the server.
        _list.Clear()
        Dim lRS As Recordset = _command.ActiveConnection.Run(
            "SELECT coalesce(proargnames, '{}'), coalesce(proargmodes::text[], '{}'), pronargs FROM pg_proc WHERE proname = lower($1) LIMIT 1",
            New List(Of Object) From {_command.CommandText}, 0)
        If lRS.EOF Then Throw New InvalidOperationException("No stored procedure " & _command.CommandText)
        Dim lsNames() As String = CType(lRS.Rows(0)(0), String())
        Dim lsModes() As String = CType(lRS.Rows(0)(1), String())
        _list.Add(New Parameter With {.Name = "@RETURN_VALUE", .Direction = ParameterDirectionEnum.adParamReturnValue})
        For liArg As Integer = 0 To Math.Max(lsModes.Length, CInt(lRS.Rows(0)(2))) - 1
            Dim lsMode As String = If(liArg < lsModes.Length, lsModes(liArg), "i")
            _list.Add(New Parameter With {
                .Name = If(liArg < lsNames.Length, lsNames(liArg), ""),
                .Direction = If(lsMode = "o", ParameterDirectionEnum.adParamOutput, If(lsMode = "b", ParameterDirectionEnum.adParamInputOutput, ParameterDirectionEnum.adParamInput))})
        Next
    End Sub
End Class

Public Class Command
    Private ReadOnly _parameters As Parameters

    Public Property ActiveConnection As Connection
    Public Property CommandText As String = ""
    Public Property CommandTimeout As Integer = 30
    Public Property CommandType As CommandTypeEnum = CommandTypeEnum.adCmdText

    Public Sub New()
        _parameters = New Parameters(Me)
    End Sub

    Public ReadOnly Property Parameters As Parameters
        Get
            Return _parameters
        End Get
    End Property

    Public Function CreateParameter(Optional ByVal psName As String = "", Optional ByVal pType As DataTypeEnum = DataTypeEnum.adVariant, Optional ByVal pDirection As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput, Optional ByVal piSize As Integer = 0, Optional ByVal pValue As Object = Nothing) As Parameter
        Return New Parameter With {.Name = psName, .Type = pType, .Direction = pDirection, .Size = piSize, .Value = pValue}
    End Function

    ''' <summary>
    ''' A text command takes its parameters in order for its ? marks. A stored procedure is called
    ''' as the PostgreSQL function of that name; its output parameters, or else its return value,
    ''' take the first row's columns in order.
    ''' </summary>
    Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal pParameters As Object = Nothing, Optional ByVal piOptions As Integer = -1) As Recordset
        ' The pParameters argument is ignored; ADO takes it as the values for the parameters.
        Dim lInputs As List(Of Parameter) = _parameters.List.Where(Function(p) p.Direction = ParameterDirectionEnum.adParamInput OrElse p.Direction = ParameterDirectionEnum.adParamInputOutput).ToList()
        Dim lsSQL As String
        If CommandType = CommandTypeEnum.adCmdStoredProc Then
            lsSQL = "SELECT * FROM " & CommandText & "(" & String.Join(", ", lInputs.Select(Function(p, i) "$" & (i + 1))) & ")"
        Else
            Dim liMark As Integer = 0
            lsSQL = Regex.Replace(CommandText, "\?", Function(m) "$" & Threading.Interlocked.Increment(liMark))
        End If
        Dim liAffected As Integer
        Dim lRS As Recordset = ActiveConnection.Run(lsSQL, lInputs.Select(Function(p) p.Value).ToList(), liAffected)
        RecordsAffected = liAffected
        If CommandType = CommandTypeEnum.adCmdStoredProc AndAlso lRS.State = 1 AndAlso Not lRS.EOF Then
            Dim lOutputs As List(Of Parameter) = _parameters.List.Where(Function(p) p.Direction = ParameterDirectionEnum.adParamOutput OrElse p.Direction = ParameterDirectionEnum.adParamInputOutput).ToList()
            If lOutputs.Count = 0 Then lOutputs = _parameters.List.Where(Function(p) p.Direction = ParameterDirectionEnum.adParamReturnValue).ToList()
            For liOut As Integer = 0 To Math.Min(lOutputs.Count, lRS.Names.Count) - 1
                lOutputs(liOut).Value = lRS.Rows(0)(liOut)
            Next
        End If
        Return lRS
    End Function
End Class
