' Holds process-wide settings as public fields with defaults (work folder, log, error, INI and
' logo file names, user and group identity, date and amount formats). Alongside them are helpers
' shared across the program: parsing a DI_166 scale reading, rotating a file to a .BAK copy,
' reloading VB registry settings from a comma-separated text file, and checks on printers, local
' 192.168 addresses and text content. The Win32 declarations cover window queries, INI files,
' wininet FTP, serial-port handles and raw spooler printing. Each helper sets its result to a
' default first (False, empty, or for TrimCRLF the input), sends errors through PROC_ERR to
' ErrorProc or ErrorSave, and resumes at PROC_EXIT, so callers see a failure as that default value
' rather than as an exception. Option Compare Text makes = and InStr comparisons in the module
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports VB = Microsoft.VisualBasic

Partial Module bmBase


  Private Declare Function GetWindow Lib "user32" (ByVal hwnd As Long, ByVal wCmd As Long) As Long
  Private Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Long, ByVal lpString As String, ByVal cch As Long) As Long
  Private Declare Function WaitForSingleObject Lib "kernel32" (ByVal hHandle As Long, ByVal dwMilliseconds As Long) As Long
  Private Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hwnd As Long, ByVal lpdwProcessId As Long) As Long
  Private Declare Function OpenProcess Lib "kernel32" (ByVal dwDesiredAccess As Long, ByVal bInheritHandle As Long, ByVal dwProcessId As Long) As Long
  Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Long) As Long
  Private Declare Function ExitWindowsEx Lib "user32" (ByVal uFlags As Long, ByVal dwReserved As Long) As Long
  Private Declare Function GetExitCodeProcess Lib "kernel32" (ByVal hProcess As Long, ByVal lpExitCode As Long) As Long

  ''' <summary>
  ''' The value read is written into the StringBuilder, whose capacity the caller passes as nSize;
  ''' the function result is the count of characters copied.
  ''' </summary>
  Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Int32, ByVal lpFileName As String) As Int32
  Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Int32

  Private Declare Function GetModuleFileName Lib "kernel32" Alias "GetModuleFileNameA" (ByVal hModule As Long, ByVal lpFileName As String, ByVal nSize As Long) As Long

  Private Declare Function InternetGetLastResponseInfo Lib "wininet.dll" Alias "InternetGetLastResponseInfoA" (ByRef lpdwError As Integer, ByVal lpszErrorBuffer As String, ByRef lpdwErrorBufferLength As Integer) As Boolean

  Private Declare Function GetWindowWord Lib "user32" (ByVal hwnd As Long, ByVal nIndex As Long) As Integer

  ''' <summary>
  ''' Access types and service kinds for InternetOpen and InternetConnect; INTERNET_SERVICE_FTP with
  ''' INTERNET_DEFAULT_FTP_PORT opens an FTP session, whose handle the Ftp functions below take.
  ''' </summary>
  Const INTERNET_OPEN_TYPE_PRECONFIG = 0
  Const INTERNET_OPEN_TYPE_DIRECT = 1
  Const INTERNET_OPEN_TYPE_PROXY = 3
  Const INTERNET_INVALID_PORT_NUMBER = 0
  Const INTERNET_SERVICE_FTP = 1
  Const INTERNET_SERVICE_GOPHER = 2
  Const INTERNET_SERVICE_HTTP = 3

  Const MAX_PATH As Integer = 260
  Const FTP_TRANSFER_TYPE_BINARY = &H2
  Const FTP_TRANSFER_TYPE_ASCII = &H1
  Const INTERNET_FLAG_NO_CACHE_WRITE = &H4000000
  Const INTERNET_FLAG_RELOAD = &H80000000
  Const INTERNET_FLAG_KEEP_CONNECTION = &H400000
  Const INTERNET_FLAG_MULTIPART = &H200000
  'passive mode
  Const INTERNET_FLAG_PASSIVE = &H8000000
  Const NO_ERROR = 0
  Const INTERNET_DEFAULT_FTP_PORT = 21
  Private Declare Function InternetOpen Lib "wininet.dll" Alias "InternetOpenA" (ByVal sAgent As String, ByVal lAccessType As Integer, ByVal sProxyName As String, ByVal sProxyBypass As String, ByVal lFlags As Integer) As Integer
  Private Declare Function InternetConnect Lib "wininet.dll" Alias "InternetConnectA" (ByVal hInternetSession As Integer, ByVal sServerName As String, ByVal nServerPort As Integer, ByVal sUsername As String, ByVal sPassword As String, ByVal lService As Integer, ByVal lFlags As Integer, ByVal lContext As Integer) As Integer
  Private Declare Function InternetCloseHandle Lib "wininet.dll" (ByVal hInet As Integer) As Integer
  Private Declare Function FtpSetCurrentDirectory Lib "wininet.dll" Alias "FtpSetCurrentDirectoryA" (ByVal hFtpSession As Integer, ByVal lpszDirectory As String) As Integer
  Private Declare Function FtpFindFirstFile Lib "wininet.dll" Alias "FtpFindFirstFileA" (ByVal hFtpSession As Integer, ByVal lpszSearchFile As String, ByRef lpFindFileData As WIN32_FIND_DATA, ByVal dwFlags As Integer, ByVal dwContent As Integer) As Integer
  Private Declare Function InternetFindNextFile Lib "wininet.dll" Alias "InternetFindNextFileA" (ByVal hFind As Integer, ByRef lpvFindData As WIN32_FIND_DATA) As Integer
  Private Declare Function FtpGetFile Lib "wininet.dll" Alias "FtpGetFileA" (ByVal hFtpSession As Integer, ByVal lpszRemoteFile As String, ByVal lpszNewFile As String, ByVal fFailIfExists As Boolean, ByVal dwFlagsAndAttributes As Integer, ByVal dwFlags As Integer, ByVal dwContext As Integer) As Integer
  Private Declare Function FtpPutFile Lib "wininet.dll" Alias "FtpPutFileA" (ByVal hFtpSession As Integer, ByVal lpszLocalFile As String, ByVal lpszRemoteFile As String, ByVal dwFlags As Integer, ByVal dwContext As Integer) As Integer
  Private Declare Function FtpRenameFile Lib "wininet.dll" Alias "FtpRenameFileA" (ByVal hFtpSession As Integer, ByVal lpszExisting As String, ByVal lpszNew As String) As Integer
  Private Declare Function FtpDeleteFile Lib "wininet.dll" Alias "FtpDeleteFileA" (ByVal hFtpSession As Integer, ByVal lpszFileName As String) As Integer

  ''' <summary>
  ''' Flags for opening a serial port with CreateFile: read plus write access, OPEN_EXISTING because
  ''' a device cannot be created, and INVALID_HANDLE_VALUE (-1) as the failure result to test
  ''' against.
  ''' </summary>
  Private Const GENERIC_READ As Integer = &H80000000
  Private Const GENERIC_WRITE As Integer = &H40000000
  Private Const OPEN_EXISTING As Integer = 3
  Private Const FILE_ATTRIBUTE_NORMAL As Integer = &H80
  Private Const INVALID_HANDLE_VALUE As Integer = -1

  ''' <summary>
  ''' Serial I/O runs in this order: CreateFile gives the handle, GetCommState and SetCommState read
  ''' and change its DCB, the timeout pair does the same for COMMTIMEOUTS, ReadFile and WriteFile
  ''' move bytes, and the IntPtr overload of CloseHandle releases it.
  ''' </summary>
  Private Declare Auto Function CreateFile Lib "kernel32.dll" Alias "CreateFile" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As IntPtr, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As IntPtr) As IntPtr
  Private Declare Auto Function GetCommState Lib "kernel32.dll" (ByVal nCid As IntPtr, ByRef lpDCB As DCB) As Boolean
  Private Declare Auto Function SetCommState Lib "kernel32.dll" (ByVal nCid As IntPtr, ByRef lpDCB As DCB) As Boolean
  Private Declare Auto Function GetCommTimeouts Lib "kernel32.dll" (ByVal hFile As IntPtr, ByRef lpCommTimeouts As COMMTIMEOUTS) As Boolean
  Private Declare Auto Function SetCommTimeouts Lib "kernel32.dll" (ByVal hFile As IntPtr, ByRef lpCommTimeouts As COMMTIMEOUTS) As Boolean
  Private Declare Auto Function WriteFile Lib "kernel32.dll" Alias "WriteFile" (ByVal hFile As IntPtr, ByVal lpBuffer As Byte(), ByVal nNumberOfBytesToWrite As Int32, ByRef lpNumberOfBytesWritten As Int32, ByVal lpOverlapped As IntPtr) As Boolean
  Private Declare Auto Function ReadFile Lib "kernel32.dll" (ByVal hFile As IntPtr, ByVal lpBuffer As Byte(), ByVal nNumberOfBytesToRead As Int32, ByRef lpNumberOfBytesRead As Int32, ByVal lpOverlapped As IntPtr) As Boolean
  Private Declare Auto Function CloseHandle Lib "kernel32.dll" (ByVal hObject As IntPtr) As Boolean


  Private Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hwnd As IntPtr) As Integer


  ''' <summary>
  ''' Values for the DCB Parity and StopBits fields: 0 means no parity or one stop bit, 1 odd and 2
  ''' even parity; only the odd and even ones are public.
  ''' </summary>
  Private Const NOPARITY = 0
  Public Const EVENPARITY = 2
  Public Const ODDPARITY = 1
  Private Const ONESTOPBIT = 0

  Private mbaEP_Buf() As Byte

  ''' <summary>
  ''' Defaults for shared paths; the log, error, INI and logo entries are bare file names without a
  ''' directory part.
  ''' </summary>
  Public gWorkDir As String = "C:\APClient"
  Public gDEBUG As Boolean = False
  Public gLOGFile As String = "Log.txt"
  Public gERRFile As String = "Err.txt"

  Public gINIFile As String = "App.INI"

  Public gLogoFile As String = "Logo.bmp"

  ''' <summary>
  ''' Raw spooler output must run in the order OpenPrinter, StartDocPrinter, StartPagePrinter,
  ''' WritePrinter, EndPagePrinter, EndDocPrinter, ClosePrinter; these bind the Unicode W entry
  ''' points, so DOCINFOW must carry wide strings.
  ''' </summary>
  Private Declare Unicode Function OpenPrinter Lib "winspool.Drv" Alias _
       "OpenPrinterW" (ByVal src As String, ByRef hPrinter As IntPtr, ByVal pd As IntPtr) As Boolean

  Private Declare Unicode Function ClosePrinter Lib "winspool.Drv" (ByVal hPrinter As IntPtr) As Boolean

  Private Declare Unicode Function StartDocPrinter Lib "winspool.Drv" Alias "StartDocPrinterW" (ByVal hPrinter As IntPtr, ByVal level As Integer, ByRef pDI As DOCINFOW) As Boolean

  Private Declare Unicode Function EndDocPrinter Lib "winspool.Drv" (ByVal hPrinter As IntPtr) As Boolean

  Private Declare Unicode Function StartPagePrinter Lib "winspool.Drv" (ByVal hPrinter As IntPtr) As Boolean

  Private Declare Unicode Function EndPagePrinter Lib "winspool.Drv" (ByVal hPrinter As IntPtr) As Boolean

  Private Declare Unicode Function WritePrinter Lib "winspool.Drv" (ByVal hPrinter As IntPtr, ByVal pBytes As IntPtr, ByVal dwCount As Int32, ByRef dwWritten As Int32) As Boolean


  Public gCorpName As String
  Public gCustName As String


  Public gUserID As String
  Public gUserName As String
  Public gUserPwd As String
  Public gGrpID As String
  ''' <summary>
  ''' Format patterns for dates and amounts; with gAmtFmt, 1234567.6 formats as 1,234,568.
  ''' </summary>
  Public gCalendar As String = "yyyy/MM/dd"
  Public gAmtFmt As String = "#,##0"
  Public gDateSep As String = "/"
  Public gQuotDateChar As String = "'"
  Public gIDMENUTitle As String = ""
  Public gIDMENUCNTSTR As String = ""
  Public gGetDate As String = ""
  Public LLID As String = ""

  Public vMsg As String = ""

  ''' <summary>
  ''' Returns True only when a stable record is found. pdWeight and psUnit are set only on that
  ''' path, and psErrMsg is set only when no 13-character record exists; other failures leave it
  ''' unchanged.
  ''' </summary>
  Public Function parse_DI166Buf(ByVal psBuf As String, ByRef pdWeight As Decimal, ByRef psUnit As String, ByRef psErrMsg As String) As Boolean
    On Error GoTo PROC_ERR

    Dim ars As String()
    Dim asLine As String()
    Dim sMsg As String
    Dim n, nRecLen As Integer
    Dim asTemp As String
    Dim sGotRec As String
    Dim bRet As Boolean

    bRet = False
    sGotRec = ""

    ' Pieces between LF characters; the last piece of exactly 13 characters wins, so when the
    ' buffer holds several readings the one nearest its end is used.
    ars = Split(psBuf, vbLf)

    sMsg = "==> DI_166 Read:" & psBuf
    Call WriteLog(sMsg)


    nRecLen = 0

    For n = 0 To ars.Length - 1

      If ars(n).Length = 13 Then
        sGotRec = ars(n)
        nRecLen = ars(n).Length

      End If

    Next


    If sGotRec = "" Then
      psErrMsg = "ERRORDATA"
      GoTo PROC_EXIT
    End If

    Dim sTrans As String
    ' The 13-character piece must itself contain a CR: the text before it carries the status and
    ' the text after it the weight. For example "AAB" & vbCr & "001250.00" is 3+1+9 characters,
    ' the third character of its status part is B, and "001250.00" goes to ValFS.
    asLine = Split(sGotRec, vbCr)


    Select Case nRecLen
      Case 13

        If asLine.Length < 2 Then
          sMsg = "DI_166 data record error:" & sGotRec
          Call WriteLog(sMsg)
          GoTo PROC_EXIT
        Else
          asTemp = asLine(0)
          sTrans = Mid(asTemp, 3, 1)
          ' Only B in the third position is accepted (b also matches under Option Compare Text);
          ' any other value leaves the result False without touching pdWeight.
          If sTrans <> "B" Then
            sMsg = _T("DI_166 不是stable狀態", "") & asLine(0)
            Call WriteLog(sMsg)
            GoTo PROC_EXIT
          End If

          asTemp = asLine(1)
          pdWeight = ValFS(asTemp)

          ' The unit is reported as kg whatever the buffer contains.
          psUnit = "kg"

        End If


      Case Else
        sMsg = "DI_166 unknow data format:" & sGotRec
        Call WriteLog(sMsg)
        sMsg = "sGotMsg.length:" & nRecLen
        Call WriteLog(sMsg)
        sMsg = "arRec.length:" & asLine.Length
        Call WriteLog(sMsg)
        GoTo PROC_EXIT
    End Select

    bRet = True


PROC_EXIT:
    On Error Resume Next
    parse_DI166Buf = bRet
    Exit Function

PROC_ERR:
    ErrorProc("parseWeightBuf")
    Resume PROC_EXIT
  End Function

  ''' <summary>
  ''' Keeps a single backup generation: an old name.BAK is deleted, then the current file is renamed
  ''' to name.BAK, so afterwards psFileName no longer exists. A missing source file still returns
  ''' True; False comes only from an exception in the delete or the move.
  ''' </summary>
  Public Function genBAKFile(psFileName As String) As Boolean
    On Error GoTo PROC_ERR

    Dim sBakFile As String


    genBAKFile = False

    sBakFile = psFileName & ".BAK"


    If FileExists(sBakFile) Then
      System.IO.File.Delete(sBakFile)
      Call DoEvents()
    End If

    If FileExists(psFileName) Then
      System.IO.File.Move(psFileName, sBakFile)
    End If

    genBAKFile = True

PROC_EXIT:
    On Error Resume Next
    Exit Function

PROC_ERR:
    ErrorSave("genBAKFile", "")
    Resume PROC_EXIT
  End Function

  ''' <summary>
  ''' Replaces the registry settings of several applications with the entries of a text file;
  ''' returns False for an empty path, a missing file or an error during loading.
  ''' </summary>
  Public Function LoadRegFile(ByVal psRegFile As String) As Boolean

    On Error GoTo PROC_ERR
    Dim asMsg() As String
    Dim sLine As String
    Dim nIdx As Integer
    Dim sRegFile As String
    Dim bRet As Boolean
    Dim karTxt As System.IO.StreamReader

    sRegFile = ""
    bRet = False

    If psRegFile = "" Then

      GoTo PROC_EXIT
    Else
      sRegFile = psRegFile
      If FileExists(sRegFile) = False Then GoTo PROC_EXIT

      On Error Resume Next

      ' The four application sections are wiped before loading; DeleteSetting raises an error when
      ' a section does not exist, which Resume Next ignores here.
      DeleteSetting("AP7")

      DeleteSetting("BK3")
      DeleteSetting("BK35")
      DeleteSetting("BKSendBHQ")


      On Error GoTo PROC_ERR

      ' Encoding.Default reads the file in the system's default code page.
      karTxt = New System.IO.StreamReader(sRegFile, System.Text.Encoding.Default)

      'txt轉成reg
      Do While karTxt.Peek <> -1

        sLine = karTxt.ReadLine

        ' Each line is app,section,key,value and only the first four fields are used, so a value
        ' containing a comma is cut there, e.g. BK35,Main,Path,C:\a,b saves C:\a.
        asMsg = Split(sLine, ",")

        ' Lines with fewer than four comma-separated fields are skipped. Option Compare Text
        ' makes the "SYS" test case-insensitive.
        If asMsg.Length >= 4 Then
          If asMsg(0) = "SYS" Then Continue Do

          On Error Resume Next


          ' The key may not exist yet, so errors from removing it are ignored before the value is
          ' saved.
          DeleteSetting(asMsg(0) & "", asMsg(1) & "", asMsg(2))

          On Error GoTo PROC_ERR

          SaveSetting(asMsg(0) & "", asMsg(1) & "", asMsg(2) & "", asMsg(3) & "")
          ' nIdx counts saved lines and is written out with each line only when CheckIDE() returns
          ' True.
          nIdx += 1


          If CheckIDE() Then


            Call WriteLog(Format(nIdx, "000") & ": " & sLine)


          End If

        End If


      Loop
      bRet = True

    End If

PROC_EXIT:
    On Error Resume Next

    ' karTxt is Nothing when the path was empty or missing, and the resulting error is absorbed by
    ' Resume Next. An error mid-loop leaves the lines already saved in the registry while the
    ' function returns False.
    karTxt.Close()

    LoadRegFile = bRet
    Exit Function

PROC_ERR:
    ErrorSave("LoadBK35Reg", "")
    Resume PROC_EXIT

  End Function

  ''' <summary>
  ''' With no declared return type the function returns a boxed Boolean as Object. The match is a
  ''' full-name comparison against PrinterSettings.InstalledPrinters, ignoring case under Option
  ''' Compare Text; an error gives False.
  ''' </summary>
  Public Function IsPrinterInstalled(ByVal psPrinterName As String)

    On Error GoTo PROC_ERR

    Dim oPrinters As Object

    Dim SFound As Boolean

    IsPrinterInstalled = False
    SFound = False

    For Each oPrinters In PrinterSettings.InstalledPrinters
      If psPrinterName = oPrinters Then
        SFound = True
        Exit For
      End If

    Next

    IsPrinterInstalled = SFound

PROC_EXIT:
    On Error Resume Next
    Exit Function

PROC_ERR:
    ErrorProc("IsPrinterInstalled")
    Resume PROC_EXIT
  End Function

  Public Function getIP() As String
    On Error GoTo PROC_ERR

    Dim HostIP As IPHostEntry
    Dim IPA As IPAddress
    Dim sIPA As String

    getIP = ""
    HostIP = Dns.GetHostEntry(Dns.GetHostName)

    For Each IPA In HostIP.AddressList

      If IPA.AddressFamily = AddressFamily.InterNetwork Then
        sIPA = IPA.ToString

        If Mid(sIPA, 1, 7) = "192.168" Then
          getIP = sIPA
        End If

      End If

    Next

PROC_EXIT:
    On Error Resume Next
    Exit Function

PROC_ERR:
    ErrorProc("getIP")
    Resume PROC_EXIT
  End Function

  ''' <summary>
  ''' Selects the address the same way getIP does, last match winning, but returns only its first
  ''' three octets.
  ''' </summary>
  Public Function getIPHead() As String
    On Error GoTo PROC_ERR

    Dim HostIP As IPHostEntry
    Dim IPA As IPAddress
    Dim sIPA As String

    Dim sIPHead As String

    getIPHead = ""
    HostIP = Dns.GetHostEntry(Dns.GetHostName)

    For Each IPA In HostIP.AddressList

      If IPA.AddressFamily = AddressFamily.InterNetwork Then
        sIPA = IPA.ToString

        If Mid(sIPA, 1, 7) = "192.168" Then

          sIPHead = Mid(sIPA, 9)


          sIPHead = "192.168." & Mid(sIPHead, 1, InStr(sIPHead, ".") - 1)
          getIPHead = sIPHead

        End If

      End If

    Next

PROC_EXIT:
    On Error Resume Next
    Exit Function

PROC_ERR:
    ErrorProc("getIPHead")
    Resume PROC_EXIT
  End Function

  Public Function HasChinese(ByVal psText As String) As Boolean


    On Error GoTo PROC_ERR

    Dim nByte As Integer

    Dim nLen As Integer

    HasChinese = False
    If psText = "" Then
      GoTo PROC_EXIT
    End If

    ' Compares the character count with the byte count in the Encoding.Default code page. Any
    ' character needing more than one byte makes them differ, so the result depends on the
    ' machine's code page and is not limited to Chinese. With a double-byte code page, "ab中" is 3
    ' characters and 4 bytes, giving True; empty input gives False.
    nLen = psText.Length
    nByte = Text.Encoding.Default.GetByteCount(psText)

    If nLen <> nByte Then

      HasChinese = True

    End If


PROC_EXIT:
    On Error Resume Next
    Exit Function

PROC_ERR:
    ErrorSave("HasChinese", "")
    Resume PROC_EXIT
  End Function

  Public Function CheckCRLF(ByVal psText As String) As Boolean
    On Error GoTo PROC_ERR
    Dim nPos As Integer


    ' True means the text contains no CR and no LF; any CR, LF or CRLF gives False, and an empty
    ' string gives True.
    CheckCRLF = False

    nPos = InStr(1, psText, vbCrLf)


    If nPos < 1 Then
      nPos = InStr(1, psText, vbLf)
      If nPos < 1 Then
        nPos = InStr(1, psText, vbCr)

        If nPos < 1 Then
          CheckCRLF = True

        End If

      End If

    End If


PROC_EXIT:
    On Error Resume Next
    Exit Function

PROC_ERR:
    ErrorSave("CheckCRLF", "")
    Resume PROC_EXIT
  End Function

  Public Function CheckIntNum(ByVal psBuf As String) As Boolean
'0-9數字
    On Error GoTo PROC_ERR

    ' Empty input gives False. Signs and surrounding spaces pass IsNumeric but fail the character
    ' loop, so "-3" and " 7" are rejected while "0012" is accepted. There is no length limit, so
    ' digit strings too large for any integer type still return True.
    CheckIntNum = False

    If psBuf = "" Then

      GoTo PROC_EXIT
    End If

    ' After IsNumeric, a decimal point or any character other than 0-9 is rejected.
    If Not IsNumeric(psBuf) Then GoTo PROC_EXIT
    If InStr(psBuf, ".") <> 0 Then GoTo PROC_EXIT
    For Each c As Char In psBuf
      If AscW(c) < 48 Or AscW(c) > 57 Then GoTo PROC_EXIT
    Next

    CheckIntNum = True

PROC_EXIT:
    On Error Resume Next
    Exit Function

PROC_ERR:
    ErrorSave("CheckIntNum", "")
    Resume PROC_EXIT
  End Function

  Public Function TrimCRLF(ByVal psText As String) As String

    On Error GoTo PROC_ERR

    Dim sWork As String


    ' The input itself is the result on an error or on the blank early exit.
    TrimCRLF = psText


    ' Trim strips only spaces, so a string of spaces is returned as is, while one holding only CR
    ' or LF carries on and becomes empty.
    If Trim(psText) = "" Then


      GoTo PROC_EXIT


    End If


    sWork = psText

    ' Line breaks are removed everywhere, not only at the ends: "A" & vbCrLf & "B" & vbLf gives
    ' "AB".
    sWork = Replace(sWork, vbNewLine, "")
    sWork = Replace(sWork, vbCr, "")
    sWork = Replace(sWork, vbLf, "")

    TrimCRLF = sWork

PROC_EXIT:
    On Error Resume Next
    Exit Function

PROC_ERR:
    ErrorSave("TrimCRLF", "")
    Resume PROC_EXIT

  End Function


End Module
