' Bundles serial-printer, COM-port, bit, string, FTP, rounding and TCP helpers for the module. The
' serial and FTP routines share one pattern: open a handle, check each step's result, record a
' message, then jump to an exit label that closes the handle and returns a Boolean. FTP settings
' come from GetSetting registry entries, and SendFTP and GetFTP do the actual transfers through
' WinINet calls. The socket routines expect the caller to connect a TcpClient with SockConnect
' first and then pass its NetworkStream to SockSendRecv or SockSendData. Option Compare Text makes
' string =, InStr and Select Case comparisons case-insensitive, so "com3" passes the "COM" checks.
Option Compare Text

Imports System
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Text
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

Partial Module bmBase
#Region "// EPSON TM-U220B 斷電線"
    ''' <summary>
    ''' Returns True only when the printer answers with a status byte whose bit 1 is set and bit 3
    ''' is clear; psErrMsg gets the reason otherwise, and the port is closed on every path,
    ''' including errors routed through ErrH.
    ''' </summary>
    Public Function EpsonPrinterStatus(psComPort As String, Optional ByRef psErrMsg As String = "") As Boolean

        On Error GoTo ErrH:

        Dim vMsg As String = ""
        Dim vRtn As Boolean = False
        ' Only the first three characters are checked here, so "COM1", "LPT2" or "com5" pass, and
        ' anything else returns False before a port is opened.
        If UCase(Mid(psComPort, 1, 3)) <> "COM" And UCase(Mid(psComPort, 1, 3)) <> "LPT" Then
            vMsg = _T("Only COM/LPT port supported:" & psComPort, "")
            GoTo ExitH:
        End If

        DoEvents()

        Dim vHandle As New IntPtr
        If PortOpen(psComPort, vHandle, 9600, 0, 1000, 8) = False Then
            vMsg = _T("Open error: " & psComPort, "")
            GoTo ExitH:
        End If

        Dim vCh As String
        Dim vRespond As String = ""
        Dim data As Byte() = New Byte(3) {}
        Dim vBA As BitArray

        ' ESC @ is the ESC/POS initialise command, sent first so the status query is not mixed
        ' with pending print data; the 0.1 second pause gives the printer time to process it.
        vCh = Chr(&H1B) + "@"
        PortPut(vHandle, vCh)

        Pause(0.1)

        ' DLE EOT 2 asks the printer for a real-time status byte; only data(0) of the reply buffer
        ' is decoded below.
        vCh = Chr(&H10) & Chr(&H4) & Chr(&H2)
        PortPut(vHandle, vCh)

        PortRead(vHandle, data, 3, 0)

        ' BitArray numbers bits from the least significant, so Get(1) is the &H02 bit and Get(4)
        ' the &H10 bit of the reply.
        Dim s() As Byte = {data(0)}
        vBA = New BitArray(s)

        ' A byte with both bit 1 and bit 4 clear, such as the zero left in the buffer when nothing
        ' arrives, is reported as no response.
        If vBA.Get(1) = False And vBA.Get(4) = False Then
            vMsg = _T("No Response", "")
            GoTo ExitH
        End If

        ' Example: a reply of &H12 (bits 1 and 4) returns True, while &H1A also has bit 3 set and
        ' gives "OFF-Line"; a byte with only bit 4 set returns False with an empty message.
        If vBA.Get(1) = True Then
            If vBA.Get(3) = True Then
                vMsg = _T("OFF-Line", "")
            Else
                vRtn = True
            End If
        End If

' Reached on success, on every early exit and from ErrH, so psErrMsg and PortClose run once for
' all outcomes.
ExitH:
        On Error Resume Next
        psErrMsg = vMsg
        PortClose(vHandle)
        Return vRtn

ErrH:
        ErrorSave("EpsonPrinterStatus", "") : GoTo ExitH
        Resume Next

    End Function

#End Region

#Region "// 帳務系統 - 指定 COM - 重設 (回封通訊用)"
    ''' <summary>
    ''' Reconfigures a COM port by running the Windows MODE command; returns True once the command
    ''' is handed to StartDoc, without looking at what the command itself reports.
    ''' </summary>
    Public Function ResetComPort(pvPort As String, Optional piBaudRate As Integer = 9600) As Boolean
        On Error Resume Next

        Dim vRtn As Boolean = False

        ' With Option Compare Text, "com4" matches "COM" here; LPT or other names are logged and
        ' rejected.
        Select Case Left(pvPort, 3)
            Case "COM"
            Case Else
                Dim vMsg As String = "(ResetComPort)只能重設COM通訊埠"
                WriteLog(vMsg)
                Return vRtn
        End Select

        ' The stricter pattern allows only COM followed by digits and an optional colon, e.g.
        ' "COM3" or "com12:", so nothing else from pvPort reaches the shell command line.
        If Not Regex.IsMatch(pvPort, "^COM[0-9]+:?$", RegexOptions.IgnoreCase) Then
            WriteLog("(ResetComPort)只能重設COM通訊埠")
            Return vRtn
        End If

        ' For "COM3" at the default rate this builds "CMD /C MODE COM3 9600,n,8,1", meaning no
        ' parity, 8 data bits and 1 stop bit.
        Dim vCMD As String = "CMD /C MODE " & pvPort & " " & piBaudRate & ",n,8,1 "
        StartDoc(vCMD, 0)
        vRtn = True

        Return vRtn
    End Function
#End Region

#Region "// 取二進位旗號"
    ''' <summary>
    ''' Returns 1 or 0 for bit piPos of a byte, counted from the least significant bit, and -1 when
    ''' piPos is outside 0 to 7; e.g. GetBit(&amp;H05, 2) gives 1.
    ''' </summary>
    Public Function GetBit(pbtInput As Byte, piPos As Integer) As Integer
        On Error GoTo ErrH:

        Dim vRtn As Integer = -1
        ' Out-of-range positions skip the lookup and leave vRtn at -1.
        If piPos < 0 Or piPos > 7 Then GoTo ExitH:

        Dim s() As Byte = {pbtInput}
        Dim vBA As New BitArray(s)
        If vBA.Get(piPos) = True Then
            vRtn = 1
        Else
            vRtn = 0
        End If

ExitH:
        On Error Resume Next
        Return vRtn

ErrH:
        ErrorSave("GetBit", "") : GoTo ExitH
        Resume Next

    End Function

    ''' <summary>
    ''' Integer overload that reports success through its Boolean result and the bit through piBit;
    ''' piBit is left untouched when piPos is outside 0 to 7, even though the input can hold more
    ''' bits.
    ''' </summary>
    Public Function GetBit(piInput As Integer, piPos As Integer, ByRef piBit As Integer) As Boolean

        On Error GoTo ErrH:

        Dim vRtn As Boolean = False
        If piPos < 0 Or piPos > 7 Then GoTo ExitH:

        ' The bit is found arithmetically: for piInput 13 and piPos 2, 13 / 4 = 3.25, Int gives 3,
        ' and 3 Mod 2 gives 1.
        piBit = Int(piInput / (2 ^ piPos)) Mod 2
        vRtn = True

ExitH:
        On Error Resume Next
        Return vRtn

ErrH:
        ErrorProc("GetBit") : GoTo ExitH
        Resume Next

    End Function

#End Region

#Region "// 字串處理 - SplitEx"
    ''' <summary>
    ''' Splits InString on Delimiter like Split, but can keep delimiters inside GroupChar pairs,
    ''' treat Escape followed by Delimiter as literal text, and collapse repeated delimiters. It
    ''' works by swapping protected delimiters for characters not present in the string, splitting,
    ''' then swapping them back.
    ''' </summary>
    Public Function SplitEx(ByVal _
                            InString As String, ByVal _
                            Delimiter As String, Optional ByVal _
                            GroupChar As String = Nothing, Optional ByVal _
                            IgnoreConsecutiveDelimiters As Boolean = False, Optional ByVal _
                            Escape As String = Nothing, Optional ByVal _
                            RemoveEscape As Boolean = True, Optional ByVal _
                            DeleteGroupCharacters As Boolean = False) As String()
'---------------------------------------------------------------------------------------
'   參數：
'       InString                來源字串
'       Delimiter               分隔字串
'       GroupChar               群組字串
'       IgnoreConsecutiveDelimiters
'       Escape
'       RemoveEscape
'       DeleteGroupCharacters   移除群組字串
'---------------------------------------------------------------------------------------
        Dim ReservedWord As String
        Dim EscapeChar As String = ""
        Dim Temp(-1) As String
        Dim Done As Boolean

        On Error Resume Next

        Dim InQuotes As Boolean
        Dim ChrIndex As Long, Compare As Long
        Dim s As String

        ' In VB an empty string also compares equal to Nothing, so both "" and Nothing return an
        ' empty array.
        If InString = Nothing Then
            SplitEx = Temp
            Exit Function
        End If

        ' With an empty delimiter, Split returns a single element holding the whole string.
        If Len(Delimiter) = 0 Then
            SplitEx = Split(InString, "")
            Exit Function
        End If

        s = InString
        ChrIndex = 1
        Done = False
        '---------------------------------------------------------------------------------------
        '   找出替換字串
        '---------------------------------------------------------------------------------------
        Do While Not Done
            ' Searches character codes upward from 1 for one that is not the delimiter and does
            ' not occur in the string, to serve as the placeholder for protected delimiters.
            If StrComp(Chr(ChrIndex), Delimiter, vbBinaryCompare) <> 0 Then
                Compare = InStr(1, s, Chr(ChrIndex), vbBinaryCompare)
                If Compare = 0 Then
                    ReservedWord = Chr(ChrIndex)
                    Done = True
                End If
            End If
            ChrIndex = ChrIndex + 1
        Loop
        ' ChrIndex has already been advanced past the code found, so the placeholder becomes the
        ' next code: if Chr(1) is absent, the loop stops with ChrIndex 2 and ReservedWord becomes
        ' Chr(2), while the escape search starts at 3.
        ReservedWord = Chr(ChrIndex)
        ChrIndex = ChrIndex + 1
        Done = False
        '---------------------------------------------------------------------------------------
        '   找出替換字串
        '---------------------------------------------------------------------------------------
        If Escape <> Nothing Then
            ' Picks a second unused code, different from the Escape text, to stand for each
            ' Escape+Delimiter pair so that Split does not cut there.
            Do While Not Done
                If StrComp(Chr(ChrIndex), Escape, vbTextCompare) <> 0 Then
                    Compare = InStr(1, s, Chr(ChrIndex), vbBinaryCompare)
                    If Compare = 0 Then
                        EscapeChar = Chr(ChrIndex)
                        Done = True
                    End If
                End If
                ChrIndex = ChrIndex + 1
            Loop
        End If
        '------------------------------------------------------------------------------------------------
        '   轉換跳脫字元
        '       1. 若有設定跳脫字元 (Escape)
        '       2. 置換跳脫字元和 "分隔字元-下逗號"  為 \~(sEscapeChar)
        '------------------------------------------------------------------------------------------------
        If Escape <> Nothing Then s = Replace(s, Escape & Delimiter, EscapeChar, 1, -1, vbTextCompare)
        '------------------------------------------------------------------------------------------------
        '   參數設為忽略分隔字元,但出現連續的分隔字元時
        '------------------------------------------------------------------------------------------------
        If IgnoreConsecutiveDelimiters Then
            '   若有連續的分隔字元
            ChrIndex = InStr(1, s, Delimiter & Delimiter, vbBinaryCompare)
            ' Replace works on non-overlapping pairs, so the loop repeats until none are left:
            ' "a,,,b" becomes "a,,b" and then "a,b", and empty fields disappear.
            Do While ChrIndex
                '   把連續的分隔字元轉成單一的分隔字元
                s = Replace(s, Delimiter & Delimiter, Delimiter, 1, -1, vbTextCompare)
                ChrIndex = InStr(1, s, Delimiter & Delimiter, vbBinaryCompare)
            Loop
        End If

        ' Grouping only protects single-character delimiters, because each position is compared
        ' one character at a time against Delimiter.
        If Len(GroupChar) > 0 Then
            '   把選定群組的分隔字元用MID函數轉換成特殊字元
            For ChrIndex = 1 To Len(s)
                ' Each occurrence of GroupChar toggles the in-group state, so with a double-quote
                ' GroupChar, a comma inside "b,c" of a,"b,c",d is swapped for the placeholder
                ' while the other commas stay.
                If Mid(s, ChrIndex, Len(GroupChar)) = GroupChar Then InQuotes = Not InQuotes
                If Mid(s, ChrIndex, 1) = Delimiter Then
                    If InQuotes Then Mid(s, ChrIndex, 1) = ReservedWord
                End If
            Next ChrIndex

        End If

        ' Split only sees the unprotected delimiters, so the example above yields three items: a,
        ' "b,c" and d.
        Temp = Split(s, Delimiter, , vbTextCompare)

        ' Each item gets its placeholders turned back into the delimiter, then optionally loses
        ' its group characters, so "b,c" becomes b,c when DeleteGroupCharacters is True.
        For ChrIndex = LBound(Temp) To UBound(Temp)
            '   恢復特殊字元為原來的分隔字元
            Temp(ChrIndex) = Replace(Temp(ChrIndex), ReservedWord, Delimiter, 1, -1, vbTextCompare)

            '   若有選刪除引號 (DeleteGroupCharacters),則以取代方式,把引號以置換成NULLL字長字串的方式刪除
            If DeleteGroupCharacters Then Temp(ChrIndex) = Replace(Temp(ChrIndex), GroupChar, Nothing, 1, -1, vbTextCompare)

            ' Escaped delimiters come back either as the bare delimiter or, when RemoveEscape is
            ' False, with the escape text still in front.
            If EscapeChar <> Nothing Then
                '   移除跳脫字元 \
                If RemoveEscape Then
                    Temp(ChrIndex) = Replace(Temp(ChrIndex), EscapeChar, Delimiter, 1, -1, vbTextCompare)
                Else
                    Temp(ChrIndex) = Replace(Temp(ChrIndex), EscapeChar, Escape & Delimiter, 1, -1, vbTextCompare)
                End If
            End If
        Next ChrIndex

        SplitEx = Temp
        Exit Function
    End Function

#End Region

#Region "// 取Html ASCII檔轉為UTF8"
    ''' <summary>
    ''' Copies an HTML file line by line from the system ANSI code page into UTF-8 and adds a
    ''' charset meta tag after the head tag; returns False if the source file is missing.
    ''' </summary>
    Public Function ConvUTF8Html(psAnsiFile As String, psUTF8File As String) As Boolean
        On Error GoTo ErrH:

        Dim vMsg As String = ""
        Dim vRtn As Boolean = False

        ' The output file is opened with append False, so it is created or emptied before the
        ' source is checked.
        Dim vOUT As New System.IO.StreamWriter(psUTF8File, False, System.Text.Encoding.UTF8)
        If FileExists(psAnsiFile) = False Then GoTo ExitH

        ' Encoding.Default is the machine's ANSI code page, so the bytes are read according to the
        ' local Windows locale.
        Dim vASCII As New System.IO.StreamReader(psAnsiFile, System.Text.Encoding.Default)

        Dim vBuf As String
        Dim vLog As String = ""
        While vASCII.EndOfStream <> True
            vBuf = vASCII.ReadLine
            vOUT.WriteLine(vBuf)

            ' The line must be exactly the head tag with nothing else on it; thanks to Option
            ' Compare Text, lowercase <head> also matches, and the meta tag is written right after
            ' it.
            If vBuf = "<HEAD>" Then
                vOUT.WriteLine("<meta charset=" & QuotStr("utf-8", False) & ">")
            End If
        End While

        vASCII.Close()
        vOUT.Close()
        vRtn = True

ExitH:
        On Error Resume Next
        If vOUT IsNot Nothing Then vOUT.Close()
        Return vRtn

ErrH:
        ErrorSave("ConvUTF8Html", "") : GoTo ExitH
        Resume Next
    End Function

#End Region

#Region "// 帳務系統 - 自動更新(下載到指定目錄)"
    ''' <summary>
    ''' Downloads every remote file matching psPattern from pvHostDir into pvLocalDir over FTP,
    ''' appending each remote name plus a comma to pvFileList. Returns True when the listing finds
    ''' nothing or every download succeeds.
    ''' </summary>
    Public Function BKFTPGet(pvLocalDir As String, psPattern As String, pvHostDir As String, ByRef pvFileList As String, ByRef pvRtnMsg As String) As Boolean
        Dim pvHostFile As String
        Dim vRtn As Boolean
        Dim vCount As Long
        Dim vPassiveMode As String
        Dim vFtpHostIP As String, vFtpUserName As String, vFtpPassword As String, vLocalDir As String

        On Error GoTo errH

        Const cDir = "BKSENDBHQ"

        ' Passive mode is read from a separate registry key, while host, user and password come
        ' from the BKSENDBHQ FTP section.
        vPassiveMode = GetSetting("BK3", "BKSendBHQ", "chkPassiveMode", "")
        ' Config
        vFtpHostIP = GetSetting(cDir, "FTP", "FtpHostIP", "")
        vFtpUserName = GetSetting(cDir, "FTP", "FtpUserName", "")
        vFtpPassword = GetSetting(cDir, "FTP", "FtpPassword", "")

        'Get Setting
        vLocalDir = GetSetting(cDir, "FTP", "SendDir", "")

        ' Access type 1 asks WinINet for a direct connection; a zero handle means the session
        ' could not be created and the function returns False.
        Dim hWndSession As Long = InternetOpen("WININET", 1, Nothing, Nothing, 0)
        If hWndSession = 0 Then
            pvRtnMsg = _T("無法開啟連線", "")
            Exit Function
        End If

        Dim nPort As Integer = INTERNET_DEFAULT_FTP_PORT
        Dim hWndConnect As Long

        ' INTERNET_FLAG_PASSIVE is passed only when the setting is exactly "Y" (or "y" under
        ' Option Compare Text); service type 1 selects FTP.
        If vPassiveMode = "Y" Then
            hWndConnect = InternetConnect(hWndSession, vFtpHostIP, nPort, vFtpUserName, vFtpPassword, 1, INTERNET_FLAG_PASSIVE, 0)
        Else
            hWndConnect = InternetConnect(hWndSession, vFtpHostIP, nPort, vFtpUserName, vFtpPassword, 1, 0, 0)
        End If
        If hWndConnect = 0 Then
            pvRtnMsg = _T("無法登入FTP", "") & ":" & vFtpHostIP & "/" & vFtpUserName
            GoTo ExitH
        End If


        ' An empty pvHostDir keeps the login directory on the server.
        If pvHostDir = "" Then
        Else
            vRtn = FtpSetCurrentDirectory(hWndConnect, pvHostDir)
            If vRtn = False Then
                pvRtnMsg = _T("無法移到上傳文件夾", "") & ":" & pvHostDir
                GoTo ExitH
            End If
        End If


        Dim hFindFirstFile As Integer = 0
        Dim hFindNextFile_RetVal As Integer = 0
        Dim lpFindFileData As New WIN32_FIND_DATA


        Dim lvFile As String

        ' The name field is refilled with MAX_PATH null characters before each find call so the
        ' API has a buffer of the full size to write into.
        lpFindFileData.cFileName = New String(Chr(0), MAX_PATH)
        hFindFirstFile = FtpFindFirstFile(hWndConnect, psPattern, lpFindFileData, 0, 0)

        ' A zero find handle is treated as no matching files and counts as success with pvFileList
        ' unchanged.
        If hFindFirstFile = 0 Then
            BKFTPGet = True
            GoTo ExitH
        End If

        vCount = 0
        lvFile = lpFindFileData.cFileName

        Do Until lvFile = ""

            ' Only the file name part is kept, so each download lands directly in pvLocalDir under
            ' its remote name.
            pvHostFile = pvLocalDir & "\" & GetFileName(lvFile)

            ' Passing False for fail-if-exists lets a download overwrite a local file of the same
            ' name; binary mode with INTERNET_FLAG_RELOAD fetches the data from the server instead
            ' of a cache.
            vRtn = FtpGetFile(hWndConnect, lvFile, pvHostFile, False, FILE_ATTRIBUTE_NORMAL, FTP_TRANSFER_TYPE_BINARY Or INTERNET_FLAG_RELOAD, 0)
            If vRtn = False Then
                pvRtnMsg = _T("無法下載檔案", "") & ":" & lvFile
                GoTo ExitH
            End If

            ' The list keeps whatever the caller passed in and ends with a comma; e.g. two files
            ' give "a.txt,b.txt,". After a failed download the files already fetched stay on disk
            ' and in the list.
            pvFileList = pvFileList & lvFile & ","

            lpFindFileData.cFileName = New String(Chr(0), MAX_PATH)
            hFindNextFile_RetVal = InternetFindNextFile(hFindFirstFile, lpFindFileData)

            If hFindNextFile_RetVal = 0 Then
                lvFile = ""
            Else
                lvFile = lpFindFileData.cFileName
            End If
        Loop

        BKFTPGet = True


ExitH:
        On Error Resume Next
        If hWndConnect Then Call InternetCloseHandle(hWndConnect)

        Exit Function
errH:
        ErrorProc("BKFTPGet") : GoTo ExitH
        Resume Next
    End Function
#End Region

#Region "帳務 - 用BK計費Ftp上傳檔案"
    ''' <summary>
    ''' Uploads one local file with the FTP settings stored under BKSENDBHQ, writes a log line on
    ''' success, and returns the error text from SendFTP in pvRtnMsg on failure.
    ''' </summary>
    Public Function BKFTPSend(pvLocalFile As String, pvRemoteFile As String, ByRef pvRtnMsg As String) As Boolean
        Dim vLocalFile As String
        Dim vRemoteFile As String
        Dim vRtnMsg As String = ""
        Dim vPassiveMode As String
        Dim vFtpHostIP As String, vFtpUserName As String, vFtpPassword As String, vLocalDir As String

        On Error GoTo errH

        Const cDir = "BKSENDBHQ"

        vPassiveMode = GetSetting("BK3", "BKSendBHQ", "chkPassiveMode", "")
        ' Config
        vFtpHostIP = GetSetting(cDir, "FTP", "FtpHostIP", "")
        vFtpUserName = GetSetting(cDir, "FTP", "FtpUserName", "")
        vFtpPassword = GetSetting(cDir, "FTP", "FtpPassword", "")

        'Get Setting
        vLocalDir = GetSetting(cDir, "FTP", "SendDir", "")
        vLocalFile = pvLocalFile
        vRemoteFile = pvRemoteFile

        ' The SendDir setting is passed as SendFTP's directory argument, which SendFTP uses as the
        ' remote directory to change into before uploading.
        If Not SendFTP(vFtpHostIP, vFtpUserName, vFtpPassword, vLocalDir, vLocalFile, vRtnMsg, vRemoteFile) Then

            pvRtnMsg = vRtnMsg
            Exit Function
        Else
            pvRtnMsg = ""
            WriteLog("上傳成功:" & vLocalFile)
        End If

        BKFTPSend = True

ExitH:
        On Error Resume Next
        Exit Function

errH:
        ErrorProc("BKFTPSend") : GoTo ExitH
        Resume Next

    End Function
#End Region

#Region "// FTP PUT - FILE"

    ''' <summary>
    ''' Uploads psFile into remote directory psDir as psRemoteFile, or under its own file name when
    ''' that is empty, and returns True only when the server's last reply contains the 226
    ''' transfer-complete code. psErrMsg is written only when there is an error message, so on
    ''' success the caller's value stays as it was.
    ''' </summary>
    Function SendFTP(psHost As String, psUser As String, psPWD As String, psDir As String, psFile As String, ByRef psErrMsg As String, Optional ByVal psRemoteFile As String = "") As Boolean
        On Error GoTo ErrH:

        '----------------------------------------------------------------------------------------------------------
        '   1.建立 InternetOpen
        '   2.建立 InternetCONNECT
        '   3. Ftp SetCurrentDirectory
        'API RETURN : NONZERO = SUCCESS
        '----------------------------------------------------------------------------------------------------------
        Dim hSession As Long
        Dim nPort As Integer
        Dim hConnect As Long
        Dim vRtn As Boolean
        Dim vRtnPut As Integer

        Dim vMsg As String = ""
        Dim vRemoteFile As String
        Dim vRtnCode As Integer

        Dim bRet As Boolean = False

        '   建立InternetOpen
        hSession = InternetOpen("WININET", 1, Nothing, Nothing, 0)

        If hSession = 0 Then
            vMsg = _T("無法開啟連線", "")
            GoTo ExitH
        End If

        '   建立 InternetConnect
        nPort = INTERNET_DEFAULT_FTP_PORT
        hConnect = InternetConnect(hSession, psHost, nPort, psUser, psPWD, 1, 0, 0)  'INTERNET_SERVICE_FTP

        If hConnect = 0 Then
            vMsg = _T("無法登入FTP", "") & ":" & psHost & "/" & psUser
            GoTo ExitH
        End If


        '   Ftp SetcurrentDirectory 利用nPort/Connect進入
        vRtn = FtpSetCurrentDirectory(hConnect, psDir)

        If vRtn = False Then
            vMsg = _T("無法移到上傳文件夾", "") & ":" & psDir
            GoTo ExitH
        End If

        '------------------------------------------------------------------------------------------------------
        '   檢查目標檔案,若不存在 退出
        '------------------------------------------------------------------------------------------------------
        If FileExists(psFile) = False Then
            vMsg = _T("檔案找不到", "") & ":" & psFile
            GoTo ExitH
        End If

        ' GetFileName keeps only the name part, so "C:\out\x.stk" is stored remotely as "x.stk".
        If psRemoteFile = "" Then
            vRemoteFile = GetFileName(psFile) '   要上傳的地點
        Else
            vRemoteFile = psRemoteFile
        End If

        '------------------------------------------------------------------------------------------------------
        ' Upload the file.
        ' dwFlags = FTP_TRANSFER_TYPE_BINARY = 檔案是二進位模式  Or
        '           INTERNET_FLAG_RELOAD     = 強制從ftpserver取所需的檔
        ' dwcontext:照抄
        '------------------------------------------------------------------------------------------------------
        Dim vErrNo As Integer
        Dim vErrT As String

        ' FtpPutFile returns zero on failure; a nonzero result is checked once more against the
        ' server reply below.
        vRtnPut = FtpPutFile(hConnect, psFile, vRemoteFile, FTP_TRANSFER_TYPE_BINARY Or INTERNET_FLAG_RELOAD, 0)

        '------------------------------------------------------------------------------------------------------
        ' 2021/01/26 檢查Log FTPUpload Log 而不取代原來的
        ' InternetGetLastResponseInfo
        ' 0828-47時間大陸post有誤報為上傳成功但無法下載/java程式出錯會有此問題
        '------------------------------------------------------------------------------------------------------
        vErrNo = 0 : vErrT = "" : vRtnCode = 0

        ' The first call only learns the length of the last server response; the string is then
        ' sized to that length and the second call fills it.
        InternetGetLastResponseInfo(vErrNo, vErrT, vRtnCode)
        vErrT = New String(Chr(0), vRtnCode)
        InternetGetLastResponseInfo(vErrNo, vErrT, vRtnCode)

        ' FTP reply code 226 means the server closed the data transfer successfully; a reply
        ' without it marks the upload as failed even when FtpPutFile reported success.
        If InStr(vErrT, "226", CompareMethod.Text) < 1 Then vRtnPut = 0
        ' WMSFTPUpload ErrNo=0 Msg=226 Transfer complete.'2021/01/26-255-2000-086.stk"
        '-------------------------------------------------------------------------------------------------------

        If vRtnPut = 0 Then
            vMsg = _T("上傳失敗", "") & ":" & vRtnPut
            GoTo ExitH
        End If

        bRet = True

ExitH:
        On Error Resume Next

        If vMsg <> "" Then psErrMsg = vMsg
        If hConnect Then InternetCloseHandle(hConnect)

        Return bRet

ErrH:
        ErrorSave("SendFTP", "") : GoTo ExitH
        Resume Next

    End Function
#End Region

#Region "// FTP Get - FILE"

    ''' <summary>
    ''' Downloads one file over FTP: the file name part of psFile is fetched from remote directory
    ''' psDir and saved at the full local path psFile.
    ''' </summary>
    Function GetFTP(psHost As String, psUser As String, psPWD As String, psDir As String, psFile As String, ByRef psErrMsg As String) As Boolean
        On Error GoTo ErrH:

        '----------------------------------------------------------------------------------------------------------
        '   1.建立 InternetOpen
        '   2.建立 InternetCONNECT
        '   3. Ftp SetCurrentDirectory
        'API RETURN : NONZERO = SUCCESS
        '----------------------------------------------------------------------------------------------------------
        Dim hSession As Long
        Dim nPort As Integer
        Dim hConnect As Long
        Dim vRtn As Boolean

        Dim vMsg As String = ""

        Dim bRet As Boolean = False

        '   建立InternetOpen
        hSession = InternetOpen("WININET", 1, Nothing, Nothing, 0)

        If hSession = 0 Then
            vMsg = _T("無法開啟連線", "")
            GoTo ExitH
        End If

        '   建立 InternetConnect
        nPort = INTERNET_DEFAULT_FTP_PORT
        hConnect = InternetConnect(hSession, psHost, nPort, psUser, psPWD, 1, 0, 0)  'INTERNET_SERVICE_FTP

        If hConnect = 0 Then
            vMsg = _T("無法登入FTP", "") & ":" & psHost & "/" & psUser
            GoTo ExitH
        End If


        '   Ftp SetcurrentDirectory 利用nPort/Connect進入
        vRtn = FtpSetCurrentDirectory(hConnect, psDir)

        If vRtn = False Then
            vMsg = _T("無法移到上傳文件夾", "") & ":" & psDir
            GoTo ExitH
        End If

        Dim vLocalFile As String

        FileExists(psFile)
        ' Example: psFile "C:\in\a.dat" fetches remote "a.dat" into C:\in\a.dat, overwriting any
        ' existing copy since fail-if-exists is False.
        vLocalFile = GetFileName(psFile)

        vRtn = FtpGetFile(hConnect, vLocalFile, psFile, False, FILE_ATTRIBUTE_NORMAL, FTP_TRANSFER_TYPE_BINARY Or INTERNET_FLAG_RELOAD, 0)
        If vRtn = False Then
            vMsg = vLocalFile & ":" & _T("無法下載檔案", "")
            GoTo ExitH
        End If

        bRet = True

ExitH:
        On Error Resume Next

        If vMsg <> "" Then psErrMsg = vMsg
        If hConnect Then InternetCloseHandle(hConnect)

        Return bRet

ErrH:
        ErrorSave("GetFTP", "") : GoTo ExitH
        Resume Next

    End Function
#End Region

#Region "//替換特殊轉義字符# | ; CR LF"
    ''' <summary>
    ''' Returns psText with every #, |, ;, carriage return and line feed removed; e.g. "A#B|C;" plus
    ''' CRLF becomes "ABC".
    ''' </summary>
    Public Function FixStr(psText As String) As String
        Dim vT As String = ""
        Dim Buffer As String = ""
        On Error GoTo errH

        ' Assigned first so an error during the loop returns the original text unchanged.
        FixStr = psText

        Dim sb As New System.Text.StringBuilder()

        For Each ch As Char In psText

            If ch = "#" Then
            ElseIf ch = "|" Then
            ElseIf ch = ";" Then
            ElseIf ch = vbCr Then
            ElseIf ch = vbLf Then
            Else
                sb.Append(ch)
            End If
        Next

        FixStr = sb.ToString

ExitH:
        On Error Resume Next
        Exit Function

errH:
        ErrorSave("FixStr", "") : GoTo ExitH
        Resume Next
    End Function

#End Region


    ''' <summary>
    ''' Rounds an amount to the number of decimals implied by the module-wide gAmtFmt display
    ''' format. Math.Round uses banker's rounding, so 2.5 becomes 2 under "#,##0" and 2.25 becomes
    ''' 2.2 under "#,##0.0".
    ''' </summary>
    Function RoundFS(pdValue As Decimal) As Decimal
        On Error GoTo errH

        Dim vRtn As Decimal = 0

        Select Case gAmtFmt
            Case "#,##0"
                Return Math.Round(pdValue)
            Case "#,##0.0"
                Return Math.Round(pdValue, 1)
            Case "#,##0.00"
                Return Math.Round(pdValue, 2)
            ' Whole numbers come back as they are; anything with a fraction is cut to one decimal,
            ' e.g. 3.14 gives 3.1. Unknown formats fall through to the same rule.
            Case "General Number"
                If Int(pdValue) = pdValue Then
                    Return pdValue
                Else
                    Return Math.Round(pdValue, 1)
                End If
            Case Else
                If Int(pdValue) = pdValue Then
                    Return pdValue
                Else
                    Return Math.Round(pdValue, 1)
                End If
        End Select
errH:
    End Function

#Region "// SockClass - Connect"
    ''' <summary>
    ''' Connects an existing TcpClient within piTimeOut seconds and returns True only when it ends
    ''' up connected; empty host or port values are logged and returned in psMsg.
    ''' </summary>
    Function SockConnect(pSock As TcpClient, psHost As String, psPort As String, ByRef psMsg As String, Optional piTimeOut As Integer = 5) As Boolean

        On Error GoTo ErrH

        Dim vMsg As String = ""
        Dim vRtn As Boolean = False

        If psHost = "" Then
            vMsg = _T("未設定遠端伺服器IP位址", "")
            WriteLog(vMsg)
            psMsg = vMsg
            GoTo ExitH:
        End If

        If psPort = "" Then
            vMsg = _T("未設定遠端伺服器連接埠", "")
            WriteLog(vMsg)
            psMsg = vMsg
            GoTo ExitH:
        End If


        Dim iTimeOut As Integer
        iTimeOut = piTimeOut
        ' The same seconds value, times 1000, also sets the client's receive and send timeouts
        ' used by later reads and writes.
        pSock.ReceiveTimeout = iTimeOut * 1000
        pSock.SendTimeout = iTimeOut * 1000
        Dim ar As Object

        ' Val reads the leading digits of psPort, so "9100" gives 9100 and text with no leading
        ' digits gives 0.
        ar = pSock.BeginConnect(psHost, Val(psPort), Nothing, Nothing)
        Dim success As Boolean
        ' Waits for the asynchronous connect to finish, up to the timeout; when it does not finish
        ' in time the client is closed and "Wait Fail." is returned.
        success = (ar.AsyncWaitHandle.WaitOne(iTimeOut * 1000, True))

        ' pSock is passed ByVal, so setting it to Nothing affects only this copy; the caller still
        ' holds the closed client.
        If Not success Then
            pSock.Close()
            pSock = Nothing
            psMsg = "Wait Fail."
            GoTo ExitH:
        End If

        If Not pSock.Connected Then
            pSock.Close()
            pSock = Nothing
            psMsg = "Not Connected."
            GoTo ExitH:
        End If

        '-----------------------------------------------------------------------------------------
        '   最終結果
        '-----------------------------------------------------------------------------------------
        vRtn = True

ExitH:
        On Error Resume Next

        Return vRtn

ErrH:
        ErrorProc("SockConnect") : GoTo ExitH
        Resume Next

    End Function
#End Region

#Region "// Socket - Send & Recv"
    ''' <summary>
    ''' Sends psCommand followed by byte 3 as a terminator, then reads until a chunk containing byte
    ''' 3 arrives and returns the bytes before it, decoded, in psReceive. A closed stream, a read
    ''' timeout or any error returns False; vStep names the stage in the error log.
    ''' </summary>
    Function SockSendRecv(ByRef pSR As NetworkStream, psCommand As String, ByRef psReceive As String, Optional psUTF8MODE As String = "N", Optional piReadTimeOut As Integer = 30) As Boolean
        Dim receiveBytes() As Byte 'As Package
        Dim sendBytes() As Byte 'As Package
        Dim vData() As Byte
        Dim EndByte As Byte = 3
        Dim nRead As Integer = 0
        Const byteToRead As Integer = 1024
        Dim readBuffer(byteToRead) As Byte
        Dim readBytes As Integer = 0
        Dim endBytePosition As Integer = -1
        Dim bRtn As Boolean = False
        Dim vMsg As String = ""
        Dim vStep As String

        On Error GoTo ErrH

        vStep = ""
        pSR.ReadTimeout = piReadTimeOut * 1000

        ' Mode "Y" converts the text to UTF-8 bytes; any other value sends the system ANSI code
        ' page bytes unchanged.
        If psUTF8MODE = "Y" Then
            vData = System.Text.Encoding.Convert(System.Text.Encoding.Default, System.Text.Encoding.UTF8, System.Text.Encoding.Default.GetBytes(psCommand))
        Else
            vData = System.Text.Encoding.Convert(System.Text.Encoding.Default, System.Text.Encoding.Default, System.Text.Encoding.Default.GetBytes(psCommand))
        End If
        ' An upper bound of vData.Length gives one spare element, which receives the terminator
        ' byte 3.
        ReDim sendBytes(vData.Length)
        Buffer.BlockCopy(vData, 0, sendBytes, 0, vData.Length)
        sendBytes(vData.Length) = 3

        vStep = "01"
        pSR.Write(sendBytes, 0, sendBytes.Length)

        ' Each pass pauses 0.1 seconds and then reads up to readBuffer.Length bytes; the read
        ' blocks for at most piReadTimeOut seconds before raising an error.
        Do While True
            Pause(0.1)
            vStep = "02"
            ' A zero-byte read means the remote side has closed the stream, so the function exits
            ' with False.
            nRead = pSR.Read(readBuffer, 0, readBuffer.Length)
            If nRead <= 0 Then
                vStep = "02.i<=0"
                GoTo ExitH
            End If

            vStep = "03"
            ' The position of byte 3 in the buffer marks where the reply ends; bytes after it in
            ' the same chunk are not kept.
            endBytePosition = Array.IndexOf(readBuffer, CByte(3))

            vStep = "04"
            If (endBytePosition >= 0) Then
                vStep = "04A"

                ' A terminator in the first chunk copies just the bytes before it; otherwise the
                ' earlier chunks are kept and the final part is added after them.
                If (readBytes = 0) Then
                    '--------------------------------------------------------------------------------------
                    '   若已經收到 end byte, 但PackageByte為空的, 就代表物件送過來了.....
                    '--------------------------------------------------------------------------------------
                    ReDim receiveBytes(endBytePosition - 1)
                    Buffer.BlockCopy(readBuffer, 0, receiveBytes, 0, endBytePosition)
                Else
                    ReDim Preserve receiveBytes(readBytes + endBytePosition - 1)
                    Buffer.BlockCopy(readBuffer, 0, receiveBytes, readBytes, endBytePosition)
                End If

                '------------------------------------------------------------------------------------------
                '   通常接收到 end byte 就表示接收完成, 所以直接中斷迴圈
                '------------------------------------------------------------------------------------------
                If psUTF8MODE = "Y" Then
                    psReceive = System.Text.Encoding.UTF8.GetString(receiveBytes, 0, receiveBytes.Length)
                Else
                    psReceive = System.Text.Encoding.Default.GetString(receiveBytes, 0, receiveBytes.Length)
                End If

                Exit Do
            Else
                vStep = "04B"

                ' Chunks without a terminator are added to receiveBytes at offset readBytes, and
                ' readBytes then grows by nRead so the next chunk lands after them.
                If (readBytes = 0) Then
                    ReDim receiveBytes(nRead)
                    Buffer.BlockCopy(readBuffer, 0, receiveBytes, 0, nRead)
                Else
                    ReDim Preserve receiveBytes(readBytes + nRead)
                    Buffer.BlockCopy(readBuffer, 0, receiveBytes, readBytes, nRead)
                End If
            End If

            readBytes = readBytes + nRead

            vStep = "06"
        Loop

        bRtn = True

ExitH:
        On Error Resume Next
        Return bRtn

ErrH:
        ErrorSave("SockSendRecv" & vStep, "") : GoTo ExitH
        Resume Next

    End Function
#End Region

#Region "// Socket Send - Data"
    ''' <summary>
    ''' Writes psCommand to the stream in the same encoding choice as SockSendRecv but waits for no
    ''' reply and adds no terminator byte 3; returns False if the write raises an error.
    ''' </summary>
    Function SockSendData(ByRef pSR As NetworkStream, psCommand As String, Optional psUTF8MODE As String = "N") As Boolean
        Dim sendBytes() As Byte 'As Package
        Dim vData() As Byte

        Dim bRtn As Boolean = False
        Dim vMsg As String = ""
        Dim vStep As String

        On Error GoTo ErrH

        vStep = ""

        If psUTF8MODE = "Y" Then
            vData = System.Text.Encoding.Convert(System.Text.Encoding.Default, System.Text.Encoding.UTF8, System.Text.Encoding.Default.GetBytes(psCommand))
        Else
            vData = System.Text.Encoding.Convert(System.Text.Encoding.Default, System.Text.Encoding.Default, System.Text.Encoding.Default.GetBytes(psCommand))
        End If
        ' An upper bound of vData.Length leaves one spare element, so the bytes written end with
        ' one zero byte after the text.
        ReDim sendBytes(vData.Length)
        Buffer.BlockCopy(vData, 0, sendBytes, 0, vData.Length)

        pSR.Write(sendBytes, 0, sendBytes.Length)

        bRtn = True

ExitH:
        On Error Resume Next
        Return bRtn

ErrH:
        ErrorSave("SockSendData", "") : GoTo ExitH
        Resume Next

    End Function
#End Region

End Module
