' Wraps WinINet FTP calls to connect, change directory, upload, list, download, rename and create
' directories on one remote server. Host, credentials, port, passive mode and working directories
' come from the application settings store (default constructor) or from arguments. Open must
' succeed before any other call, because every transfer method uses the session handle that Open
' stores in mhConnection. Failures are logged and recorded in ErrorMesssage, and most methods
' return False instead of raising. Option Compare Text makes every string comparison in the class
' case-insensitive.
Option Compare Text

Public Class FitsFTP

    Public Property RemoteHost As String = ""
    Public Property RemoteUser As String = ""
    Public Property RemotePwd As String = ""
    Public Property PassiveMode As Boolean = False
    Public Property RemotePort As Integer = 0
    Public Property ErrorMesssage As String = ""
    Public Property SendDir As String = ""
    Public Property GetDir As String = ""
    ''' <summary>
    ''' WinINet FTP session handle from InternetConnect, shared by every transfer method; it stays
    ''' zero until Open logs in.
    ''' </summary>
    Private mhConnection As Integer
    ''' <summary>
    ''' Root WinINet handle from InternetOpen, kept so Close can release it after the session
    ''' handle.
    ''' </summary>
    Private mhInternet As Long

    Public Sub New()
        Dim lsPort, lsPassive As String
        '讀取FTP相關資訊
        RemoteHost = GetSetting("BKSendBHQ", "FTP", "FtpHostIP", "")
        RemoteUser = GetSetting("BKSendBHQ", "FTP", "FtpUserName", "")
        RemotePwd = GetSetting("BKSendBHQ", "FTP", "FtpPassword", "")
        SendDir = GetSetting("BKSendBHQ", "FTP", "SendDir", "")
        GetDir = GetSetting("BKSendBHQ", "FTP", "GetDir", "")
        lsPort = GetSetting("BKSendBHQ", "FTP", "FtpPort", "")
        ' The port is set only when the setting has text; otherwise it stays 0, which Open turns
        ' into the standard FTP port 21.
        If lsPort <> "" Then
            RemotePort = CInt(lsPort)
        End If
        ' Passive mode is read from a different settings section than the other FTP values; under
        ' Option Compare Text a stored "y" also counts as "Y".
        lsPassive = GetSetting("BK3", "BKSendBHQ", "chkPassiveMode", "")
        If lsPassive = "Y" Then
            PassiveMode = True
        Else
            PassiveMode = False
        End If
    End Sub

    ''' <summary>
    ''' An explicit "Y" or "N" in psPassiveMode overrides the stored passive-mode setting, and any
    ''' other value falls back to it.
    ''' </summary>
    Public Sub New(ByVal psHost As String, ByVal psUser As String, ByVal psPwd As String, Optional ByVal psPassiveMode As String = "", Optional ByVal psPort As String = "")

        RemoteHost = psHost
        RemoteUser = psUser
        RemotePwd = psPwd
        If psPassiveMode = "Y" Then
            PassiveMode = True
        ElseIf psPassiveMode = "N" Then
            PassiveMode = False
        ElseIf GetSetting("BK3", "BKSendBHQ", "chkPassiveMode", "") = "Y" Then
            PassiveMode = True
        Else
            PassiveMode = False
        End If
        ' The port is taken only when the text is non-empty and ValFS gives a positive value;
        ' otherwise RemotePort stays 0, which means port 21.
        If psPort <> "" And ValFS(psPort) > 0 Then
            RemotePort = CInt(psPort)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the program reaches the end; each early exit logs why and leaves the
    ''' result False.
    ''' </summary>
    Public Function Open() As Boolean
        On Error GoTo ErrorEnd
        Dim hInternet As Long
        Dim liPort As Integer
        Open = False
        ' Direct access with no proxy; the first argument is only the agent name WinINet reports.
        hInternet = InternetOpen("WININET", INTERNET_OPEN_TYPE_DIRECT, vbNullString, vbNullString, 0)
        If hInternet = 0 Then
            ErrorMesssage = _T("無法開啟連線")
            WriteLog(ErrorMesssage)
            Exit Function
        End If
        If RemoteHost = "" Then
            ErrorMesssage = _T("沒有設定FTP主機")
            WriteLog(ErrorMesssage)
            InternetCloseHandle(hInternet)
            Exit Function
        End If
        If RemoteUser = "" Then
            ErrorMesssage = _T("沒有設定FTP登入帳號")
            WriteLog(ErrorMesssage)
            InternetCloseHandle(hInternet)
            Exit Function
        End If
        ' The root handle is stored before connecting, so if login fails Close can still release
        ' it.
        mhInternet = hInternet
        If RemotePort = 0 Then
            liPort = 21
        Else
            liPort = RemotePort
        End If
        If PassiveMode Then
            mhConnection = InternetConnect(hInternet, RemoteHost, liPort, RemoteUser, RemotePwd, INTERNET_SERVICE_FTP, INTERNET_FLAG_PASSIVE, 0)
        Else
            mhConnection = InternetConnect(hInternet, RemoteHost, liPort, RemoteUser, RemotePwd, INTERNET_SERVICE_FTP, 0, 0)
        End If
        ' A zero handle means the connect or the login was refused. The root handle stays open in
        ' mhInternet until Close runs.
        If mhConnection = 0 Then
            ErrorMesssage = _T("無法登入FTP") & ":" & RemoteHost & "/" & RemoteUser
            WriteLog(ErrorMesssage)
            Exit Function
        End If
        Open = True
        Exit Function
ErrorEnd:
        ErrorSave("FitsFTP.Open")
        ' Resume Next continues with the statement after the one that raised, so the function
        ' returns whatever value was last assigned to Open.
        Resume Next
    End Function

    ''' <summary>
    ''' Closes only nonzero handles, the session first and then the root. Only mhInternet is reset
    ''' to zero afterwards.
    ''' </summary>
    Public Sub Close()
        On Error Resume Next

        If mhConnection Then
            InternetCloseHandle(mhConnection)
        End If
        If mhInternet Then
            InternetCloseHandle(mhInternet)
            mhInternet = 0
        End If
    End Sub

    Public Function ChDir(ByVal psDir As String) As Boolean
        On Error GoTo ErrorEnd
        Dim lbOK As Boolean

        ChDir = False

        ' Changes the remote working directory of the current session, which later relative names
        ' in PutFile and GetFile resolve against.
        lbOK = FtpSetCurrentDirectory(mhConnection, psDir)
        If lbOK = False Then
            ErrorMesssage = _T("無法CD到下載目錄") & ":" & psDir
            WriteLog(ErrorMesssage)
            Exit Function
        End If

        ChDir = True
        Exit Function
ErrorEnd:
        ErrorSave("FitsFTP.ChDir")
        Resume Next
    End Function

    ''' <summary>
    ''' Uploads one local file in binary mode. Success requires both a nonzero API result and an FTP
    ''' 226 transfer-complete reply from the server.
    ''' </summary>
    Public Function PutFile(ByVal psLocalFile As String, ByVal psRemoteFile As String, Optional ByRef psErrMsg As String = "") As Boolean
        On Error GoTo ErrorEnd
        Dim liRetCode, liError, liBool As Integer
        Dim lsBuffer As String

        PutFile = False

        ' A missing local file is reported through ErrorMesssage and psErrMsg without contacting
        ' the server.
        If Not FileExists(psLocalFile) Then
            ErrorMesssage = _T("檔案找不到") & ":" & psLocalFile
            psErrMsg = ErrorMesssage
            WriteLog(ErrorMesssage)
            Exit Function
        End If

        liRetCode = FtpPutFile(mhConnection, psLocalFile, psRemoteFile, FTP_TRANSFER_TYPE_BINARY Or INTERNET_FLAG_RELOAD, 0)

        liError = 0
        lsBuffer = ""
        liBool = 0
        ' The first call passes an empty buffer so WinINet returns the needed length in liBool;
        ' the buffer is then sized with nulls and the reply is read by the second call.
        InternetGetLastResponseInfo(liError, lsBuffer, liBool)
        lsBuffer = New String(Chr(0), liBool)
        InternetGetLastResponseInfo(liError, lsBuffer, liBool)

        ' A reply without "226" forces liRetCode to 0, so an upload the API accepted but the
        ' server did not confirm still counts as failed.
        If InStr(lsBuffer, "226", CompareMethod.Text) < 1 Then
            liRetCode = 0
        End If

        If liRetCode = 0 Then
            ErrorMesssage = _T("上傳失敗") & ":" & liRetCode
            psErrMsg = ErrorMesssage
            WriteLog(ErrorMesssage)
            Exit Function
        End If

        PutFile = True
        Exit Function

ErrorEnd:
        ErrorSave("FitsFTP.PutFile")
        ErrorMesssage = Err.Description
        Resume Next
    End Function

    ''' <summary>
    ''' Appends matching remote names to the caller's list. If nothing matches, it returns True and
    ''' leaves the list unchanged.
    ''' </summary>
    Public Function ListFile(ByVal psPattern As String, ByRef pFileList As List(Of String), Optional ByRef psErrMsg As String = "") As Boolean
        On Error GoTo ErrorEnd
        Dim llError As Long
        Dim liFindFile, liReturn As Integer
        Dim lsFile, lsSearchDir As String
        Dim lbOK As Boolean
        Dim lFindData As WIN32_FIND_DATA
        lsFile = ""
        lsSearchDir = ""
        ListFile = False

        liFindFile = 0
        liReturn = 0

        lFindData = New WIN32_FIND_DATA
        ' cFileName is preset to MAX_PATH nulls before each find call so the structure has room
        ' for the returned name.
        lFindData.cFileName = New String(Chr(0), MAX_PATH)
        liFindFile = FtpFindFirstFile(mhConnection, psPattern, lFindData, 0, 0)

        If liFindFile = 0 Then
            ListFile = True
            Exit Function
        End If

        llError = 0
        lsFile = lFindData.cFileName

        ' The loop ends when a find call leaves cFileName empty, which happens once
        ' InternetFindNextFile has no more entries.
        While Not lsFile = ""
            pFileList.Add(lsFile)
            lFindData.cFileName = New String(Chr(0), MAX_PATH)
            liReturn = InternetFindNextFile(liFindFile, lFindData)
            lsFile = lFindData.cFileName
        End While

        ListFile = True
        ' Closing and reopening the session discards the open find enumeration, so later searches
        ' on mhConnection can start fresh.
        Close()
        Open()
        Exit Function
ErrorEnd:
        ErrorProc("ListFile")
        Resume Next

    End Function


    Public Function MKDir(ByVal psDirName As String) As Boolean
        On Error GoTo ErrorEnd
        Dim lsResult As String = ""
        Dim lsResult2 As String = ""

        ' Returns the WinINet result directly; if an exception occurs the result stays at the
        ' default False.
        MKDir = FtpCreateDirectory(mhConnection, psDirName)

        Exit Function
ErrorEnd:
        ErrorSave("FitsFTP.MKDir")
        Resume Next
    End Function

    Public Function ReNameFile(ByVal psFileName As String, ByVal psNewName As String) As Boolean
        On Error GoTo ErrorEnd
        Dim lsResult As String = ""
        Dim lsResult2 As String = ""

        ' Renames within the current remote directory and returns the WinINet result.
        ReNameFile = FtpRenameFile(mhConnection, psFileName, psNewName)

        Exit Function
ErrorEnd:
        ErrorSave("FitsFTP.ReNameFile")
        Resume Next

    End Function

    ''' <summary>
    ''' Downloads into psLocalDir, always overwriting local files. A pattern without * or ? is
    ''' fetched as a single file, and any other pattern is expanded with an FTP find.
    ''' </summary>
    Public Function GetFile(ByVal psLocalDir As String, ByVal psPattern As String, Optional ByRef pFileList As List(Of String) = Nothing, Optional ByRef psErrMsg As String = "") As Boolean
        On Error GoTo ErrorEnd
        Dim llError As Long
        Dim lbOK As Boolean
        Dim liFindFile As Integer = 0
        Dim liReturn As Integer
        Dim lFindData As WIN32_FIND_DATA
        Dim lsRFile, lsBuffer, lsSearchDir As String

        GetFile = False

        If InStr(psPattern, "*") < 1 And InStr(psPattern, "?") < 1 Then
            lsRFile = psPattern
            lsBuffer = psLocalDir & "\" & lsRFile
            ' The single-file path returns the FtpGetFile result directly and neither fills
            ' pFileList nor reopens the session.
            liReturn = FtpGetFile(mhConnection, lsRFile, lsBuffer, False, 128, FTP_TRANSFER_TYPE_BINARY Or INTERNET_FLAG_RELOAD, 0)
            GetFile = IIf(liReturn, True, False)
        Else
            lFindData = New WIN32_FIND_DATA
            lFindData.cFileName = New String(Chr(0), MAX_PATH)

            liFindFile = FtpFindFirstFile(mhConnection, psPattern, lFindData, 0, 0)

            If liFindFile = 0 Then
                ErrorMesssage = _T("沒有下載檔案") & ".."
                psErrMsg = ErrorMesssage
                WriteLog(ErrorMesssage)
                Exit Function
            End If

            llError = 0
            lsBuffer = ""
            lsRFile = lFindData.cFileName

            While Not lsRFile = ""
                ' Skips "." and ".." and any entry containing a slash, so only plain names are
                ' joined to the local directory.
                If IsLeafName(lsRFile) Then
                    lsBuffer = psLocalDir & "\" & lsRFile

                    ' The local path is added before the download is attempted, so the list can
                    ' include files whose transfer failed. The method returns True even when
                    ' individual downloads fail.
                    If pFileList Is Nothing Then '沒有要傳檔案清單參數
                    Else
                        pFileList.Add(lsBuffer)
                    End If

                    liReturn = FtpGetFile(mhConnection, lsRFile, lsBuffer, False, 128, FTP_TRANSFER_TYPE_BINARY Or INTERNET_FLAG_RELOAD, 0)
                End If

                lFindData.cFileName = New String(Chr(0), MAX_PATH)

                lbOK = InternetFindNextFile(liFindFile, lFindData)

                lsRFile = lFindData.cFileName
            End While

            ' The session is reopened to clear the find enumeration, as in ListFile.
            Close()
            Open()
            GetFile = True
        End If

        Exit Function
ErrorEnd:
        ErrorSave("FitsFTP.GetFile:" & psPattern)
        ErrorMesssage = Err.Description
        Resume Next
    End Function

    ''' <summary>
    ''' Works like GetFile, but after each successful wildcard download it renames the remote file
    ''' to the GetFileNameNoExt result plus ".OK". Only downloaded files are added to pFileList.
    ''' </summary>
    Public Function GetRenameFile(ByVal psLocalDir As String, ByVal psPattern As String, Optional ByRef pFileList As List(Of String) = Nothing, Optional ByRef psErrMsg As String = "") As Boolean
        On Error GoTo ErrorEnd
        Dim llError As Long
        Dim lbOK As Boolean
        Dim liFindFile As Integer = 0
        Dim liReturn As Integer
        Dim lFindData As WIN32_FIND_DATA
        Dim lsRFile, lsBuffer, lsSearchDir, lsReName, lsNewName As String

        GetRenameFile = False

        If InStr(psPattern, "*") < 1 And InStr(psPattern, "?") < 1 Then
            lsRFile = psPattern
            lsBuffer = psLocalDir & "\" & lsRFile
            liReturn = FtpGetFile(mhConnection, lsRFile, lsBuffer, False, 128, FTP_TRANSFER_TYPE_BINARY Or INTERNET_FLAG_RELOAD, 0)
            GetRenameFile = IIf(liReturn, True, False)
        Else
            lFindData = New WIN32_FIND_DATA
            lFindData.cFileName = New String(Chr(0), MAX_PATH)

            liFindFile = FtpFindFirstFile(mhConnection, psPattern, lFindData, 0, 0)

            If liFindFile = 0 Then
                ErrorMesssage = _T("沒有下載檔案") & ".."
                psErrMsg = ErrorMesssage
                WriteLog(ErrorMesssage)
                Exit Function
            End If

            llError = 0
            lsBuffer = ""
            lsRFile = lFindData.cFileName

            While Not lsRFile = ""
                If IsLeafName(lsRFile) Then
                    lsReName = lsRFile
                    lsBuffer = psLocalDir & "\" & lsRFile
                    lbOK = FtpGetFile(mhConnection, lsRFile, lsBuffer, False, 128, FTP_TRANSFER_TYPE_BINARY Or INTERNET_FLAG_RELOAD, 0)
                    lsRFile = lsReName
                    ' A failed download is logged and the remote file keeps its name, so a later
                    ' call with the same pattern can pick it up again.
                    If Not lbOK Then
                        ErrorMesssage = _T("無法下載檔案") & lsRFile
                        WriteLog(ErrorMesssage)
                    Else '下載成功
                        If pFileList Is Nothing Then '沒有要傳檔案清單參數
                        Else
                            pFileList.Add(lsBuffer)
                        End If
                        lsNewName = GetFileNameNoExt(lsReName) & ".OK"
                        lbOK = FtpRenameFile(mhConnection, lsReName, lsNewName)
                        lsReName = lsRFile
                        ' If the rename fails, for example because the ".OK" name already exists,
                        ' that target is deleted and the rename is tried once more. The result of
                        ' the retry is not checked.
                        If Not lbOK Then
                            ErrorMesssage = _T("檔案Rename失敗重試:") & lsReName
                            WriteLog(ErrorMesssage)
                            lsNewName = GetFileNameNoExt(lsReName) & ".OK"
                            FtpDeleteFile(mhConnection, lsNewName)
                            lsNewName = GetFileNameNoExt(lsReName) & ".OK"
                            FtpRenameFile(mhConnection, lsReName, lsNewName)
                        End If
                    End If
                End If
                lFindData.cFileName = New String(Chr(0), MAX_PATH)

                lbOK = InternetFindNextFile(liFindFile, lFindData)

                lsRFile = lFindData.cFileName
            End While

            Close()
            Open()
            GetRenameFile = True
        End If

        Exit Function
ErrorEnd:
        ErrorSave("FitsFTP.GetRenameFile:" & psPattern)
        ErrorMesssage = Err.Description
        Resume Next
    End Function

    ''' <summary>
    ''' Under Option Compare Text the "." and ".." checks are case-insensitive. Any name containing
    ''' a backslash or forward slash is rejected.
    ''' </summary>
    Private Shared Function IsLeafName(ByVal psName As String) As Boolean
        If psName = "." Or psName = ".." Then Return False
        Return psName.IndexOfAny(New Char() {"\"c, "/"c}) < 0
    End Function
End Class
