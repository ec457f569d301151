' Collects shared helpers for the application: byte-length string padding, serial and parallel
' port I/O through Win32 handles, INI reads and writes, startup setup of global paths and formats,
' caption translation for forms, and quoting of values for SQL text. InitGlobal fills gINIFile,
' LLID, gCalendar and gDateSep, which getIni and putIni without a file argument, _T,
' QuotDate(Date) and DateAddSep read, so it has to run first. Ports follow PortOpen, then PortPut
' or PortRead on the returned handle, then PortClose. Most routines send runtime errors to
' ErrorSave or ErrorProc and then resume at the next statement. Option Compare Text makes string
' equality tests and string Select Case ignore case.
Option Compare Text
Imports System.Drawing.Printing
Imports System.Drawing
Imports Microsoft.VisualBasic

Imports System
Imports System.Text
Imports System.Data
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices


Partial Module bmBase

    ''' <summary>
    ''' Returns the first piLen characters. A zero or negative length gives an empty string, and Mid
    ''' clips a length past the end, so LeftFS("abc", 5) gives "abc".
    ''' </summary>
    Public Function LeftFS(ByVal psString As String, ByVal piLen As Integer) As String
        On Error GoTo ErrorHandler
        If piLen <= 0 Then
            LeftFS = ""
        Else
            LeftFS = Mid(psString, 1, piLen)
        End If
        Exit Function
ErrorHandler:
        ErrorSave("LeftFS")
        Resume Next
    End Function

    ''' <summary>
    ''' Example: RightFS("abcdef", 2) starts Mid at 6 + 1 - 2 = 5 and returns "ef". A length above
    ''' the string length returns the whole string, so Mid never gets a start below 1.
    ''' </summary>
    Public Function RightFS(ByVal psString As String, ByVal piLen As Integer) As String
        On Error GoTo ErrorHandler
        If piLen <= 0 Then
            RightFS = ""
        ElseIf piLen > Len(psString) Then
            RightFS = psString
        Else
            RightFS = Mid(psString, Len(psString) + 1 - piLen, piLen)
        End If
        Exit Function
ErrorHandler:
        ErrorSave("RightFS")
        Resume Next
    End Function

    ''' <summary>
    ''' Opens a device by name and passes its handle back through piPtr, which stays 0 on any
    ''' failure. Names starting with COM get baud rate, data bits, parity and read timeout applied.
    ''' Other names skip the DCB step. Returns True only when every step has succeeded.
    ''' </summary>
    Public Function PortOpen(ByVal psPort As String, ByRef piPtr As IntPtr, Optional ByVal piBaudRate As Integer = 9600, Optional ByVal piParity As Integer = 0, Optional ByVal piTimeOut As Integer = 1000, Optional ByVal piDataBits As Integer = &H8) As Boolean
        Dim Timeouts As COMMTIMEOUTS
        Dim HandleCom As IntPtr
        Dim ReadHandle As Boolean
        Dim Lput As Integer
        Dim wOP As Boolean
        Dim pdcb As DCB
        psPort = UCase(psPort)
        HandleCom = INVALID_HANDLE_VALUE
        wOP = False
        ' Cleared first, so a caller that ignores the return value sees 0 rather than an old
        ' handle.
        piPtr = 0
        If Microsoft.VisualBasic.Left(psPort, 3) = "COM" Then
            Try
                ' A share mode of 0 opens the port exclusively, so a second open of the same port
                ' fails here while the first handle is still open.
                HandleCom = CreateFile(psPort, GENERIC_READ Or GENERIC_WRITE, 0, IntPtr.Zero, OPEN_EXISTING, FILE_ATTRIBUTE_NORMAL, IntPtr.Zero)
                If HandleCom.ToInt32 = INVALID_HANDLE_VALUE Then
                    Throw New CommException("Com Port Open Error!!" & psPort)
                End If

                ' The current DCB is read first, so fields that are not set below keep the
                ' driver's values.
                ReadHandle = GetCommState(HandleCom, pdcb)
                If Not ReadHandle Then
                    Throw New CommException("COM Port State Error!!" & psPort)
                End If

                pdcb.BaudRate = piBaudRate
                pdcb.ByteSize = piDataBits
                ' Parity codes follow the Win32 DCB values. Any code other than 0, 1 or 2 falls
                ' back to 0.
                Select Case piParity
                    Case 0
                        pdcb.Parity = 0   'None
                    Case 2
                        pdcb.Parity = 2   'Even
                    Case 1
                        pdcb.Parity = 1   'Odd
                    Case Else
                        pdcb.Parity = 0
                End Select
                ' 0 is the DCB value for one stop bit. The stop-bit count is not a parameter.
                pdcb.StopBits = 0

                ReadHandle = SetCommState(HandleCom, pdcb)
                If Not ReadHandle Then Throw New CommException("Unable to reconfigure COM1")

                ReadHandle = GetCommTimeouts(HandleCom, Timeouts)
                If Not ReadHandle Then Throw New CommException("Unable to retrieve current time-out settings")

                ' With the interval and the multiplier at 0, a ReadFile waits at most piTimeOut
                ' milliseconds in total, whatever the buffer size, and returns what has arrived by
                ' then. Zero write values turn write timeouts off.
                Timeouts.ReadIntervalTimeout = 0
                Timeouts.ReadTotalTimeoutConstant = piTimeOut
                Timeouts.ReadTotalTimeoutMultiplier = 0
                Timeouts.WriteTotalTimeoutConstant = 0
                Timeouts.WriteTotalTimeoutMultiplier = 0
                ' Closed here because piPtr is not set on this path, so no caller would get the
                ' handle to close it.
                If Not SetCommTimeouts(HandleCom, Timeouts) Then
                    PortClose(HandleCom)
                    Return False
                End If

                piPtr = HandleCom
                Return True
            Catch ex As Exception
                ErrorSave("PortOpen")
                ' HandleCom starts as INVALID_HANDLE_VALUE, so a failure before CreateFile
                ' succeeds skips the close.
                If HandleCom.ToInt32 <> INVALID_HANDLE_VALUE Then PortClose(HandleCom)
                Return False
            Finally
            End Try
        End If
        'LPT_Port
        Try
            ' Used for every name that does not start with COM. No DCB is applied here, and the
            ' read timeout is fixed at 1000 ms regardless of piTimeOut.
            HandleCom = CreateFile(psPort, GENERIC_READ Or GENERIC_WRITE, 0, IntPtr.Zero, OPEN_EXISTING, FILE_ATTRIBUTE_NORMAL, IntPtr.Zero)
            If HandleCom.ToInt32 = INVALID_HANDLE_VALUE Then
                Throw New CommException("LPT Port Open Error!!" & psPort)
            End If

            ReadHandle = GetCommTimeouts(HandleCom, Timeouts)
            If Not ReadHandle Then Throw New CommException("Unable to retrieve current time-out settings")

            Timeouts.ReadIntervalTimeout = 0
            Timeouts.ReadTotalTimeoutConstant = 1000
            Timeouts.ReadTotalTimeoutMultiplier = 0
            Timeouts.WriteTotalTimeoutConstant = 0
            Timeouts.WriteTotalTimeoutMultiplier = 0
            If Not SetCommTimeouts(HandleCom, Timeouts) Then
                Return False
            End If

            piPtr = HandleCom
            Return True
        Catch ex As Exception
            ErrorSave("PortOpen")
            Return False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Errors are ignored. The result is CloseHandle's success flag.
    ''' </summary>
    Public Function PortClose(ByVal piHandler As IntPtr) As Boolean
        On Error Resume Next
        Return CloseHandle(piHandler)
    End Function

    ''' <summary>
    ''' Encodes the text with Encoding.Default, the same encoding LenB and FixLenString measure
    ''' with, and writes it synchronously to the handle from PortOpen.
    ''' </summary>
    Public Function PortPut(ByVal pHandler As IntPtr, ByVal psText As String) As Boolean
        On Error GoTo ErrorHandler
        Dim BytesSent As Integer
        Dim bytebuf() As Byte       'Bytes to send
        Dim pbRet As Boolean = False, wOP As Boolean
        bytebuf = System.Text.Encoding.Default.GetBytes(psText)
        wOP = WriteFile(pHandler, bytebuf, bytebuf.Length, BytesSent, IntPtr.Zero)
        pbRet = True
        Return pbRet
ErrorHandler:
        ErrorSave("PortPut_String")
        Resume Next
    End Function

    Public Function PortPut(ByVal pHandler As IntPtr, ByVal pArray() As Byte) As Boolean
        On Error GoTo ErrorHandler
        Dim BytesSent As Integer
        Dim pbRet As Boolean = False, wOP As Boolean
        wOP = WriteFile(pHandler, pArray, pArray.Length, BytesSent, IntPtr.Zero)
        pbRet = True
        Return pbRet
ErrorHandler:
        ErrorSave("PortPut_Byte")
        Resume Next
    End Function

    ''' <summary>
    ''' Reads up to piBufSize bytes, waiting no longer than the read timeout set by PortOpen. The
    ''' bytes are copied into the caller's paReadByte, which must already hold at least that many
    ''' elements because Array.Copy does not grow it. piReadLen gets the count. A timeout with no
    ''' data returns False.
    ''' </summary>
    Public Function PortRead(ByVal pHandler As IntPtr, ByRef paReadByte() As Byte, Optional ByVal piBufSize As Integer = 1024, Optional ByRef piReadLen As Integer = 0) As Boolean
        On Error GoTo ErrorHandler
        Dim BytesRead As Integer
        Dim numrate As Integer
        Dim readbuf() As Byte       'Bytes read
        Dim pbRet As Boolean = False, wOP As Boolean
        numrate = piBufSize
        ' ReDim to numrate - 1 gives exactly numrate elements, matching the byte count passed to
        ' ReadFile.
        ReDim readbuf(numrate - 1)
        wOP = ReadFile(pHandler, readbuf, numrate, BytesRead, IntPtr.Zero)
        piReadLen = BytesRead
        If BytesRead >= 1 Then
            Array.Copy(readbuf, paReadByte, BytesRead)
            pbRet = True
        End If
        Return pbRet
ErrorHandler:
        ErrorSave("PortRead")
        Resume Next
    End Function

    ''' <summary>
    ''' Performs the same read as the byte overload, but decodes the received bytes with
    ''' Encoding.Default into psReadText and logs the count and a hex dump. psReadText is left
    ''' unchanged when nothing arrives.
    ''' </summary>
    Public Function PortRead(ByVal pHandler As IntPtr, ByRef psReadText As String, Optional ByVal piBufSize As Integer = 1024, Optional ByRef piReadLen As Integer = 0) As Boolean
        On Error GoTo ErrorHandler
        Dim BytesRead As Integer
        Dim numrate As Integer
        Dim readbuf() As Byte       'Bytes read
        Dim pbRet As Boolean = False, wOP As Boolean
        numrate = piBufSize
        ReDim readbuf(numrate - 1)
        wOP = ReadFile(pHandler, readbuf, numrate, BytesRead, IntPtr.Zero)
        piReadLen = BytesRead
        If BytesRead >= 1 Then
            WriteLog("BytesRead:" & BytesRead)
            WriteLog("Hex:" & HexDumpA(readbuf, 10, " "))
            ' Only the first BytesRead bytes are decoded. Otherwise the unused zero bytes of
            ' readbuf would add trailing characters.
            psReadText = System.Text.Encoding.Default.GetString(readbuf, 0, BytesRead)
            pbRet = True
        End If

        Return pbRet
ErrorHandler:
        ErrorSave("PortRead")
        Resume Next
    End Function

    ''' <summary>
    ''' When the file is missing, shows the path in a message box instead of starting Notepad.
    ''' </summary>
    Public Sub OpenTxtFile(ByVal psFileName As String)
        On Error GoTo ErrorHandler
        Dim lsMsg As String
        If Not FileExists(psFileName) Then
            lsMsg = _T("檔案找不到") & ":" & psFileName
            MessageBox.Show(lsMsg)
            Exit Sub
        End If
        System.Diagnostics.Process.Start("Notepad.Exe", psFileName)
        Exit Sub
ErrorHandler:
        ErrorProc("OpenTxtFile")
        Resume Next
    End Sub

    ''' <summary>
    ''' Feeds the command to a hidden cmd.exe on standard input and returns everything the shell
    ''' printed, which includes cmd's own prompt lines as well as the command's output.
    ''' </summary>
    Public Function CmdRunRead(ByVal psCmd As String) As String
        On Error GoTo ErrorHandler
        Dim pi As System.Diagnostics.Process = New System.Diagnostics.Process
        pi.StartInfo.UseShellExecute = False
        pi.StartInfo.RedirectStandardInput = True
        pi.StartInfo.RedirectStandardOutput = True
        pi.StartInfo.FileName = "cmd.exe"
        pi.StartInfo.CreateNoWindow = True     '隱藏cmd.exe視窗
        pi.Start()
        Dim myinput As System.IO.StreamWriter = pi.StandardInput
        myinput.WriteLine(psCmd)
        ' Closing standard input makes cmd.exe exit after the command, so ReadToEnd below can
        ' reach the end of the stream. Without this, the read would keep waiting.
        myinput.Close()
        ' Output is read fully before WaitForExit, so a full output pipe cannot block the child
        ' while this thread waits for it to exit.
        Dim CMDResult As String = pi.StandardOutput.ReadToEnd
        pi.WaitForExit()
        pi.Close()
        Return CMDResult
        Exit Function
ErrorHandler:
        ErrorProc("CmdRunRead")
        Resume Next
    End Function

    ''' <summary>
    ''' Copies the file into memory and closes the file before building the image. The file is
    ''' therefore not locked while the Image is in use, and the MemoryStream stays alive for
    ''' Image.FromStream.
    ''' </summary>
    Public Function LoadImageFromFile(ByVal psFileName As String) As System.Drawing.Image
        On Error GoTo ErrorHandler
        Dim oStream As New System.IO.FileStream(psFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        Dim oMem As New System.IO.MemoryStream()
        oStream.CopyTo(oMem)
        oStream.Close()
        ' Rewound so that FromStream reads from the first byte rather than from the end position
        ' left by CopyTo.
        oMem.Position = 0
        Dim pI As System.Drawing.Image = System.Drawing.Image.FromStream(oMem)
        Return pI
        Exit Function
ErrorHandler:
        ErrorProc("LoadImageFromFile")
        Resume Next
    End Function

    Private Sub ProtoSub()
        On Error GoTo ErrorHandler

        Exit Sub
ErrorHandler:
        ErrorProc("ProtoSub")
        Resume Next
    End Sub

    ''' <summary>
    ''' Always returns False. TestDebugMode, which sets the flag, is not called from here.
    ''' </summary>
    Public Function CheckDebugMode() As Boolean
        Dim b As Boolean = False
        Return b
    End Function

    Private Function TestDebugMode(ByRef b As Boolean) As String
        b = True
        Return _T("在IDE環境執行中")
    End Function

    ''' <summary>
    ''' Rotates a file once it reaches piChkSize kilobytes. It is renamed in the same folder to a
    ''' .bak name built from the name without extension, an underscore and GetFileExt's result.
    ''' Missing or smaller files are left alone.
    ''' </summary>
    Public Sub ClearFile(ByVal psFile As String, Optional ByVal piChkSize As Integer = 1024)
        On Error GoTo ErrHandle
        Dim lLen As Long, llf As IO.FileInfo
        Dim lsNewFile As String = GetFileNameNoExt(psFile) & "_" & GetFileExt(psFile) & ".bak"
        lsNewFile = GetPath(psFile) & "\" & lsNewFile
        If Not System.IO.File.Exists(psFile) Then
            Exit Sub
        End If
        llf = New IO.FileInfo(psFile)
        lLen = llf.Length
        ' With the default of 1024, the threshold is 1024 * 1024 = 1,048,576 bytes.
        If lLen >= piChkSize * 1024 Then
            WriteText("ClearFile:" & psFile, "C:\APClient\LogC.txt", Nothing)
            If FileExists(lsNewFile) Then
                ' File.Move fails when the target exists, so the earlier backup is deleted first.
                System.IO.File.Delete(lsNewFile)
                DoEvents()
            End If
            System.IO.File.Move(psFile, lsNewFile)
        End If
Exit_Sub:
        On Error Resume Next

        Exit Sub
' Logs to a fixed file through WriteText rather than through ErrorProc, then jumps to Exit_Sub, so
' a failed rotation does not stop the caller.
ErrHandle:
        Dim lsMsg As String
        lsMsg = "[" & "ClearFile" & "]" & Err.Source & "/" & Err.Erl & vbCrLf
        lsMsg = lsMsg & "Err No: " & Err.Number & " => " & Err.Description
        WriteText(lsMsg, "C:\APClient\LogC.txt", Nothing)
        Resume Exit_Sub
        Resume Next
    End Sub

    Public Sub InitFormText(ByRef fm As System.Windows.Forms.Form)

    End Sub

    ''' <summary>
    ''' Builds the global file paths from the executable's location. The INI name defaults to the
    ''' executable name plus .INI. With no psPath, the INI goes in ..\DAT and the log and error
    ''' files go in ..\LOG, relative to the application folder. Example: for C:\App\Bin\Demo.exe
    ''' with no arguments, gINIFile is C:\App\Bin\..\DAT\Demo.INI.
    ''' </summary>
    Public Sub InitGlobal(Optional ByVal psIniFile As String = "", Optional ByVal psPath As String = "")
        Dim lsPath As String
        lsPath = My.Application.Info.DirectoryPath
        Dim lsProcName As String, lsExeName As String, lsAssemblyNm As String
        lsProcName = Process.GetCurrentProcess.ProcessName
        lsAssemblyNm = Reflection.Assembly.GetExecutingAssembly.Location
        lsExeName = System.IO.Path.GetFileNameWithoutExtension(lsAssemblyNm)
        Dim lsIniFile As String
        If psIniFile = "" Then
            lsIniFile = lsExeName & ".INI"
        Else
            lsIniFile = psIniFile
        End If
        If psPath = "" Then
            gINIFile = lsPath & "\..\DAT\" & lsIniFile
            gLOGFile = lsPath & "\..\LOG\" & lsExeName & ".LOG"
            gERRFile = lsPath & "\..\LOG\" & lsExeName & ".ERR"
        Else
            gINIFile = psPath & "\" & lsIniFile
            gLOGFile = psPath & "\" & lsExeName & ".LOG"
            gERRFile = psPath & "\" & lsExeName & ".ERR"
        End If

        ' Files are rotated before any new entries are written: the log at 2048 KB and the error
        ' file at the default 1024 KB.
        ClearFile(gLOGFile, 2048)
        ClearFile(gERRFile)
        ' LLID decides whether _T converts text to Simplified Chinese. When the INI leaves it
        ' blank, a zh-CN culture sets it to GB and any other culture leaves it blank.
        LLID = getIni("PARAM", "LLID")
        If LLID = "" Then
            Dim ci As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture
            Select Case ci.Name
                Case "zh-CN"
                    LLID = "GB"
                Case Else
            End Select
        End If

        ' From here any runtime error jumps to Exit_Sub. A failing INI read then leaves the
        ' remaining globals unset instead of stopping startup.
        On Error GoTo Exit_Sub
        Dim lsCaption As String
        Dim lsAutoDSN As String, lsDBID As String
        lsCaption = ""
        lsAutoDSN = ""
        lsDBID = ""

        gCustName = getIni("PARAM", "CustName")
        gCorpName = getIni("PARAM", "CorpName")
        gLogoFile = getIni("PARAM", "LogoFile")
        gCalendar = getIni("PARAM", "Calendar")
        gDateSep = getIni("PARAM", "DateSep")
        If gCalendar = "" Then gCalendar = "yyyy/MM/dd"
        If gDateSep = "" Then gDateSep = "/"
        ' Maps upper-case year and day tokens to .NET format letters, e.g. YYYY/MM/DD becomes
        ' yyyy/MM/dd. MM is left alone because upper-case MM already means month.
        gCalendar = Replace(gCalendar, "YYYY", "yyyy")
        gCalendar = Replace(gCalendar, "DD", "dd")
        gAmtFmt = getIni("PARAM", "AmtFmt")
        If gAmtFmt = "" Then gAmtFmt = "#,##0"

        ' With no language id, a dash separator is replaced by a slash. A calendar with a dash
        ' after its first character is reset to yyyy/MM/dd. Both changes are saved, so the INI
        ' stays corrected for later runs.
        If LLID = "" Then
            If gDateSep = "-" Then
                gDateSep = "/"
                putIni("PARAM", "DateSep", gDateSep)
            End If
            If InStr(gCalendar, "-") > 1 Then
                gCalendar = "yyyy/MM/dd"
                putIni("PARAM", "Calendar", gCalendar)
            End If
        End If



Exit_Sub:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("InitGlobal")
        Resume Next
    End Sub

    ''' <summary>
    ''' Translates captions on a container by control-name prefix and recurses into pnl, tab, pag
    ''' and gbx children. For cmd, btn and chk controls, a Caption.txt entry can replace the text,
    ''' and the value _X_ hides the control instead. lbl, txt, pag and gbx text goes through _T.
    ''' Other prefixes are left untouched.
    ''' </summary>
    Public Sub initCaption(ByRef container As Windows.Forms.Control, Optional ByVal pbUseCaptionFile As Boolean = False)
        Dim cc As Control
        Dim lsCaption As String
        ' Any error ends the walk at Exit_Sub, so the controls after a failing one keep their
        ' text.
        On Error GoTo Exit_Sub
        container.Text = _T(container.Text)
        For Each cc In container.Controls
            lsCaption = ""
            Select Case LCase(LeftFS(cc.Name, 3))
                Case "cmd", "btn", "chk"
                    If pbUseCaptionFile Then
                        lsCaption = getIni(App.Path + "\Caption.txt", "PARAM", cc.Name)
                        If cc.Name = "cmdTakeOut" Then
                        End If
                    End If
                    ' With no Caption.txt entry, or with the file not in use, the control's
                    ' current text is translated instead.
                    If lsCaption = "" Then
                        lsCaption = _T(cc.Text)
                        If lsCaption <> "" Then cc.Text = lsCaption
                    ElseIf lsCaption = "_X_" Then
                        cc.Visible = False
                    Else
                        cc.Text = lsCaption
                    End If
                Case "lbl", "txt"
                    lsCaption = _T(cc.Text)
                    If lsCaption <> "" Then cc.Text = lsCaption
                Case "pnl"
                    initCaption(cc, pbUseCaptionFile)
                Case "tab"
                    initCaption(cc, pbUseCaptionFile)
                Case "pag", "gbx"
                    lsCaption = _T(cc.Text)
                    If lsCaption <> "" Then cc.Text = lsCaption
                    initCaption(cc, pbUseCaptionFile)
            End Select
        Next
Exit_Sub:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorSave("initCaption")
        Resume Next
    End Sub

    ''' <summary>
    ''' Puts psParam1 in place of every %% in the message, e.g. _T("File %%", "a.txt") gives "File
    ''' a.txt". The result is converted to Simplified Chinese with locale 2052 only when LLID is GB.
    ''' </summary>
    Public Function _T(ByVal psMsg As String, Optional ByVal psParam1 As String = "") As String
        Dim lsMsg As String
        lsMsg = Replace(psMsg, "%%", psParam1)
        If LLID.ToUpper = "GB" Then
            lsMsg = StrConv(lsMsg, VbStrConv.SimplifiedChinese, 2052)
        End If
        _T = lsMsg
    End Function

    Public Function AppPath() As String
        Return System.Windows.Forms.Application.StartupPath
    End Function

    Public Function FileExists(ByVal psFile As String) As Boolean
        Return My.Computer.FileSystem.FileExists(psFile)
    End Function

    Public Function DirExists(ByVal psDir As String) As Boolean
        Return My.Computer.FileSystem.DirectoryExists(psDir)
    End Function

    ''' <summary>
    ''' Removes the extension from the file-name part and drops any folders, so C:\Dir\a.b.txt gives
    ''' a.b. An empty path returns an empty string before FileInfo can reject it.
    ''' </summary>
    Public Function GetFileNameNoExt(ByVal psFileName As String)
        If psFileName = "" Then Return ""
        Dim lf As IO.FileInfo, lsExt As String
        Dim lsName As String
        lf = New IO.FileInfo(psFileName)
        lsExt = lf.Extension

        lsName = lf.Name
        Return Mid(lsName, 1, lsName.Length - lsExt.Length)
    End Function

    Public Function getIni(ByVal psSection As String, ByVal psKey As String) As String
        Return getIni(gINIFile, psSection, psKey)
    End Function

    Public Function getIni(ByVal psKey As String) As String
        Return getIni(gINIFile, "PARAM", psKey)
    End Function

    ''' <summary>
    ''' Uses a 255-character buffer and an empty default, so a missing file, section or key each
    ''' returns an empty string. Longer values are cut to the buffer size.
    ''' </summary>
    Public Function getIni(ByVal psIniFile As String, ByVal psSection As String, ByVal psKey As String) As String
        On Error Resume Next

        Dim rValue As StringBuilder
        Dim Size As Integer
        rValue = New System.Text.StringBuilder(255)
        Size = GetPrivateProfileString(psSection, psKey, "", rValue, 255, psIniFile)

        Return rValue.ToString
    End Function

    ''' <summary>
    ''' Writes to gINIFile, so InitGlobal must already have set it.
    ''' </summary>
    Public Sub putIni(ByVal psSection As String, ByVal psKey As String, ByVal psValue As String)
        Dim lLng As Long
        lLng = WritePrivateProfileString(psSection, psKey, psValue, gINIFile)
    End Sub

    ''' <summary>
    ''' Short form that writes to the PARAM section of gINIFile.
    ''' </summary>
    Public Sub putIni(ByVal psKey As String, ByVal psValue As String)
        Dim lLng As Long
        Dim lsSection As String = "PARAM"
        lLng = WritePrivateProfileString(lsSection, psKey, psValue, gINIFile)
    End Sub

    Public Sub putIni(ByVal psInifile As String, ByVal psSection As String, ByVal psKey As String, ByVal psValue As String)
        Dim lLng As Long
        lLng = WritePrivateProfileString(psSection, psKey, psValue, psInifile)
    End Sub

    ''' <summary>
    ''' An empty name returns 0 without calling GetFileInfo.
    ''' </summary>
    Public Function FileSize(ByVal psFile As String) As Long
        If psFile = "" Then Return 0L
        Return FileSize(My.Computer.FileSystem.GetFileInfo(psFile))
    End Function

    ''' <summary>
    ''' Returns the size in thousands of bytes, rounded down by Int. A 2,999-byte file gives 2, and
    ''' a missing file gives 0.
    ''' </summary>
    Public Function FileSize(ByVal pFile As System.IO.FileInfo) As Long
        If Not pFile.Exists Then Return 0L
        Return Int(pFile.Length / 1000)
    End Function

    ''' <summary>
    ''' Right and Left in these names give the text's alignment. FixLenRight pads on the left,
    ''' FixLenLeft pads on the right, and FixLenRightWith0("42", 5) gives "00042".
    ''' </summary>
    Public Function FixLenRight(ByVal psText As String, ByVal piLen As Integer) As String
        Return FixLenString(psText, piLen)
    End Function
    Public Function FixLenRightWith0(ByVal psText As String, ByVal piLen As Integer) As String
        Return FixLenString(psText, piLen, True, "0")
    End Function
    Public Function FixLenLeft(ByVal psText As String, ByVal piLen As Integer) As String
        Return FixLenString(psText, piLen, False)
    End Function

    ''' <summary>
    ''' Centres text within piLen byte positions measured by LenB, with any odd space going to the
    ''' right. Example: "ab" in 7 leaves 5 spaces, 2 on the left and 3 on the right. Text wider than
    ''' piLen is cut by CutField.
    ''' </summary>
    Public Function FixLenCenter(ByVal psText As String, ByVal piLen As Integer) As String
        On Error GoTo ErrorHandler
        Dim lsText As String = ""
        Dim liLen As Integer
        Dim liLeft As Integer
        Dim liLN As Integer
        liLeft = LenB(psText)
        If piLen < liLeft Then
            lsText = CutField(psText, 1, piLen)
            Return lsText
        End If
        liLN = piLen - liLeft
        liLeft = Int(liLN / 2)
        lsText = Space(liLeft) & psText & Space(liLN - liLeft)
        Return lsText
Exit_Sub:
        On Error Resume Next
        Exit Function
ErrorHandler:
        ErrorProc("FixLenCenter")
        Resume Next
    End Function


    ''' <summary>
    ''' Pads or cuts text to piLen bytes in Encoding.Default, so a character that encodes to two
    ''' bytes takes two positions. Shorter text is padded with psChar, on the left when pbRight is
    ''' True, so "abc" in 5 gives "  abc". Longer text is cut to piLen bytes and decoded back.
    ''' </summary>
    Private Function FixLenString(ByVal psText As String, ByVal piLen As Integer, Optional ByVal pbRight As Boolean = True, Optional ByVal psChar As String = " ") As String
        If psText = "" Then Return New String(psChar, piLen)

        Dim bytes() As Byte = System.Text.Encoding.Unicode.GetBytes(psText)
        Dim ascii() As Byte = System.Text.Encoding.Convert(System.Text.Encoding.Unicode, System.Text.Encoding.Default, bytes)
        Dim liLen As Integer
        liLen = ascii.Length
        If liLen <= piLen Then
            Dim tStr As String = New String(psChar, piLen - liLen)
            If pbRight Then
                Return tStr & psText
            Else
                Return psText & tStr
            End If
        End If
        ReDim Preserve ascii(piLen - 1)
        bytes = System.Text.Encoding.Convert(System.Text.Encoding.Default, System.Text.Encoding.Unicode, ascii)
        Return System.Text.Encoding.Unicode.GetString(bytes)
    End Function

    ''' <summary>
    ''' Returns the byte count in Encoding.Default, which can exceed the character count when
    ''' characters encode to more than one byte.
    ''' </summary>
    Public Function LenB(ByVal psText As String) As Integer
        If psText = "" Then Return 0

        Dim bytes() As Byte = System.Text.Encoding.Unicode.GetBytes(psText)
        Dim ascii() As Byte = System.Text.Encoding.Convert(System.Text.Encoding.Unicode, System.Text.Encoding.Default, bytes)
        Return ascii.Length
    End Function

    ''' <summary>
    ''' An empty path stays empty rather than becoming a bare separator. psChar lets a different
    ''' separator be appended.
    ''' </summary>
    Public Function AddBackslash(ByVal psPath As String, Optional ByVal psChar As String = "\") As String
        If psPath = "" Then Return ""
        If Not Right(psPath, 1) = psChar Then Return psPath & psChar
        Return psPath
    End Function

    ''' <summary>
    ''' Returns Nothing, which for Date is its default value, when the text is not a date.
    ''' </summary>
    Public Function CVDate(ByVal psDate As String) As Date
        If Not IsDate(psDate) Then Return Nothing
        Dim ldDate As Date
        ldDate = Date.Parse(psDate)
        Return ldDate
    End Function

    ''' <summary>
    ''' FirstDayOfWeek.Monday makes Weekday return 1 for Monday through 7 for Sunday, matching the
    ''' Case order. Non-dates return an empty string.
    ''' </summary>
    Public Function CWeekDay(ByVal psDate As String) As String
        If Not IsDate(psDate) Then Return ""
        Dim liWeek As Integer
        Dim lsMsg As String
        lsMsg = ""
        liWeek = Weekday(CVDate(psDate), FirstDayOfWeek.Monday)
        Select Case liWeek
            Case 1
                lsMsg = _T("一")
            Case 2
                lsMsg = _T("二")
            Case 3
                lsMsg = _T("三")
            Case 4
                lsMsg = _T("四")
            Case 5
                lsMsg = _T("五")
            Case 6
                lsMsg = _T("六")
            Case 7
                lsMsg = _T("日")
        End Select
        Return lsMsg
    End Function

    ''' <summary>
    ''' Blocks the calling thread, so 1.5 gives a 1500 ms sleep. On the UI thread, forms do not
    ''' repaint during the pause.
    ''' </summary>
    Public Sub Pause(ByVal seconds As Single)
        Threading.Thread.Sleep(CInt(seconds * 1000.0F))
    End Sub

    ''' <summary>
    ''' Wraps trimmed text in single quotes for SQL and doubles any embedded single quotes, so it's
    ''' becomes 'it''s'. With pbDoubleQuot, QuotStrDQ is used instead.
    ''' </summary>
    Public Function QuotStr(ByVal pvStr As String, Optional ByVal pbDoubleQuot As Boolean = False) As String
        If (pbDoubleQuot) Then Return QuotStrDQ(pvStr)
        If (InStr(1, pvStr, "'") > 0) Then
            QuotStr = "'" + Trim(Replace(pvStr, "'", "''")) + "'"
        Else
            QuotStr = "'" + Trim(pvStr) + "'"
        End If
    End Function

    ''' <summary>
    ''' Unlike QuotStrDQ, this turns embedded double quotes into single quotes instead of doubling
    ''' them. An empty input gives two double quotes.
    ''' </summary>
    Public Function QuotDStr(ByVal pvStr As String) As String
        Dim st1 As String
        If (pvStr = "") Then
            QuotDStr = """"""
            Exit Function
        End If
        st1 = Trim(pvStr)
        If (InStr(1, st1, """") > 0) Then
            QuotDStr = """" + Replace(st1, """", "'") + """"
        Else
            QuotDStr = """" + st1 + """"
        End If
    End Function

    Public Function QuotStrDQ(ByVal pvStr As String) As String
        If (InStr(1, pvStr, """") > 0) Then
            QuotStrDQ = """" + Trim(Replace(pvStr, """", """""")) + """"
        Else
            QuotStrDQ = """" + Trim(pvStr) + """"
        End If
    End Function

    ''' <summary>
    ''' Formats the date with gCalendar plus the time, so the string overload can wrap it.
    ''' </summary>
    Public Function QuotDate(ByVal pDate As Date, Optional ByVal psDBType As String = "") As String
        Return QuotDate(Format(pDate, gCalendar & " HH:mm:ss"), psDBType)
    End Function

    ''' <summary>
    ''' Non-dates become the SQL word NULL. When gQuotDateChar is TO_DATE, the value is reformatted
    ''' and wrapped in a TO_DATE call with a matching mask. Otherwise the text is wrapped unchanged
    ''' with gQuotDateChar on both sides.
    ''' </summary>
    Public Function QuotDate(ByVal psDate As String, Optional ByVal psDBType As String = "") As String
        If Not IsDate(psDate) Then Return "NULL"
        Dim lsChar As String
        Dim lsDate As String
        lsChar = gQuotDateChar
        Select Case lsChar
            Case "TO_DATE"
                lsDate = Format(CVDate(psDate), "yyyy/MM/dd HH:mm:ss")
                Return "TO_DATE('" & lsDate & "','yyyy/mm/dd hh24:mi:ss')"
            Case Else
                lsDate = psDate
        End Select
        Return gQuotDateChar & lsDate & gQuotDateChar
    End Function

    ''' <summary>
    ''' Inserts gDateSep into an eight-digit string, so 12345678 becomes 1234/56/78 with a slash
    ''' separator. Shorter or non-numeric input is returned unchanged, and characters after the
    ''' eighth are dropped.
    ''' </summary>
    Public Function DateAddSep(ByVal psDate As String) As String
        If psDate = "" Then Return psDate
        If psDate.Length < 8 Then Return psDate
        If Not IsNumeric(psDate) Then Return psDate
        Dim lsDate As String
        lsDate = Left(psDate, 4) & gDateSep
        lsDate = lsDate & Mid(psDate, 5, 2) & gDateSep
        lsDate = lsDate & Mid(psDate, 7, 2)
        Return lsDate
    End Function

    ''' <summary>
    ''' Non-dates give an empty string. Other text is parsed and handed to the Date overload of
    ''' DateDisp.
    ''' </summary>
    Public Function DateDisp(ByVal psDate As String, Optional ByVal psDispFmt As String = "") As String
        If Not IsDate(psDate) Then Return ""
        Dim ldDate As Date
        ldDate = CVDate(psDate)
        Return DateDisp(ldDate, psDispFmt)
    End Function

End Module
