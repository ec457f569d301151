' Reads printer and print-job state from the Windows spooler through winspool.drv and turns it
' into text. CheckPrinterError opens the named printer, asks GetPrinter for the size of a level-2
' record, fetches it into a byte buffer and copies it into PRINTER_INFO_2. It then sizes and fills
' a second buffer with EnumJobs level-2 records and reads them as JOB_INFO_2, one pinned address
' at a time. Only a job whose status word carries the offline, paused, error or paper-out bit
' gives a non-empty result, and every early exit returns the empty string set at the start.
' StripNulls, GetString and PtrCtoVbString turn ANSI C strings at raw addresses into VB strings,
' while CheckPrinterStatus spells out PRINTER_STATUS_ bits.
Option Compare Text
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Module members are visible across the project without qualification, so these constants,
''' structures and Declare functions serve any caller, not only CheckPrinterError.
''' </summary>
Module bmPrinterStatus

    '--- start of error code defined by winerror.h
    Public Const ERROR_INSUFFICIENT_BUFFER As Integer = 122
    '--- end of error code defined by winerror.h

    '--- start of declarations defined by winspool.h
    Public Structure PRINTER_DEFAULTS
        Dim pDatatype As String
        Dim pDevMode As Long
        Dim DesiredAccess As Long
    End Structure

    ''' <summary>
    ''' Mirrors DEVMODE from winspool.h field by field; the two name fields take their fixed length
    ''' of 32 from CCHDEVICENAME and CCHFORMNAME.
    ''' </summary>
    Public Structure DEVMODE
        <VBFixedString(CCHDEVICENAME)> Dim dmDeviceName As String
        Dim dmSpecVersion As Integer
        Dim dmDriverVersion As Integer
        Dim dmSize As Integer
        Dim dmDriverExtra As Integer
        Dim dmFields As Long
        Dim dmOrientation As Integer
        Dim dmPaperSize As Integer
        Dim dmPaperLength As Integer
        Dim dmPaperWidth As Integer
        Dim dmScale As Integer
        Dim dmCopies As Integer
        Dim dmDefaultSource As Integer
        Dim dmPrintQuality As Integer
        Dim dmColor As Integer
        Dim dmDuplex As Integer
        Dim dmYResolution As Integer
        Dim dmTTOption As Integer
        Dim dmCollate As Integer
        <VBFixedString(CCHFORMNAME)> Dim dmFormName As String
        Dim dmLogPixels As Integer
        Dim dmBitsPerPel As Long
        Dim dmPelsWidth As Long
        Dim dmPelsHeight As Long
        Dim dmDisplayFlags As Long
        Dim dmDisplayFrequency As Long
    End Structure

    ''' <summary>
    ''' Bound to the ANSI entry point lstrcpyA, so strings cross as single-byte text.
    ''' </summary>
    Public Declare Function lstrcpy Lib "kernel32" Alias "lstrcpyA" _
           (ByRef lpString1 As String, ByRef lpString2 As String) As Integer

    ''' <summary>
    ''' Declare Unicode with the W alias sends the printer name as UTF-16; hPrinter comes back by
    ''' reference and is handed to ClosePrinter on each exit path after a successful open.
    ''' </summary>
    Private Declare Unicode Function OpenPrinter Lib "winspool.Drv" Alias "OpenPrinterW" _
                (ByVal src As String, ByRef hPrinter As IntPtr, ByVal pd As IntPtr) As Boolean

    Private Declare Unicode Function ClosePrinter Lib "winspool.Drv" Alias "ClosePrinter" _
                (ByVal hPrinter As IntPtr) As Boolean

    ''' <summary>
    ''' ANSI entry point; pPrinter is a ByRef Byte, so passing sBuffer(0) gives the API the start of
    ''' the array, and passing 0 with cbBuf 0 is the sizing form that reports the needed bytes in
    ''' pcbNeeded.
    ''' </summary>
    Public Declare Function GetPrinter Lib "winspool.drv" Alias "GetPrinterA" _
                   (ByVal hPrinter As Integer, ByVal Level As Integer, _
                    ByRef pPrinter As Byte, ByVal cbBuf As Integer, _
                    ByRef pcbNeeded As Integer) As Integer

    ''' <summary>
    ''' Access-right values for PRINTER_DEFAULTS.DesiredAccess.
    ''' </summary>
    Public Const PRINTER_ACCESS_USE As Integer = 8
    Public Const PRINTER_ACCESS_ADMINISTER As Integer = 4
    Public Const CCHDEVICENAME As Integer = 32
    Public Const CCHFORMNAME As Integer = 32

    ''' <summary>
    ''' Eight 16-bit fields, 16 bytes in all, embedded in JOB_INFO_2.Submitted.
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
    ''' Each p-prefixed field is a 32-bit Integer holding an address, so Marshal.SizeOf of this
    ''' structure, and with it the stride used to walk the EnumJobs buffer, depends on these being 4
    ''' bytes.
    ''' </summary>
    Public Structure JOB_INFO_2
        Dim JobId As Integer
        Dim pPrinterName As Integer
        Dim pMachineName As Integer
        Dim pUserName As Integer
        Dim pDocument As Integer
        Dim pNotifyName As Integer
        Dim pDatatype As Integer
        Dim pPrintProcessor As Integer
        Dim pParameters As Integer
        Dim pDriverName As Integer
        Dim pDevMode As Integer
        Dim pStatus As Integer
        Dim pSecurityDescriptor As Integer
        Dim Status As Integer
        Dim Priority As Integer
        Dim Position As Integer
        Dim StartTime As Integer
        Dim UntilTime As Integer
        Dim TotalPages As Integer
        Dim Size As Integer
        Dim Submitted As SYSTEMTIME
        Dim time As Integer
        Dim PagesPrinted As Integer
    End Structure

    ''' <summary>
    ''' Filled from the GetPrinter buffer in CheckPrinterError; Status carries the PRINTER_STATUS_
    ''' bits that CheckPrinterStatus decodes.
    ''' </summary>
    Public Structure PRINTER_INFO_2
        Dim pServerName As Long
        Dim pPrinterName As Long
        Dim pShareName As Long
        Dim pPortName As Long
        Dim pDriverName As Long
        Dim pComment As Long
        Dim pLocation As Long
        Dim pDevMode As Long
        Dim pSepFile As Long
        Dim pPrintProcessor As Long
        Dim pDatatype As Long
        Dim pParameters As Long
        Dim pSecurityDescriptor As Long
        Dim Attributes As Long
        Dim Priority As Long
        Dim DefaultPriority As Long
        Dim StartTime As Long
        Dim UntilTime As Long
        Dim Status As Long
        Dim cJobs As Long
        Dim AveragePPM As Long
    End Structure

    ''' <summary>
    ''' RtlMoveMemory copies Length bytes between two raw addresses given as 32-bit integers; the
    ''' source and destination ranges may overlap.
    ''' </summary>
    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByVal Destination As Integer, ByVal Source As Integer, ByVal Length As Integer)

    ''' <summary>
    ''' Used twice: first with a null buffer of 0 bytes so that pcbNeeded reports the size required,
    ''' then with a buffer of that size, after which pcReturned holds the number of records written.
    ''' </summary>
    Public Declare Function EnumJobs Lib "winspool.drv" Alias "EnumJobsA" (ByVal hPrinter As IntPtr, ByVal FirstJob As Integer, ByVal NoJobs As Integer, ByVal Level As Integer, ByVal pJob As IntPtr, ByVal cdBuf As Integer, ByRef pcbNeeded As Integer, ByRef pcReturned As Integer) As Long

    ''' <summary>
    ''' These are bit flags, and one status word may carry several at once, so each is tested with
    ''' And rather than compared for equality.
    ''' </summary>
    Public Const PRINTER_STATUS_BUSY = &H200
    Public Const PRINTER_STATUS_DOOR_OPEN = &H400000
    Public Const PRINTER_STATUS_ERROR = &H2
    Public Const PRINTER_STATUS_INITIALIZING = &H8000
    Public Const PRINTER_STATUS_IO_ACTIVE = &H100
    Public Const PRINTER_STATUS_MANUAL_FEED = &H20
    Public Const PRINTER_STATUS_NO_TONER = &H40000
    Public Const PRINTER_STATUS_NOT_AVAILABLE = &H1000
    Public Const PRINTER_STATUS_OFFLINE = &H80
    Public Const PRINTER_STATUS_OUT_OF_MEMORY = &H200000
    Public Const PRINTER_STATUS_OUTPUT_BIN_FULL = &H800
    Public Const PRINTER_STATUS_PAGE_PUNT = &H80000
    Public Const PRINTER_STATUS_PAPER_JAM = &H8
    Public Const PRINTER_STATUS_PAPER_OUT = &H10
    Public Const PRINTER_STATUS_PAPER_PROBLEM = &H40
    Public Const PRINTER_STATUS_PAUSED = &H1
    Public Const PRINTER_STATUS_PENDING_DELETION = &H4
    Public Const PRINTER_STATUS_PRINTING = &H400
    Public Const PRINTER_STATUS_PROCESSING = &H4000
    Public Const PRINTER_STATUS_TONER_LOW = &H20000
    Public Const PRINTER_STATUS_USER_INTERVENTION = &H100000
    Public Const PRINTER_STATUS_WAITING = &H2000
    Public Const PRINTER_STATUS_WARMING_UP = &H10000
    ''' <summary>
    ''' Job status bits; CheckPrinterError tests the same values as the bare numbers 1, 2, 8, 16,
    ''' 32, 64 and 1024.
    ''' </summary>
    Public Const JOB_STATUS_PAUSED = &H1
    Public Const JOB_STATUS_ERROR = &H2
    Public Const JOB_STATUS_DELETING = &H4
    Public Const JOB_STATUS_SPOOLING = &H8
    Public Const JOB_STATUS_PRINTING = &H10
    Public Const JOB_STATUS_OFFLINE = &H20
    Public Const JOB_STATUS_PAPEROUT = &H40
    Public Const JOB_STATUS_PRINTED = &H80
    Public Const JOB_STATUS_DELETED = &H100
    Public Const JOB_STATUS_BLOCKED_DEVQ = &H200
    Public Const JOB_STATUS_USER_INTERVENTION = &H400
    Public Const JOB_STATUS_RESTART = &H800

    ''' <summary>
    ''' The pin is freed before the address is returned, and a value type is boxed first, so the
    ''' address is neither lasting nor that of the caller's variable.
    ''' </summary>
    Public Function VarPtr(ByVal e As Object) As Integer
        Dim gch As GCHandle = GCHandle.Alloc(e, GCHandleType.Pinned)
        ' IntPtr.ToInt32 throws OverflowException if the address does not fit in 32 bits, as can
        ' happen in a 64-bit process.
        Dim pObj As Integer = gch.AddrOfPinnedObject().ToInt32()
        gch.Free()
        Return pObj
    End Function

    ''' <summary>
    ''' Keeps only the text before the first Chr(0): "HP" &amp; Chr(0) &amp; "xx" becomes "HP", a
    ''' string with no null comes back unchanged, and a leading null gives an empty string.
    ''' </summary>
    Public Function StripNulls(ByVal OriginalStr As String) As String
        '  This removes the extra Nulls so String comparisons will work

        If (InStr(OriginalStr, Chr(0)) > 0) Then
            OriginalStr = Left(OriginalStr, InStr(OriginalStr, _
                                                  Chr(0)) - 1)
        End If

        StripNulls = OriginalStr

    End Function

    ''' <summary>
    ''' A zero address gives a single space rather than an empty string; otherwise a fixed 256
    ''' characters are read from the address and cut at the first null, so longer text is cut off at
    ''' 256.
    ''' </summary>
    Public Function GetString(ByVal PtrStr As Integer) As String

        If PtrStr = 0 Then
            GetString = " "
        Else
            GetString = StripNulls(Marshal.PtrToStringAnsi(New IntPtr(PtrStr), 256))
        End If

    End Function

    ''' <summary>
    ''' Reads the null-terminated ANSI string at Add, appends a null and copies at most 512 chars
    ''' into sTempRet, whose unfilled slots are already Chr(0); the text before the first null is
    ''' returned. A zero address gives an empty string, and so does a string of 512 or more
    ''' characters, because then no null reaches the copy.
    ''' </summary>
    Public Function PtrCtoVbString(ByVal Add As Long) As String
        Dim sTempRet(511) As Char

        Dim sSrc As String = Marshal.PtrToStringAnsi(New IntPtr(Add)) & vbNullChar
        sSrc.CopyTo(0, sTempRet, 0, Math.Min(sSrc.Length, sTempRet.Length))

        If InStr(1, New String(sTempRet), vbNullChar) = 0 Then
            PtrCtoVbString = ""
        Else
            PtrCtoVbString = Left(New String(sTempRet), _
                                  InStr(1, New String(sTempRet), _
                                         vbNullChar) - 1)
        End If

    End Function

    ''' <summary>
    ''' Turns a PRINTER_STATUS_ word into one line of text that always ends in CRLF, listing each
    ''' set bit by name.
    ''' </summary>
    Private Function CheckPrinterStatus(ByVal PI2Status As Long) As String

        ' A zero word has no bits to list, so it maps straight to Ready.
        If PI2Status = 0 Then
            CheckPrinterStatus = "Printer Status = Ready" & vbCrLf
        Else
            Dim sPrinterStatusString As String
            sPrinterStatusString = ""
            ' Labels are appended in the order of these tests, each followed by two spaces; for
            ' example &H480 (&H80 offline plus &H400 printing) gives "Printer Status = Off Line
            ' Printing  ".
            If CBool(PI2Status And PRINTER_STATUS_BUSY) Then _
                sPrinterStatusString = sPrinterStatusString + "Busy  "
            If CBool(PI2Status And PRINTER_STATUS_DOOR_OPEN) Then _
                sPrinterStatusString = sPrinterStatusString + _
                                       "Printer Door Open  "
            If CBool(PI2Status And PRINTER_STATUS_ERROR) Then _
                sPrinterStatusString = sPrinterStatusString + _
                                       "Printer Error  "
            If CBool(PI2Status And PRINTER_STATUS_INITIALIZING) Then _
                sPrinterStatusString = sPrinterStatusString + _
                                       "Initializing  "
            If CBool(PI2Status And PRINTER_STATUS_IO_ACTIVE) Then _
                sPrinterStatusString = sPrinterStatusString + _
                                       "I/O Active  "
            If CBool(PI2Status And PRINTER_STATUS_MANUAL_FEED) Then _
                sPrinterStatusString = sPrinterStatusString + _
                                       "Manual Feed  "
            If CBool(PI2Status And PRINTER_STATUS_NO_TONER) Then _
                sPrinterStatusString = sPrinterStatusString + "No Toner  "
            If CBool(PI2Status And PRINTER_STATUS_NOT_AVAILABLE) Then _
                sPrinterStatusString = sPrinterStatusString + _
                                       "Not Available  "
            If CBool(PI2Status And PRINTER_STATUS_OFFLINE) Then _
                sPrinterStatusString = sPrinterStatusString + _
                                       "Off Line  "
            If CBool(PI2Status And PRINTER_STATUS_OUT_OF_MEMORY) Then _
                sPrinterStatusString = sPrinterStatusString + _
                                       "Out of Memory  "
            If CBool(PI2Status And PRINTER_STATUS_OUTPUT_BIN_FULL) Then _
                sPrinterStatusString = sPrinterStatusString + _
                                       "Output Bin Full  "
            If CBool(PI2Status And PRINTER_STATUS_PAGE_PUNT) Then _
                sPrinterStatusString = sPrinterStatusString + _
                                       "Page Punt  "
            If CBool(PI2Status And PRINTER_STATUS_PAPER_JAM) Then _
                sPrinterStatusString = sPrinterStatusString + _
                                       "Paper Jam  "
            If CBool(PI2Status And PRINTER_STATUS_PAPER_OUT) Then _
                sPrinterStatusString = sPrinterStatusString + _
                                       "Paper Out  "
            If CBool(PI2Status And PRINTER_STATUS_PAPER_PROBLEM) Then _
                sPrinterStatusString = sPrinterStatusString + _
                                       "Page Problem  "
            If CBool(PI2Status And PRINTER_STATUS_PAUSED) Then _
                sPrinterStatusString = sPrinterStatusString + _
                                       "Paused  "
            If CBool(PI2Status And PRINTER_STATUS_PENDING_DELETION) Then _
                sPrinterStatusString = sPrinterStatusString + _
                                       "Pending Deletion  "
            If CBool(PI2Status And PRINTER_STATUS_PRINTING) Then _
                sPrinterStatusString = sPrinterStatusString + _
                                       "Printing  "
            If CBool(PI2Status And PRINTER_STATUS_PROCESSING) Then _
                sPrinterStatusString = sPrinterStatusString + _
                                       "Processing  "
            If CBool(PI2Status And PRINTER_STATUS_TONER_LOW) Then _
                sPrinterStatusString = sPrinterStatusString + _
                                       "Toner Low  "
            If CBool(PI2Status And PRINTER_STATUS_USER_INTERVENTION) Then _
                sPrinterStatusString = sPrinterStatusString + _
                                       "User Intervention  "
            If CBool(PI2Status And PRINTER_STATUS_WAITING) Then _
                sPrinterStatusString = sPrinterStatusString + _
                                       "Waiting  "
            If CBool(PI2Status And PRINTER_STATUS_WARMING_UP) Then _
                sPrinterStatusString = sPrinterStatusString + _
                                       "Warming Up  "

            ' Reached when only untested bits are set; &H1000000, for instance, gives "Unknown
            ' Status of 16777216".
            If Len(sPrinterStatusString) = 0 Then sPrinterStatusString = _
                           "Unknown Status of " & CStr(PI2Status)
            CheckPrinterStatus = "Printer Status = " + _
                                 sPrinterStatusString + vbCrLf
        End If
    End Function

    Public Function CheckPrinterError(ByVal psPrinter As String) As String
        ' This function results the last status of the printer.
        ' psPrinter is the printer need to check.
        ' It returns a message as the last status. It wolud be empty
        ' as normal ( not out of paper, off line , or paused by mistake).
        ' If you get a message here, you should take a action.
        Dim hPrinter As IntPtr
        Dim iLastError As Long
        Dim iJob As Int32
        Dim iStatus As Long
        Dim iJobNumber As Long
        Dim iSize As Long
        Dim sMsg As String
        Dim sBuffer() As Byte
        Dim pd As PRINTER_DEFAULTS
        Dim iDefault As Long
        Dim Pinfo2 As PRINTER_INFO_2
        Dim JobInfo As JOB_INFO_2

        pd = New PRINTER_DEFAULTS()
        JobInfo = New JOB_INFO_2()
        Pinfo2 = New PRINTER_INFO_2()
        ' Empty is the default result, and every early exit below leaves it that way.
        CheckPrinterError = ""
        pd.DesiredAccess = PRINTER_ACCESS_USE
        ' On failure no handle exists, so the function returns at once without calling
        ' ClosePrinter.
        iStatus = OpenPrinter(psPrinter, hPrinter, Nothing)
        If iStatus = False Then
            Exit Function
        End If

        iDefault = 0
        Err.Clear()
        ' The sizing call passes a zero-length buffer, so it is expected to fail; only the failure
        ' code ERROR_INSUFFICIENT_BUFFER means iDefault now holds the needed byte count, and any
        ' other outcome closes the handle and returns empty.
        iStatus = GetPrinter(CType(hPrinter.ToInt32(), Int32), 2, 0, 0, iDefault)
        If Err.LastDllError = ERROR_INSUFFICIENT_BUFFER Then               ' Returns 122 ==> OK to ask for actual size of defined structure
        Else
            ClosePrinter(hPrinter)
            Exit Function
        End If
        '
        ' Now we really extract the Printer Information structure, inefficient as
        ' two DllCalls, but good enought for example code
        '
        ReDim sBuffer(iDefault - 1)
        ' sBuffer was just sized to exactly iDefault bytes (a need of 400 gives elements 0 to
        ' 399), and iSize passes that length to GetPrinter.
        iSize = iDefault
        ' A zero return means the fetch failed, after which the handle is closed and the empty
        ' string returned.
        iStatus = GetPrinter(hPrinter.ToInt32, 2, sBuffer(0), iSize, iDefault)
        If iStatus = 0 Then
            iLastError = Err.LastDllError
            ClosePrinter(hPrinter)
            Exit Function
        End If

        ' Pinning keeps the array from moving while PtrToStructure copies the bytes out; the pin
        ' is released at once because Pinfo2 holds its own copy.
        Dim gchInfo As GCHandle = GCHandle.Alloc(sBuffer, GCHandleType.Pinned)
        Pinfo2 = CType(Marshal.PtrToStructure(gchInfo.AddrOfPinnedObject(), GetType(PRINTER_INFO_2)), PRINTER_INFO_2)
        gchInfo.Free()
        ' Call API to get information about current jobs
        iStatus = EnumJobs(hPrinter, 0, -1, 2, IntPtr.Zero, 0, iDefault, iJobNumber)
        ' Zero bytes needed means there are no jobs to read, so the handle is closed and the
        ' result stays empty.
        If iDefault = 0 Then
            ClosePrinter(hPrinter)
            Exit Function
        End If
        ' An upper bound of iDefault gives iDefault + 1 bytes.
        ReDim sBuffer(iDefault)
        ' The pin is held across the second EnumJobs call and the whole loop, because the records
        ' are read by address from this buffer; it is freed on the failure path below and after
        ' the loop.
        Dim gchJobs As GCHandle = GCHandle.Alloc(sBuffer, GCHandleType.Pinned)
        ' This time iJobNumber receives the number of JOB_INFO_2 records placed in the buffer, and
        ' iSize the byte count.
        iStatus = EnumJobs(hPrinter, 0, -1, 2, gchJobs.AddrOfPinnedObject(), iDefault, iSize, iJobNumber)
        If iStatus = 0 Then
            iLastError = Err.LastDllError
            gchJobs.Free()
            ClosePrinter(hPrinter)
            Exit Function
        End If
        '
        ' Walk through the array to obtain te information for each job
        '
        For iJob = 0 To iJobNumber - 1 Step 1
            ' Records sit back to back from the start of the buffer, so job n starts at n *
            ' Marshal.SizeOf(JobInfo).
            JobInfo = CType(Marshal.PtrToStructure(IntPtr.Add(gchJobs.AddrOfPinnedObject(), iJob * Marshal.SizeOf(JobInfo)), GetType(JOB_INFO_2)), JOB_INFO_2)
            ' pStatus is only present if a job has some non-default status
            sMsg = ""
            ' With the layout above Marshal.SizeOf(JobInfo) is 104 bytes (22 four-byte integers
            ' plus a 16-byte SYSTEMTIME), so the record for job 2 starts 208 bytes in.
            If JobInfo.pStatus = 0 Then
                ' Treat zero value as special case
                If JobInfo.Status = 0 Then
                    ' Status 0 only puts Ready into sMsg; the return value stays empty.
                    sMsg = sMsg & "Ready!  " & vbCrLf
                Else
                    ' The tests run in this order, and the first of offline (32), paused (1),
                    ' error (2) or paper out (64) that is set becomes the return value and ends
                    ' the loop, so Status 33 returns "Off Line" even though the paused bit is also
                    ' set; spooling (8), printing (16) and user intervention (1024) only add to
                    ' sMsg.
                    If CBool(JobInfo.Status And 8) Then sMsg = sMsg & "Spooling  "
                    If CBool(JobInfo.Status And 32) Then
                        sMsg = sMsg & "Off line  "
                        CheckPrinterError = "Off Line"
                        Exit For
                    End If
                    If CBool(JobInfo.Status And 1) Then
                        sMsg = sMsg & "Paused  "
                        CheckPrinterError = "Paused"
                        Exit For
                    End If
                    If CBool(JobInfo.Status And 2) Then
                        sMsg = sMsg & "Error  "
                        CheckPrinterError = "Error"
                        Exit For
                    End If
                    If CBool(JobInfo.Status And 64) Then
                        sMsg = sMsg & "Paper Out  "
                        CheckPrinterError = "Paper Out"
                        Exit For
                    End If
                    If CBool(JobInfo.Status And 16) Then sMsg = sMsg & "Printing  "
                    If CBool(JobInfo.Status And 1024) Then sMsg = sMsg & "User Intervention Needed  "
                    ' Only sMsg changes here; the return value stays empty.
                    If Len(sMsg) = 0 Then sMsg = "Unknown Status of " & CStr(JobInfo.Status)
                End If
            Else
                ' A non-zero pStatus is read as ANSI text into sMsg, and the return value is left
                ' empty in this case.
                sMsg = PtrCtoVbString(JobInfo.pStatus)
            End If
            Exit For
        Next

        ' The pin and the printer handle are both released on this normal path, which is also
        ' where each Exit For above lands.
        gchJobs.Free()
        ClosePrinter(hPrinter)

        Exit Function
    End Function

End Module
