Option Compare Text

''' <summary>
''' Groups mail sending with several FTP routines that either fetch a program file into a local
''' folder or push a local file up, all built on the WinINet declarations below; every routine
''' reports its outcome only through its Boolean return, which is set False first and set True as
''' the last step before cleanup.
''' </summary>
Module bmFitsFTP

#Region "APIs"
    ''' <summary>
    ''' Mirrors the Win32 FILETIME layout: one 64-bit count split into two 32-bit halves, low half
    ''' first, so it can be passed ByRef to FileTimeToSystemTime.
    ''' </summary>
    Public Structure FILETIME
        Dim dwLowDateTime As Integer
        Dim dwHighDateTime As Integer
    End Structure

    ''' <summary>
    ''' Eight 16-bit fields in the native SYSTEMTIME order; the order must stay as is because
    ''' FileTimeToSystemTime fills the structure by position through marshalling.
    ''' </summary>
    Public Structure SYSTEMTIME
        Dim wYear As Short
        Dim wMonth As Short
        Dim wDayOfWeek As Short
        Dim wDay As Short
        Dim wHour As Short
        Dim wMinute As Short
        Dim wSecond As Short
        Dim wMilliseconds As Short
    End Structure

    ''' <summary>
    ''' Receives one remote directory entry from FtpFindFirstFile or InternetFindNextFile; field
    ''' order and sizes follow the native structure, and the two name fields are marshalled as
    ''' inline fixed-size character buffers rather than pointers.
    ''' </summary>
    Public Structure WIN32_FIND_DATA
        Dim dwFileAttributes As Integer
        Dim ftCreationTime As FILETIME
        Dim ftLastAccessTime As FILETIME
        Dim ftLastWriteTime As FILETIME
        Dim nFileSizeHigh As Integer
        Dim nFileSizeLow As Integer
        Dim dwReserved0 As Integer
        Dim dwReserved1 As Integer
        ''' <summary>
        ''' SizeConst 260 equals MAX_PATH below, so a full-length name fits; the 14-character field
        ''' holds the short alternate name.
        ''' </summary>
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=260)> Public cFileName As String
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=14)> Public cAlternate As String
    End Structure

    ''' <summary>
    ''' Compared against failure codes from the API calls; 18 is what ends a file enumeration once
    ''' InternetFindNextFile has no more entries.
    ''' </summary>
    Public Const ERROR_NO_MORE_FILES As Integer = 18
    Public Const ERROR_INTERNET_EXTENDED_ERROR As Integer = 12003
    ''' <summary>
    ''' Each attribute is a separate power of two, so values can be combined by addition or Or and
    ''' tested with And; the download routines pass FILE_ATTRIBUTE_NORMAL for the file they create.
    ''' </summary>
    Public Const FILE_ATTRIBUTE_READONLY As Integer = &H1
    Public Const FILE_ATTRIBUTE_HIDDEN As Integer = &H2
    Public Const FILE_ATTRIBUTE_SYSTEM As Integer = &H4
    Public Const FILE_ATTRIBUTE_DIRECTORY As Integer = &H10
    Public Const FILE_ATTRIBUTE_ARCHIVE As Integer = &H20
    Public Const FILE_ATTRIBUTE_NORMAL As Integer = &H80
    Public Const FILE_ATTRIBUTE_TEMPORARY As Integer = &H100
    Public Const FILE_ATTRIBUTE_COMPRESSED As Integer = &H800
    Public Const FILE_ATTRIBUTE_OFFLINE As Integer = &H1000
    Public Const FORMAT_MESSAGE_ALLOCATE_BUFFER As Integer = &H100
    Public Const FORMAT_MESSAGE_ARGUMENT_ARRAY As Integer = &H2000
    Public Const FORMAT_MESSAGE_FROM_HMODULE As Integer = &H800
    Public Const FORMAT_MESSAGE_FROM_STRING As Integer = &H400
    Public Const FORMAT_MESSAGE_FROM_SYSTEM As Integer = &H1000
    Public Const FORMAT_MESSAGE_IGNORE_INSERTS As Integer = &H200
    Public Const FORMAT_MESSAGE_MAX_WIDTH_MASK As Integer = &HFF
    ''' <summary>
    ''' Transfer-type and request flags sit on different bits, which is why the routines add them:
    ''' FTP_TRANSFER_TYPE_BINARY + INTERNET_FLAG_RELOAD gives &amp;H80000002 with no carry between
    ''' them.
    ''' </summary>
    Public Const FTP_TRANSFER_TYPE_BINARY As Integer = &H2
    Public Const FTP_TRANSFER_TYPE_ASCII As Integer = &H1
    Public Const INTERNET_FLAG_NO_CACHE_WRITE As Integer = &H4000000
    ''' <summary>
    ''' &amp;H80000000 is the sign bit, so as an Integer this constant is negative (-2147483648),
    ''' and any flag sum that includes it is negative as well.
    ''' </summary>
    Public Const INTERNET_FLAG_RELOAD As Integer = &H80000000
    Public Const INTERNET_FLAG_KEEP_CONNECTION As Integer = &H400000
    Public Const INTERNET_FLAG_MULTIPART As Integer = &H200000
    ''' <summary>
    ''' Passed to InternetConnect on the first connection attempt in most routines; in passive mode
    ''' the client opens the data connection to the server.
    ''' </summary>
    Public Const INTERNET_FLAG_PASSIVE As Integer = &H8000000
    Public Const INTERNET_OPEN_TYPE_PRECONFIG As Integer = 0 ' Use Registry Setting
    Public Const INTERNET_OPEN_TYPE_DIRECT As Integer = 1 ' Direct to the Internet
    Public Const INTERNET_OPEN_TYPE_PROXY As Integer = 3 ' Use this proxy (Windows NT 3.51 and above only)
    ''' <summary>
    ''' Passing 0 lets InternetConnect pick the FTP default of 21, so no routine has to set
    ''' INTERNET_DEFAULT_FTP_PORT itself.
    ''' </summary>
    Public Const INTERNET_INVALID_PORT_NUMBER As Integer = 0 ' Use the protocol-specific default
    Public Const INTERNET_SERVICE_FTP As Integer = 1
    Public Const INTERNET_SERVICE_GOPHER As Integer = 2
    Public Const INTERNET_SERVICE_HTTP As Integer = 3
    Public Const LOAD_IGNORE_CODE_AUTHZ_LEVEL As Integer = &H10
    Public Const LOAD_LIBRARY_AS_DATAFILE As Integer = &H2
    Public Const LOAD_LIBRARY_AS_DATAFILE_EXCLUSIVE As Integer = &H40
    Public Const LOAD_LIBRARY_AS_IMAGE_RESOURCE As Integer = &H20
    Public Const LOAD_WITH_ALTERED_SEARCH_PATH As Integer = &H8
    Public Const MAX_PATH As Integer = 260
    Public Const NO_ERROR As Integer = 0

    ''' <summary>
    ''' The "A" aliases select the ANSI entry points, so strings are marshalled as single-byte text;
    ''' handles come back as Integer and 0 means the call failed.
    ''' </summary>
    Declare Function InternetOpen Lib "wininet.dll" Alias "InternetOpenA" (<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal sAgent As String, ByVal lAccessType As Integer, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal sProxyName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal sProxyBypass As String, ByVal lFlags As Integer) As Integer
    Declare Function InternetConnect Lib "wininet.dll" Alias "InternetConnectA" (ByVal hInternetSession As Integer, ByVal sServerName As String, ByVal nServerPort As Integer, ByVal sUsername As String, ByVal sPassword As String, ByVal lService As Integer, ByVal lFlags As Integer, ByVal lContext As Integer) As Integer
    Declare Function InternetCloseHandle Lib "wininet.dll" (ByVal hInet As Integer) As Integer
    Declare Function FtpSetCurrentDirectory Lib "wininet.dll" Alias "FtpSetCurrentDirectoryA" (ByVal hFtpSession As Integer, ByVal lpszDirectory As String) As Boolean
    ''' <summary>
    ''' The directory string must be pre-sized by the caller, and its length goes in and comes back
    ''' through the ByRef count.
    ''' </summary>
    Declare Function FtpGetCurrentDirectory Lib "wininet.dll" Alias "FtpGetCurrentDirectoryA" (ByVal hFtpSession As Integer, ByVal lpszCurrentDirectory As String, ByRef lpdwCurrentDirectory As Integer) As Boolean
    Declare Function FtpCreateDirectory Lib "wininet.dll" Alias "FtpCreateDirectoryA" (ByVal hFtpSession As Integer, ByVal lpszDirectory As String) As Boolean
    Declare Function FtpRemoveDirectory Lib "wininet.dll" Alias "FtpRemoveDirectoryA" (ByVal hFtpSession As Integer, ByVal lpszDirectory As String) As Integer
    ''' <summary>
    ''' Fills lpFindFileData ByRef and returns a search handle; InternetFindNextFile then returns
    ''' False when the listing is exhausted.
    ''' </summary>
    Declare Function FtpFindFirstFile Lib "wininet.dll" Alias "FtpFindFirstFileA" (ByVal hFtpSession As Integer, ByVal lpszSearchFile As String, ByRef lpFindFileData As WIN32_FIND_DATA, ByVal dwFlags As Integer, ByVal dwContent As Integer) As Integer
    Declare Function InternetFindNextFile Lib "wininet.dll" Alias "InternetFindNextFileA" (ByVal hFind As Integer, ByRef lpvFindData As WIN32_FIND_DATA) As Boolean
    ''' <summary>
    ''' With fFailIfExists False an existing local file is overwritten, which lets a stale .tmp be
    ''' replaced by a new download.
    ''' </summary>
    Declare Function FtpGetFile Lib "wininet.dll" Alias "FtpGetFileA" (ByVal hFtpSession As Integer, ByVal lpszRemoteFile As String, ByVal lpszNewFile As String, ByVal fFailIfExists As Boolean, ByVal dwFlagsAndAttributes As Integer, ByVal dwFlags As Integer, ByVal dwContext As Integer) As Boolean
    ''' <summary>
    ''' Declared As Integer instead of Boolean, so callers compare the result with 0, as
    ''' FTPUploadFits does.
    ''' </summary>
    Declare Function FtpPutFile Lib "wininet.dll" Alias "FtpPutFileA" (ByVal hFtpSession As Integer, ByVal lpszLocalFile As String, ByVal lpszRemoteFile As String, ByVal dwFlags As Integer, ByVal dwContext As Integer) As Integer
    Declare Function FtpRenameFile Lib "wininet.dll" Alias "FtpRenameFileA" (ByVal hFtpSession As Integer, ByVal lpszExisting As String, ByVal lpszNew As String) As Boolean
    Declare Function FtpDeleteFile Lib "wininet.dll" Alias "FtpDeleteFileA" (ByVal hFtpSession As Integer, ByVal lpszFileName As String) As Integer
    ''' <summary>
    ''' lpdwBufferLength is in/out: it carries the buffer size in and the length of the server's
    ''' last response text back.
    ''' </summary>
    Declare Function InternetGetLastResponseInfo Lib "wininet.dll" Alias "InternetGetLastResponseInfoA" (ByRef lpdwError As Integer, ByVal lpszBuffer As String, ByRef lpdwBufferLength As Integer) As Integer
    Declare Function FileTimeToSystemTime Lib "kernel32.dll" (ByRef lpFiletime As FILETIME, ByRef lpSystemTime As SYSTEMTIME) As Integer
    Declare Function LoadLibraryEx Lib "kernel32.dll" Alias "LoadLibraryExA" (ByVal lpFileName As String, ByVal hFile As Integer, ByVal dwFlags As Integer) As Integer
    Declare Function FreeLibrary Lib "kernel32.dll" (ByVal hModule As Integer) As Integer
    ''' <summary>
    ''' lpSource is an Integer so that a module handle from LoadLibraryEx can be passed when
    ''' FORMAT_MESSAGE_FROM_HMODULE is used.
    ''' </summary>
    Declare Function FormatMessage Lib "kernel32.dll" Alias "FormatMessageA" (ByVal dwFlags As Integer, ByVal lpSource As Integer, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByVal lpBuffer As String, ByVal nSize As Integer, ByVal Arguments As Integer) As Integer
    Public Const INTERNET_DEFAULT_FTP_PORT As Integer = 21
#End Region


    ''' <summary>
    ''' 發送Email郵件
    ''' </summary>
    Public Function SendSMTP(ByVal psSmtpLogin As String, ByVal psSmtpPWD As String, ByVal psMailTo As String, ByVal psSubject As String, _
                             ByVal psMailText As String, ByVal psAttachFile As String, Optional ByVal psLogFile As String = "") As Boolean
        ' Any runtime error jumps to L1, which records it and resumes at L0, so the message is
        ' still disposed and the result stays False.
        On Error GoTo L1

        SendSMTP = False
        Dim lsSmtpType As String
        Dim lsSmtpHost As String
        Dim liPort As Integer
        Dim lbSsl As Boolean
        Dim username As String

        ' InStr is 1-based and returns 0 on no match, so "> 1" requires the marker to be preceded
        ' by at least one character; a login that starts with the marker falls through to the
        ' logging branch, and the first matching branch wins.
        If InStr(psSmtpLogin, "svcmail.", CompareMethod.Text) > 1 Then
            lsSmtpType = "FITS"

        ElseIf InStr(psSmtpLogin, "hinet.", CompareMethod.Text) > 1 Then
            lsSmtpType = "HINET"

        ElseIf InStr(psSmtpLogin, "gmail.", CompareMethod.Text) > 1 Then
            lsSmtpType = "GMAIL"

        ElseIf InStr(psSmtpLogin, "qq.", CompareMethod.Text) > 1 Then
            lsSmtpType = "QQ"

        ElseIf InStr(psSmtpLogin, "203.0.113.10", CompareMethod.Text) > 1 Then
            lsSmtpType = "AP7"

        Else
            ' An unrecognised login is only logged; the function returns False without attempting
            ' a send.
            WriteLog("不能判斷SMTP型別, 請檢查郵件發送帳號:" & psSmtpLogin)
            Exit Function
        End If

        ' Select Case
        Select Case lsSmtpType

            Case "FITS"
                username = psSmtpLogin
                lsSmtpHost = "mail.svcmail.example"
                liPort = 25
                lbSsl = False

            Case "AP7"
                username = psSmtpLogin
                lsSmtpHost = "203.0.113.10"
                liPort = 2525
                lbSsl = False

            Case "HINET"
                username = psSmtpLogin '其他的郵件採用普通方式,這裡請用郵件名稱做用戶名
                lsSmtpHost = "msa.hinet.net"
                liPort = 25
                lbSsl = False

            Case "GMAIL"
                username = psSmtpLogin '其他的郵件採用普通方式,這裡請用郵件名稱做用戶名
                lsSmtpHost = "smtp.gmail.com"
                liPort = 587
                lbSsl = True

            Case "QQ"
                ' The QQ case authenticates with a fixed user name, while the From address set
                ' below still uses psSmtpLogin.
                username = "10000001"
                lsSmtpHost = "smtp.qq.com"
                liPort = 465
                lbSsl = True

            ' Cannot be reached, because lsSmtpType always holds one of the five values set by the
            ' If chain above.
            Case Else
                Exit Function
        End Select

        ' UseDefaultCredentials is set to False before Credentials is assigned, because setting
        ' that property resets Credentials, so reversing the two lines would drop the explicit
        ' login.
        Dim smtp As New System.Net.Mail.SmtpClient() 'SMTP信息，設置好後，才可以直接用
        Dim mai As New System.Net.Mail.MailMessage()

        smtp.Host = lsSmtpHost
        smtp.Port = liPort
        smtp.EnableSsl = lbSsl
        smtp.UseDefaultCredentials = False
        smtp.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network
        smtp.Credentials = New System.Net.NetworkCredential(username, psSmtpPWD) 'SMTP驗證

        ' UTF-8 for subject and body keeps non-ASCII text intact in the sent message.
        mai.SubjectEncoding = System.Text.Encoding.UTF8 '設定郵件主旨編碼格式
        mai.BodyEncoding = System.Text.Encoding.UTF8 '設定郵件內容編碼格式
        mai.IsBodyHtml = False '純文本
        ' The sender address is the login itself, so the From header always matches the account
        ' that authenticates.
        mai.From = New System.Net.Mail.MailAddress(psSmtpLogin, _T("葆光雲服務")) '發件人
        ' MailAddressCollection.Add accepts a comma-separated list, so psMailTo may carry several
        ' recipients.
        mai.To.Add(psMailTo) '收件人
        mai.Subject = psSubject '主題
        mai.Body = psMailText '內容

        ' An empty path means no attachment; a path that does not exist is only logged, and the
        ' mail is still sent without it.
        If Not psAttachFile = "" Then
            If Not FileExists(psAttachFile) Then
                WriteLog("SendSMTP: AttachFIle Not Found")
            Else
                mai.Attachments.Add(New System.Net.Mail.Attachment(psAttachFile)) '新增附件
            End If
        End If

        ' Send blocks until the server accepts the message and throws on failure, which sends
        ' control to L1 and leaves the result False.
        smtp.Send(mai) '郵件發送

        ' Lets pending UI messages run after the blocking send.
        Call DoEvents()

        SendSMTP = True

' Cleanup shared by the success and error paths; Resume Next keeps a failure in one release from
' skipping the others.
L0:     On Error Resume Next

        mai.Dispose()
        mai = Nothing
        smtp = Nothing

        Exit Function
' Resume L0 leaves the handler and runs the cleanup, so the statements after it are never
' executed.
L1:     ErrorSave("SendSMTP")
        Resume L0
        Resume Next
        Exit Function
    End Function

    ''' <summary>
    ''' 01.08.25使用IP的FTP下載
    ''' </summary>
    Public Function AP7UpdateProg(ByVal psFTPHost As String, ByVal psProgName As String, Optional ByVal pbAutoEND As Boolean = True) As Boolean
        ' Same structure as SendSMTP: errors go to L1, which reports them and resumes at L0 to
        ' close the WinINet handles.
        On Error GoTo L1

        AP7UpdateProg = False
        Dim lbRC As Boolean
        Dim liError As Integer, hInet As Integer, hFtpSession As Integer
        Dim lsProgNamePath, lsProgBackupPath, lsProgTmpPath As String

        ' All three paths share the program's base name in the application folder: for psProgName
        ' "abc.exe" they are abc.exe, abc.bak and abc.tmp.
        lsProgNamePath = App.Path & "\" & psProgName
        lsProgBackupPath = App.Path & "\" & GetFileNameNoExt(psProgName) & ".bak"
        lsProgTmpPath = App.Path & "\" & GetFileNameNoExt(psProgName) & ".tmp"

        ' Old .bak and .tmp files are removed up front because VB Rename fails when its target
        ' already exists; File.Delete does nothing when the file is absent.
        Call System.IO.File.Delete(lsProgBackupPath)
        Call System.IO.File.Delete(lsProgTmpPath)

        '開始取得FTP檔案
        hInet = InternetOpen(Nothing, INTERNET_OPEN_TYPE_PRECONFIG, Nothing, Nothing, 0)
        If hInet <= 0 Then
            MsgBox(_T("無法開啟連線"))
            GoTo L0
        End If

        '連線到FTP
        Dim ls1stIp, ls2ndIP As String
        ls1stIp = psFTPHost
        ls2ndIP = "203.0.113.10"
        '先連線到PI4
        hFtpSession = InternetConnect(hInet, ls1stIp, INTERNET_INVALID_PORT_NUMBER, "store", "<STORE_FTP_PASSWORD>", INTERNET_SERVICE_FTP, 0, 0)
        If hFtpSession <= 0 Then
            '再連線到IP
            hFtpSession = InternetConnect(hInet, ls2ndIP, INTERNET_INVALID_PORT_NUMBER, "store", "<STORE_FTP_PASSWORD>", INTERNET_SERVICE_FTP, 0, 0)
            If hFtpSession <= 0 Then
                MsgBox(_T("無法登入FTP:" & ls1stIp & "/" & ls2ndIP))
                GoTo L0
            Else
                ' Reaching this branch means the fallback connected; the box only informs the user
                ' and the download still proceeds.
                MsgBox(_T("無法登入FTP:") & ls1stIp & ", " & _
                       _T("使用FTP2:") & ls2ndIP)
            End If
        End If

        'start downloading file
        lbRC = FtpGetFile(hFtpSession, psProgName, lsProgTmpPath, False, FILE_ATTRIBUTE_NORMAL, FTP_TRANSFER_TYPE_BINARY + INTERNET_FLAG_RELOAD, 0)
        If lbRC = False Then
            'download fail
            MsgBox(_T("無法下載檔案"))
            GoTo L0
        End If

        'start replce file
        If FileExists(lsProgNamePath) Then
            Rename((lsProgNamePath), (lsProgBackupPath))
        End If
        Rename((lsProgTmpPath), (lsProgNamePath))

        ' End terminates the process at once, so on this branch neither the True result nor the
        ' handle cleanup at L0 is reached, and the user must restart.
        If pbAutoEND = True Then
            MsgBox(ls1stIp & _T("更新下載OK, 程式將自動結束, 請重新啟動"))
            End
        Else
            MsgBox(ls1stIp & _T("更新下載OK:") & psProgName)
        End If

        AP7UpdateProg = True

' Handles are closed session first, then the internet handle that owns it; the zero checks skip
' handles that were never opened.
L0:     On Error Resume Next
        If hFtpSession <> 0 Then InternetCloseHandle(hFtpSession)
        If hInet <> 0 Then InternetCloseHandle(hInet)

        Exit Function
L1:     ErrorProc("AP7UpdateProg")
        Resume L0
        Resume Next
        Exit Function
    End Function

    ''' <summary>
    ''' 更新程式, 用FTP下載
    ''' 1./app.path \update
    ''' 2.各個目錄的檔案由取的時候各自更新
    ''' </summary>
    Public Function FTPUpdateProg(ByVal psProgName As String, Optional ByVal pbAutoEND As Boolean = True) As Boolean
        ' Same flow as AP7UpdateProg, but the server comes from application settings and the first
        ' attempt uses passive mode.
        On Error GoTo L1

        FTPUpdateProg = False
        Dim lbRC As Boolean
        Dim liError As Integer, hInet As Integer, hFtpSession As Integer
        Dim lsProgNamePath, lsProgBackupPath, lsProgTmpPath As String

        lsProgNamePath = App.Path & "\" & psProgName
        lsProgBackupPath = App.Path & "\" & GetFileNameNoExt(psProgName) & ".bak"
        lsProgTmpPath = App.Path & "\" & GetFileNameNoExt(psProgName) & ".tmp"

        Call System.IO.File.Delete(lsProgBackupPath)
        Call System.IO.File.Delete(lsProgTmpPath)

        '開始取得FTP檔案, 主從IP
        hInet = InternetOpen(Nothing, INTERNET_OPEN_TYPE_PRECONFIG, Nothing, Nothing, 0)
        If hInet <= 0 Then
            MsgBox(_T("無法開啟連線"))
            GoTo L0
        End If

        '連線到FTP, 主從IP
        Dim ls1stIp, ls2ndIP As String
        ' Both names read the same setting, so the retry reaches the same server and differs only
        ' in dropping INTERNET_FLAG_PASSIVE.
        ls1stIp = My.Settings.ServerIP
        ls2ndIP = My.Settings.ServerIP
        hFtpSession = InternetConnect(hInet, ls1stIp, INTERNET_INVALID_PORT_NUMBER, "store", "<STORE_FTP_PASSWORD>", INTERNET_SERVICE_FTP, INTERNET_FLAG_PASSIVE, 0)
        If hFtpSession <= 0 Then
            '再連線到IP
            hFtpSession = InternetConnect(hInet, ls2ndIP, INTERNET_INVALID_PORT_NUMBER, "store", "<STORE_FTP_PASSWORD>", INTERNET_SERVICE_FTP, 0, 0)
            If hFtpSession <= 0 Then
                MsgBox(_T("無法登入FTP:" & ls1stIp & "/" & ls2ndIP))
                GoTo L0
            Else
                MsgBox(_T("無法登入FTP:") & ls1stIp & ", " & _
                       _T("使用FTP2:") & ls2ndIP)
            End If
        End If

        'start downloading file
        lbRC = FtpGetFile(hFtpSession, psProgName, lsProgTmpPath, False, _
                          FILE_ATTRIBUTE_NORMAL, FTP_TRANSFER_TYPE_BINARY + INTERNET_FLAG_RELOAD, 0)
        If lbRC = False Then
            'download fail
            MsgBox(_T("無法下載檔案"))
            GoTo L0
        End If

        'start replce file
        If FileExists(lsProgNamePath) Then
            Rename((lsProgNamePath), (lsProgBackupPath))
        End If
        Rename((lsProgTmpPath), (lsProgNamePath))

        '更新後是否自動結束, 通常更新場員畫不需要結束
        If pbAutoEND = True Then
            MsgBox(ls1stIp & _T("更新下載OK, 程式將自動結束, 請重新啟動"))
            End
        Else
            MsgBox(ls1stIp & _T("更新下載OK:") & psProgName)
        End If

        FTPUpdateProg = True

L0:     On Error Resume Next
        If hFtpSession <> 0 Then InternetCloseHandle(hFtpSession)
        If hInet <> 0 Then InternetCloseHandle(hInet)

        Exit Function
L1:     ErrorProc("FTPUpdateProg")
        Resume L0
        Resume Next
        Exit Function
    End Function

    ''' <summary>
    ''' Uploads one local file into the remote CustUpload folder; failures are written to the log,
    ''' and only a failed directory change also shows a message box.
    ''' </summary>
    Public Function FTPUploadFits(ByVal psUploadFile As String) As Boolean
        On Error GoTo L1

        FTPUploadFits = False
        Dim lbRC As Boolean
        Dim liError As Integer, hInet As Integer, hFtpSession As Integer
        ' The name without its directory becomes the remote file name, so files with the same name
        ' from different local folders land on the same remote file.
        Dim lsFilename As String = GetFileName(psUploadFile)
        ' A missing local file is logged and the function returns False before any connection is
        ' opened.
        If Not FileExists(psUploadFile) Then WriteLog(_T("檔案找不到:") & psUploadFile) : GoTo L0

        Dim rmsg As String

        '開始連線FTP, 主從IP
        hInet = InternetOpen(Nothing, INTERNET_OPEN_TYPE_PRECONFIG, Nothing, Nothing, 0)
        If hInet <= 0 Then
            rmsg = _T("無法開啟連線")
            WriteLog(rmsg)
            GoTo L0
        End If

        '連線到FTP, 主從IP
        Dim lsFtpUser, lsFtpPwd As String
        lsFtpUser = "download"
        lsFtpPwd = "<DOWNLOAD_FTP_PASSWORD>"
        Dim ls1stIp, ls2ndIP As String
        ls1stIp = My.Settings.ServerIP
        ls2ndIP = My.Settings.ServerIP
        ' First try passive mode on the configured server; on failure retry the same setting
        ' without the passive flag.
        hFtpSession = InternetConnect(hInet, ls1stIp, INTERNET_INVALID_PORT_NUMBER, lsFtpUser, lsFtpPwd, INTERNET_SERVICE_FTP, INTERNET_FLAG_PASSIVE, 0)
        If hFtpSession <= 0 Then
            '再連線到IP
            hFtpSession = InternetConnect(hInet, ls2ndIP, INTERNET_INVALID_PORT_NUMBER, lsFtpUser, lsFtpPwd, INTERNET_SERVICE_FTP, 0, 0)
            If hFtpSession <= 0 Then
                rmsg = _T("無法登入FTP:" & ls1stIp & "/" & ls2ndIP)
                WriteLog(rmsg)
                GoTo L0
            Else
                rmsg = _T("無法登入FTP:") & ls1stIp & ", " & _T("使用FTP2:") & ls2ndIP
                WriteLog(rmsg)
            End If
        End If

        '首先進入CustUpload資料夾
        Dim ls_UploadDir As String = "CustUpload"
        ' The path is relative, so it resolves against the directory the login lands in.
        lbRC = FtpSetCurrentDirectory(hFtpSession, ls_UploadDir)
        If Not lbRC Then
            rmsg = _T("無法CD到下載目錄") & ":" & ls_UploadDir
            WriteLog(rmsg)
            MsgBox(rmsg)
            GoTo L0
        End If

        '開始上傳檔案
        lbRC = FtpPutFile(hFtpSession, psUploadFile, lsFilename, FTP_TRANSFER_TYPE_BINARY, 0) <> 0
        If Not lbRC Then
            rmsg = _T("FtpPutFile無法上傳檔案")
            WriteLog(rmsg)
            GoTo L0
        End If

        FTPUploadFits = True

L0:     On Error Resume Next
        If hFtpSession <> 0 Then InternetCloseHandle(hFtpSession)
        If hInet <> 0 Then InternetCloseHandle(hInet)
        Exit Function
L1:     ErrorProc("FTPUploadFits")
        Resume L0
        Resume Next
        Exit Function
    End Function

    ''' <summary>
    ''' Downloads psProgName from the remote folder psDownloadPath into psLocalPath, keeping the
    ''' previous local copy as .bak and replacing it only after a complete download.
    ''' </summary>
    Public Function FitsDownload(ByVal psDownloadPath As String, ByVal psProgName As String, ByVal psLocalPath As String) As Boolean
        On Error GoTo L1

        FitsDownload = False
        Dim lbRC As Boolean
        Dim liError As Integer, hInet As Integer, hFtpSession As Integer
        Dim lsProgNamePath, lsProgBackupPath, lsProgTmpPath As String
        ' psLocalPath is joined with "\" here, so it is expected without a trailing backslash;
        ' "bin" and "a.exe" give "bin\a.exe", "bin\a.bak" and "bin\a.tmp".
        lsProgNamePath = psLocalPath & "\" & psProgName
        lsProgBackupPath = psLocalPath & "\" & GetFileNameNoExt(psProgName) & ".bak"
        lsProgTmpPath = psLocalPath & "\" & GetFileNameNoExt(psProgName) & ".tmp"

        ' Unlike the update routines above, deletion happens only when the file is present.
        If FileExists(lsProgBackupPath) Then System.IO.File.Delete(lsProgBackupPath)
        If FileExists(lsProgTmpPath) Then System.IO.File.Delete(lsProgTmpPath)

        '開始取得FTP檔案, 主從IP
        hInet = InternetOpen(Nothing, INTERNET_OPEN_TYPE_PRECONFIG, Nothing, Nothing, 0)
        If hInet <= 0 Then
            MsgBox(_T("無法開啟連線"))
            GoTo L0
        End If

        '連線到FTP, 主從IP
        Dim lsFtpUser, lsFtpPwd As String
        lsFtpUser = "download"
        lsFtpPwd = "<DOWNLOAD_FTP_PASSWORD>"
        Dim ls1stIp, ls2ndIP As String
        ls1stIp = "203.0.113.10"
        ls2ndIP = "203.0.113.10"

        hFtpSession = InternetConnect(hInet, ls1stIp, INTERNET_INVALID_PORT_NUMBER, lsFtpUser, lsFtpPwd, INTERNET_SERVICE_FTP, INTERNET_FLAG_PASSIVE, 0)
        If hFtpSession <= 0 Then
            '再連線到IP
            hFtpSession = InternetConnect(hInet, ls2ndIP, INTERNET_INVALID_PORT_NUMBER, lsFtpUser, lsFtpPwd, INTERNET_SERVICE_FTP, 0, 0)
            If hFtpSession <= 0 Then
                MsgBox(_T("無法登入FTP:" & ls1stIp & "/" & ls2ndIP))
                GoTo L0
            Else
                MsgBox(_T("無法登入FTP:") & ls1stIp & ", " & _
                       _T("使用FTP2:") & ls2ndIP)
            End If
        End If

        Dim lsDirectory As String
        ' An empty remote path is treated as the root "/", which means staying in the login
        ' directory.
        If psDownloadPath = "" Then
            lsDirectory = "/"
        Else
            lsDirectory = psDownloadPath
        End If

        ' The empty Then branch skips the directory change for "/"; any other value must be a path
        ' the server accepts, or the routine stops with a message.
        If lsDirectory = "/" Then
        Else
            lbRC = FtpSetCurrentDirectory(hFtpSession, lsDirectory)
            If Not lbRC Then
                Dim rmsg As String = _T("無法CD到下載目錄") & ":" & lsDirectory
                WriteLog(rmsg)
                MsgBox(rmsg)
                GoTo L0
            End If
        End If

        'start downloading file
        lbRC = FtpGetFile(hFtpSession, psProgName, (lsProgTmpPath), False, _
                          FILE_ATTRIBUTE_NORMAL, FTP_TRANSFER_TYPE_BINARY + INTERNET_FLAG_RELOAD, 0)
        If lbRC = False Then
            '下載失敗
            MsgBox(_T("無法下載檔案"))
            GoTo L0
        End If

        '開始替換新的程式
        If FileExists(lsProgNamePath) Then
            Rename((lsProgNamePath), (lsProgBackupPath))
        End If
        Rename((lsProgTmpPath), (lsProgNamePath))

        ' This routine always returns to its caller and never ends the process.
        MsgBox(ls1stIp & _T("更新下載OK:") & psProgName)
        FitsDownload = True

L0:     On Error Resume Next
        If hFtpSession <> 0 Then InternetCloseHandle(hFtpSession)
        If hInet <> 0 Then InternetCloseHandle(hInet)
        Exit Function
L1:     ErrorProc("FitsDownload")
        Resume L0
        Resume Next
        Exit Function
    End Function

    ''' <summary>
    ''' 更新AP7的程式, 用FTP下載
    ''' </summary>
    Public Function FTPUpdateAP7(ByVal psProgName As String, ByVal psEXEPath As String) As Boolean
        ' Same download-and-swap flow as FitsDownload, with the remote folder fixed to AP7_EXE and
        ' the local folder given by psEXEPath.
        On Error GoTo L1

        FTPUpdateAP7 = False
        Dim lbRC As Boolean
        Dim liError As Integer, hInet As Integer, hFtpSession As Integer
        Dim lsProgNamePath, lsProgBackupPath, lsProgTmpPath As String
        lsProgNamePath = psEXEPath & "\" & psProgName
        lsProgBackupPath = psEXEPath & "\" & GetFileNameNoExt(psProgName) & ".bak"
        lsProgTmpPath = psEXEPath & "\" & GetFileNameNoExt(psProgName) & ".tmp"

        If FileExists(lsProgBackupPath) Then System.IO.File.Delete(lsProgBackupPath)
        If FileExists(lsProgTmpPath) Then System.IO.File.Delete(lsProgTmpPath)

        '開始取得FTP檔案, 主從IP
        hInet = InternetOpen(Nothing, INTERNET_OPEN_TYPE_PRECONFIG, Nothing, Nothing, 0)
        If hInet <= 0 Then
            MsgBox(_T("無法開啟連線"))
            GoTo L0
        End If

        '連線到FTP, 主從IP
        Dim lsFtpUser, lsFtpPwd As String
        lsFtpUser = "download"
        lsFtpPwd = "<DOWNLOAD_FTP_PASSWORD>"
        Dim ls1stIp, ls2ndIP As String
        ls1stIp = "203.0.113.10"
        ls2ndIP = "203.0.113.10"

        hFtpSession = InternetConnect(hInet, ls1stIp, INTERNET_INVALID_PORT_NUMBER, lsFtpUser, lsFtpPwd, INTERNET_SERVICE_FTP, INTERNET_FLAG_PASSIVE, 0)
        If hFtpSession <= 0 Then
            '再連線到IP
            hFtpSession = InternetConnect(hInet, ls2ndIP, INTERNET_INVALID_PORT_NUMBER, lsFtpUser, lsFtpPwd, INTERNET_SERVICE_FTP, 0, 0)
            If hFtpSession <= 0 Then
                MsgBox(_T("無法登入FTP:" & ls1stIp & "/" & ls2ndIP))
                GoTo L0
            Else
                MsgBox(_T("無法登入FTP:") & ls1stIp & ", " & _
                       _T("使用FTP2:") & ls2ndIP)
            End If
        End If

        '首先進入AP7_EXE資料夾
        Dim ls_DownloadDir As String = "AP7_EXE"
        ' Fails if AP7_EXE does not exist under the login directory; the failure is logged and
        ' shown, and the local program is left as it was.
        lbRC = FtpSetCurrentDirectory(hFtpSession, ls_DownloadDir)
        If Not lbRC Then
            Dim rmsg As String = _T("無法CD到下載目錄") & ":" & ls_DownloadDir
            WriteLog(rmsg)
            MsgBox(rmsg)
            GoTo L0
        End If

        'start downloading file
        lbRC = FtpGetFile(hFtpSession, psProgName, lsProgTmpPath, False, _
                          FILE_ATTRIBUTE_NORMAL, FTP_TRANSFER_TYPE_BINARY + INTERNET_FLAG_RELOAD, 0)
        If lbRC = False Then
            '下載失敗
            MsgBox(_T("無法下載檔案"))
            GoTo L0
        End If

        '開始替換新的程式
        If FileExists(lsProgNamePath) Then
            ' The current program is kept as .bak, then the downloaded .tmp takes its place; the
            ' .bak is deleted at the start of the next run.
            Rename((lsProgNamePath), (lsProgBackupPath))
        End If
        Rename((lsProgTmpPath), (lsProgNamePath))

        MsgBox(ls1stIp & _T("更新下載OK:") & psProgName)
        FTPUpdateAP7 = True

L0:     On Error Resume Next
        If hFtpSession <> 0 Then InternetCloseHandle(hFtpSession)
        If hInet <> 0 Then InternetCloseHandle(hInet)
        Exit Function
L1:     ErrorProc("FTPUpdateAP7")
        Resume L0
        Resume Next
        Exit Function
    End Function

    ''' <summary>
    ''' 更新BK35的程式, 用FTP下載
    ''' </summary>
    Public Function FTPUpdateBK35(ByVal psProgName As String, ByVal psBK35PATH As String) As Boolean
        ' Same flow as FTPUpdateAP7, differing only in the remote folder BK35_EXE and the local
        ' folder psBK35PATH.
        On Error GoTo L1

        FTPUpdateBK35 = False
        Dim lbRC As Boolean
        Dim liError As Integer, hInet As Integer, hFtpSession As Integer
        Dim lsProgNamePath, lsProgBackupPath, lsProgTmpPath As String
        lsProgNamePath = psBK35PATH & "\" & psProgName
        lsProgBackupPath = psBK35PATH & "\" & GetFileNameNoExt(psProgName) & ".bak"
        lsProgTmpPath = psBK35PATH & "\" & GetFileNameNoExt(psProgName) & ".tmp"

        If FileExists(lsProgBackupPath) Then System.IO.File.Delete(lsProgBackupPath)
        If FileExists(lsProgTmpPath) Then System.IO.File.Delete(lsProgTmpPath)

        '開始取得FTP檔案, 主從IP
        hInet = InternetOpen(Nothing, INTERNET_OPEN_TYPE_PRECONFIG, Nothing, Nothing, 0)
        If hInet <= 0 Then
            MsgBox(_T("無法開啟連線"))
            GoTo L0
        End If

        '連線到FTP, 主從IP
        Dim lsFtpUser, lsFtpPwd As String
        lsFtpUser = "download"
        lsFtpPwd = "<DOWNLOAD_FTP_PASSWORD>"
        Dim ls1stIp, ls2ndIP As String
        ls1stIp = "203.0.113.10"
        ls2ndIP = "203.0.113.10"

        hFtpSession = InternetConnect(hInet, ls1stIp, INTERNET_INVALID_PORT_NUMBER, lsFtpUser, lsFtpPwd, INTERNET_SERVICE_FTP, INTERNET_FLAG_PASSIVE, 0)
        If hFtpSession <= 0 Then
            '再連線到IP
            hFtpSession = InternetConnect(hInet, ls2ndIP, INTERNET_INVALID_PORT_NUMBER, lsFtpUser, lsFtpPwd, INTERNET_SERVICE_FTP, 0, 0)
            If hFtpSession <= 0 Then
                MsgBox(_T("無法登入FTP:" & ls1stIp & "/" & ls2ndIP))
                GoTo L0
            Else
                MsgBox(_T("無法登入FTP:") & ls1stIp & ", " & _
                       _T("使用FTP2:") & ls2ndIP)
            End If
        End If

        '首先進入BK35_EXE資料夾
        Dim ls_UploadDir As String = "BK35_EXE"
        ' A failed change into BK35_EXE ends the routine with False before anything is downloaded.
        lbRC = FtpSetCurrentDirectory(hFtpSession, ls_UploadDir)
        If Not lbRC Then
            Dim rmsg As String = _T("無法CD到下載目錄") & ":" & ls_UploadDir
            WriteLog(rmsg)
            MsgBox(rmsg)
            GoTo L0
        End If

        'start downloading file
        lbRC = FtpGetFile(hFtpSession, psProgName, lsProgTmpPath, False, _
                          FILE_ATTRIBUTE_NORMAL, FTP_TRANSFER_TYPE_BINARY + INTERNET_FLAG_RELOAD, 0)
        If lbRC = False Then
            '下載失敗
            MsgBox(_T("無法下載檔案"))
            GoTo L0
        End If

        '開始替換新的程式
        If FileExists(lsProgNamePath) Then
            ' Rename cannot overwrite, which is why the .bak deleted at the start must be gone
            ' before this line runs.
            Rename((lsProgNamePath), (lsProgBackupPath))
        End If
        Rename((lsProgTmpPath), (lsProgNamePath))

        MsgBox(ls1stIp & _T("更新下載OK:") & psProgName)
        FTPUpdateBK35 = True

L0:     On Error Resume Next
        If hFtpSession <> 0 Then InternetCloseHandle(hFtpSession)
        If hInet <> 0 Then InternetCloseHandle(hInet)
        Exit Function
L1:     ErrorProc("FTPUpdateBK35")
        Resume L0
        Resume Next
        Exit Function
    End Function

End Module
