' Implements IConnection by sending each database request as a text command over a new TCP
' connection to a remote server and parsing its ETX-terminated reply. Open must succeed first: it
' logs in with the password and learns the server's version, text encoding, session ID and
' database type, and SetDBType then picks the dialect strings used by QuotDate and GetNewRNo. The
' data methods build a command with the nested RMCommand builders and hand it to ExecCmd, which
' sends it, reads the reply and fills ReturnCode, Count and ResponseData; Execute turns that into
' an RMRST. Option Compare Text makes the string comparisons here case-insensitive, including
' return codes and database type names.
Option Compare Text
Imports System.Text
Imports System.IO
Imports System.Net.Sockets

Public Class RMDB
    Implements IConnection

    Private msCntStr As String = ""
    Public Property SQL As String = ""
    ''' <summary>
    ''' Dialect strings filled by SetDBType: the date delimiter used by QuotDate, the current-time
    ''' expression and the last-identity query used by GetNewRNo.
    ''' </summary>
    Private msQuotChar As String = ""
    Private msGetDateString As String = ""
    Private msGetNewRNo As String = ""
    Private msErrorMessage As String = ""
    ''' <summary>
    ''' Set by Open from the login reply; Unknow when the server names a type not matched there.
    ''' </summary>
    Private mType As DBType
    Private _param As ParamList
    ''' <summary>
    ''' ETX byte that ends every message in both directions.
    ''' </summary>
    Const ENDCHAR As Byte = 3
    ''' <summary>
    ''' Set by Open from the login reply and used by ExecCmd to encode and decode; it is False until
    ''' then, so the login command itself goes out in the ANSI code page.
    ''' </summary>
    Private _UTF8Mode As Boolean = False
    Public ReadOnly Property ErrorMessage As String
        Get
            Return msErrorMessage
        End Get
    End Property

    ''' <summary>
    ''' Only parses the connection string; no connection is made here. CmdLens is clamped to at
    ''' least 6 because the builders pad with CommandLens - 6 zeros and a negative count would
    ''' throw; being Shared, the value applies to all instances.
    ''' </summary>
    Public Sub New(ByVal psConnectionString As String)
        msCntStr = psConnectionString
        _param = New ParamList(psConnectionString)
        RMCommand.CommandLens = ValFS(_param("CmdLens"))
        If RMCommand.CommandLens < 6 Then RMCommand.CommandLens = 6

    End Sub
    Private _RMVersion As String
    Public ReadOnly Property RMVersion As String
        Get
            Return _RMVersion
        End Get
    End Property
    Public Property CommandLens As Integer
        Get
            Return RMCommand.CommandLens
        End Get
        Set(value As Integer)
            ' Same lower bound as the constructor, for the same padding reason.
            If value < 6 Then value = 6
            RMCommand.CommandLens = value
        End Set
    End Property

    ''' <summary>
    ''' An empty psConnectionString reuses the parameters from the constructor; piCommandTimeOut is
    ''' in seconds and 0 sets no receive timeout.
    ''' </summary>
    Public Function Open(Optional ByVal psConnectionString As String = "",
                         Optional ByVal piCommandTimeOut As Integer = 0) As Boolean
        Dim lsDBType As String
        If psConnectionString <> "" Then
            _param = New ParamList(psConnectionString)
            msCntStr = psConnectionString
        End If
        msHost = _param("host")
        miPort = ValFS(_param("Port"))
        ' CommandLens is Shared, so it applies to every RMDB instance. The login command is built
        ' with "APHQ", and the ID the server returns replaces it for this instance's later commands.
        RMCommand.APID = "APHQ"
        msAPID = "APHQ"
        miCmdTimeOut = piCommandTimeOut
        If msHost = "" OrElse miPort = 0 Then
            msErrorMessage = _T("未設定主機IP", "")
            Return False
        End If
        Dim lsP As String = _param("Password")
        Dim lCmd As RMCommand = RMCommand.GetCNTCommand(lsP)
        If Not ExecCmd(lCmd) Then Return False
        ' A login reply with a code other than "00" returns False without setting ErrorMessage.
        If lCmd.ReturnCode <> "00" Then Return False
        ' The login reply is read by position: characters 1-4 the version, 5 the UTF-8 flag, 6-9
        ' the session ID, the rest the database type; for example "VVVVYABCDPGSQL" gives UTF-8
        ' mode, ID "ABCD" and DBType.Postgres.
        _RMVersion = Mid(lCmd.ResponseData, 1, 4)
        Dim lsYN As String = Mid(lCmd.ResponseData, 5, 1)
        If lsYN = "Y" Then
            _UTF8Mode = True
        Else
            _UTF8Mode = False
        End If
        RMCommand.APID = Mid(lCmd.ResponseData, 6, 4)
        msAPID = RMCommand.APID
        lsDBType = Mid(lCmd.ResponseData, 10)
        '    SQLite
        '    MSSQL
        '    Oracle
        '    Postgres
        '    Access
        Select Case lsDBType
            Case "MSSQL"
                mType = DBType.MSSQL
            Case "MDB"
                mType = DBType.Access
            Case "PGSQL"
                mType = DBType.Postgres
            ' Unrecognised names fall to Unknow, which SetDBType treats with the same strings as
            ' MSSQL.
            Case Else
                mType = DBType.Unknow
        End Select

        ' Must follow the type detection so the dialect strings match the server's database.
        SetDBType()
        Return True
    End Function
    ''' <summary>
    ''' Connection settings written by Open and read by ExecCmd on every request.
    ''' </summary>
    Private msHost As String = ""
    Private miPort As Integer = 0
    Private msAPID As String = "APHQ"
    Private miCmdTimeOut As Integer = 0

    ''' <summary>
    ''' Handles one request per TCP connection: connect, write the text plus ETX, read until ETX,
    ''' close, then parse. ReturnCode is preset to "99", so any failure that stops before parsing
    ''' leaves that code for callers that check only ReturnCode. Returns True only when an ETX was
    ''' received.
    ''' </summary>
    Private Function ExecCmd(ByRef pCommand As RMCommand) As Boolean
        Dim lCnt As New TcpClient
        Dim liReadLens As Integer
        Dim lDone As Boolean
        pCommand.ReturnCode = "99"

        Try
            lCnt.Connect(msHost, miPort)
        Catch ex As Exception
            msErrorMessage = _T("連線失敗", "")
            Return False
        End Try
        lCnt.NoDelay = False
        ' The timeout is given in seconds and ReceiveTimeout takes milliseconds.
        If miCmdTimeOut > 0 Then lCnt.ReceiveTimeout = miCmdTimeOut * 1000
        DoEvents()

        Dim ASCIICode() As Byte
        Dim baMsg As Byte()
        ' Commands are built with the Shared APID; its leading characters are replaced here with
        ' this instance's own ID from its login.
        pCommand.Text = msAPID & Mid(pCommand.Text, Len(RMCommand.APID) + 1)
        Dim lsMsg As String = pCommand.Text
        ' In UTF-8 mode the text is encoded directly as UTF-8; otherwise the system ANSI code page
        ' is used.
        If _UTF8Mode Then
            ASCIICode = Text.Encoding.UTF8.GetBytes(lsMsg)
        Else
            ASCIICode = Text.Encoding.Convert(Text.Encoding.Default, Text.Encoding.Default, Text.Encoding.Default.GetBytes(lsMsg))
        End If

        baMsg = New Byte(-1) {}
        ' A VB upper bound of Length gives Length + 1 slots, the last one for ETX; 20 text bytes
        ' make a 21-byte message with byte 20 set to 3.
        baMsg = New Byte(ASCIICode.Length) {}
        Buffer.BlockCopy(ASCIICode, 0, baMsg, 0, ASCIICode.Length)
        baMsg(ASCIICode.Length) = ENDCHAR

        Dim lstm As NetworkStream = lCnt.GetStream
        Try
            lstm.Write(baMsg, 0, baMsg.Length)
        Catch ex As Exception
            msErrorMessage = _T("連線失敗", "")
            lstm.Close()
            lCnt.Close()
            Return False
        End Try
        Dim lbaRead() As Byte
        Dim iTotalReads As Integer = 0

        lbaRead = New Byte(-1) {}
        lDone = False
        ' The loop ends when a chunk contains an ETX byte, the server closes the connection or a
        ' read throws. Each read blocks until data arrives.
        Do
            ' A fresh buffer each pass leaves its unread tail as zeros, so IndexOf can only find
            ' an ETX among the bytes just read.
            Dim lba(1024) As Byte
            Try
                liReadLens = lstm.Read(lba, 0, lba.Length)
                ' The server closing before an ETX leaves lDone False, so the call returns False
                ' with ReturnCode "99".
                If liReadLens = 0 Then Exit Do
                If liReadLens > 0 Then
                    ' Any bytes after the ETX in the same chunk are discarded.
                    Dim liETXID As Integer = Array.IndexOf(Of Byte)(lba, ENDCHAR)
                    If liETXID >= 0 Then
                        '//Hit the ETX(=3)
                        If iTotalReads = 0 Then
                            ' lbaRead is kept one byte longer than iTotalReads; the spare last
                            ' slot is overwritten by the next chunk and dropped at decoding by
                            ' Length - 1. For example, 1025 bytes without ETX give length 1026; a
                            ' next chunk with ETX at index 7 resizes to 1033, copies 7 bytes at
                            ' offset 1025, and 1032 bytes are decoded.
                            lbaRead = New Byte(liETXID) {}
                            Buffer.BlockCopy(lba, 0, lbaRead, 0, liETXID)
                        Else
                            ReDim Preserve lbaRead(iTotalReads + liETXID)
                            Buffer.BlockCopy(lba, 0, lbaRead, iTotalReads, liETXID)
                        End If
                        iTotalReads += liETXID
                        WriteLog("baMsg.Len=>" & lbaRead.Length, gLOGFile)
                        ' The log decodes as UTF-8 whatever the session's mode.
                        WriteLog("baMsg=>" & Encoding.UTF8.GetString(lbaRead, 0, lbaRead.Length), gLOGFile)
                        lDone = True
                    Else

                        If iTotalReads = 0 Then
                            lbaRead = New Byte(liReadLens) {}
                            Buffer.BlockCopy(lba, 0, lbaRead, 0, liReadLens)
                        Else
                            ReDim Preserve lbaRead(iTotalReads + liReadLens)
                            Buffer.BlockCopy(lba, 0, lbaRead, iTotalReads, liReadLens)
                        End If
                        iTotalReads += liReadLens
                        WriteLog(":Read Bytes:" & iTotalReads, gLOGFile)
                    End If

                End If
            Catch ex As Exception
                ' A read error, including a receive timeout, ends the loop the same way as a
                ' closed connection.
                WriteErr(ex, "DoLoop=>Client Data Error.", gERRFile)
                Exit Do
            End Try
        Loop Until lDone
        ' Errors while closing are ignored so the received reply is still parsed.
        Try
            lstm.Close()
            lstm.Dispose()
            lCnt.Close()
            DoEvents()
        Catch ex As Exception
        End Try

        If lDone Then
            Dim lsCmdResult As String = ""
            If _UTF8Mode Then
                lsCmdResult = Text.Encoding.UTF8.GetString(lbaRead, 0, lbaRead.Length - 1)
            Else
                lsCmdResult = Text.Encoding.Default.GetString(lbaRead, 0, lbaRead.Length - 1)
            End If
            ' The reply repeats the ID and the padded command name before the fields; with
            ' CommandLens 10, characters 1-4 are the ID, 5-14 the command, 15-16 ReturnCode, 17-22
            ' Count and 23 onward ResponseData.
            pCommand.ReturnCode = Mid(lsCmdResult, 5 + CommandLens, 2)
            pCommand.Count = ValFS(Mid(lsCmdResult, 7 + CommandLens, 6))
            pCommand.ResponseData = Mid(lsCmdResult, 13 + CommandLens)
        End If

        Return lDone
    End Function
    Public ReadOnly Property ConnectionString As String
        Get
            Return msCntStr
        End Get
    End Property
    ''' <summary>
    ''' Chooses, per mType, the current-time expression, the date delimiter and the last-identity
    ''' query; Open calls it after the type is known.
    ''' </summary>
    Public Sub SetDBType()
        Select Case mType
            Case DBType.SQLite
                msGetDateString = "strftime('%Y-%m-%d %H:%M:%S' , 'now', 'localtime')"
                msQuotChar = "'"
                msGetNewRNo = " SELECT last_insert_rowid() AS NewRNo "
            Case DBType.MSSQL
                msGetDateString = "getDate()"
                msQuotChar = "'"
                msGetNewRNo = " SELECT @@IDENTITY AS 'NewRNo' "

            Case DBType.Oracle
                msGetDateString = "SYSDATE"
                msQuotChar = "TO_DATE"
                msGetNewRNo = " SELECT @@IDENTITY AS 'NewRNo' "
            Case DBType.Postgres
                msGetDateString = "now()"
                msQuotChar = "'"
                msGetNewRNo = " SELECT lastVal() AS NewRNo "

            Case DBType.Access
                msGetDateString = "now()"
                msQuotChar = "#"
                msGetNewRNo = " SELECT @@IDENTITY AS 'NewRNo' "

            Case Else
                msGetDateString = "getDate()"
                msQuotChar = "'"
                msGetNewRNo = " SELECT @@IDENTITY AS 'NewRNo' "
        End Select
    End Sub
    Public ReadOnly Property Dscp As DBType
        Get
            Return mType
        End Get
    End Property
    Public ReadOnly Property GetDateString As String
        Get
            Return msGetDateString
        End Get
    End Property
    ''' <summary>
    ''' Input that is not a date after trimming yields the bare SQL word null; otherwise the text is
    ''' wrapped in the dialect delimiter, # on Access and ' on MSSQL or Postgres.
    ''' </summary>
    Public Function QuotDate(ByVal psDate As String) As String
        'SQLite的日期走字串比較,否則格式要一樣,不然沒辦法比較
        Dim lsDateStr As String = psDate.Trim
        If Not bmBase.IsDate(lsDateStr) Then Return "null"
        Return msQuotChar & lsDateStr & msQuotChar
    End Function

    ''' <summary>
    ''' Sends GETNUM with "code|noBy" and expects a reply of "number|text". ExecCmd's result is not
    ''' checked, but a failed exchange keeps ReturnCode "99" and so returns False.
    ''' </summary>
    Public Function GetNextXXNo(ByVal psNoCode As String, ByVal psNoBy As String,
                                ByRef piNoNext As Integer, ByRef psNoStr As String) As Boolean
        Dim lCmd As RMCommand = RMCommand.GetNewNoCommand(psNoCode, psNoBy)
        ExecCmd(lCmd)
        If lCmd.ReturnCode <> "00" Then
            WriteLog(lCmd.ResponseData)
            Return False
        End If
        Dim lsaData() As String = Split(lCmd.ResponseData, "|")
        piNoNext = ValFS(lsaData(0))
        psNoStr = lsaData(1)
        Return True
    End Function

    ''' <summary>
    ''' Runs psSQL, or the SQL property when psSQL is empty. piRecAffected becomes 0 when the
    ''' exchange fails, because Count is then never set.
    ''' </summary>
    Public Function Execute(Optional ByVal psSQL As String = "",
                            Optional ByRef piRecAffected As Integer = 0) As IRecordSetBase Implements IConnection.Execute
        Dim lsSQL As String = ""
        If psSQL <> "" Then
            lsSQL = psSQL
        Else
            lsSQL = SQL
        End If
        Dim lCmd As RMCommand = RMCommand.GetSQLCommand(lsSQL)

        ExecCmd(lCmd)
        piRecAffected = lCmd.Count
        ' In debug mode the raw reply replaces the previous dump file.
        If CheckDebugMode() Then
            If FileExists("d:\RMDB.txt") Then File.Delete("d:\RMDB.txt")
            bmBase.WriteText(lCmd.ResponseData, "d:\RMDB.txt", Nothing)
        End If
        Dim loRst As RMRST = Nothing
        ' Server or transport errors come back as an RMRST carrying the code and the server's text
        ' rather than as an exception.
        If lCmd.ReturnCode <> "00" Then
            loRst = New RMRST
            loRst.ReturnCode = lCmd.ReturnCode
            loRst.Message = lCmd.ResponseData
            Return loRst
        End If
        ' IsSelectSQL was decided by GetSQLCommand from the statement's first six characters.
        If lCmd.IsSelectSQL Then
            loRst = New RMRST(lCmd.ResponseData)
        Else
            loRst = New RMRST
            loRst.RecordCount = lCmd.Count
        End If
        loRst.ReturnCode = lCmd.ReturnCode
        Return loRst
    End Function

    ''' <summary>
    ''' As the default property, conn("ID") reads xxparam; psDefValue is returned when the ID is
    ''' missing or its value is blank.
    ''' </summary>
    Default Public ReadOnly Property Param(ByVal psParamID As String, Optional ByVal psDefValue As String = "") As String
        Get
            Dim lsValue As String = ""
            If Not GetParamValue(psParamID, lsValue) Then lsValue = psDefValue
            Return lsValue
        End Get
    End Property

    Public Function GetParamValue(ByVal psParamID As String, ByRef psParamValue As String) As Boolean
        Dim lsID As String = psParamID.Trim
        If lsID = "" Then Return False
        Dim lsSQL As String = "select paramvalue from xxparam "
        ' Postgres compares text case-sensitively, so both sides are upper-cased; the other types
        ' get a plain comparison.
        If mType = DBType.Postgres Then
            lsSQL &= " WHERE upper(ParamID) = " & QuotStr(lsID.ToUpper, False)
        Else
            lsSQL &= " WHERE ParamID = " & QuotStr(lsID, False)
        End If
        Dim lrst As RMRST = Execute(lsSQL)
        If lrst.EOF Then
            psParamValue = ""
            Return False
        Else
            psParamValue = lrst(0)
            ' A stored empty value counts as not found, so Param falls back to its default.
            If psParamValue = "" Then Return False
        End If
        Return True
    End Function

    Public Sub WriteAPLog(ByVal psProgID As String, ByVal psActionID As String,
                          ByVal psLogMsg As String, Optional ByVal psRemark As String = "")
    End Sub

    ''' <summary>
    ''' True only when the server answers "00"; server errors arrive through ReturnCode, so the
    ''' Catch covers only exceptions raised on this side.
    ''' </summary>
    Public Function DelByKey(ByVal psTableName As String, ByVal psKeyField As String,
                             ByVal psKey As String) As Boolean
        Dim lsSQL As String = "DELETE From " & psTableName
        If mType = DBType.Postgres Then
            lsSQL &= " WHERE upper(" & psKeyField & ") = " & QuotStr(psKey.ToUpper, False)
        Else
            lsSQL &= " WHERE " & psKeyField & " = " & QuotStr(psKey, False)
        End If
        Try
            Dim lRst As RMRST = Execute(lsSQL)
            If lRst.ReturnCode <> "00" Then Return False
            Return True
        Catch ex As Exception
            WriteErr(ex, "DelByKey", lsSQL)
        End Try
        Return False

    End Function
    Public Function DelByRNo(ByVal psTableName As String, ByVal piRNo As Long) As Boolean
        Dim lsSQL As String = "DELETE From " & psTableName
        ' The record number is appended as a number, without quotes.
        lsSQL &= " WHERE rno = " & piRNo
        Try
            Dim lRst As RMRST = Execute(lsSQL)
            If lRst.ReturnCode <> "00" Then Return False
            Return True
        Catch ex As Exception
            WriteErr(ex, "DelByRNo", lsSQL)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Returns Execute's result, which reports server errors through its ReturnCode; Nothing comes
    ''' back only when an exception is caught.
    ''' </summary>
    Public Function GetRecByRNo(ByVal psTableName As String, ByVal piRNo As Long) As RMRST
        Dim lsSQL As String = "select *  From " & psTableName
        lsSQL &= " WHERE rno = " & piRNo
        Try
            Return Execute(lsSQL)
        Catch ex As Exception
            WriteErr(ex, "DelByRNo", lsSQL)
        End Try
        Return Nothing
    End Function
    Public Function WriteText(ByVal psSQL As String, ByVal psFileName As String,
                              Optional ByVal pEncoding As System.Text.Encoding = Nothing) As Boolean
        ' Blank SQL or an EOF result returns False without creating the file; the encoding
        ' defaults to the ANSI code page and fields are comma-separated.
        If psSQL.Trim = "" Then Return False

        Dim lRst As RMRST = Execute(psSQL)

        If lRst.EOF Then Return False
        If pEncoding Is Nothing Then pEncoding = Text.Encoding.Default
        Return lRst.WriteToFile(psFileName, pEncoding, "", False, True, ",")
    End Function

    ''' <summary>
    ''' Sends EXISTS with only the table name; a reply Count above zero means it exists, and a
    ''' failed exchange returns False.
    ''' </summary>
    Public Function TableExists(ByVal psTableName As String) As Boolean
        psTableName = Trim(psTableName)
        If psTableName = "" Then Return False
        Dim lCmd As RMCommand = RMCommand.GetExistCommand(psTableName, "", "")
        If Not ExecCmd(lCmd) Then Return False
        If lCmd.Count > 0 Then Return True
        Return False

    End Function
    Public Function FieldExists(ByVal psTableName As String, ByVal psFieldName As String) As Boolean
        psTableName = Trim(psTableName)
        If psTableName = "" Then Return False
        psFieldName = Trim(psFieldName)
        If psFieldName = "" Then Return False

        ' Sends EXISTS with "table,field".
        Dim lCmd As RMCommand = RMCommand.GetExistCommand(psTableName, psFieldName, "")
        If Not ExecCmd(lCmd) Then Return False
        If lCmd.Count > 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Runs the dialect's last-identity query from SetDBType and returns 0 when it yields no row.
    ''' </summary>
    Public Function GetNewRNo() As Long
        Dim lRst As RMRST = Execute(msGetNewRNo)
        If lRst.EOF Then Return 0
        Return ValFS(lRst(0))

    End Function

    Public Function DataExists(ByVal psTableName As String, ByVal psKey As String, ByVal psValue As String) As Boolean
        psTableName = Trim(psTableName)
        If psTableName = "" Then Return False
        psKey = Trim(psKey)
        If psKey = "" Then Return False
        ' Sends EXISTS with "table,field,value"; psValue may be blank, in which case only
        ' "table,field" is sent.
        Dim lCmd As RMCommand = RMCommand.GetExistCommand(psTableName, psKey, psValue)
        If Not ExecCmd(lCmd) Then Return False
        If lCmd.Count > 0 Then Return True
        Return False
    End Function

    Public Function GetCode(ByVal psCodeType As String, ByVal psCode As String,
                            Optional ByRef psDscp As String = "",
                            Optional ByRef psProgCode As String = "",
                            Optional ByRef psRemark As String = "") As Boolean
        ' Overwrites the public SQL property, so a statement left there for a later Execute() is
        ' replaced.
        SQL = "Select *  from xxCODE "
        If mType = DBType.Postgres Then
            SQL &= " WHERE upper(CodeType) = " & QuotStr(psCodeType.ToUpper, False)
            SQL &= "   AND upper(Code) = " & QuotStr(psCode.ToUpper, False)
        Else
            SQL &= " WHERE CodeType = " & QuotStr(psCodeType, False)
            SQL &= "   AND Code = " & QuotStr(psCode, False)
        End If
        Dim lRST As RMRST = Execute(SQL)
        If lRST.EOF Then Return False
        psDscp = lRST("Dscp")
        psProgCode = lRST("ProgCode")
        psRemark = lRST("Remark")
        Return True

    End Function
    Public ReadOnly Property CodeDscp(ByVal psCodeType As String, ByVal psCode As String) As String
        Get
            Dim lsDscp As String = ""
            ' Returns "" when the code is not found.
            If Not GetCode(psCodeType, psCode, lsDscp) Then lsDscp = ""
            Return lsDscp
        End Get
    End Property
    ''' <summary>
    ''' Builds command text as APID (4 characters), a 6-character verb, CommandLens - 6 zeros, a
    ''' 2-character flag and the payload; APID and CommandLens are Shared across all RMDB instances.
    ''' </summary>
    Private Class RMCommand
        Public Property Text As String
        Public Property ReturnCode As String
        Public Property ResponseData As String
        Public Property Count As Integer
        Public Shared Property APID As String
        Public Property IsSelectSQL As Boolean
        Public Shared Property CommandLens As Integer

        ''' <summary>
        ''' 檢查資料是否存在, Key為空直接傳回最後的一筆記錄
        ''' </summary>
        Public Shared Function GetExistCommand(ByVal psTableName As String,
                                               ByVal psFieldName As String,
                                               ByVal psKey As String) As RMCommand
            Dim lsCommand As String = APID & "EXISTS"
            ' With CommandLens 10 and APID "APHQ", checking table T gives "APHQEXISTS000000T".
            lsCommand &= New String("0"c, CommandLens - 6) & "00" & psTableName

            If psFieldName <> "" Then lsCommand &= "," & psFieldName
            If psKey <> "" Then lsCommand &= "," & psKey
            Return New RMCommand(lsCommand)

        End Function
        Public Shared Function GetNewNoCommand(ByVal psCode As String, ByVal psNoBy As String) As RMCommand

            Dim lsCommand As String = APID & "GETNUM"
            lsCommand &= New String("0"c, CommandLens - 6) & "00" & psCode & "|" & psNoBy
            Return New RMCommand(lsCommand)
        End Function
        Public Shared Function GetCNTCommand(ByVal psPassword As String) As RMCommand

            Dim lsCommand As String = APID & "TCPCNT"
            lsCommand &= New String("0"c, CommandLens - 6) & "00" & psPassword
            Return New RMCommand(lsCommand)
        End Function
        Public Shared Function GetSQLCommand(ByVal psSQL As String) As RMCommand
            Dim lisSelectSQL As Boolean = False
            psSQL = psSQL.Trim
            ' Trimming first keeps leading whitespace from hiding SELECT; queries get verb
            ' "Select" and flag "01", all other statements "Server" and "00".
            If LeftFS(psSQL, 6).ToUpper = "SELECT" Then
                psSQL = "Select" & New String("0"c, CommandLens - 6) & "01" & psSQL
                lisSelectSQL = True
            Else
                psSQL = "Server" & New String("0"c, CommandLens - 6) & "00" & psSQL
            End If
            ' The ID goes in front last; ExecCmd later swaps it for the instance's own.
            psSQL = APID & psSQL
            Dim lsCmd As New RMCommand(psSQL)
            lsCmd.IsSelectSQL = lisSelectSQL

            Return lsCmd
        End Function
        Public Sub New(ByVal psCommand As String)
            Text = psCommand
        End Sub
    End Class

End Class
