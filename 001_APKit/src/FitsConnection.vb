Option Compare Text
Imports ADODB
Imports System.IO

Public Class FitsConnection

    ''' <summary>
    ''' The live ADO connection. Nothing means there is no connection, and most query methods check
    ''' this first and then return False, Nothing or "" without querying.
    ''' </summary>
    Private mCnt As ADODB.Connection = Nothing
    ''' <summary>
    ''' Holds the last connection string given to Open, so that Open with no argument can reconnect
    ''' with it.
    ''' </summary>
    Private msCntStr As String = ""
    ''' <summary>
    ''' Holds the date literal delimiter that SetDBType sets: "#" for the Access dialect and a
    ''' single quote for the others. Only QuotDate uses it.
    ''' </summary>
    Private msQuotChar As String = ""
    ''' <summary>
    ''' Holds the SQL expression for the server's current time, set by SetDBType. It is spliced
    ''' unquoted into INSERT and UPDATE text for columns such as UpdDate and FileDate.
    ''' </summary>
    Private msGetDateString As String = ""
    Private mbOpen As Boolean = False
    ''' <summary>
    ''' Holds the dialect's query for the last generated identity, set by SetDBType and run by
    ''' GetNewRNo.
    ''' </summary>
    Private msGetNewRNo As String = ""
    ''' <summary>
    ''' Holds the dialect that SetDBType picks. For Postgres, key comparisons use upper() on both
    ''' sides, and GetNextXXNo chooses its numbering path from this value.
    ''' </summary>
    Private mType As DBType

    ''' <summary>
    ''' Opens the connection at once. If opening fails, the object still exists but Connection is
    ''' Nothing, and the query methods return their empty results.
    ''' </summary>
    Public Sub New(psConnectionString As String)
        Me.Open(psConnectionString)
    End Sub

    ''' <summary>
    ''' Wraps a connection that was opened elsewhere. With an empty psCntStr, the dialect is read
    ''' from pCnt's Provider and ConnectionString, so pCnt must not be Nothing in that case.
    ''' msCntStr stays empty, so a later Open needs an explicit string.
    ''' </summary>
    Public Sub New(ByRef pCnt As ADODB.Connection, Optional psCntStr As String = "")
        mCnt = pCnt
        Me.SetDBType(psCntStr)
    End Sub

    Private _SQL As String
    ''' <summary>
    ''' Acts as a shared SQL text buffer. ExecuteSet, ExecuteCMD and Execute run it when called
    ''' without an argument. GetParamValue, GetCode, Code, WriteAPLog, DelByKey, DelByRNo,
    ''' GetRecByRNo, TableExists, FieldExists and the Postgres and Access numbering paths all
    ''' overwrite it, so set it right before running it.
    ''' </summary>
    Public Property SQL As String
        Get
            Return Me._SQL
        End Get
        Set(value As String)
            Me._SQL = value
        End Set
    End Property

    ''' <summary>
    ''' Reconnects with psConnectionString, or with the stored string when that is empty. With
    ''' neither, it drops any connection and returns False. It uses client-side cursors and a
    ''' 7-second connect timeout, and a command timeout of 0 lets ADO wait without limit.
    ''' </summary>
    Public Function Open(Optional psConnectionString As String = "", Optional piCommandTimeOut As Int32 = 0) As Boolean
        If (psConnectionString = "") AndAlso (msCntStr = "") Then
            If Not (mCnt Is Nothing) Then mCnt.Close()
            mCnt = Nothing
            Return False
        End If

        ' The new string is stored before opening, so it stays in msCntStr even if the open below
        ' fails.
        If psConnectionString <> "" Then msCntStr = psConnectionString
        ' An open connection is closed and replaced, never reused.
        If Me.IsOpen Then mCnt.Close()
        mCnt = New ADODB.Connection
        mCnt.ConnectionString = msCntStr
        mCnt.CursorLocation = CursorLocationEnum.adUseClient
        mCnt.ConnectionTimeout = 7
        mCnt.CommandTimeout = piCommandTimeOut
        Try
            mCnt.Open()
        Catch ex As Exception
            ' On failure, the error and the connection string are logged, Connection becomes
            ' Nothing, and the caller gets False instead of an exception.
            WriteErr(ex, _T("連線失敗") & msCntStr)
            mCnt = Nothing
            Return False
        End Try
        If psConnectionString <> "" Then msCntStr = psConnectionString
        ' SetDBType runs only after a successful open, so a failed open keeps the earlier dialect
        ' settings.
        Me.SetDBType(msCntStr)
        Return True
    End Function

    Public Sub Close()
        ' Errors from closing are caught and ignored, so Close does not throw.
        Try
            If Not (mCnt Is Nothing) Then
                mCnt.Close()
                mCnt = Nothing
            End If
        Catch ex As Exception
            '20110224
        End Try
    End Sub

    Public Sub CommitTrans()
        ' These three transaction wrappers do nothing when there is no connection, and they give
        ' no sign that no transaction started.
        If Not (mCnt Is Nothing) Then mCnt.CommitTrans()
    End Sub

    Public Sub RollbackTrans()
        If Not (mCnt Is Nothing) Then mCnt.RollbackTrans()
    End Sub

    Public Sub BeginTrans()
        If Not (mCnt Is Nothing) Then mCnt.BeginTrans()
    End Sub

    Public ReadOnly Property ConnectionString() As String
        Get
            Return msCntStr
        End Get
    End Property

    ''' <summary>
    ''' Picks the SQL dialect. With psCntStr empty, it searches the open connection's string for
    ''' PostgreSQL or SQLite3; otherwise the first 7 characters of the Provider, upper-cased, pick
    ''' the case. For example, SQLOLEDB.1 gives SQLOLED, and Microsoft.Jet.OLEDB.4.0 gives MICROSO.
    ''' A match counts only when InStr returns more than 1, that is, when the text is found after
    ''' the first character.
    ''' </summary>
    Public Sub SetDBType(Optional psCntStr As String = "")
        Dim vCntStr As Object
        Dim vsCntStr As String = ""
        Dim voCntStr As Object
        Dim y As String = ""
        If psCntStr = "" Then
            voCntStr = mCnt.Provider
            vCntStr = mCnt.ConnectionString
            If InStr(1, vCntStr, "PostgreSQL", CompareMethod.Text) > 1 Then
                vsCntStr = "POSTGRE"
            ElseIf InStr(1, vCntStr, "SQLite3", CompareMethod.Text) > 1 Then
                vsCntStr = "SQLITE3"
            Else
                vsCntStr = UCase(Left(voCntStr, 7))
            End If
        Else
            If InStr(1, psCntStr, "PostgreSQL", CompareMethod.Text) > 1 Then
                vsCntStr = "POSTGRE"
            ElseIf InStr(1, psCntStr, "SQLite3", CompareMethod.Text) > 1 Then
                vsCntStr = "SQLITE3"
            ElseIf InStr(1, psCntStr, "SQLOLEDB", CompareMethod.Text) > 1 Then
                vsCntStr = "SQLOLEDB"
            ElseIf InStr(1, psCntStr, "Microsoft.Jet", CompareMethod.Text) > 1 Then
                vsCntStr = "MICROSO"
            ElseIf InStr(1, psCntStr, "MSDAORA", CompareMethod.Text) > 1 Then
                vsCntStr = "MSDAORA"
            End If
        End If
        y = vsCntStr
        ' SQLOLEDB from an explicit string has eight characters, so it misses the SQLOLED case and
        ' reaches Case Else, which sets the same MSSQL values. Any unrecognised text also ends up
        ' with the MSSQL settings.
        Select Case y
            Case "SQLOLED"
                msGetDateString = "getDate()"
                msQuotChar = "'"
                Me.msGetNewRNo = " SELECT @@IDENTITY AS 'NewRNo' "
                mType = DBType.MSSQL
            Case "SQLITE3"
                msGetDateString = "strftime('%Y-%m-%d %H:%M:%S' , 'now', 'localtime')"
                msQuotChar = "'"
                Me.msGetNewRNo = " SELECT last_insert_rowid() AS NewRNo "
                mType = DBType.SQLite
            Case "MSDAORA"
                msGetDateString = "SYSDATE"
                msQuotChar = "'"
                msGetNewRNo = " SELECT @@IDENTITY AS 'NewRNo' "
                mType = DBType.Oracle
            ' MSDASQL can only come from the Provider prefix, and it gets the Postgres settings.
            Case "MSDASQL"
                msGetDateString = "now()"
                msQuotChar = "'"
                msGetNewRNo = " SELECT lastVal() AS NewRNo "
                mType = DBType.Postgres
            Case "MICROSO"
                msGetDateString = "now()"
                msQuotChar = "#"
                msGetNewRNo = " SELECT @@IDENTITY AS 'NewRNo' "
                mType = DBType.Access
            Case "POSTGRE"
                msGetDateString = "now()"
                msQuotChar = "'"
                msGetNewRNo = " SELECT lastVal() AS NewRNo "
                mType = DBType.Postgres
            Case Else
                msGetDateString = "getDate()"
                msQuotChar = "'"
                msGetNewRNo = " SELECT @@IDENTITY AS 'NewRNo' "
                mType = DBType.MSSQL
        End Select
    End Sub

    Public ReadOnly Property Connection As ADODB.Connection
        Get
            Return mCnt
        End Get
    End Property

    Public ReadOnly Property Dscp As DBType
        Get
            ' Returns the dialect chosen by SetDBType.
            Return mType
        End Get
    End Property
    ' CodeRemark
    Default Public ReadOnly Property CodeRemark(ByVal psCodeType As String, ByVal psCode As String) As String
        Get
            ' This is the default property, so conn(type, code) returns the Remark column of the
            ' matching xxCODE row through GetCode's last ByRef argument. It returns "" when there
            ' is no connection or no row.
            If mCnt Is Nothing Then Return ""
            Dim vsValue As String = ""
            Return If(Me.GetCode(psCodeType, psCode, , , vsValue) = True, vsValue, "")
        End Get
    End Property
    Public ReadOnly Property IsOpen() As Boolean
        Get
            If mCnt Is Nothing Then Return False
            ' 1 is ADO's adStateOpen. A connection that exists but is closed, or whose state has
            ' extra flags set, reads as not open.
            If Not (mCnt.State = 1) Then
                Return False
            End If
            Return True
        End Get
    End Property

    Public ReadOnly Property GetDateString() As String
        Get
            Return msGetDateString
        End Get
    End Property

    Public Function QuotDate(pdDate As Date) As String
        ' Formats the date with the global gCalendar pattern and quotes it through the string
        ' overload. That pattern must be one IsDate accepts, or the result is null.
        Dim vsDate As String = Format(pdDate, gCalendar)
        Return QuotDate(vsDate)
    End Function
    ''' <summary>
    ''' Returns the trimmed text wrapped in the dialect's delimiter, or the bare keyword null when
    ''' IsDate rejects it. Callers therefore splice the result in without adding quotes: Access gets
    ''' #...# and the other dialects get '...'.
    ''' </summary>
    Public Function QuotDate(ByVal psDate As String) As String
        Dim vsDate As String
        vsDate = psDate.Trim
        If Not IsDate(vsDate) Then Return "null"
        Return msQuotChar & vsDate & msQuotChar
    End Function

    ''' <summary>
    ''' Opens a static, read-only, client-side recordset so the rows can be scrolled and counted,
    ''' and wraps it in FitsRS. A failure is logged with its SQL and then rethrown.
    ''' </summary>
    Public Function ExecuteSet(Optional psSQL As String = "") As FitsRS
        Dim vSQL As String = ""

        If psSQL <> "" Then
            vSQL = psSQL
        Else
            vSQL = Me.SQL
        End If

        Try
            Dim vRS As ADODB.Recordset = New ADODB.Recordset
            vRS.CursorLocation = CursorLocationEnum.adUseClient
            vRS.Open(vSQL, mCnt, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)

            ExecuteSet = New FitsRS(vRS, "", True)
        Catch ex As Exception
            WriteErr(ex, vSQL)
            Throw ex
        End Try
    End Function
    ' ExecuteCMD
    '        如果psSQL為空白則執行連線的SQL，
    '        如果執行錯誤會記錄SQL以及ERROR MSG。
    Public Function ExecuteCMD(Optional psSQL As String = "",
                              Optional ByRef piRecAffected As Int32 = 0) As Boolean
        ' Returns False only when there is no connection. A failing statement is logged and
        ' rethrown, so True means the statement ran and piRecAffected holds the row count ADO
        ' reported.
        If mCnt Is Nothing Then Return False
        Dim vSQL As String = ""

        If psSQL <> "" Then
            vSQL = psSQL
        Else
            vSQL = Me.SQL
        End If

        Try
            mCnt.Execute(vSQL, piRecAffected)
        Catch ex As Exception
            WriteErr(ex, vSQL)
            Throw ex
        End Try
        Return True
    End Function
    ' Execute
    '        如果psSQL為空白則執行連線的SQL，
    '        如果執行錯誤會記錄SQL以及ERROR MSG。
    Public Function [Execute](Optional psSQL As String = "",
                              Optional ByRef piRecAffected As Int32 = 0) As FitsRS
        ' Works like ExecuteCMD but wraps the recordset that Connection.Execute returns. Nothing
        ' means there is no connection, and errors are logged and rethrown.
        If mCnt Is Nothing Then Return Nothing
        Dim RS As Recordset
        Dim vSQL As String = ""

        If psSQL <> "" Then
            vSQL = psSQL
        Else
            vSQL = Me.SQL
        End If

        Try
            RS = mCnt.Execute(vSQL, piRecAffected)
        Catch ex As Exception
            WriteErr(ex, vSQL)
            Throw ex
        End Try
        Return New FitsRS(RS, "", False)
    End Function
    ' Param
    '        讀取及更新 xxPARAM
    Public Property Param(ByVal psParamID As String, Optional ByVal psDefValue As String = "") As String
        Get
            ' Falls back to psDefValue when the row is missing or its value is empty or null,
            ' because GetParamValue returns False in each of these cases.
            Dim vsParamValue As String = ""
            If Me.GetParamValue(psParamID, vsParamValue) = False Then
                Return psDefValue
            End If
            Return vsParamValue
        End Get
        Set(ByVal value As String)
            ' Writes through SetParamValue, which updates or inserts the row. The setter drops its
            ' result, so a failure shows only in the log.
            Me.SetParamValue(psParamID, value)
        End Set
    End Property
    ''' <summary>
    ''' Looks up xxparam by the trimmed ID. Postgres compares upper-cased values so case does not
    ''' matter there; other dialects rely on the column's collation. It returns False for a blank
    ''' ID, a missing row, or an empty or null value, so an empty stored value looks the same as a
    ''' missing one. Database errors propagate.
    ''' </summary>
    Public Function GetParamValue(ByVal psParamID As String, ByRef psParamValue As String) As Boolean
        If mCnt Is Nothing Then Return False
        Dim chk As String
        Dim RS As ADODB.Recordset
        chk = psParamID.Trim
        If chk = "" Then Return False
        Me.SQL = "select paramvalue from xxparam "
        If Me.mType = DBType.Postgres Then
            Me.SQL = SQL & " WHERE upper(ParamID) = " & QuotStr(chk.ToUpper)
        Else
            Me.SQL = SQL & " WHERE ParamID = " & QuotStr(chk)
        End If
        RS = mCnt.Execute(SQL)
        If RS.EOF = True Then
            RS.Close()
            psParamValue = ""
            Return False
        End If
        ' Concatenating "" turns a null value into an empty string instead of raising an error.
        psParamValue = RS.Fields(0).Value & ""
        RS.Close()
        If psParamValue = "" Then Return False
        Return True
    End Function
    ' SetParamValue
    '        更新 xxPARAM 
    Public Function SetParamValue(ByVal psParamID As String, ByRef psParamValue As String) As Boolean
        ' Upserts the parameter: it tries an UPDATE first and INSERTs only when no row was
        ' affected. Any runtime error jumps to ErrorProc, which logs the SQL and returns False.
        ' With no connection, Exit Function returns the Boolean default, False.
        On Error GoTo ErrorProc
        Dim vSQLTXT As String
        Dim vResult As Boolean = False
        Dim vAffRec As Int32
        If mCnt Is Nothing Then Exit Function
        vSQLTXT = "Update xxPARAM "
        vSQLTXT = vSQLTXT & " Set ParamValue = " & QuotStr(psParamValue)
        vSQLTXT = vSQLTXT & " , UpdDate = " & msGetDateString
        If Me.mType = DBType.Postgres Then
            vSQLTXT = vSQLTXT & " WHERE upper(ParamID) = " & QuotStr(psParamID.ToUpper)
        Else
            vSQLTXT = vSQLTXT & " WHERE ParamID = " & QuotStr(psParamID)
        End If
        vAffRec = 0
        mCnt.Execute(vSQLTXT, vAffRec)
        ' Zero affected rows means the ID does not exist yet. The insert keeps the ID's original
        ' case and sets FileDate, while the update path sets UpdDate.
        If vAffRec < 1 Then
            vSQLTXT = "INSERT INTO xxPARAM (ParamID, ParamValue, FileDate) "
            vSQLTXT = vSQLTXT & " VALUES ( " & QuotStr(psParamID)
            vSQLTXT = vSQLTXT & " , " & QuotStr(psParamValue)
            vSQLTXT = vSQLTXT & " , " & msGetDateString & ")"
            mCnt.Execute(vSQLTXT, vAffRec)
            If vAffRec < 1 Then Exit Function
        End If
        vResult = True
ByeProc:
        On Error Resume Next
        Return vResult
ErrorProc:
        ' Control then goes to ByeProc, which returns vResult, still False.
        bmBase.ErrorProc("SetParamValue:" & vSQLTXT)
        GoTo ByeProc
        Resume Next
    End Function
    ' GetCode
    '        讀取 xxCODE
    Public Function GetCode(ByVal psCodeType As String, ByVal psCode As String, Optional ByRef psDscp As String = "", Optional ByRef psProgCode As String = "", Optional ByRef psRemark As String = "") As Boolean
        ' Reads the first xxCODE row that matches type and code and fills Dscp, ProgCode and
        ' Remark through the optional ByRef arguments, turning nulls into empty strings. When no
        ' row matches, it returns False and leaves them untouched. Postgres matches
        ' case-insensitively through upper(). Database errors propagate.
        If mCnt Is Nothing Then Return False
        Dim RS As New ADODB.Recordset
        Me.SQL = "Select *  from xxCODE "
        If Me.mType = DBType.Postgres Then
            Me.SQL = Me.SQL & " WHERE upper(CodeType) = " & QuotStr(psCodeType.ToUpper)
            Me.SQL = Me.SQL & "   AND upper(Code) = " & QuotStr(psCode.ToUpper)
        Else
            Me.SQL = Me.SQL & " WHERE CodeType = " & QuotStr(psCodeType)
            Me.SQL = Me.SQL & "   AND Code = " & QuotStr(psCode)
        End If

        RS = Me.mCnt.Execute(Me.SQL)
        If RS.EOF = True Then
            RS.Close()
            Return False
        End If

        psDscp = RS.Fields("Dscp").Value & ""
        psProgCode = RS.Fields("ProgCode").Value & ""
        psRemark = RS.Fields("Remark").Value & ""
        RS.Close()
        Return True
    End Function

    Public Function GetCodeDscp(ByVal psCodeType As String, ByVal psCode As String, ByRef psDscp As String) As Boolean
        If mCnt Is Nothing Then Return False
        Return Me.GetCode(psCodeType, psCode, psDscp)
    End Function
    ' Code(CodeType, Dscp)
    '       讀取xxCODE的代碼

    Public ReadOnly Property Code(ByVal psCodeType As String, ByVal psDscp As String) As String
        Get
            ' Looks up a code from its description within the type. With several matches, the
            ' first row the server returns wins, and "" means none was found.
            If mCnt Is Nothing Then Return ""
            Dim RS As New ADODB.Recordset
            Dim vCode As String
            Me.SQL = "Select *  from xxCODE "
            If Me.mType = DBType.Postgres Then
                Me.SQL = Me.SQL & " WHERE upper(CodeType) = " & QuotStr(psCodeType.ToUpper)
                Me.SQL = Me.SQL & "   AND upper(Dscp) = " & QuotStr(psDscp.ToUpper)
            Else
                Me.SQL = Me.SQL & " WHERE CodeType = " & QuotStr(psCodeType)
                Me.SQL = Me.SQL & "   AND Dscp = " & QuotStr(psDscp)
            End If

            RS = Me.mCnt.Execute(Me.SQL)
            If RS.EOF = True Then
                RS.Close()
                Return ""
            End If

            vCode = RS.Fields("Code").Value & ""
            RS.Close()
            Return vCode
        End Get
    End Property

    Public Property CodeDscp(ByVal psCodeType As String, ByVal psCode As String) As String
        Get
            Dim vsDscp As String = ""
            If Me.GetCodeDscp(psCodeType, psCode, vsDscp) = False Then Return ""
            Return vsDscp
        End Get
        Set(ByVal value As String)
            ' The setter upserts: it looks up rno for the type and code, inserts a row with the
            ' description when there is none, and otherwise updates that row's dscp by rno. It has
            ' no connection check. Its local SQL variable hides the SQL property, so Me.SQL is
            ' left as it was.
            Dim RS As ADODB.Recordset
            Dim SQL As String = "select rno from xxcode "
            If Me.mType = DBType.Postgres Then
                SQL = SQL & " where upper(codetype) = " & QuotStr(psCodeType.ToUpper)
                SQL = SQL & "      and upper(code) = " & QuotStr(psCode.ToUpper)
            Else
                SQL = SQL & " where codetype = " & QuotStr(psCodeType)
                SQL = SQL & "      and code = " & QuotStr(psCode)
            End If
            Dim vRno As Integer
            RS = Me.mCnt.Execute(SQL)
            If RS.EOF = True Then
                SQL = " insert into xxcode ( codetype , code ,dscp ,filedate ) values ("
                SQL = SQL & QuotStr(psCodeType) & ","
                SQL = SQL & QuotStr(psCode) & ","
                SQL = SQL & QuotStr(value) & ","
                SQL = SQL & Me.GetDateString & ")"
                mCnt.Execute(SQL)
            Else
                vRno = Val(RS.Fields(0).Value & "")
                SQL = "update xxcode set dscp = " & QuotStr(value) & " where rno = " & vRno
                mCnt.Execute(SQL)
            End If
        End Set
    End Property
    ' GetProgCode(psCodeType,psCode,psProgCode)
    '      讀取xxCODE的程式代碼
    Public Function GetProgCode(ByVal psCodeType As String, ByVal psCode As String, ByRef psProgCode As String) As Boolean
        If mCnt Is Nothing Then Return False
        Return Me.GetCode(psCodeType, psCode, , psProgCode)
    End Function
    ' WriteAPLog
    '        寫入作業程式記錄 xxAPLOG
    Public Sub WriteAPLog(ByVal psProgID As String, ByVal psActionIDRemark As String, ByVal psLogMsg As String)
        ' Writes one xxAPLOG row per call. The ActionID column gets today's date as yyyyMMdd, or
        ' the literal YYYYMMDD if formatting fails, while psActionIDRemark goes into Remark. The
        ' user comes from gUserID and the workstation from the machine name. Database errors
        ' propagate.
        If mCnt Is Nothing Then Exit Sub
        Dim vsToday As String
        Try
            vsToday = FormatFS(Date.Today, "yyyyMMdd")
        Catch ex As Exception
            vsToday = "YYYYMMDD"
        End Try
        Me.SQL = "INSERT INTO xxAPLOG ( "
        Me.SQL = Me.SQL & " UserID, "
        Me.SQL = Me.SQL & " LoginWS, "
        Me.SQL = Me.SQL & " ProgID, "
        Me.SQL = Me.SQL & " ActionID, "
        Me.SQL = Me.SQL & " LogMsg, "
        Me.SQL = Me.SQL & " Remark, "
        Me.SQL = Me.SQL & " FileDate "
        Me.SQL = Me.SQL & " ) VALUES ( "
        Me.SQL = Me.SQL & QuotStr(gUserID) & ", "
        Me.SQL = Me.SQL & QuotStr(My.Computer.Name) & ", "
        Me.SQL = Me.SQL & QuotStr(psProgID) & ", "
        Me.SQL = Me.SQL & QuotStr(vsToday) & ", "
        Me.SQL = Me.SQL & QuotStr(psLogMsg) & ", "
        Me.SQL = Me.SQL & QuotStr(psActionIDRemark) & ", "
        Me.SQL = Me.SQL & Me.msGetDateString & ") "
        Me.mCnt.Execute(Me.SQL)
    End Sub
    Public Function DelByKey(ByVal psTableName As String,
                             ByVal psKeyField As String,
                             ByVal psKey As String) As Boolean
        ' Deletes every row whose key equals psKey, case-insensitively on Postgres. Table and
        ' field names are spliced in as given. Errors are logged and give False, so True only
        ' means the statement ran, not that any row was deleted.
        If mCnt Is Nothing Then Return False
        Me.SQL = "DELETE From " & psTableName
        If Me.mType = DBType.Postgres Then
            Me.SQL = Me.SQL & " WHERE upper(" & psKeyField & ") = " & QuotStr(psKey.ToUpper)
        Else
            Me.SQL = Me.SQL & " WHERE " & psKeyField & " = " & QuotStr(psKey)
        End If

        Try
            Me.mCnt.Execute(Me.SQL)
        Catch ex As Exception
            WriteErr(ex, "DelByKey", Me.SQL)
            Return False
        End Try
        Return True
    End Function
    Public Function DelByRNo(ByVal psTableName As String,
                             ByVal piRNo As Int64) As Boolean
        ' Deletes by the rno column. As in DelByKey, True only means the statement ran.
        If mCnt Is Nothing Then Return False
        Me.SQL = "DELETE From " & psTableName
        Me.SQL = Me.SQL & " WHERE rno = " & piRNo

        Try
            Me.mCnt.Execute(Me.SQL)
        Catch ex As Exception
            WriteErr(ex, "DelByRNo", Me.SQL)
            Return False
        End Try
        Return True
    End Function

    Public Function GetRecByRNo(ByVal psTableName As String,
                            ByVal piRNo As Int64) As ADODB.Recordset
        ' Returns the recordset for the row with that rno, which is at EOF when no row exists. It
        ' returns Nothing when there is no connection or an error occurs.
        If mCnt Is Nothing Then Return Nothing
        Me.SQL = "select *  From " & psTableName
        Me.SQL = Me.SQL & " WHERE rno = " & piRNo

        Try
            Return Me.mCnt.Execute(Me.SQL)
        Catch ex As Exception
            WriteErr(ex, "DelByRNo", Me.SQL)
            Return Nothing
        End Try

    End Function
    Public Function WriteText(ByVal psSQL As String,
                              ByVal psFileName As String,
                              Optional ByVal pEncoding As System.Text.Encoding = Nothing) As Boolean
        ' Runs psSQL through Execute and writes the rows, comma-delimited, to psFileName via
        ' FitsRS.WriteToFile. A blank query, a query error or no connection gives False, and a
        ' query error is logged together with the SQL.
        If psSQL.Trim = "" Then Return False

        Dim RS As FitsRS = Nothing

        Try
            RS = Me.Execute(psSQL)
        Catch ex As Exception
            WriteErr(ex, "FitsConnection.WriteText")
            WriteLog(psSQL)
            Return False
        End Try
        If RS Is Nothing Then Return False
        Return RS.WriteToFile(psFileName, pEncoding, "", False, True, ",")

    End Function
    Public Function LoadText(ByVal psFileName As String,
                              ByVal psTable As String,
                              ByRef pvRecCount As Int32, ByRef pvErrCount As Integer,
                              Optional pEncoding As System.Text.Encoding = Nothing) As Boolean
        Dim vSR As StreamReader = Nothing
        Dim vHDR, vDetail As Object
        Dim vHDRLine, vDetailLine As String
        Dim vidx As Object
        Dim vFldList, vDataLine As String
        Dim vErrMsg As String
        ' Imports a comma-separated file: the first line names the columns, and each later line
        ' becomes one INSERT into psTable. pvRecCount counts the data lines read and pvErrCount
        ' the failed INSERTs. The result is True when the whole file was read, even if some rows
        ' failed, and False when the file is missing or reading fails. The counters are reset in
        ' either case.
        pvErrCount = 0
        pvRecCount = 0
        If pEncoding Is Nothing Then pEncoding = System.Text.Encoding.Default

        vFldList = ""
        vDataLine = ""
        If My.Computer.FileSystem.FileExists(psFileName) = False Then Return False

        Try
            vSR = New StreamReader(psFileName, pEncoding)
            vHDRLine = vSR.ReadLine
            vHDR = Split(vHDRLine, ",")
            ' Header names are unquoted and joined again as the INSERT column list.
            For vidx = 0 To UBound(vHDR)
                If vidx = 0 Then
                    vFldList = UnQuot(vHDR(0))
                Else
                    vFldList = vFldList & "," & UnQuot(vHDR(vidx))
                End If
            Next
            vErrMsg = ""

            Do Until vSR.EndOfStream
                pvRecCount = pvRecCount + 1
                vDetailLine = vSR.ReadLine
                vDetail = Split(vDetailLine, ",")
                For vidx = 0 To UBound(vDetail)
                    ' Values are spliced in as written, so text fields must already carry their
                    ' SQL quotes. An empty field becomes NULL.
                    If Len(vDetail(vidx)) < 1 Then
                        vDetail(vidx) = "NULL"
                    End If
                    ' A field that starts with # has every # replaced by a single quote, so #abc#
                    ' becomes 'abc'. This turns Access-style date literals into quoted strings.
                    If Left(vDetail(vidx), 1) = "#" Then
                        vDetail(vidx) = Replace(vDetail(vidx), "#", "'")
                    End If
                    If Me.mType = DBType.SQLite Then
                        If Len(vDetail(vidx)) = 12 Or Len(vDetail(vidx)) = 21 Then

                        End If
                    End If
                    If vidx = 0 Then
                        vDataLine = vDetail(0)
                    Else
                        vDataLine = vDataLine & "," & vDetail(vidx)
                    End If
                Next
                bmADODB.vSQL = "INSERT INTO " & psTable & " ( " _
                    & vFldList & " )  Values ( " _
                    & vDataLine & " ) "
                ' When a line's field count differs from the header's, the mismatch is logged and
                ' the raw line is inserted in place of the rebuilt values. The NULL and #
                ' substitutions are then not applied.
                If UBound(vDetail) <> UBound(vHDR) Then
                    vErrMsg = _T("行號:") & pvRecCount _
                            & _T("欄位數不符,") & vDetailLine
                    WriteLog(vErrMsg)
                    bmADODB.vSQL = "INSERT INTO " & psTable & " ( " _
                        & vFldList & " )  Values ( " _
                        & vDetailLine & " ) "
                End If
                ' Each row is inserted on its own. A failing row is logged with its SQL and error
                ' message and counted, and the loop goes on.
                Try
                    mCnt.Execute(bmADODB.vSQL)
                Catch ex As Exception
                    WriteLog(vDetailLine)
                    WriteLog(bmADODB.vSQL)
                    If ex.Message <> "" Then WriteLog(ex.Message)
                    pvErrCount = pvErrCount + 1
                End Try
            Loop
            vSR.Close()
            Return True
        Catch ex As Exception
            ' A read error closes the reader and returns False. Rows inserted before the error
            ' remain in the table.
            WriteErr(ex, "bmADODB.LoadText2DB")
            If Not (vSR Is Nothing) Then
                vSR.Close()
            End If
            Return False
        End Try

    End Function
    ' GetNextXXNo
    '        取得下一個xxNO號碼
    Public Function GetNextXXNo(ByVal psNoCode As String, ByVal psNoBy As String, ByRef piNoNext As Integer, ByRef psNoStr As String) As Boolean
        ' Hands out the next running number for a code and grouping key. SQLite and Access
        ' increment xxNO here, Postgres calls the server function getnonext, and MSSQL calls the
        ' stored procedure getNoNext. piNoNext receives the number and psNoStr the formatted text.
        If mCnt Is Nothing Then Return False
        Dim SQL As String
        Dim RS As ADODB.Recordset
        SQL = ""
        '20140801
        Select Case Me.mType
            Case DBType.SQLite
                If Me.getNoSQ3(psNoCode, psNoBy, piNoNext, psNoStr) = False Then Return False
            Case DBType.Access
                If Me.getNoMDB(psNoCode, psNoBy, piNoNext, psNoStr) = False Then Return False
            Case DBType.Postgres
                Me.SQL = "Select * From getnonext( " & QuotStr(psNoCode) & ", " & QuotStr(psNoBy) & " )"
                RS = Me.mCnt.Execute(Me.SQL)
                ' The Postgres function returns the columns pnonext and pnonextstr. If it returns
                ' no row, the result is False.
                If RS.EOF Then
                    Return False
                Else
                    piNoNext = Val(RS.Fields("pnonext").Value & "")
                    psNoStr = RS.Fields("pnonextstr").Value & ""
                End If
            Case DBType.MSSQL
                If Me.getNoNext(psNoCode, psNoBy, psNoStr, piNoNext) = False Then Return False
        End Select

        Return True
    End Function
    '      SQLITE3 被 XXNO 用
    '20140801
    Private Function getNoSQ3(ByVal psNoCode As String, ByVal psNoBy As String, ByRef piNoNext As Int64, Optional ByRef psNoStr As String = "") As Boolean
        ' Reads xxNO, then writes it. A new key row is stored with NoNext 2 and hands out 1. An
        ' existing row hands out its current NoNext and has it incremented in the database. Errors
        ' are logged and leave the False set below.
        On Error GoTo ErrorProc
        Dim RS As ADODB.Recordset
        Dim SQL As String = ""
        Dim vsTemp As String = ""
        '
        getNoSQ3 = False
        RS = New ADODB.Recordset
        SQL = "Select * From xxNO"
        SQL = SQL & " Where NoCode = " & QuotStr(psNoCode)
        SQL = SQL & "   And NoBy = " & QuotStr(psNoBy)
        RS = Me.mCnt.Execute(SQL)
        If RS.EOF Then
            SQL = "Insert into xxNo (NoCode , NoBy, NoNext) values ("
            SQL = SQL & QuotStr(psNoCode) & " , "
            SQL = SQL & QuotStr(psNoBy) & " , "
            SQL = SQL & "2 ) "
            piNoNext = 1
        Else
            piNoNext = Val(RS.Fields("NoNext").Value)
            SQL = "Update xxNo Set NoNext = NoNext + 1 "
            SQL = SQL & " Where NoCode = " & QuotStr(psNoCode)
            SQL = SQL & "   And NoBy = " & QuotStr(psNoBy)
        End If
        Me.mCnt.Execute(SQL)
        ' Numbers up to 999 get a dash and three digits; larger numbers get four or more digits
        ' with no dash. With NoBy "A", 7 gives A-007 and 1234 gives A1234.
        If piNoNext > 999 Then
            psNoStr = psNoBy & FormatFS(piNoNext, "0000")
        Else
            psNoStr = psNoBy & FormatFS(piNoNext, "-000")
        End If
        getNoSQ3 = True
ByeProc:
        On Error Resume Next
        Exit Function
ErrorProc:
        bmBase.ErrorProc("getNoSQ3")
        GoTo ByeProc
        Resume Next
    End Function

    '      accdb 被 XXNO 用
    Private Function getNoMDB(ByVal psNoCode As String, ByVal psNoBy As String, ByRef piNoNext As Int64, Optional ByRef psNoStr As String = "") As Boolean
        ' Numbers the same way as getNoSQ3, but through an updatable recordset with optimistic
        ' locking, and stamps FileDate and UpdDate with the local clock. If the open or the update
        ' fails, it cancels the pending change and returns False.
        Dim vRS As ADODB.Recordset
        '
        vRS = New ADODB.Recordset
        Me.SQL = "Select * From xxNO"
        Me.SQL = Me.SQL & " Where NoCode = " & QuotStr(psNoCode)
        Me.SQL = Me.SQL & "   And NoBy = " & QuotStr(psNoBy)
        Try
            vRS.Open(Me.SQL, Me.mCnt, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Catch ex As Exception
            Return False
        End Try
        If vRS.EOF Then
            vRS.AddNew()
            vRS.Fields("NoCode").Value = psNoCode
            vRS.Fields("NoBy").Value = psNoBy
            vRS.Fields("NoNext").Value = 2
            vRS.Fields("FileDate").Value = Now
            vRS.Fields("UpdDate").Value = Now
            piNoNext = 1
        Else
            vRS.Fields("UpdDate").Value = Now
            piNoNext = Val(vRS.Fields("NoNext").Value & "")
            vRS.Fields("NoNext").Value = piNoNext + 1
        End If

        Try
            vRS.Update()
        Catch ex As Exception
            Try
                vRS.CancelUpdate()
                vRS.Close()
            Catch
            End Try
            Return False
        End Try
        vRS.Close()

        If piNoNext > 999 Then
            psNoStr = psNoBy & Format(piNoNext, "0000")
        Else
            psNoStr = psNoBy & Format(piNoNext, "-000")
        End If

        Return True
    End Function

    Private Function getNoNext(ByVal psNoCode As String,
                               ByVal psNoBy As String,
                               ByRef psNoStr As String,
                               Optional ByRef piNoNext As Int64 = 0) As Boolean
        ' Calls the getNoNext stored procedure. Parameters.Refresh asks the server for the
        ' parameter list, so index 0 is the return value and 1 and 2 take the code and grouping
        ' key. Indexes 3 and 4 are then read back as the number and the formatted string. Any
        ' failure is logged and gives False.
        Dim vCmd As ADODB.Command = New ADODB.Command
        Try
            With vCmd
                .ActiveConnection = Me.mCnt
                .CommandText = "getNoNext"
                .CommandType = CommandTypeEnum.adCmdStoredProc
                .Parameters.Refresh()
                .Parameters(1).Value = psNoCode
                .Parameters(2).Value = psNoBy
                .Execute(, , ADODB.ExecuteOptionEnum.adExecuteNoRecords)

                psNoStr = .Parameters(4).Value & ""
                piNoNext = ValFS(.Parameters(3).Value & "")
            End With
            Return True
        Catch ex As Exception
            WriteErr(ex, "getNoNext")
        End Try
        Return False
    End Function

    Public Function TableExists(ByVal psTableName As String) As Boolean
        If mCnt Is Nothing Then Return False
        Dim vTemp As String
        Dim vRS As ADODB.Recordset
        vTemp = psTableName.Trim
        If vTemp = "" Then Return False
        Try
            ' The always-false condition returns no rows, so the query only checks that the table
            ' can be selected. Any error means the table counts as not existing.
            Me.SQL = "select * from " & vTemp & " where 1 <> 1 "
            vRS = Me.mCnt.Execute(Me.SQL)
            vRS.Close()
            Return True
        Catch ex As Exception

        End Try
        Return False
    End Function

    Public Function FieldExists(ByVal psTableName As String, ByVal psFieldName As String) As Boolean
        If mCnt Is Nothing Then Return False
        Dim vTable As String
        Dim vField As String
        Dim vRS As ADODB.Recordset
        vTable = psTableName.Trim
        vField = psFieldName.Trim
        If vTable = "" OrElse vField = "" Then Return False
        Try
            ' Works the same way as TableExists. The query fails, giving False, when either the
            ' table or the column cannot be selected.
            Me.SQL = "select " & vField & "  from " & vTable & " where 1 <> 1 "
            vRS = Me.mCnt.Execute(Me.SQL)
            vRS.Close()
            Return True
        Catch ex As Exception

        End Try
        Return False
    End Function
    Public Function GetNewRNo() As Int64
        Dim vRS As ADODB.Recordset
        ' Runs the dialect's last-identity query, so it must run right after the INSERT on this
        ' same connection. An empty result gives 0. It has no connection check.
        vRS = mCnt.Execute(msGetNewRNo)
        If vRS.EOF Then Return 0
        Return ValFS(vRS.Fields(0).Value & "")
    End Function

    Public Function DataExists(ByVal psTableName As String, ByVal psKey As String, ByVal psValue As String) As Boolean
        Dim vSQL As String
        Dim vRS As ADODB.Recordset
        ' The table must have an rno column. The result is True when at least one row has psKey
        ' equal to psValue.
        vSQL = "select rno from " & psTableName _
               & " where " & psKey & "=" & QuotStr(psValue)
        vRS = Me.mCnt.Execute(vSQL)
        Return Not vRS.EOF
    End Function
    ' Truncate Table
    Public Function Truncate(ByVal psTableName As String) As Boolean
        Try
            ' Any failure is caught without logging and gives False.
            Me.mCnt.Execute("truncate " & psTableName)
            Truncate = True
        Catch ex As Exception
            Truncate = False
        End Try
    End Function
End Class
