Option Compare Text
Imports ADODB


''' <summary>
''' Module of shared ADO helpers and global state: the default connection gCnt, dialect strings set
''' by SetDBType, permission flags set by SetRight, and the message lookup command prepared by
''' InitMsgDB and run by IDMsg.
''' </summary>
Module bmADODB

    '== 系統使用的SQL字串 ======================================
    Public vSQL As String
    '== 一般取得不重複流水號 ===========================
    Public gGetNEWRNO As String = ""
    ''' <summary>
    ''' gGetNEWRNO and gWildCard stay empty until SetDBType runs, which fills them together with
    ''' gGetDate, gQuotDateChar and gDBDscp.
    ''' </summary>
    Public gWildCard As String = ""

    ''' <summary>
    ''' Working connection string. InitGCNT and InitINIgCNT build it, including any password they
    ''' append, and InitGCNT also copies it into gCntStr.
    ''' </summary>
    Public gDS As String = ""
    Public gDBUser As String = ""
    ''' <summary>
    ''' Filled in InitGCNT from the stored DBPWD setting after passing it through Encrypt, or typed
    ''' into the InputBox in InitINIgCNT. In either case it is appended to gDS only when that string
    ''' has no Password= part.
    ''' </summary>
    Public gDBPwd As String = ""
    Public gIDMENUPwd As String = ""
    ''' <summary>
    ''' Dialect tag set only by SetDBType: MS_SQL, PG_SQL, ACCESS, SQLITE, ORACLE or SQL_DB.
    ''' GetCodeDscp, GetNextXXNo, SetParamValue and GetParamValue branch on it, so SetDBType must
    ''' run before them.
    ''' </summary>
    Public gDBDscp As String = ""

    ''' <summary>
    ''' Shared between InitMsgDB, which prepares the parameterized lookup, and IDMsg, which executes
    ''' it. IDMsg checks spGetMsg for Nothing before using it.
    ''' </summary>
    Dim rsMsg As Recordset
    Dim spGetMsg As Command

    ''' <summary>
    ''' SetParamValue, LoadTextToDB_ToBeDeleted, DeleteByKey and DeleteByRNo declare locals with
    ''' this name, so their row counts do not reach this field.
    ''' </summary>
    Public vRecAffected As Object

    ''' <summary>
    ''' Default connection opened by InitGCNT or InitINIgCNT. Every helper that takes an optional
    ''' connection falls back to it, and SetDBType reads its provider when called without a string.
    ''' </summary>
    Public gCnt As Connection
    Public gCntStr As String

    ''' <summary>
    ''' These five untyped flags receive the AFlag, DFlag, UFlag, QFlag and PFlag strings copied
    ''' from ID_Right by SetRight. They stay Nothing until a SetRight call succeeds.
    ''' </summary>
    Public gDFlag
    Public gUFlag
    Public gAFlag
    Public gPFlag
    Public gQFlag

    ''' <summary>
    ''' Selects which stored connection string and password InitGCNT loads. When CheckIDE is true it
    ''' is set to fixed values instead.
    ''' </summary>
    Public gAPID As String

    ''' <summary>
    ''' Returns True or False boxed in an Object. It stays False when the query fails, because the
    ''' error handler skips the comparison.
    ''' </summary>
    Public Function CheckDBSizeMB(Optional piMaxDBSize As Integer = 1024, Optional pCnt As Connection = Nothing) As Object
        '傳回是否到達最大限制,
        'TRUE=已到達MB最大限制
        On Error GoTo EXIT_LINE
        Dim MaxDBSize As Integer
        MaxDBSize = piMaxDBSize
        Dim dsRst As Recordset
        Dim iDBSize As Decimal
        Dim Cnt As Connection = Nothing
        CheckDBSizeMB = False
        ' With no connection passed, the size is read through the default gCnt.
        If pCnt Is Nothing Then
            Cnt = gCnt
        Else
            Cnt = pCnt
        End If
        ' sysfiles reports size in 8 KB pages, so size*8/1024 gives megabytes. For example, 131072
        ' pages gives 1024 MB, which meets the default limit of 1024 and returns True. Only the
        ' first primary-filegroup row returned is read.
        vSQL = " select (size * 8 / 1024 ) as dbsize from sysfiles where groupid = 1"
        dsRst = Cnt.Execute(vSQL)
        iDBSize = 0
        ' An empty result counts as 0 MB, so the limit is reported as not reached.
        If dsRst.EOF Then
            iDBSize = 0
        Else
            ' Appending "" before Val turns a null size into 0.
            iDBSize = Val(dsRst.Fields(0).Value & "")
        End If
        If iDBSize >= MaxDBSize Then
            CheckDBSizeMB = True
        End If
' Normal completion also falls through to this label, so ErrorSave is called on every exit.
EXIT_LINE:
        On Error GoTo 0
        ErrorSave("CheckDBSizeMB", "")
        Exit Function
        Resume Next
    End Function
    ''' <summary>
    ''' Proves a table exists by running a query against it. A missing table makes Execute raise,
    ''' the handler jumps to EXIT_LINE and the result stays False. A connection that is Nothing or
    ''' not open (State 1 is adStateOpen) returns False without querying. The statement is written
    ''' into the module-level vSQL.
    ''' </summary>
    Function TableExists(ByVal pCnt As Connection, ByVal pvTableName As String) As Boolean
        On Error GoTo EXIT_LINE
        Dim rsTable As Recordset
        TableExists = False
        If pCnt Is Nothing Then Exit Function
        If pCnt.State <> 1 Then Exit Function
        vSQL = "Select count(*) from " & pvTableName
        ' The condition is never true, so no rows are counted. Only whether the statement parses
        ' and binds to the table matters.
        vSQL = vSQL & " Where 1 <> 1 "
        rsTable = pCnt.Execute(vSQL)
        If rsTable Is Nothing Then Exit Function
        TableExists = True
EXIT_LINE:
        On Error GoTo 0
        ErrorSave("bmADODB_TableExists", "")
        Exit Function
        Resume Next
    End Function

    Function ChkRight(ByVal pvGrpID As String, ByVal pvProgID As String) As Boolean
        Dim vRFlag As String = ""
        Dim rsRight As Recordset = Nothing
        ' This fixed group and user pair skips the lookup entirely. Under Option Compare Text the
        ' comparison ignores case.
        If gGrpID = "IDKIT" And gUserID = "IDKIT" Then Return True

        Try
            vSQL = "Select * from ID_Right  Where GrpID = " & QuotStr(pvGrpID) & _
            " And ProgID = " & QuotStr(pvProgID)
            rsRight = gCnt.Execute(vSQL)
        Catch ex As Exception
            WriteErr(ex, "ADODB.ChkRight")
            Return False
        End Try
        If rsRight.EOF Then
            Return False
        End If

        ' Only a RFlag of Y grants access. An empty, null or other value, a missing row, or a
        ' query error (logged by WriteErr) all give False.
        vRFlag = rsRight.Fields("RFlag").Value & ""
        If UCase(vRFlag) <> "Y" Then
            Return False
        End If
        Return True
    End Function


    ''' <summary>
    ''' Looks up xxCODE by type and code on pCnt or gCnt and returns Dscp and Remark through the
    ''' ByRef strings. It returns True only when a row exists, and leaves both strings unchanged
    ''' otherwise. On PG_SQL the CodeType match is upper-cased on both sides, while Code is always
    ''' matched as given.
    ''' </summary>
    Function GetCodeDscp(psCodeType As String, psCode As String, _
    ByRef psDscp As String, Optional ByRef psRemark As String = "" _
        , Optional ByRef pCnt As Connection = Nothing) As Boolean
        Dim rsRead As Recordset = Nothing
        vSQL = "Select *  from xxCODE "
        If gDBDscp = "PG_SQL" Then
            vSQL = vSQL & " WHERE upper(CodeType) = " & QuotStr(UCase(psCodeType))
        Else
            vSQL = vSQL & " WHERE CodeType = " & QuotStr(psCodeType)
        End If
        vSQL = vSQL & "   AND Code = " & QuotStr(psCode)
        Try
            If pCnt IsNot Nothing Then
                rsRead = pCnt.Execute(vSQL)
            Else
                rsRead = gCnt.Execute(vSQL)
            End If
        Catch ex As Exception
            WriteErr(ex, "ADODB.getCodeDscp")
            Return False
        End Try
        If rsRead.EOF Then
            Return False
        End If
        ' Only the first matching row is read. Appending "" turns a null column into an empty
        ' string before it is assigned.
        psDscp = rsRead.Fields("Dscp").Value & ""
        psRemark = rsRead.Fields("Remark").Value & ""

        Return True
    End Function

    ''' <summary>
    ''' Dispatches on gDBDscp. ACCESS uses the xxNO counter row through getNoMDB, PG_SQL calls the
    ''' getnonext database function, and MS_SQL uses the getNoNext stored procedure. Any other tag,
    ''' including SQL_DB, SQLITE and ORACLE, logs to xxAPLOG and returns False. Each failure path
    ''' logs with WriteAPLog under an action name that identifies the branch.
    ''' </summary>
    Function GetNextXXNo(ByVal psNoCode As String, ByVal psNoBy As String _
        , ByRef piNoNext As Integer, ByRef psNoStr As String _
        , Optional ByVal pCnt As Connection = Nothing) As Boolean
        If pCnt Is Nothing Then pCnt = gCnt
        Dim vErrMsg As String = ""
        Dim rsNo As Recordset
        Select Case gDBDscp
            Case "ACCESS"
                If getNoMDB(psNoCode, psNoBy, piNoNext, psNoStr, pCnt) = False Then
                    vErrMsg = _T("編號程序錯誤") & "-NoCode:" & psNoCode & "/NoBy:" & psNoBy
                    WriteAPLog(My.Application.Info.AssemblyName, "getNo_MDB", vErrMsg)
                    Return False
                End If
            Case "PG_SQL"
                vSQL = "Select * From getnonext( " & QuotStr(psNoCode) & ", " & QuotStr(psNoBy) & " )"
                rsNo = pCnt.Execute(vSQL)
                If rsNo.EOF Then
                    vErrMsg = _T("編號程序錯誤") & "-NoCode:" & psNoCode & "/NoBy:" & psNoBy
                    WriteAPLog(My.Application.Info.AssemblyName, "getNo_PGSQL", vErrMsg)
                    Return False
                End If
                ' The function's pnonext and pnonextstr columns supply the number and the
                ' formatted string. Val turns a null number into 0.
                piNoNext = Val(rsNo.Fields("pnonext").Value & "")
                psNoStr = rsNo.Fields("pnonextstr").Value & ""
            Case "MS_SQL"
                If getNoNext(psNoCode, psNoBy, piNoNext, psNoStr, pCnt) = False Then
                    vErrMsg = _T("編號程序錯誤") & "-NoCode:" & psNoCode & "/NoBy:" & psNoBy
                    WriteAPLog(My.Application.Info.AssemblyName, "getNo_MSSQL", vErrMsg)
                    Return False
                End If
            Case Else
                vErrMsg = _T("編號程序錯誤") & "-NoCode:" & psNoCode & "/NoBy:" & psNoBy
                WriteAPLog(My.Application.Info.AssemblyName, "getNo_" & gDBDscp, vErrMsg)
                Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Reads or creates the xxNO row for NoCode/NoBy, opened with a dynamic cursor and pessimistic
    ''' lock (2, 2). It returns the stored NoNext and writes NoNext+1 back, so the row holds the
    ''' next number to issue.
    ''' </summary>
    Private Function getNoMDB(ByVal psNoCode As String, ByVal psNoBy As String, _
      ByRef piNoNext As Long, ByRef psNoStr As String, _
      ByRef pCnt As Connection) As Boolean
        Dim rsNo As Recordset = New Recordset

        vSQL = "Select * From xxNO Where NoCode = " & QuotStr(psNoCode) & _
         "   And NoBy = " & QuotStr(psNoBy)
        Try
            rsNo.Open(vSQL, pCnt, 2, 2)
        Catch ex As Exception
            getNoMDB = False
            Exit Function
        End Try
        ' For a new key the row is created already holding 2, while this call hands out 1.
        If rsNo.EOF Then
            rsNo.AddNew()
            rsNo.Fields("NoCode").Value = psNoCode
            rsNo.Fields("NoBy").Value = psNoBy
            rsNo.Fields("NoNext").Value = 2
            rsNo.Fields("FileDate").Value = Now
            rsNo.Fields("UpdDate").Value = Now
            piNoNext = 1
        Else
            rsNo.Fields("UpdDate").Value = Now
            ' Val turns an empty or null NoNext into 0, so such a row issues 0 and then stores 1.
            piNoNext = Val(rsNo.Fields("NoNext").Value & "")
            rsNo.Fields("NoNext").Value = piNoNext + 1
        End If
        ' If the write fails, the pending edit is cancelled and the recordset closed, ignoring
        ' errors there. The function then returns False with piNoNext already set but psNoStr
        ' untouched.
        Try
            rsNo.Update()
        Catch ex As Exception
            Try
                rsNo.CancelUpdate()
                rsNo.Close()
            Catch
            End Try
            getNoMDB = False
            Exit Function
        End Try
        ' With psNoBy "A": 7 gives "A-007" because the minus is a literal in the pattern, and 999
        ' gives "A-999". 1000 gives "A1000", and 12345 gives "A12345" since 0000 is only a minimum
        ' width.
        If piNoNext > 999 Then
            psNoStr = psNoBy & Format(piNoNext, "0000")
        Else
            psNoStr = psNoBy & Format(piNoNext, "-000")
        End If
        rsNo.Close()
        rsNo = Nothing

        getNoMDB = True
    End Function


    ''' <summary>
    ''' Runs the getNoNext stored procedure on pCnt. Any error is logged through WriteErr and
    ''' returns False.
    ''' </summary>
    Private Function getNoNext(ByVal psNoCode As String, ByVal psNoBy As String, _
    ByRef piNoNext As Long, ByRef psNoStr As String, _
  ByRef pCnt As Connection) As Boolean
        Dim spNo As New Command
        '<@@Start-getNoNext-MS_SQL-@@>
        Try
            With spNo   '... getNoMssql ...
                .ActiveConnection = pCnt
                .CommandText = "getNoNext"
                .CommandType = CommandTypeEnum.adCmdStoredProc   ' adCmdStoredProc
                ' Refresh asks the provider for the procedure's parameter list, so positions
                ' follow its definition. Index 0 is the return value for SQL Server procedures, 1
                ' and 2 take NoCode and NoBy, and 3 and 4 come back as the number and the string.
                .Parameters.Refresh()

                .Parameters(1).Value = psNoCode
                .Parameters(2).Value = psNoBy
                ' 128 is adExecuteNoRecords, so no recordset is built. The output parameters are
                ' read only after Execute returns.
                .Execute(, , 128)   'adExecuteNoRecords
                psNoStr = .Parameters(4).Value & ""
                piNoNext = Val(.Parameters(3).Value & "")
            End With
            getNoNext = True
        Catch ex As Exception
            WriteErr(ex, "bmADBODB.getNoNext")
            getNoNext = False
        End Try
        '<@@End-getNoNext-MS_SQL-@@>
    End Function

    ''' <summary>
    ''' Tries an update first and inserts only when no row changed. It returns False only when the
    ''' insert also affects no rows. Both timestamps use the gGetDate expression, so the database
    ''' clock supplies the time.
    ''' </summary>
    Function SetParamValue(ByVal psParamID As String, ByRef psParamValue As String _
        , Optional ByVal pCnt As Connection = Nothing) As Boolean
        vSQL = "Update xxPARAM  Set ParamValue = " & QuotStr(psParamValue) & " , UpdDate = " & gGetDate
        If gDBDscp = "PG_SQL" Then
            vSQL = vSQL & " WHERE upper(ParamID) = " & QuotStr(psParamID.ToUpper)
        Else
            vSQL = vSQL & " WHERE ParamID = " & QuotStr(psParamID)
        End If
        Dim vRecAffected As Integer = 0
        ' A failing update is logged and leaves the count at 0, so an insert is tried next. An
        ' exception from the insert itself is not caught here and reaches the caller.
        Try
            If pCnt IsNot Nothing Then pCnt.Execute(vSQL, vRecAffected) Else gCnt.Execute(vSQL, vRecAffected)
        Catch ex As Exception
            WriteErr(ex, "bmADBODB.SetParamValue")
        End Try
        ' Example: a missing key makes the update report 0 rows and the insert creates the row. An
        ' existing key reports 1 row and no insert is run.
        If vRecAffected < 1 Then
            vSQL = "INSERT INTO xxPARAM (ParamID, ParamValue, FileDate) "
            vSQL = vSQL & " VALUES ( " & QuotStr(psParamID) & " , " & _
                QuotStr(psParamValue) & " , " & gGetDate & ")"
            If pCnt IsNot Nothing Then pCnt.Execute(vSQL, vRecAffected) Else gCnt.Execute(vSQL, vRecAffected)
            If vRecAffected < 1 Then
                Return False
            End If
        End If
        Return True
    End Function

    Function GetParamValue(ByVal psParamID As String, ByRef psParamValue As String _
    , Optional ByVal pCnt As Connection = Nothing) As Boolean

        ' The ID is trimmed before lookup. A blank or all-space ID returns False without querying.
        ' psParamValue is set to "" on every failure path except this one.
        Dim vParamID As String = psParamID.Trim
        If vParamID = "" Then Return False
        vSQL = "select paramvalue from xxparam "
        If gDBDscp = "PG_SQL" Then
            vSQL = vSQL & " WHERE upper(ParamID) = " & QuotStr(vParamID.ToUpper)
        Else
            vSQL = vSQL & " WHERE ParamID = " & QuotStr(vParamID)
        End If

        Dim rsRead As Recordset = Nothing
        Try
            If pCnt IsNot Nothing Then
                rsRead = pCnt.Execute(vSQL)
            Else
                rsRead = gCnt.Execute(vSQL)
            End If
        Catch ex As Exception
            WriteErr(ex, "bmADODB.GetParamValue")
            psParamValue = ""
            Return False
        End Try
        If rsRead.EOF Then
            psParamValue = ""
            Return False
        End If
        psParamValue = rsRead.Fields(0).Value & ""

        ' A row whose value is empty or null also returns False, so callers cannot tell a stored
        ' empty value from a missing row.
        If psParamValue = "" Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Returns True or False boxed in an Object. pCnt is replaced by a new Connection before the
    ''' attempt, even when Open later fails.
    ''' </summary>
    Function ConnectADO(ByVal psCntStr As String, ByRef pCnt As Connection, _
        Optional ByVal pvTimeOut As Integer = 10) As Object
        ConnectADO = False
        pCnt = New Connection
        DoEvents()
        Dim iTimeOut As Integer = pvTimeOut
        Try
            pCnt.ConnectionString = psCntStr
            pCnt.ConnectionTimeout = iTimeOut
            ' Client-side cursors are set before Open, because the property has to be in place
            ' when the connection is opened.
            pCnt.CursorLocation = CursorLocationEnum.adUseClient  '由ADO接管指標管理
            pCnt.CommandTimeout = 30
            pCnt.Open()
            ConnectADO = True
        Catch ex As Exception
            ErrorSave("ConnectADO", "")
        End Try
    End Function
    ''' <summary>
    ''' First tries with a fixed 3-second timeout. On failure it logs ConnectADO2_1 and retries the
    ''' same Connection with pvTimeOut, which defaults to 10. A second failure logs ConnectADO2_2
    ''' and returns False, so an unreachable server can take about 3 + pvTimeOut seconds.
    ''' </summary>
    Function ConnectADO2(ByVal psCntStr As String, ByRef pCnt As Connection, _
    Optional ByVal pvTimeOut As Integer = 10) As Boolean
        ConnectADO2 = False

        Dim iTimeOut As Integer = pvTimeOut
        Try
            pCnt = New Connection
            DoEvents()
            pCnt.ConnectionString = psCntStr
            pCnt.ConnectionTimeout = 3
            pCnt.CursorLocation = CursorLocationEnum.adUseClient  '由ADO接管指標管理
            pCnt.CommandTimeout = 30
            pCnt.Open()
            ConnectADO2 = True
        Catch ex As Exception
            ErrorSave("ConnectADO2_1", "")
            Try
                pCnt.ConnectionTimeout = iTimeOut
                pCnt.Open()
                ConnectADO2 = True
            Catch ex2 As Exception
                ErrorSave("ConnectADO2_2", "")
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Reads the block layout that WriteToCSV writes. A TABLECSV_ line switches the target table,
    ''' the next line is taken as the column list, and every following line is inserted verbatim as
    ''' a VALUES list. The table name starts as the file name without extension, so a file that
    ''' opens with a column list loads into that table. Returns True only when the whole file is
    ''' processed.
    ''' </summary>
    Function LoadTextToDB_ToBeDeleted(ByVal psFileName As String, _
    Optional ByVal pbClearData As Boolean = True, Optional ByVal pCnt As Connection = Nothing) As Boolean
        'Paramete Format: psFileName
        'SQL file for specified paramete (*.sql)
        'TableCSV_XXX Table Name
        'Field CSV Line (First row in file)
        'Data Rows......
        'TableCSV_XX1 Table Name 1
        'Field CSV Line1 (the follow line the table is new,Delete the Data or not.)
        'Data Rows......
        'TableCSV_XX Table Name 2
        'Field CSV Line2
        'Data Rows......
        On Error GoTo EXIT_LINE

        LoadTextToDB_ToBeDeleted = False
        Dim vErrMsg As String = ""
        Dim vErr As Boolean = False
        Dim vFields As String = ""
        ' This local vSQL hides the module-level one. TableExists, which writes the module field,
        ' therefore does not overwrite the statement built here.
        Dim vSQL As String = ""
        Dim vValues As String = ""

        Dim tmp() As String
        Dim tt As String = ""
        Dim savePos As Integer = 0
        Dim vRow As String = ""
        Dim vTableName As String = ""
        Dim vRecAffected As Integer

        Dim fp1 As System.IO.StreamReader
        If psFileName = "" Then Exit Function
        If Not FileExists(psFileName) Then
            Exit Function
        End If

        If pCnt Is Nothing Then pCnt = gCnt

        If pCnt Is Nothing Then Exit Function

        vTableName = GetFileNameNoExt(psFileName)
        Dim vTotalRecs As Integer
        '讀取檔案

        fp1 = New System.IO.StreamReader(psFileName, System.Text.Encoding.Default)
        vFields = ""

        Do While Not fp1.EndOfStream
            Dim Linestr = fp1.ReadLine()
            ' Example: "TableCSV_Orders" matches the prefix in any case and sets the table to
            ' "Orders", taken from the tenth character on. Clearing vFields makes the next line
            ' the column list.
            If UCase(Left(Linestr, 9)) = "TABLECSV_" Then 'get table name
                vTableName = Mid(Linestr, 10)
                vFields = ""
            Else
                If vFields = "" And vTableName <> "" Then   '取得欄位名
                    vFields = Linestr
                    ' With pbClearData the table is emptied as soon as its column line is read.
                    ' This happens before any TableExists check on the data rows.
                    If pbClearData Then
                        vSQL = "delete from " & vTableName
                        pCnt.Execute(vSQL)
                    End If
                Else '寫入資料
                    If vTableName = "" Then   '無資料表，不寫入
                        Continue Do
                    Else
                        ' TableExists runs for every data row. A missing table blanks vTableName,
                        ' so the rows after it are skipped until the next TABLECSV_ line.
                        If Not TableExists(pCnt, vTableName) Then
                            vTableName = ""
                            Continue Do
                        Else
                            vSQL = "insert into " & vTableName & " (" & vFields _
                        & ") values (" & Linestr & ")"
                            pCnt.Execute(vSQL, vRecAffected)
                            ' The first insert that affects no rows closes the reader and returns
                            ' False. Rows inserted earlier from the file stay in the database.
                            If vRecAffected <= 0 Then
                                fp1.Close()
                                Exit Function
                            End If
                        End If
                    End If

                End If
            End If
        Loop
        LoadTextToDB_ToBeDeleted = True
' Reached both after the loop and from the error handler. It closes the reader and calls ErrorProc
' in each case.
EXIT_LINE:
        On Error GoTo 0
        fp1.Close()
        ErrorProc("LoadTextToDB")
        Exit Function
        Resume Next
    End Function

    ''' <summary>
    ''' Deletes rows whose field equals the key passed through QuotStr. Returns True only when at
    ''' least one row was removed. With no connection, or when Execute fails (reported through
    ''' ErrorProc), the count stays 0 and the result is False.
    ''' </summary>
    Function DeleteByKey(ByVal psTableName As String, ByVal psFieldName As String, _
        ByVal psKey As String, Optional ByVal pCnt As Connection = Nothing) As Boolean
        If pCnt Is Nothing Then pCnt = gCnt
        If pCnt Is Nothing Then
            Exit Function
        End If

        Dim vRecAffected As Integer
        Dim vSQL As String = "delete from " & psTableName _
            & " where " & psFieldName & "  = " & QuotStr(psKey)
        Try
            pCnt.Execute(vSQL, vRecAffected)
        Catch ex As Exception
            ErrorProc("DeleteByKey:" & psTableName)
        End Try
        If vRecAffected > 0 Then
            DeleteByKey = True
        Else
            DeleteByKey = False
        End If

    End Function


    ''' <summary>
    ''' rno is concatenated without quotes, so psRNo must be numeric text such as "15". An empty
    ''' table name or number returns False before any SQL is built.
    ''' </summary>
    Function DeleteByRNo(ByVal psTableName As String, ByVal psRNo As String, _
        Optional ByVal pCnt As Connection = Nothing) As Boolean
        If pCnt Is Nothing Then pCnt = gCnt
        If pCnt Is Nothing Then
            Exit Function
        End If

        If psTableName = "" Or psRNo = "" Then Exit Function
        Dim vRecAffected As Integer
        Dim vSQL As String = "delete from " & psTableName _
            & " where rno = " & psRNo
        Try
            pCnt.Execute(vSQL, vRecAffected)
        Catch ex As Exception
            ErrorProc("DeleteByKey:" & psTableName)
        End Try
        If vRecAffected > 0 Then
            DeleteByRNo = True
        Else
            DeleteByRNo = False
        End If

    End Function

    ''' <summary>
    ''' Returns Nothing when neither pCnt nor gCnt is set. Otherwise it returns the Execute result,
    ''' and errors from Execute reach the caller. psRNo is concatenated unquoted, as in DeleteByRNo.
    ''' </summary>
    Function GetRecByRNo(ByVal psTableName As String, ByVal psRNo As String, _
    Optional ByVal pCnt As Connection = Nothing) As Recordset
        If pCnt Is Nothing Then pCnt = gCnt
        If pCnt Is Nothing Then
            Exit Function
        End If

        Dim vSQL As String = "select * from " & psTableName _
            & " where rno = " & psRNo
        Return pCnt.Execute(vSQL)
    End Function

    ''' <summary>
    ''' Deletes any existing file first, then opens it in append mode, so the output starts fresh.
    ''' Returns False if that delete fails. Values are joined with commas as they are, with no
    ''' quoting. The recordset is left at EOF afterwards.
    ''' </summary>
    Function WriteToText(ByVal psFile As String, ByVal pRst As Recordset, _
        Optional ByVal pbHead As Boolean = False) As Boolean
        'Write pRst data to txt file(psFile)
        If pRst Is Nothing OrElse psFile = "" Then Return False
        Dim vLine As String
        Dim i, j As Integer
        Dim fp1 As System.IO.StreamWriter
        If FileExists(psFile) Then
            Try
                My.Computer.FileSystem.DeleteFile(psFile)
            Catch ex As Exception
                WriteLog(_T("無法刪除檔案") & ":" & psFile)
                Return False
            End Try
        End If

        fp1 = New System.IO.StreamWriter(psFile, True, System.Text.Encoding.Default)
        Try
            If pbHead Then
                vLine = ""
                For i = 0 To pRst.Fields.Count - 1
                    If i > 0 Then vLine = vLine & ","
                    vLine = vLine & pRst.Fields(i).Name
                Next
                fp1.WriteLine(vLine)
                fp1.Flush()
            End If

            Do While Not pRst.EOF
                vLine = ""
                For i = 0 To pRst.Fields.Count - 1
                    If i > 0 Then vLine = vLine & ","
                    vLine = vLine & pRst.Fields(i).Value
                Next
                fp1.WriteLine(vLine)
                fp1.Flush()
                pRst.MoveNext()
            Loop
        Catch ex As Exception
            WriteErr(ex, "WriteToText", _T("寫入檔案錯誤") & ":" & psFile)
            fp1.Close()
            Return False
        End Try
        fp1.Close()
        Return True
    End Function

    ''' <summary>
    ''' Opens the file in append mode, so several tables can be written in turn. Each block starts
    ''' with a TABLECSV_ marker and a column list, the layout LoadTextToDB_ToBeDeleted reads back.
    ''' An empty recordset returns True without writing, and an empty file or table name returns
    ''' False.
    ''' </summary>
    Function WriteToCSV(ByVal psFileName As String, ByVal psTableName As String, _
               ByVal pRst As Recordset) As Boolean
        'write pRst to CSV file of psFileName
        'TableCSV_XX,fields(except RNo)
        '        ..Record data....
        If psFileName = "" OrElse psTableName = "" Then Exit Function
        If pRst.EOF Then Return True
        Dim vLine As String
        Dim i, j As Integer
        Dim kind As Integer
        Dim fp1 As System.IO.StreamWriter
        Dim iCount As Integer
        fp1 = New System.IO.StreamWriter(psFileName, True, System.Text.Encoding.Default)
        Try
            'first line will write TableCSV_xxx name
            vLine = "TABLECSV_" & psTableName
            fp1.WriteLine(vLine)
            fp1.Flush()
            'write field names
            vLine = ""
            For i = 0 To pRst.Fields.Count - 1
                ' The rno column is left out of both the header and the rows, so reloading the
                ' data lets the target table supply that column's values itself.
                If pRst.Fields(i).Name.ToLower <> "rno" Then
                    If vLine <> "" Then vLine = vLine & ","
                    vLine = vLine & pRst.Fields(i).Name
                End If
            Next
            fp1.WriteLine(vLine)
            fp1.Flush()
            'write records
            Do While Not pRst.EOF
                vLine = ""
                For i = 0 To pRst.Fields.Count - 1
                    If pRst.Fields(i).Name.ToLower <> "rno" Then
                        If vLine <> "" Then vLine = vLine & ","
                        kind = pRst.Fields(i).Type
                        ' Integer, decimal, currency and floating types are written as they are.
                        ' All other types go through QuotStr, so each line can serve directly as
                        ' an SQL VALUES list. For example, a quantity of 5 is written as 5.
                        Select Case kind
                            Case DataTypeEnum.adInteger, DataTypeEnum.adBigInt _
                                , DataTypeEnum.adSmallInt _
                                , DataTypeEnum.adTinyInt
                                vLine = vLine & pRst.Fields(i).Value
                            Case DataTypeEnum.adUnsignedTinyInt, DataTypeEnum.adUnsignedSmallInt, _
                            DataTypeEnum.adUnsignedBigInt, DataTypeEnum.adUnsignedInt
                                vLine = vLine & pRst.Fields(i).Value
                            Case DataTypeEnum.adCurrency, DataTypeEnum.adDecimal, DataTypeEnum.adNumeric
                                vLine = vLine & pRst.Fields(i).Value
                            Case DataTypeEnum.adSingle, DataTypeEnum.adDouble
                                vLine = vLine & pRst.Fields(i).Value
                            Case Else
                                vLine = vLine & QuotStr(pRst.Fields(i).Value)
                        End Select
                    End If
                Next
                fp1.WriteLine(vLine)
                fp1.Flush()
                pRst.MoveNext()
            Loop
            fp1.Close()
        Catch ex As Exception
            WriteErr(ex, "WriteToCSV", _T("寫入檔案錯誤") & ":" & psFileName)
            fp1.Close()
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Chooses the SQL dialect from keywords in the given connection string. With no string, it
    ''' uses gCnt: PostgreSQL or SQLite3 in its connection string, otherwise the first seven
    ''' upper-cased characters of its provider. For example, "Microsoft.Jet.OLEDB.4.0" gives
    ''' MICROSO, which maps to ACCESS, and "MSDASQL" maps to PG_SQL. The result sets gGetDate,
    ''' gWildCard, gQuotDateChar, gGetNEWRNO and gDBDscp, so this must run after connecting and
    ''' before helpers that use them.
    ''' </summary>
    Sub SetDBType(Optional ByVal psCntStr As String = "")
        Dim vDBType As String = ""
        Dim vProv As Object, vCntStr As Object
        If psCntStr = "" Then
            vProv = gCnt.Provider
            vCntStr = gCnt.ConnectionString
            ' InStr returns a 1-based position, or 0 when absent. The > 1 test accepts only
            ' matches that start after the first character, so a keyword at position 1 falls
            ' through to the next test. "Provider=SQLOLEDB;..." finds SQLOLEDB at position 10 and
            ' gives MS_SQL.
            If InStr(1, vCntStr, "PostgreSQL", CompareMethod.Text) > 1 Then
                vDBType = "POSTGRE"
            ElseIf InStr(1, vCntStr, "SQLite3", CompareMethod.Text) > 1 Then
                vDBType = "SQLITE3"
            Else
                vDBType = UCase(Left(vProv, 7))
            End If
        Else
            If InStr(1, psCntStr, "PostgreSQL", CompareMethod.Text) > 1 Then
                vDBType = "POSTGRE"
            ElseIf InStr(1, psCntStr, "SQLite3", CompareMethod.Text) > 1 Then
                vDBType = "SQLITE3"
            ElseIf InStr(1, psCntStr, "SQLOLEDB", CompareMethod.Text) > 1 Then
                vDBType = "SQLOLEDB"
            ElseIf InStr(1, psCntStr, "Microsoft.Jet", CompareMethod.Text) > 1 Then
                vDBType = "MICROSO"
            ElseIf InStr(1, psCntStr, "MSDAORA", CompareMethod.Text) > 1 Then
                vDBType = "MSDAORA"
            End If
        End If
        Select Case vDBType
            Case "SQLITE3":
                ' gGetDate holds an SQL expression, not a value. SetParamValue, WriteAPLog,
                ' WriteAPLog2 and UpdUserPwd concatenate it into statements unquoted.
                gGetDate = "strftime('%Y-%m-%d %H:%M:%S' , 'now', 'localtime')"
                gWildCard = "%"
                gQuotDateChar = "'"
                gGetNEWRNO = " SELECT last_insert_rowid() AS NewRNo "

                gDBDscp = "SQLITE"
            Case "SQLOLEDB":
                gGetDate = "getDate()"
                gWildCard = "%"
                gQuotDateChar = "'"
                gGetNEWRNO = " SELECT @@IDENTITY AS 'NewRNo' "

                gDBDscp = "MS_SQL"
            Case "MSDAORA"
                gGetDate = "SYSDATE"
                gWildCard = "%"
                gQuotDateChar = "TO_DATE"
                gGetNEWRNO = " SELECT @@IDENTITY AS 'NewRNo' "

                gDBDscp = "ORACLE"
            Case "MSDASQL"
                gGetDate = "now()"
                gWildCard = "%"
                gQuotDateChar = "'"
                gGetNEWRNO = " SELECT lastval() AS NewRNo "

                gDBDscp = "PG_SQL"
            Case "MICROSO":     'MSACCESS
                gGetDate = "now()"
                gWildCard = "%"
                gQuotDateChar = "#"
                gGetNEWRNO = " SELECT @@IDENTITY AS 'NewRNo' "

                gDBDscp = "ACCESS"
            Case "POSTGRE":
                gGetDate = "now()"
                gWildCard = "%"
                gQuotDateChar = "'"
                gGetNEWRNO = " SELECT lastval() AS NewRNo "

                gDBDscp = "PG_SQL"
            ' Unrecognized strings get SQL Server-style expressions but the tag SQL_DB, which
            ' GetNextXXNo rejects.
            Case Else
                gGetDate = "getDate()"
                gWildCard = "%"
                gQuotDateChar = "'"
                gGetNEWRNO = " SELECT @@IDENTITY AS 'NewRNo' "

                gDBDscp = "SQL_DB"
        End Select
    End Sub


    ''' <summary>
    ''' Inserts one xxAPLOG row with the current user and computer name. Today's date as yyyyMMdd
    ''' goes into the ActionID column, and psActionIDRemark goes into Remark. If FormatFS throws,
    ''' the literal "YYYYMMDD" is stored instead.
    ''' </summary>
    Public Sub WriteAPLog(ByVal psProgID As String, ByVal psActionIDRemark As String, _
                 ByVal psLogMsg As String, _
                 Optional ByRef pCnt As Connection = Nothing)
        Dim vToday As String
        Try
            vToday = FormatFS(Date.Today, "yyyyMMdd")
        Catch ex As Exception
            vToday = "YYYYMMDD"
        End Try
        ' Carriage returns and line feeds are removed so the stored message stays on one line.
        psLogMsg = Replace(psLogMsg, vbCr, "")
        psLogMsg = Replace(psLogMsg, vbLf, "")

        vSQL = "INSERT INTO xxAPLOG (" & _
            "  UserID," & _
            "  LoginWS," & _
            "  ProgID," & _
            "  ActionID," & _
            "  LogMsg," & _
            "  Remark," & _
            "  FileDate " & _
            " ) VALUES ( " & _
            QuotStr(gUserID) & ", " & _
            QuotStr(My.Computer.Name) & ", " & _
            QuotStr(psProgID) & ", " & _
            QuotStr(vToday) & ", " & _
                    QuotStr(psLogMsg) & ", " & _
                    QuotStr(psActionIDRemark) & ", " & _
            gGetDate & _
            ") "
        ' Insert errors are passed to WriteErr rather than raised to the caller.
        Try
            If pCnt IsNot Nothing Then
                pCnt.Execute(vSQL)
            Else
                gCnt.Execute(vSQL)
            End If
        Catch ex As Exception
            WriteErr(ex, "bmADODB.WriteAPLog")
        End Try
    End Sub

    ''' <summary>
    ''' Same insert as WriteAPLog, except the caller supplies ActionID and Remark directly and no
    ''' date is generated.
    ''' </summary>
    Public Sub WriteAPLog2(ByVal psProgID As String, ByVal psActionID As String, _
       ByVal psLogMsg As String, ByVal psRemark As String, _
       Optional ByRef pCnt As Connection = Nothing)
        psLogMsg = Replace(psLogMsg, vbCr, "")
        psLogMsg = Replace(psLogMsg, vbLf, "")

        vSQL = "INSERT INTO xxAPLOG (" & _
    "  UserID," & _
    "  LoginWS," & _
    "  ProgID," & _
    "  ActionID," & _
    "  LogMsg," & _
    "  Remark," & _
    "  FileDate " & _
    " ) VALUES ( " & _
    QuotStr(gUserID) & ", " & _
    QuotStr(My.Computer.Name) & ", " & _
    QuotStr(psProgID) & ", " & _
    QuotStr(psActionID) & ", " & _
            QuotStr(psLogMsg) & ", " & _
            QuotStr(psRemark) & ", " & _
    gGetDate & _
    ") "
        Try
            If pCnt IsNot Nothing Then
                pCnt.Execute(vSQL)
            Else
                gCnt.Execute(vSQL)
            End If
        Catch ex As Exception
            WriteErr(ex, "bmADODB.WriteAPLog2")
        End Try
    End Sub

    ''' <summary>
    ''' Returns psMsgID itself when InitMsgDB has not prepared spGetMsg, or when no Msg row matches.
    ''' Otherwise it returns MsgText with %%1 to %%3 replaced. Substitution stops at the first empty
    ''' argument: ps1 "A", ps2 "" and ps3 "C" replace only %%1, and %%2 and %%3 stay in the text.
    ''' </summary>
    Public Function IDMsg(ByVal psMsgID As String, _
        Optional ByVal ps1 As String = "", Optional ByVal ps2 As String = "", _
        Optional ByVal ps3 As String = "") As String
        Dim vMsg As Object
        If spGetMsg Is Nothing Then
            IDMsg = psMsgID
            Exit Function
        End If
        ' Parameter 0 is the single varchar(30) input appended by InitMsgDB, bound to the ?
        ' placeholder.
        spGetMsg.Parameters(0).Value = psMsgID
        rsMsg = spGetMsg.Execute()
        If rsMsg.EOF Then
            IDMsg = psMsgID
            Exit Function
        End If
        vMsg = rsMsg.Fields("MsgText").Value & ""
        If ps1 = "" Then
            IDMsg = vMsg
            Exit Function
        End If
        vMsg = Replace(vMsg, "%%1", ps1)
        If ps2 = "" Then
            IDMsg = vMsg
            Exit Function
        End If
        vMsg = Replace(vMsg, "%%2", ps2)
        If ps3 = "" Then
            IDMsg = vMsg
            Exit Function
        End If
        vMsg = Replace(vMsg, "%%3", ps3)

        IDMsg = vMsg
    End Function

    ''' <summary>
    ''' 初始化資料庫連線
    ''' </summary>
    ''' <param name="psAPID">給定程式編號(ID_KIT/ADOCntStr中的參數)，或以模組開頭 AP(例:APRECV)</param>
    ''' <returns>連線成功或失敗</returns>
    ''' <remarks></remarks>
    Public Function InitGCNT(Optional ByVal psAPID As String = "") As Boolean
        ' Every path either returns True or stops the whole program with End, so callers never
        ' receive False.
        Dim vMsg As String = ""
        '<@@Start-IDInitGCnt-@@>

        If CheckIDE() Then
            ' When CheckIDE is true, the string comes from the GCNT key in gINIFile, gAPID is
            ' fixed, and no password is appended.
            gDS = getIni(gINIFile, "PARAM", "GCNT")
            gIDMENUCNTSTR = getIni("PARAM", "GCNTMENU")
            gCntStr = gDS
            gAPID = "AP7"
            WriteLog("APID:" & gAPID)

            If ConnectADO(gDS, gCnt, 10) = False Then
                MsgBox(_T("連線失敗!") & vbCrLf & gDS)
                End
            End If
            SetDBType(gCntStr)
            Return True
        Else
            gIDMENUCNTSTR = GetSetting("SYS", "ID", "IDMENUCNTSTR", "")
            Dim vAPID As String
            ' An explicit psAPID overrides the stored APID. vAPID then keys both the ADOCntStr and
            ' DBPWD settings.
            If psAPID = "" Then
                vAPID = GetSetting("SYS", "ID", "APID", "")
                gAPID = vAPID
            Else
                vAPID = psAPID
                gAPID = psAPID
            End If

            gDS = GetSetting("ID_KIT", "ADOCntStr", vAPID, "")
            gDBPwd = GetSetting("ID_KIT", "DBPWD", vAPID, "")
            gDBPwd = Encrypt(gDBPwd, "ID_KIT")
            If gDS = "" Then
                vMsg = _T("未設定連線字串!") & vbCrLf & _T("請系統管理人員檢查主選單系統設定")
                MsgBox(vMsg)
                End
            End If
            ' A password is added only when gDS has no Password= part, matched in any case. Jet
            ' strings (".Jet." after the first character) use the Jet OLEDB:Database Password
            ' property, and all others use plain Password.
            If InStr(1, gDS, "Password=", CompareMethod.Text) < 1 Then
                If InStr(1, gDS, ".Jet.", CompareMethod.Text) > 1 Then
                    gDS = gDS & ";Jet OLEDB:Database Password=" & gDBPwd & ";"
                Else
                    gDS = gDS & ";Password=" & gDBPwd & ";"
                End If
            End If
            gCntStr = gDS

            WriteLog("APID:" & gAPID)
            If ConnectADO(gCntStr, gCnt, 10) = False Then
                vMsg = _T("連線失敗!") & vbCrLf & "APID:" & gAPID & vbCrLf
                MsgBox(vMsg)
                End
            Else
                ' The dialect globals are set only after the connection has opened successfully.
                SetDBType(gCntStr)
            End If
            Return True
        End If
        '<@@Close-IDInitGCnt-@@>

    End Function

    ''' <summary>
    ''' Builds gCnt from the GCNT key in gINIFile only. When the string names an SQLOLE provider
    ''' without a Password= part, it prompts for the password. On failure it shows a message and
    ''' returns False instead of ending the program. It does not set gCntStr.
    ''' </summary>
    Public Function InitINIgCNT() As Object
        Dim psGCNT As String
        InitINIgCNT = False
        gDS = getIni(gINIFile, "PARAM", "GCNT")
        If InStr(1, gDS, "SQLOLE", CompareMethod.Text) > 1 AndAlso InStr(1, gDS, "Password=", CompareMethod.Text) < 1 Then
            gDBPwd = InputBox(gDS, _T("資料庫連線密碼"), "xxxx")
            gDS = gDS & ";Password=" & gDBPwd & ";"
        End If
        If ConnectADO(gDS, gCnt, 10) = False Then
            psGCNT = _T("連線失敗!") & vbCrLf & gDS & vbCrLf & _
                  _T("請檢查GCNT設定:") & gINIFile
            MsgBox(psGCNT)
            Return False
        End If
        SetDBType(gDS)
        Return True
    End Function

    Public Function InitMsgDB() As Boolean
        Dim psMsgDB As String = ""

        Dim cCnt1 As Connection
        '<@@Start-InitMSGDB-@@>   通用模組
        Dim vSQL As String
        On Error GoTo EXIT_LINE
        Dim MsgDB As String = ""
        InitMsgDB = False

        ' The message database is IDMSG.MDB in gWorkDir. If that file is missing, it is copied
        ' from App.Path when present there. If it is still missing, the function returns False and
        ' IDMsg keeps returning bare IDs.
        MsgDB = gWorkDir & "\IDMSG.MDB"
        If Not FileExists(MsgDB) Then
            psMsgDB = _T("無法開啟訊息檔") & ":" & MsgDB
            WriteLog(psMsgDB)
            If FileExists(App.Path & "\IDMSG.MDB") Then
                System.IO.File.Copy(App.Path & "\IDMSG.MDB", MsgDB)
            End If
            If Not FileExists(MsgDB) Then
                Exit Function
            End If
        End If
        WriteLog(_T("訊息檔:") & MsgDB)
        ' This Jet connection has no variable outside the function. After InitMsgDB returns, it
        ' stays reachable only through spGetMsg.ActiveConnection.
        cCnt1 = New Connection
        cCnt1.Open("Provider=Microsoft.Jet.OLEDB.4.0;data source=" & MsgDB & ";")
        '<@@Start-SetSPMSG-ADO-@@>
        spGetMsg = New Command
        With spGetMsg   '... getMsg ...
            .ActiveConnection = cCnt1
            ' The ? placeholder is bound by the single input parameter appended below, so IDMsg
            ' sets only Parameters(0) for each lookup. The command timeout is 5 seconds.
            .CommandText = "Select * From Msg Where MsgID = ?"
            .CommandTimeout = 5
            .Parameters.Append(.CreateParameter("a", DataTypeEnum.adVarChar, _
                              ParameterDirectionEnum.adParamInput, 30))
        End With
        '<@@End-SetSPMSG-ADO-@@>
        rsMsg = New ADODB.Recordset
        InitMsgDB = True
' Success also falls through here, so ErrorSave is called on every exit.
EXIT_LINE:
        On Error GoTo 0
        ErrorSave("InitMsgDB", "")
        Exit Function
        Resume Next
        '<@@End-InitMSGDB-@@>
    End Function

    ''' <summary>
    ''' Loads the user and group, either fixed values under CheckIDE or stored settings, and opens
    ''' its own connection to the menu database. It reads the user's password into gUserPwd, finds
    ''' the ID_Right row and copies the flags into the module globals. Every exit passes EXIT_LINE,
    ''' which closes that connection. On failure psRetMsg explains why and the result is False.
    ''' </summary>
    Public Function SetRight(ByVal psProgID As String, _
                                 ByRef psRetMsg As String, _
                                 Optional ByVal pForm As Form = Nothing) As Boolean
        Dim vGrpID As String = ""
        Dim vRProgID As String = ""
        Dim vProgID As String = ""
        Dim cCntIDMENU As ADODB.Connection
        Dim rsRight As ADODB.Recordset
        Dim rRight As GrpUserRight
        '<@@Start-IDSetRight-@@>
        On Error GoTo EXIT_LINE
        Dim vRFlag As String = ""
        Dim vUserID As String = ""
        psRetMsg = ""

        cCntIDMENU = Nothing
        If CheckIDE() Then
            gAPID = "APID"
            gGrpID = "ADMIN"
            gUserID = "IDSA"
            gIDMENUCNTSTR = getIni("PARAM", "GCNTMENU")
            gIDMENUTitle = "AP7"
        Else
            gIDMENUCNTSTR = GetSetting("SYS", "ID", "IDMENUCNTSTR", "")
            gAPID = GetSetting("SYS", "ID", "APID", "")
            gGrpID = GetSetting("SYS", "ID", "GrpID", "")
            gUserID = GetSetting("SYS", "ID", "UserID", "")
        End If
        If gUserID = "" Then
            psRetMsg = "No UserID!"
            Exit Function
        End If
        If gIDMENUCNTSTR = "" Then
            psRetMsg = "No IDMENUCNTSTR!"
            Exit Function
        End If
        ' The stored GrpID and UserID are cleared right after being read and before any connection
        ' attempt. A later run that finds them unwritten stops with "No UserID!".
        SaveSetting("SYS", "ID", "GrpID", "")
        SaveSetting("SYS", "ID", "UserID", "")

        Dim vIDMENUDB As String = ""
        If ConnectADO(gIDMENUCNTSTR, cCntIDMENU) = False Then
            psRetMsg = "Connect_IDMENU_Fail:" & gIDMENUCNTSTR
            Exit Function
        End If

        vSQL = "Select * from ID_User  Where UserID = " & QuotStr(gUserID)
        rsRight = cCntIDMENU.Execute(vSQL)
        If rsRight.EOF Then
            psRetMsg = "ErrorNoUserRec:" & gUserID
            GoTo EXIT_LINE
        End If
        gUserPwd = rsRight.Fields("UserPwd").Value & ""

        ' The program ID is the file name without extension. The Select below maps it to a menu ID
        ' by the prefix that LeftFS returns. For example, an APV prefix gives "VIP" followed by
        ' RightFS(vRightID, 3), and APSENDHQ gives BKSendBHQ.
        Dim vRightID As String = GetFileNameNoExt(psProgID)
        Dim vID2 As String = ""
        '<@@EndIDSetRight@@>
        '<@@StartIDVIPSetRight@@>
        Select Case LeftFS(vRightID, 3)
            Case "APS"
                If UCase(vRightID) = "APSENDHQ" Then
                    vID2 = "BKSendBHQ"
                Else
                    vID2 = "ID01" & RightFS(vRightID, 2)
                End If
            Case "APV"
                vID2 = "VIP" & RightFS(vRightID, 3)
            Case "AP6"
                vID2 = "BHQ0" & RightFS(vRightID, 3)
            Case "AP402"
                vID2 = "BKPO"
            Case Else
                vID2 = "BK0" & RightFS(vRightID, 3)
        End Select
        vSQL = "Select * from ID_Right  Where GrpID = " & QuotStr(gGrpID) & _
                " And ProgID = " & QuotStr(vID2)
        rsRight = cCntIDMENU.Execute(vSQL)
        WriteLog(vSQL)
        '<@@EndIDVIPSetRight@@>

        '<@@Start-IDSetRight-@@>

        If rsRight.EOF Then
            ' When the mapped ID has no row, a second lookup uses the unmapped name, so a row
            ' under either ID grants the flags.
            vSQL = "Select * from ID_Right  Where GrpID = " & QuotStr(gGrpID) & _
                    " And ProgID = " & QuotStr(vRightID)
            rsRight = cCntIDMENU.Execute(vSQL)
            WriteLog("使用AP7系統ID讀取權限")
        End If
        If rsRight.EOF Then
            psRetMsg = "ErrorNoRightRec:" & gGrpID & "-" & vRightID
            GoTo EXIT_LINE
        End If
        rRight.RFlag = rsRight.Fields("RFlag").Value & ""
        ' Only an RFlag of N blocks the run; Option Compare Text makes this comparison ignore
        ' case. An empty or any other value lets the program run, which is looser than ChkRight's
        ' requirement of Y.
        If rRight.RFlag = "N" Then
            psRetMsg = "ErrorNoRunRight"
            GoTo EXIT_LINE
        End If
        rRight.AFlag = rsRight.Fields("AFlag").Value & ""
        rRight.DFlag = rsRight.Fields("DFlag").Value & ""
        rRight.UFlag = rsRight.Fields("UFlag").Value & ""
        rRight.QFlag = rsRight.Fields("QFlag").Value & ""
        rRight.PFlag = rsRight.Fields("PFlag").Value & ""

        gAFlag = rRight.AFlag
        gDFlag = rRight.DFlag
        gUFlag = rRight.UFlag
        gQFlag = rRight.QFlag
        gPFlag = rRight.PFlag

        WriteLog("SetRight:" & gAFlag & "/" & gDFlag & "/" & gUFlag & "/" & gQFlag)
        SetRight = True

EXIT_LINE:
        ' Failures that jump here by GoTo leave Err.Number at 0, so ErrorProc is called only for
        ' runtime errors. psRetMsg carries the reason for the others.
        If Err.Number <> 0 Then ErrorProc("SetRight")
        On Error GoTo 0
        If cCntIDMENU IsNot Nothing AndAlso cCntIDMENU.State = 1 Then cCntIDMENU.Close()
        cCntIDMENU = Nothing
        Exit Function
        Resume Next


        '<@@End-IDSetRight-@@>
    End Function

    ''' <summary>
    ''' Stores the value that IDCryptB returns for pvPWD into ID_User.UserPwd and stamps PwdUpdDate
    ''' with gGetDate, on gCnt only. It returns True even when no row matches pvUserID, because the
    ''' affected count is not checked.
    ''' </summary>
    Function UpdUserPwd(ByVal pvPWD, ByVal pvUserID) As Boolean
        Dim vSQL, vPwd

        Dim vTableUser As Object = "ID_User"
        vPwd = IDCryptB(pvPWD)
        vSQL = "UPDATE " & vTableUser & " SET UserPwd = " & QuotStr(vPwd) & " , PwdUpdDate = " & gGetDate & " WHERE UserID = " & QuotStr(pvUserID)
        Try
            gCnt.Execute(vSQL)
            UpdUserPwd = True
        Catch ex As Exception
            WriteErr(ex, "bmADODB.UpdUserPwd")
            UpdUserPwd = False
        End Try
    End Function

    Function SaveRST2CSV(ByVal pRST As ADODB.Recordset, ByVal psFileName As String, _
    Optional ByVal pbAppendMode As Boolean = False) As Boolean
        'save recordset to csv file
        '真的在psFileName加上CSV
        If pRST.EOF Then Exit Function
        Dim fp1 As System.IO.StreamWriter = Nothing
        Try
            ' With pbAppendMode False, an existing file is overwritten. Errors are shown in a
            ' MsgBox and return False.
            fp1 = New System.IO.StreamWriter(psFileName, pbAppendMode, System.Text.Encoding.Default)
            Dim colCount, i, iCol As Object
            Dim aData, datType
            Dim vLine As String = ""
            Dim iStart As Integer = 0
            colCount = 0
            iCol = 0


            '欄位名稱
            vLine = ""
            iStart = 0
            ' Only a first column named RNO, in any case, is skipped. A column with that name in
            ' any other position is written out.
            If UCase(pRST.Fields(0).Name) = "RNO" Then iStart = 1 Else iStart = 0
            For iCol = iStart To pRST.Fields.Count - 1
                If iCol = iStart Then
                    vLine = pRST.Fields(iCol).Name & ""
                Else
                    vLine = vLine & "," & pRST.Fields(iCol).Name & ""
                End If
            Next iCol
            fp1.WriteLine(vLine)

            Do While Not pRST.EOF
                colCount = colCount + 1
                vLine = ""
                For iCol = iStart To pRST.Fields.Count - 1
                    aData = pRST.Fields(iCol).Value & ""
                    datType = pRST.Fields(iCol).Type
                    ' Character types go through QuotStr. Date types become NULL when empty, or
                    ' otherwise are formatted as yyyy/MM/dd HH:mm:ss and quoted. Numeric types go
                    ' through Val. Types not listed, such as boolean or binary, are written as
                    ' their text.
                    Select Case datType
                        Case DataTypeEnum.adBSTR _
                           , DataTypeEnum.adChar _
                           , DataTypeEnum.adLongVarChar _
                           , DataTypeEnum.adLongVarWChar
                            aData = QuotStr(aData)
                        Case DataTypeEnum.adVarChar _
                           , DataTypeEnum.adVarWChar _
                           , DataTypeEnum.adWChar
                            aData = QuotStr(aData)
                        Case DataTypeEnum.adDate _
                        , DataTypeEnum.adDBDate _
                        , DataTypeEnum.adDBTimeStamp _
                        , DataTypeEnum.adDBTime
                            If aData = "" Then
                                aData = "NULL"
                            Else
                                aData = QuotStr(Format(aData, "yyyy/MM/dd HH:mm:ss"))
                            End If
                        Case DataTypeEnum.adInteger _
                        , DataTypeEnum.adBigInt _
                        , DataTypeEnum.adCurrency _
                        , DataTypeEnum.adDecimal _
                        , DataTypeEnum.adNumeric
                            ' Val maps an empty or null number to 0, so a null quantity is written
                            ' as 0, and "12.50" is written as 12.5.
                            aData = Val(aData)
                        Case DataTypeEnum.adSingle _
                        , DataTypeEnum.adDouble _
                        , DataTypeEnum.adSmallInt _
                        , DataTypeEnum.adTinyInt
                            aData = Val(aData)
                        Case DataTypeEnum.adUnsignedBigInt _
                        , DataTypeEnum.adUnsignedInt
                            aData = Val(aData)
                        Case DataTypeEnum.adUnsignedTinyInt _
                        , DataTypeEnum.adUnsignedSmallInt
                            aData = Val(aData)
                    End Select
                    If iCol = iStart Then
                        vLine = aData & ""
                    Else
                        vLine = vLine & "," & aData & ""
                    End If

                Next iCol
                fp1.WriteLine(vLine)
                pRST.MoveNext()
            Loop
            fp1.Close()
            Return True
        Catch ex As Exception
            MsgBox("Error:" & ex.Message)
            If fp1 IsNot Nothing Then fp1.Close()
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The first line holds column names, each passed through UnQuot. Each later line becomes one
    ''' insert into psTable. Returns True once the file is read through, even if rows failed.
    ''' pvRecCount counts every data line, and pvErrCount counts field-count mismatches plus failed
    ''' inserts. A missing file returns False with both counts at 0.
    ''' </summary>
    Function LoadText2DB(ByVal psFileName As String, ByVal psTable As String, ByRef pCnt As Connection, ByRef pvRecCount As Integer, ByRef pvErrCount As Integer) As Boolean
        Dim fp1 As System.IO.StreamReader = Nothing
        pvErrCount = 0
        pvRecCount = 0
        If Not My.Computer.FileSystem.FileExists(psFileName) Then Exit Function
        Try
            Dim tmp As Object
            Dim tt As Object
            Dim i As Integer
            Dim vTableCode As String = ""
            Dim vFieldCode As String = ""
            Dim vRowData As String = ""
            Dim vColumn As String = ""
            Dim vRow As String = ""
            Dim i2 As Integer = 0
            Dim i3 As Integer = 0

            fp1 = New System.IO.StreamReader(psFileName, System.Text.Encoding.Default)
            '讀入欄位定義
            vRow = fp1.ReadLine()

            tmp = Split(vRow, ",", , CompareMethod.Text)
            For i = 0 To UBound(tmp)
                If i = 0 Then
                    vFieldCode = UnQuot(tmp(0))
                Else
                    vFieldCode = vFieldCode & "," & UnQuot(tmp(i))
                End If
            Next i
            Dim vErrMsg As String = ""
            Do While Not fp1.EndOfStream
                pvRecCount = pvRecCount + 1  '檔案記錄數
                vRow = fp1.ReadLine()
                tt = Split(vRow, ",", , CompareMethod.Text)
                ' Lines whose comma count differs from the header are logged, counted as errors
                ' and skipped without any SQL. For example, header "a,b,c" (UBound 2) rejects
                ' "1,2".
                If UBound(tt) <> UBound(tmp) Then
                    vErrMsg = _T("行號:") & pvRecCount & _T("欄位數不符,") & vRow
                    WriteLog(vErrMsg)
                    pvErrCount = pvErrCount + 1
                    Continue Do
                Else
                    For i = 0 To UBound(tt)
                        ' An empty cell becomes NULL. A cell starting with # has every # turned
                        ' into a single quote, so "1,,#x#" becomes "1,NULL,'x'". Other cells are
                        ' inserted exactly as written.
                        If Len(tt(i)) < 1 Then tt(i) = "NULL"
                        If Left(tt(i), 1) = "#" Then  '有逗點的資料以#號分隔
                            tt(i) = Replace(tt(i), "#", "'", , , CompareMethod.Text)
                        End If
                        If i = 0 Then vColumn = tt(0) Else vColumn = vColumn & "," & tt(i)
                    Next i


                    vSQL = "INSERT INTO " & psTable & " ( " & vFieldCode & " )  Values ( " & vColumn & " ) "
                End If
                ' A failing insert logs the source line, the SQL and the error text, increments
                ' pvErrCount, and the loop moves on to the next line.
                Try
                    pCnt.Execute(vSQL)
                Catch ex As Exception
                    WriteLog(vRow)
                    WriteLog(vSQL)
                    If ex.Message <> "" Then WriteLog(ex.Message)
                    pvErrCount = pvErrCount + 1
                End Try
            Loop
            fp1.Close()
            Return True
        Catch ex As Exception
            WriteErr(ex, "bmADODB.LoadText2DB")
            If fp1 IsNot Nothing Then fp1.Close()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Holds one ID_Right row. SetRight fills only RFlag and the five action flags, so GrpID,
    ''' UserID and ProgID stay Nothing there.
    ''' </summary>
    Structure GrpUserRight
        Dim GrpID As String
        Dim UserID As String
        Dim ProgID As String
        Dim RFlag As String
        Dim AFlag As String
        Dim DFlag As String
        Dim UFlag As String
        Dim QFlag As String
        Dim PFlag As String
    End Structure

End Module
