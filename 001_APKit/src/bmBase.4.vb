' A grab-bag module that exports per-user VB settings from the registry to a text file, detects an
' attached debugger, flashes controls, launches and waits on processes, sends raw ESC/P bytes to a
' printer, and converts and formats strings. Most routines use On Error GoTo: the handler reports
' through ErrorProc or ErrorSave, then Resume 1 jumps to the cleanup label, so callers get a
' default value instead of an exception. The ESC/P routines must be called in order: EscP_Open
' yields a handle, EscP_Bytes, EscP_Text or EscP_Line write to it, and EscP_Close releases it.
' Option Compare Text makes every plain = string comparison here case-insensitive.
Option Compare Text
Imports System.IO
Imports C1.Win.C1FlexGrid
Imports System.IO.Ports
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing

Partial Module bmBase

    ''' <summary>
    ''' Walks three levels under HKCU\Software\VB and VBA Program Settings (application, section,
    ''' value name) and writes one "application,section,name,value" line per value. Returns True
    ''' only if the whole walk finishes. If the root key is absent, OpenSubKey returns Nothing, the
    ''' next call raises, and the error path returns False.
    ''' </summary>
    Function GetCurrentKeyToFile(ByVal pvFileName As String) As Boolean
        On Error GoTo ErrProc
        Dim bRet As Boolean = False
        Dim pWriter As StreamWriter
        Dim pKey1 As Microsoft.Win32.RegistryKey
        Dim pKey2 As Microsoft.Win32.RegistryKey
        Dim pKey3 As Microsoft.Win32.RegistryKey
        Dim pSubKeys1() As String
        Dim pSubKeys2() As String
        Dim pSubKeys3() As String
        Dim psLine As String
        ' The writer is created before any registry access so the cleanup block can close it on
        ' every path. False overwrites an existing file, and Encoding.Default writes in the system
        ' ANSI code page.
        pWriter = New StreamWriter(pvFileName, False, System.Text.Encoding.Default)

        pKey1 = Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\", False)
        pSubKeys1 = pKey1.GetSubKeyNames

        For Each psKey1 As String In pSubKeys1
            ' The empty Then branch skips the ID_KIT application; because of Option Compare Text,
            ' "id_kit" is skipped too.
            If psKey1 = "ID_KIT" Then
            Else
                pKey2 = pKey1.OpenSubKey(psKey1)
                pSubKeys2 = pKey2.GetSubKeyNames
                For Each psKey2 As String In pSubKeys2
                    pKey3 = pKey2.OpenSubKey(psKey2)
                    pSubKeys3 = pKey3.GetValueNames
                    For Each psKey3 As String In pSubKeys3
                        ' GetValue returns an Object, and the concatenation turns it into its
                        ' string form.
                        psLine = psKey1 & "," & psKey2 & "," & psKey3 & "," & pKey3.GetValue(psKey3)
                        pWriter.WriteLine(psLine)
                    Next
                    pKey3.Close()
                Next
                pKey2.Close()
            End If
        Next
        pKey1.Close()

        bRet = True
1:
        ' Resume Next here keeps a failing Close, or a writer that was never created, from
        ' re-entering the handler.
        On Error Resume Next
        pWriter.Close()
        Return (bRet)
ErrProc:
        ErrorSave("bmRegistry_GetCurrentKeyToFile", "")
        Resume 1
        Return (bRet)
    End Function

    ''' <summary>
    ''' Reports any attached debugger, not specifically a development environment, and returns False
    ''' if the check itself raises.
    ''' </summary>
    Function CheckIDE() As Boolean
        On Error GoTo ErrProc
        Dim bReturn As Boolean
        Dim psMsg As String = ""
        Dim psTitle As String = ""
        bReturn = False
        If System.Diagnostics.Debugger.IsAttached = True Then
            bReturn = True
        End If
1:
        On Error Resume Next
        Return bReturn
ErrProc:
        ErrorProc("CheckIDE")
        Resume 1
        Return bReturn
    End Function


    ''' <summary>
    ''' Alternates the control between white and red pFlashCount times, then restores the original
    ''' colour. With the default of 3, that makes six Pause(0.2) calls, and the UI thread is blocked
    ''' apart from the DoEvents calls.
    ''' </summary>
    Sub FlashControl(ByVal obj As System.Windows.Forms.Control, Optional ByVal pFlashCount As Integer = 3)
        On Error Resume Next
        Dim pBackColor As System.Drawing.Color = obj.BackColor
        Dim bNeedSetBack As Boolean = False
        ' A Button in FlatStyle.System is drawn by the OS and ignores BackColor, so it is switched
        ' to Standard for the flash and switched back at the end.
        If TypeOf obj Is Windows.Forms.Button Then
            With CType(obj, Windows.Forms.Button)
                If .FlatStyle = Windows.Forms.FlatStyle.System Then
                    .FlatStyle = Windows.Forms.FlatStyle.Standard
                    bNeedSetBack = True
                End If
            End With
        End If
        ' A count below 2 is raised to 2, so even a requested single flash shows two cycles.
        If pFlashCount < 2 Then pFlashCount = 2
        For i As Integer = 1 To pFlashCount
            obj.BackColor = Color.White
            Pause(0.2)
            ' DoEvents lets the new colour paint before the next change.
            DoEvents()
            obj.BackColor = Color.Red
            Pause(0.2)
            DoEvents()
        Next
1:
        On Error Resume Next
        obj.BackColor = pBackColor
        If bNeedSetBack = True Then CType(obj, Windows.Forms.Button).FlatStyle = Windows.Forms.FlatStyle.System
        Exit Sub
ErrProc:
        ErrorSave("FlashControl", "")
        Resume 1
    End Sub


    ''' <summary>
    ''' Shows psMsg on a red background, beeps piCount times, and then restores only the colour. The
    ''' text stays on the label after the flash.
    ''' </summary>
    Sub DisplblMsg(ByRef pLabel As System.Windows.Forms.Label, psMsg As String, Optional piCount As Integer = 0)
        On Error GoTo ErrProc
        Dim psMsg1 As String = ""
        Dim psTitle As String = ""
        Dim pcBack As System.Drawing.Color = pLabel.BackColor
        pLabel.BackColor = Color.Red
        pLabel.Text = psMsg
        If piCount > 0 Then
            For i As Integer = 1 To piCount
                Beep()
            Next
        End If
        ' DoEvents comes before the pause so the red background is actually painted before it is
        ' reverted.
        DoEvents()
        Pause(0.2)
        pLabel.BackColor = pcBack
1:
        On Error Resume Next
        Exit Sub
ErrProc:
        ErrorProc("DisplblMsg")
        Resume 1

    End Sub

    ''' <summary>
    ''' Builds a string of " &amp;H" tokens, one per character. "AB" gives " &amp;H41 &amp;H42" with
    ''' a leading space. Hex does not pad, so character 10 gives "&amp;HA". Data is ByRef and loses
    ''' one character per pass, so the caller's variable ends up empty.
    ''' </summary>
    Function StrToHex(ByRef Data As String) As String
        Dim sResult As String = ""
        Dim s As String
        Dim ch As String

        Do While Data.Length > 0
            ch = Hex(Asc(Data.Substring(0, 1).ToString))
            Data = Data.Substring(1, Data.Length - 1)
            sResult = sResult + " " + "&H" + ch
        Loop
        Return (sResult)
    End Function

#Region "ESC/P"

    ''' <summary>
    ''' Opens the named printer, starts a RAW document so the driver passes bytes through untouched,
    ''' and starts a page. On a failure, the steps already taken are undone in reverse and the
    ''' result is False with phPrinter unchanged. On success, phPrinter holds the handle that
    ''' EscP_Close must later receive.
    ''' </summary>
    Function EscP_Open(ByVal psPrinterName As String, ByRef phPrinter As IntPtr) As Boolean
        On Error GoTo ErrProc
        Dim di As New DOCINFOW
        Dim hPrinter As IntPtr
        Dim bRet As Boolean = False
        Dim psMsg As String = ""
        Dim psTitle As String = ""

        di.pDocName = "Esc Print Job"
        di.pDataType = "RAW"
        di.pOutputFile = ""

        If OpenPrinter(psPrinterName, hPrinter, IntPtr.Zero) Then
            If StartDocPrinter(hPrinter, 1, di) Then
                If StartPagePrinter(hPrinter) = False Then
                    EndDocPrinter(hPrinter)
                    ClosePrinter(hPrinter)
                    Exit Function
                End If
            Else
                ClosePrinter(hPrinter)
                Exit Function
            End If
        Else
            Exit Function
        End If
        phPrinter = hPrinter
        bRet = True
1:
        On Error Resume Next
        Return bRet
ErrProc:
        ErrorProc("EscP_Open")
        Resume 1
        Return bRet
    End Function
    ''' <summary>
    ''' Reverses EscP_Open: ends the page, then the document, then closes the handle. Call it once
    ''' for each successful open.
    ''' </summary>
    Sub EscP_Close(ByVal phPrinter As IntPtr)
        On Error GoTo ErrProc

        EndPagePrinter(phPrinter)
        EndDocPrinter(phPrinter)
        ClosePrinter(phPrinter)
1:
        On Error Resume Next
        Exit Sub
ErrProc:
        ErrorProc("EscP_Close")
        Resume 1


    End Sub
    ''' <summary>
    ''' WritePrinter takes a raw pointer, so the bytes are copied to unmanaged memory. That memory
    ''' is freed straight after the call, whether or not the write succeeded.
    ''' </summary>
    Sub EscP_Bytes(ByVal phPrinter As IntPtr, ByVal pbBytes() As Byte)
        On Error GoTo ErrProc
        Dim pUnmanagedBytes As IntPtr
        Dim nLength As Integer
        Dim bSuccess As Boolean
        Dim dwWritten As Int32
        Dim dwError As Int32
        nLength = pbBytes.Length
        pUnmanagedBytes = Marshal.AllocHGlobal(nLength)

        Marshal.Copy(pbBytes, 0, pUnmanagedBytes, pbBytes.Length)
        bSuccess = WritePrinter(phPrinter, pUnmanagedBytes, nLength, dwWritten)
        Marshal.FreeHGlobal(pUnmanagedBytes)
        If bSuccess = False Then
            dwError = Marshal.GetLastWin32Error
            Exit Sub
        End If
1:
        On Error Resume Next
        Exit Sub
ErrProc:
        ErrorProc("EscP_Bytes")
        Resume 1
    End Sub
    ''' <summary>
    ''' Encodes with the system ANSI code page and appends no line ending, so several calls print on
    ''' the same line.
    ''' </summary>
    Sub EscP_Text(ByVal phPrinter As IntPtr, ByVal psText As String)
        On Error GoTo ErrProc
        Dim bSuccess As Boolean
        Dim dwWritten As Int32
        Dim dwError As Int32
        Dim pbBytes() As Byte
        Dim pUnmanagedBytes As IntPtr
        Dim nLength As Integer
        pbBytes = System.Text.Encoding.Default.GetBytes(psText)
        nLength = pbBytes.Length
        pUnmanagedBytes = Marshal.AllocHGlobal(nLength)
        Marshal.Copy(pbBytes, 0, pUnmanagedBytes, pbBytes.Length)
        bSuccess = WritePrinter(phPrinter, pUnmanagedBytes, nLength, dwWritten)
        Marshal.FreeHGlobal(pUnmanagedBytes)
        If bSuccess = False Then
            dwError = Marshal.GetLastWin32Error
            Exit Sub
        End If
1:
        On Error Resume Next
        Exit Sub
ErrProc:
        ErrorProc("EscP_Text")
        Resume 1

    End Sub
    ''' <summary>
    ''' Same as EscP_Text, but CRLF is appended before encoding so the printer advances to a new
    ''' line.
    ''' </summary>
    Sub EscP_Line(ByVal phPrinter As IntPtr, ByVal psText As String)
        On Error GoTo ErrProc
        Dim bSuccess As Boolean
        Dim dwWritten As Int32
        Dim dwError As Int32
        Dim pbBytes() As Byte
        Dim pUnmanagedBytes As IntPtr
        Dim nLength As Integer
        pbBytes = System.Text.Encoding.Default.GetBytes(psText + vbCrLf)
        nLength = pbBytes.Length
        pUnmanagedBytes = Marshal.AllocHGlobal(nLength)
        Marshal.Copy(pbBytes, 0, pUnmanagedBytes, pbBytes.Length)
        bSuccess = WritePrinter(phPrinter, pUnmanagedBytes, nLength, dwWritten)
        Marshal.FreeHGlobal(pUnmanagedBytes)
        If bSuccess = False Then
            dwError = Marshal.GetLastWin32Error
            Exit Sub
        End If
1:
        On Error Resume Next
        Exit Sub
ErrProc:
        ErrorProc("EscP_Line")
        Resume 1

    End Sub
#End Region


    ''' <summary>
    ''' Looks first for processes whose name equals psProgName (without extension) and uses the
    ''' first one's main window. Otherwise it scans every process for a window title containing the
    ''' text, ignoring case, and the last match wins because the loop never exits early. A process
    ''' with no main window yields handle 0 and nothing is brought forward.
    ''' </summary>
    Sub ShowProgToFront(ByVal psProgName As String)
        On Error GoTo ErrProc
        Dim hWnd As Integer = 0
        Dim procs() As System.Diagnostics.Process
        Dim vName As String = psProgName
        procs = System.Diagnostics.Process.GetProcessesByName(vName)


        If procs.Length > 0 Then
            hWnd = CInt(procs(0).MainWindowHandle)
        Else
            Dim p As System.Diagnostics.Process

            For Each p In System.Diagnostics.Process.GetProcesses()
                If InStr(p.MainWindowTitle, vName, CompareMethod.Text) > 0 Then
                    hWnd = CInt(p.MainWindowHandle)
                End If
            Next
        End If

        If hWnd > 0 Then
            SetForegroundWindow(hWnd)
        End If
1:
        On Error Resume Next
        Exit Sub
ErrProc:
        ErrorProc("ShowProgToFront")
        Resume 1
    End Sub

    ''' <summary>
    ''' Starts psProg without waiting and returns True, or False after logging through ErrorSave.
    ''' The working directory is the program's own folder when the path contains a backslash, else
    ''' App.Path. Window style 0 means hidden with no window, 2 means maximized, and any other value
    ''' means normal.
    ''' </summary>
    Function StartProg(ByVal psProg As String, Optional ByVal psArg As String = "", Optional ByVal piWindowStyle As Integer = 0) As Object
        On Error GoTo ErrProc
        Dim psTitle As String = ""
        Dim psMsg As String = ""
        StartProg = False
        Dim p As System.Diagnostics.Process = New System.Diagnostics.Process()
        p.StartInfo.FileName = psProg
        If InStr(psProg, "\", CompareMethod.Text) > 0 Then
            p.StartInfo.WorkingDirectory = GetPath(psProg)
        Else
            p.StartInfo.WorkingDirectory = App.Path
        End If
        If psArg <> "" Then p.StartInfo.Arguments = psArg
        If piWindowStyle = 0 Then
            p.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden
            p.StartInfo.CreateNoWindow = True
        ElseIf piWindowStyle = 2 Then
            p.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Maximized
        Else
            p.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Normal
        End If

        p.Start()
        StartProg = True
1:
        On Error Resume Next
        Exit Function
ErrProc:
        ErrorSave("StartProg:" + psProg, "")
        Resume 1
        Exit Function
    End Function

    Sub StartDoc(ByVal psCmd As String, Optional ByVal piWindowStyle As Integer = 1)
        On Error GoTo ErrProc
        Dim psExe As String = ""
        Dim psArg As String = ""
        Dim iPos As Integer = 0
        ' A command that is not a whole file path is split at the first space. The arguments keep
        ' the leading space.
        iPos = InStr(psCmd, " ", CompareMethod.Text)
        ' FileExists lets a full path that contains spaces be used whole instead of being split.
        ' For example, "notepad C:\a.txt" becomes the program "notepad" with arguments "
        ' C:\a.txt".
        If iPos <= 0 OrElse FileExists(psCmd) Then
            psExe = psCmd
        Else
            psExe = Mid(psCmd, 1, iPos - 1)
            psArg = Mid(psCmd, iPos)
        End If
        Dim p As System.Diagnostics.Process = New System.Diagnostics.Process()
        p.StartInfo.FileName = psExe
        ' Unlike StartProg, a bare program name leaves the working directory at the process
        ' default rather than App.Path.
        If InStr(psExe, "\", CompareMethod.Text) > 0 Then
            p.StartInfo.WorkingDirectory = GetPath(psExe)
        End If
        p.StartInfo.Arguments = psArg
        ' The default style here is 1 (normal). Any value other than 1 or 2 gives a minimized
        ' window with CreateNoWindow set.
        If piWindowStyle = 1 Then
            p.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Normal
        ElseIf piWindowStyle = 2 Then
            p.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Maximized
        Else
            p.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Minimized
            p.StartInfo.CreateNoWindow = True
        End If
        p.Start()


1:
        On Error Resume Next
        Exit Sub
ErrProc:
        ErrorProc("StartDoc")
        Resume 1

    End Sub
    ''' <summary>
    ''' Splits psCmd like StartDoc, runs it, and blocks. With piWaitSec above 0, a process still
    ''' running after that many seconds is killed and the result is False. With 0, it waits without
    ''' limit. True only means the process ended; its exit code is not read.
    ''' </summary>
    Function ShellAndWait(ByVal psCmd As String, Optional ByVal piWindowStyle As Integer = vbNormalFocus, Optional ByVal piWaitSec As Integer = 0) As Boolean
        On Error GoTo ErrProc
        Dim psExe As String = ""
        Dim psArg As String = ""
        Dim bRet As Boolean = False
        Dim iPos As Integer = 0
        Dim procID As Integer
        iPos = InStr(psCmd, " ", CompareMethod.Text)
        If iPos <= 0 OrElse FileExists(psCmd) Then
            psExe = psCmd
        Else
            psExe = Mid(psCmd, 1, iPos - 1)
            psArg = Mid(psCmd, iPos)
        End If

        Dim p As System.Diagnostics.Process = New System.Diagnostics.Process()
        p.StartInfo.FileName = psExe
        If InStr(psExe, "\", CompareMethod.Text) > 0 Then
            p.StartInfo.WorkingDirectory = GetPath(psExe)
        Else
            p.StartInfo.WorkingDirectory = App.Path
        End If

        p.StartInfo.Arguments = psArg
        ' The default vbNormalFocus has value 1 and gives a normal window; every other value hides
        ' it.
        If piWindowStyle = 1 Then
            p.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Normal
        Else
            p.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden
        End If
        p.Start()
        If piWaitSec > 0 Then
            p.WaitForExit(piWaitSec * 1000)
            If p.HasExited = False Then
                p.Kill()
                p.Close()
                Exit Function
            End If
        Else
            p.WaitForExit()
        End If

        p.Close()
        bRet = True
1:
        On Error Resume Next
        Return bRet

ErrProc:
        ErrorSave("ShellAndWait", "")
        Resume 1
        Return bRet
    End Function


    ''' <summary>
    ''' Trim removes spaces only at the ends, and then every CR and LF anywhere is deleted, so
    ''' embedded lines are joined. Because the trim runs first, "a " followed by CRLF becomes "a "
    ''' with its space kept.
    ''' </summary>
    Function TrimFS(ByVal pString As String) As String
        On Error GoTo ErrProc
        Dim vString As String = ""
        vString = Trim(pString)
        Dim vStringReturn As String = vString.Replace(Chr(13), "").Replace(Chr(10), "")
1:
        On Error Resume Next
        Return (vStringReturn)

ErrProc:
        ErrorSave("TrimFS", "")
        Resume 1
        Return (vStringReturn)
    End Function

    ''' <summary>
    ''' Returns 0 for empty text and for text that has no % or = and is not numeric. "12.5%" gives
    ''' 12.5. "1,234" passes IsNumeric and gives 1234 once its commas are stripped. The Double from
    ''' Val is widened to Decimal on return.
    ''' </summary>
    Function ValFS(ByVal psValue As String) As Decimal
        On Error GoTo ErrProc
        Dim pReturn As Decimal = 0
        If psValue = "" Then Exit Function
        If InStr(psValue, "%", CompareMethod.Text) > 0 Then
            Return (Val(Replace(psValue, "%", "", 1, -1, CompareMethod.Text)))
        ElseIf InStr(psValue, "=", CompareMethod.Text) > 0 Then
            Return (Val(Replace(psValue, "=", "", 1, -1, CompareMethod.Text)))
        ElseIf IsNumeric(psValue) = True Then
            If InStr(psValue, ",", CompareMethod.Text) > 0 Then
                Return (Val(Replace(psValue, ",", "", 1, -1, CompareMethod.Text)))
            Else
                Return (Val(psValue))
            End If
        End If
1:
        On Error Resume Next
        Exit Function

ErrProc:
        ErrorProc("ValFS")
        Resume 1

    End Function
    ''' <summary>
    ''' Shadows Information.IsDate for callers inside this module. Text shorter than 8 characters
    ''' after trimming, or text containing a comma, is rejected before the framework parser is
    ''' asked.
    ''' </summary>
    Function IsDate(ByVal psDate As String) As Boolean
        psDate = Trim(psDate)
        If psDate = "" Then Return False
        If psDate.Length < 8 Then Return False
        If InStr(psDate, ",", CompareMethod.Text) > 0 Then Return False
        Return Information.IsDate(psDate)
    End Function
    ''' <summary>
    ''' Empty text gives "". Date-like text is formatted as a date, numeric text as a number with
    ''' its commas removed, and anything else comes back trimmed. A numeric string of 8 or more
    ''' characters that also parses as a date takes the date branch.
    ''' </summary>
    Function FormatFS(ByVal psText As String, ByVal psFormat As String) As String
        On Error GoTo ErrProc
        psText = Trim(psText)
        If psText = "" Then Return ""
        If IsDate(psText) Then
            ' Replace is case-insensitive here, so YY becomes yy and DD becomes dd. Both hh and HH
            ' become HH, forcing a 24-hour clock. MM is left alone, since it separates months from
            ' minutes.
            psFormat = Replace(psFormat, "YY", "yy", 1, -1, CompareMethod.Text)
            psFormat = Replace(psFormat, "DD", "dd", 1, -1, CompareMethod.Text)
            psFormat = Replace(psFormat, "hh", "HH", 1, -1, CompareMethod.Text)
            psFormat = Replace(psFormat, "SS", "ss", 1, -1, CompareMethod.Text)
            Return (Format(CVDate(psText), psFormat))
        ElseIf IsNumeric(psText) Then
            psText = Replace(psText, ",", "", 1, -1, CompareMethod.Text)
            Return (Format(ValFS(psText), psFormat))
        End If
        Return psText
1:
        On Error Resume Next
        Exit Function

ErrProc:
        ErrorProc("FormatFS")
        Resume 1

    End Function
    ''' <summary>
    ''' Formats with a VB format string; if Format raises, the result is Nothing.
    ''' </summary>
    Function FormatFS(ByVal piNum As Integer, ByVal psFormat As String) As String
        On Error GoTo ErrProc
        Return (Format(piNum, psFormat))
1:
        On Error Resume Next
        Exit Function

ErrProc:
        ErrorProc("FormatFS")
        Resume 1

    End Function
    ''' <summary>
    ''' Decimal overload of the above. A String argument still resolves to the parsing overload.
    ''' </summary>
    Function FormatFS(ByVal piNum As Decimal, ByVal psFormat As String) As String
        On Error GoTo ErrProc
        Return (Format(piNum, psFormat))
1:
        On Error Resume Next
        Exit Function

ErrProc:
        ErrorProc("FormatFS")
        Resume 1

    End Function

    ''' <summary>
    ''' Splits text at piLen bytes of the system ANSI encoding, where double-byte characters count
    ''' as two. Text that fits goes entirely into psLine1. psLine2 receives the whole remainder with
    ''' no length limit. piLen below 1 on non-empty text raises, and both outputs keep the caller's
    ''' values.
    ''' </summary>
    Sub SplitFS(ByVal psTest As String, ByVal piLen As Integer, ByRef psLine1 As String, ByRef psLine2 As String)
        On Error GoTo ErrProc
        If psTest = "" Then
            psLine1 = ""
            psLine2 = ""
            Exit Sub
        End If
        Dim pbString As Byte()
        Dim pbLine As Byte()
        Dim pbLine1 As Byte()
        Dim pbLine2 As Byte()
        Dim patTest As Byte() = System.Text.Encoding.Unicode.GetBytes(psTest)
        ' Converting the Unicode bytes to Encoding.Default gives the byte count used for the width
        ' check.
        pbString = System.Text.Encoding.Convert(System.Text.Encoding.Unicode, System.Text.Encoding.Default, patTest)
        Dim iLen As Integer = pbString.Length
        If iLen <= piLen Then
            psLine1 = psTest
            psLine2 = ""
            Exit Sub
        End If

        Dim iNum1 As Integer = piLen
        ' A byte above 127 at the cut point is taken as a double-byte lead byte, so the cut moves
        ' back one. For example, with piLen 5, "abcd" followed by a two-byte character and "e" (7
        ' bytes) cuts at 4. That gives "abcd " and the two-byte character plus "e".
        If pbString(piLen - 1) > 127 Then iNum1 = iNum1 - 1
        Dim sNum2 As String = CStr(iLen - iNum1)
        Dim pbPart1(iNum1 - 1) As Byte
        Dim pbPart2(CDbl(sNum2) - 1) As Byte
        For i As Integer = 0 To iNum1 - 1
            pbPart1(i) = pbString(i)
        Next
        For i As Integer = iNum1 To iLen - 1
            pbPart2(i - iNum1) = pbString(i)
        Next
        pbLine = System.Text.Encoding.Convert(System.Text.Encoding.Default, System.Text.Encoding.Unicode, pbPart1)
        psLine1 = System.Text.Encoding.Unicode.GetString(pbLine)
        ' The padding space keeps psLine1 at piLen display columns after the cut moves back.
        If piLen > iNum1 Then psLine1 = psLine1 + " "

        pbLine = System.Text.Encoding.Convert(System.Text.Encoding.Default, System.Text.Encoding.Unicode, pbPart2)
        psLine2 = System.Text.Encoding.Unicode.GetString(pbLine)
1:
        On Error Resume Next
        Exit Sub

ErrProc:
        ErrorProc("SplitFS")
        Resume 1
    End Sub

End Module
