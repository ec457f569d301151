' Printer I/O, printer status checks and a few small utilities for the application. The EP_
' functions route by the printer string. Names starting with COM or LPT go through the Port*
' routines, and names containing a dot are treated as network printers. Anything else goes through
' the EscP_ driver routines. Network output is collected in the module-level byte buffer
' mbaEP_Buf, so calls must run EP_Open, then EP_Line or EP_Put, then EP_Close, which sends the
' whole buffer over TCP port 9100. Option Compare Text makes every string comparison here
' case-insensitive.
Option Compare Text
Option Explicit On

Imports System.Drawing
Imports Microsoft.Win32
Imports System.Net.Mail
Imports System.Net
Imports System.Net.Sockets
Imports System.IO
Imports System.Data.OleDb

Partial Module bmBase

#Region "Printer Port 設定"
    ''' <summary>
    ''' Downloads psProgName from the FTP host into psDir using WinINet, keeping the previous copy
    ''' as a .bak file. If the name starts with UPD, it runs the downloaded file and ends the
    ''' application. Every failure path shows a message and returns False.
    ''' </summary>
    Public Function UpdateAP7(ByVal psProgName As String, ByVal psDir As String, Optional ByVal psHostPath As String = "/") As Boolean
        On Error GoTo Err_
        Dim lbRet As Boolean
        Dim liInernet, liFtpConnID As Integer
        Dim lsPath As String
        Dim lsHostName As String
        Dim lsHostName2 As String
        Dim lsMsg As String, lsBakFile As String, lsTempFile As String
        Dim lbRes As Boolean = False
        ' Every later path is built from psDir, so a missing folder stops the call before any file
        ' is touched.
        If DirExists(psDir) = False Then
            lsMsg = _T("資料夾錯誤", "") & ":" & psDir
            WriteLog(lsMsg)
            MsgBox(lsMsg)
            Return False
        End If

        lsPath = psDir & "\" & psProgName
        lsBakFile = psDir & "\" & GetFileNameNoExt(psProgName) & ".bak"
        lsTempFile = psDir & "\" & GetFileNameNoExt(psProgName) & ".tmp"
        ' Clearing both files first lets the later renames succeed, because a rename onto an
        ' existing file fails. File.Delete does not throw when the file is absent.
        File.Delete(lsBakFile)
        File.Delete(lsTempFile)

        '=== 開始連線
        liInernet = InternetOpen(Nothing, _
                                 0, _
                                 Nothing, _
                                 Nothing, _
                                 0)
        ' A zero or negative handle means WinINet could not be initialised, so no connection is
        ' attempted.
        If liInernet <= 0 Then
            lsMsg = _T("無法開啟連線", "")
            MsgBox(lsMsg)
            Return False
        End If
        lsHostName = "203.0.113.10"
        lsHostName2 = "203.0.113.10"
        liFtpConnID = InternetConnect(liInernet, lsHostName, 0, "<FTP_USER>", "<FTP_PASSWORD>", INTERNET_SERVICE_FTP, INTERNET_FLAG_PASSIVE, 0) ' INTERNET_FLAG_PASSIVE = 被動模式
        ' A second host is tried only when the first login fails. A successful fallback still
        ' shows and logs a message before the download continues.
        If liFtpConnID <= 0 Then
            '如果direct login 失敗,嘗試使用ftp2
            liFtpConnID = InternetConnect(liInernet, lsHostName2, 0, "<FTP_USER>", "<FTP_PASSWORD>", INTERNET_SERVICE_FTP, INTERNET_FLAG_PASSIVE, 0) ' INTERNET_FLAG_PASSIVE = 被動模式
            If liFtpConnID <= 0 Then
                lsMsg = _T("無法登入FTP:" & lsHostName & "/" & lsHostName2, "")
                MsgBox(lsMsg)
                WriteLog(lsMsg)
                ' Exit Function skips Err_Proc, so the function returns its default value of
                ' False.
                Exit Function
            Else
                lsMsg = _T("無法登入FTP:", "") & lsHostName & ", " & _T("使用FTP2:", "") & lsHostName2
                MsgBox(lsMsg)
                WriteLog(lsMsg)
            End If
        End If
        ' A host path of "/" means the file is fetched from the login directory without changing
        ' directory.
        If psHostPath <> "/" Then
            lbRet = (FtpSetCurrentDirectory(liFtpConnID, psHostPath) <> 0)
            If lbRet = False Then
                lsMsg = _T("無法CD到下載目錄", "") & ":" & psHostPath
                MsgBox(lsMsg)
                WriteLog(lsMsg)
                Exit Function
            End If

        End If
        '=== 開始下載檔案
        lbRet = (FtpGetFile(liFtpConnID, psProgName, lsTempFile, False, FILE_ATTRIBUTE_NORMAL, FTP_TRANSFER_TYPE_BINARY + INTERNET_FLAG_RELOAD, 0) <> 0)

        ' The download goes to the .tmp file, so the existing program stays untouched unless the
        ' transfer succeeds.
        If lbRet = False Then
            lsMsg = _T("無法下載檔案", "")
            MsgBox(lsMsg)
            WriteLog(lsMsg)
            Exit Function
        End If
        ' The current file is moved to .bak before the new file takes its name. On a first install
        ' there is nothing to back up, so only the .tmp rename runs.
        If FileExists(lsPath) Then
            FileSystem.Rename(lsPath, lsBakFile)
        End If
        FileSystem.Rename(lsTempFile, lsPath)
        ' The UPD test is case-insensitive. After StartDoc launches the file, End terminates the
        ' whole process, so this branch never returns to the caller.
        If UCase(LeftFS(psProgName, 3)) = "UPD" Then
            lsMsg = lsHostName & _T("即將開始安裝更新檔, 程序將自動結束", "")
            MsgBox(lsMsg)
            StartDoc(lsPath, 1)
            End
        Else
            lsMsg = lsHostName & _T("下載OK", "") & ":" & psProgName
            MsgBox(lsMsg)
        End If
        ' lbRes is set to True only after a successful download and rename; every early exit
        ' leaves it False.
        lbRes = True
Err_Proc:
        On Error Resume Next
        Return lbRes
Err_:
        ErrorProc("UpdateAP7")
        Resume Err_Proc
        Resume Next
    End Function

    ''' <summary>
    ''' Sends one line of text with CRLF appended, using the same routing as EP_Put. For a network
    ''' printer the text is only appended to mbaEP_Buf, and nothing reaches the device until
    ''' EP_Close.
    ''' </summary>
    Function EP_Line(ByVal psPrinter As String, ByVal piPtr As IntPtr, ByVal psText As String) As Boolean
        On Error GoTo Err_
        Dim lbRes As Boolean = False
        Dim lsText As String
        lsText = psText & vbCrLf
        ' The COM/LPT prefix is checked before the dot test, so a port-style name always goes to
        ' the port routines even if it contains a dot.
        Select Case UCase(LeftFS(psPrinter, 3))
            Case "COM", "LPT"
                If PortPut(piPtr, lsText) = False Then
                    Exit Function
                End If
            Case Else
                ' The text is encoded with the system default encoding and handed to the byte
                ' overload of EP_Put, which buffers it.
                If InStr(psPrinter, ".") > 0 Then
                    '----------- 當作 IP印表機處理
                    ' 2012/10/23 用 包 buffer 方式改變，因為互動式標籤機必需用驅動程式才能列印一般 EPSON / FUTURE PRINTER
                    Dim liBuf() As Byte = System.Text.Encoding.Default.GetBytes(lsText) '串逰轉byte
                    '用 adc ip port 9100 直接送
                    EP_Put(psPrinter, piPtr, liBuf)
                Else
                    ' Printer names without a dot are passed to the EscP_ driver routines with the
                    ' handle from EP_Open.
                    EscP_Text(piPtr, lsText)
                End If
        End Select
        lbRes = True
Err_Proc:
        On Error Resume Next
        Return lbRes
Err_:
        ErrorSave("EP_Line", "")
        Resume Err_Proc
        Resume Next
    End Function

    ''' <summary>
    ''' String version of EP_Put. It sends the text as given, with no line ending. Network printers
    ''' get the encoded bytes buffered through the byte overload.
    ''' </summary>
    Function EP_Put(ByVal psPrinter As String, ByVal piPtr As IntPtr, ByVal psText As String) As Boolean
        On Error GoTo Err_
        Dim lbRes As Boolean = False
        Select Case UCase(LeftFS(psPrinter, 3))
            Case "COM", "LPT"
                If PortPut(piPtr, psText) = False Then
                    Exit Function
                End If
            Case Else
                If InStr(psPrinter, ".") > 0 Then
                    ' 2012/10/23 用 包 buffer 方式改變，因為互動式標籤機必需用驅動程式才能列印一般 EPSON / FUTURE PRINTER
                    Dim liBuf() As Byte = System.Text.Encoding.Default.GetBytes(psText) '串逰轉byte
                    '用 adc ip port 9100 直接送
                    EP_Put(psPrinter, piPtr, liBuf)
                Else
                    EscP_Text(piPtr, psText)
                End If
        End Select
        lbRes = True
Err_Proc:
        On Error Resume Next
        Return lbRes
Err_:
        ErrorSave("EP_Put", "")
        Resume Err_Proc
        Resume Next
    End Function
    ''' <summary>
    ''' Byte version of EP_Put. Port and driver printers receive the bytes immediately, while
    ''' network printers only have them appended to mbaEP_Buf.
    ''' </summary>
    Function EP_Put(ByVal psPrinter As String, ByVal piPtr As IntPtr, ByVal pArray() As Byte) As Boolean
        On Error GoTo Err_
        Dim lbRes As Boolean = False
        Dim liPos As Integer
        Select Case UCase(LeftFS(psPrinter, 3))
            Case "COM", "LPT"
                If PortPut(piPtr, pArray) = False Then
                    Exit Function
                End If
            Case Else
                If InStr(psPrinter, ".") > 0 Then
                    '=== 如果是IP Port, 就不送, 統一 close 再送
                    liPos = mbaEP_Buf.Length
                    ' The buffer grows by exactly the new length and the bytes are copied at the
                    ' old end. For example, a 10-byte buffer plus 5 bytes becomes 15 bytes, with
                    ' the new data at index 10.
                    Array.Resize(mbaEP_Buf, mbaEP_Buf.Length + pArray.Length)
                    pArray.CopyTo(mbaEP_Buf, liPos)
                Else
                    EscP_Bytes(piPtr, pArray)
                End If
        End Select
        lbRes = True
Err_Proc:
        On Error Resume Next
        Return lbRes
Err_:
        ErrorSave("EP_Put(Byte)", "")
        Resume Err_Proc
        Resume Next
    End Function
    ''' <summary>
    ''' Prepares a printer for output and returns its handle through piPtr. This must come before
    ''' EP_Put or EP_Line, because for network printers it is what empties mbaEP_Buf.
    ''' </summary>
    Function EP_Open(ByVal psPrinter As String, ByRef piPtr As IntPtr, Optional ByVal piBaudRate As Integer = 9600, Optional ByVal piParity As Integer = 0) As Boolean
        On Error GoTo Err_
        Dim lbRes As Boolean = False
        Dim lsErrMsg As String = ""
        Select Case UCase(LeftFS(psPrinter, 3))
            Case "COM", "LPT"
                ' Serial settings come from the optional parameters, and 1000 and 8 are passed
                ' through unchanged to PortOpen.
                If PortOpen(psPrinter, piPtr, piBaudRate, piParity, 1000, 8) = False Then
                    Exit Function
                End If
            Case Else
                If InStr(psPrinter, ".") > 0 Then
                    '=== 如果是 Network Port
                    If CheckNetPrinter(psPrinter, lsErrMsg) = False Then
                        WriteLog("IP Printer connect Error" & psPrinter & ":" & lsErrMsg)
                        Exit Function
                    End If
                    ' Network printers have no handle, so piPtr is zeroed. The shared buffer is
                    ' emptied only here, so output from a previous job cannot leak into this one.
                    piPtr = 0
                    Array.Resize(mbaEP_Buf, 0)
                    WriteLog("mbaEP_Buf resize to 0")
                Else
                    '=== 一般設備
                    If EscP_Open(psPrinter, piPtr) = False Then
                        Exit Function
                    End If
                End If
        End Select
        lbRes = True
Err_Proc:
        On Error Resume Next
        Return lbRes
Err_:
        ErrorSave("EP_Open", "")
        Resume Err_Proc
        Resume Next
    End Function
    ''' <summary>
    ''' Finishes a print job. Ports and driver handles are closed, while for a network printer this
    ''' is the only point where the buffered bytes are actually sent.
    ''' </summary>
    Function EP_Close(ByVal psPrinter As String, ByVal piPtr As IntPtr) As Boolean
        On Error GoTo Err_
        Dim lbRes As Boolean = False
        Select Case UCase(LeftFS(psPrinter, 3))
            Case "COM", "LPT"
                If PortClose(piPtr) = False Then
                    Exit Function
                End If
            Case Else
                If InStr(psPrinter, ".") > 0 Then
                    '================== IP Printer 直接傳送
                    Dim lsPort As String = "9100" ' Port for IP Printer in EPSON = 9100 
                    Dim lsErrMsg As String = ""
                    Dim tcpClient As New System.Net.Sockets.TcpClient() '主機建立連結的Socket
                    '連接到IP印表機
                    If SockConnect(tcpClient, psPrinter, lsPort, lsErrMsg, 5) = False Then
                        WriteLog("EP_Put Error. IP_" & psPrinter & ":" & lsErrMsg)
                        Exit Function
                    End If
                    ' The whole buffer goes out in one write on a fresh connection. The buffer is
                    ' not cleared here, so a second EP_Close without a new EP_Open would send the
                    ' same data again.
                    Dim stm As NetworkStream = tcpClient.GetStream()
                    '送出緩衝區內容到印表機
                    stm.Write(mbaEP_Buf, 0, mbaEP_Buf.Length)
                    stm.Close()
                    tcpClient.Close()
                    ' A short pause follows the close before the function reports success.
                    Pause(0.1)
                Else
                    '=== 一般設備
                    EscP_Close(piPtr)
                End If
        End Select
        lbRes = True
Err_Proc:
        On Error Resume Next
        Return lbRes
Err_:
        ErrorSave("EP_Close", "")
        Resume Err_Proc
        Resume Next
    End Function

    ''' <summary>
    ''' 檢查所有印表機的連接狀態
    ''' </summary>
    ''' <param name="psProcMsg"></param>
    ''' <param name="psErrFileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckAllPrinters(ByRef psProcMsg As String, Optional ByVal psErrFileName As String = "") As Boolean

        ' Lists every printer registered on the machine with its port and a test result, using
        ' CheckNetPrinter for "IP_" ports and CheckComPrinter for COM/LPT ports. It returns False
        ' if any tested printer failed.
        On Error GoTo Err_
        Dim lbRes As Boolean = False
        Dim lbErr As Boolean = False
        Dim ObjReg As Microsoft.Win32.RegistryKey
        Dim ObjRegTemp As Microsoft.Win32.RegistryKey
        Dim laVal() As String
        Dim lsMsg As String
        Dim lsPort As String
        Dim lsIP As String
        Dim lsErrMsg As String = ""
        Dim lsAns As String = ""

        ' If the key cannot be opened, ObjReg is Nothing, so the next call raises and the handler
        ' returns False.
        ObjReg = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Print\Printers\")

        '先取得所有的 printer 設定 
        laVal = ObjReg.GetSubKeyNames()
        For Each lsTmp As String In laVal
            ObjRegTemp = ObjReg.OpenSubKey(lsTmp)
            ' The Port value of each printer's subkey decides which check runs.
            lsPort = ObjRegTemp.GetValue("Port")
            If lsAns <> "" Then lsAns &= vbCrLf
            lsMsg = ""
            lsErrMsg = ""
            ' Ports with any other prefix are listed with an empty result and do not affect the
            ' return value.
            Select Case UCase(Mid(lsPort, 1, 3))
                Case "IP_"
                    lsIP = Mid(lsPort, 4)
                    If CheckNetPrinter(lsIP, lsErrMsg) = True Then
                        lsMsg = _T("連線測試OK", "")
                    Else
                        lbErr = True
                        lsMsg = lsErrMsg
                    End If
                Case "LPT", "COM"
                    If CheckComPrinter(lsPort, lsErrMsg) = True Then
                        lsMsg = _T("連線測試OK", "")
                    Else
                        lbErr = True
                        lsMsg = lsErrMsg
                    End If
            End Select
            ' Each printer adds one line, such as "Name [COM1] result", and lines are separated by
            ' CRLF.
            lsAns &= lsTmp & " [" & lsPort & "] " & lsMsg
        Next lsTmp
        psProcMsg = lsAns
        If psErrFileName <> "" Then
            WriteText(lsAns, psErrFileName, Nothing)
        End If
        ' A single failure among the checked printers makes the whole call return False, even
        ' though the full report is still produced.
        If lbErr = True Then
            lbRes = False
        Else
            lbRes = True
        End If
Err_Proc:
        On Error Resume Next
        Return lbRes
Err_:
        ErrorSave("CheckAllPrinters", "")
        Resume Err_Proc
        Resume Next
    End Function
    ''' <summary>
    ''' Returns the registry Port value of the named printer, or an empty string when no printer has
    ''' that name.
    ''' </summary>
    Public Function GetPrinterPort(ByVal psPrinter As String) As String
        On Error GoTo Err_
        Dim ans As String = ""
        Dim ObjReg As Microsoft.Win32.RegistryKey
        Dim ObjRegTemp As Microsoft.Win32.RegistryKey
        Dim lsPortNo As String
        Dim laVal() As String
        Dim lsTmp As String
        Dim lsMsg As String = ""

        ObjReg = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Print\Printers\")

        '先取得所有的 printer 設定 
        laVal = ObjReg.GetSubKeyNames()
        For Each P As String In laVal
            '假設 PrinterName 是 SALES-TMU903U
            If P = psPrinter Then
                ObjRegTemp = ObjReg.OpenSubKey(P)
                lsPortNo = ObjRegTemp.GetValue("Port")
                ans = lsPortNo
                Exit For
            End If
        Next P

Err_Proc:
        On Error Resume Next
        Return ans
Err_:
        ErrorProc("GetPrinterPort")
        Resume Err_Proc
        Resume Next
    End Function
    ''' <summary>
    ''' 取得本機所有已定義的印表機名稱與Port
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetLocalPrinters() As String
        ' Builds a CRLF-separated list of local printers as "name =[driver] =>port", leaving out
        ' printers whose names start with "Microsoft XPS".
        On Error GoTo Err_
        Dim ans As String = ""
        Dim ObjReg As Microsoft.Win32.RegistryKey
        Dim ObjRegTemp As Microsoft.Win32.RegistryKey
        Dim lsPortNo As String
        Dim laVal() As String
        Dim lsTmp As String
        Dim lsMsg As String = ""

        ObjReg = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Print\Printers\")

        '先取得所有的 printer 設定 
        laVal = ObjReg.GetSubKeyNames()
        For Each P As String In laVal
            ' The 13-character prefix test also skips every XPS variant whose name begins this
            ' way.
            If Mid(P, 1, 13) = "Microsoft XPS" Then Continue For
            ObjRegTemp = ObjReg.OpenSubKey(P)
            lsPortNo = ObjRegTemp.GetValue("Port")
            If lsMsg <> "" Then lsMsg &= vbCrLf
            lsMsg &= P & " =[" & ObjRegTemp.GetValue("Printer Driver") & _T("] =>", "") & "" & lsPortNo & ""
        Next P

        ans = lsMsg
Err_Proc:
        On Error Resume Next
        Return ans
Err_:
        ErrorSave("GetLocalPrinters", "")
        Resume Err_Proc
        Resume Next
    End Function

    ''' <summary>
    ''' 取得本地端 IP位址
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetLocalIP() As String
        ' Returns an IPv4 address of this host, preferring one with the prefix tested below.
        On Error GoTo Err_
        Dim ans As String = ""

        Dim iphe As IPHostEntry = Dns.GetHostEntry(Dns.GetHostName())
        Dim lsIP As String = ""
        For Each ipheal As IPAddress In iphe.AddressList
            If ipheal.AddressFamily = AddressFamily.InterNetwork Then
                lsIP = ipheal.ToString
                ' The loop stops at the first IPv4 address with the tested prefix. Otherwise lsIP
                ' keeps being overwritten, so the last IPv4 address seen is returned, or an empty
                ' string if there is none.
                If Mid(lsIP, 1, 7) = "192.168" Then
                    Exit For
                End If
            End If
        Next
        ans = lsIP
Err_Proc:
        On Error Resume Next
        Return ans
Err_:
        ErrorSave("GetLocalIP", "")
        Resume Err_Proc
        Resume Next
    End Function

    ''' <summary>
    ''' 初始化 TM 印表機並讀取狀態 [送出 DLE EOT 4]
    ''' </summary>
    Sub ClearPrintJob_TM(ByVal psPort As String)
        ' Opens the port at 9600 baud, sends the command, reads up to four status bytes, and
        ' conditionally sends a second command depending on the first status byte.
        On Error GoTo Err_
        Dim liPort As IntPtr
        Dim liLen As Integer
        If PortOpen(psPort, liPort, 9600, 0, 1000, 8) = False Then
            MsgBox("ClearPrintJob_TM 無法開啟:" & psPort)
            GoTo Err_Proc
        End If
        '=== 先送初始化命令
        Dim Cmds() As Byte = {16, 4, 4}
        PortPut(liPort, Cmds)

        '=== 讀取印表機狀態
        Dim buff4() As Byte = {0, 0, 0, 0}
        ' liLen is passed to PortRead, and a failed read skips the follow-up command but still
        ' reaches the port close.
        If PortRead(liPort, buff4, liLen, 0) = False Then
            MsgBox("PortRead Error")
            GoTo Err_Proc
        End If
        Dim buff7() As Byte = {16, 20, 8, 1, 3, 20, 1, 6, 2, 8}
        Dim buff3() As Byte = {0, 0, 0}
        Dim lsHex As String
        ' Only the bits in mask &HC of the first byte are tested. For example, a status byte of 8
        ' gives 8 And 12 = 8, so the follow-up command is sent, while a byte of 1 gives 0 and
        ' nothing more is sent.
        If (Val(buff4(0)) And &HC) > 0 Then '只取 [5:6] 的值
            PortPut(liPort, buff7)
            If PortRead(liPort, buff3, liLen, 0) = True Then
                lsHex = HexDumpA(buff3, 10, " ")
            End If
        End If

' Every path, including open and read failures, goes through here, so the port is always closed.
Err_Proc:
        On Error Resume Next
        PortClose(liPort)
        Exit Sub
Err_:
        ErrorSave("ClearPrintJob_TM", "")
        Resume Err_Proc
        Resume Next
    End Sub

    ''' <summary>
    ''' 印表機是對講機, 送出 paCMD 後, 有收到 paResponse 才送票, 否則要顯示錯誤
    ''' </summary>
    ''' <param name="psPrinter">印表機名稱 或 IP</param>
    ''' <param name="piPtr">port 代碼</param>
    ''' <param name="paCMD">要送去印表機的命令</param>
    ''' <param name="paResponse">印表機回送的值-傳回值</param>
    ''' <param name="psErrMsg">傳回錯誤訊息</param>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    Function EP_Talk(ByVal psPrinter As String, ByVal piPtr As IntPtr, ByVal paCMD() As Byte, ByVal paResponse() As Byte, ByRef psErrMsg As String) As Boolean
        ' Sends a command and reads the printer's reply into paResponse, using at most
        ' paResponse.Length bytes. Arrays are reference types, so the caller sees the bytes even
        ' though the parameter is ByVal.
        On Error GoTo Err_
        Dim lbRes As Boolean = False
        Dim liPort As IntPtr
        Dim liLen As Integer = paResponse.Length
        Dim lsPort As String
        Select Case UCase(LeftFS(psPrinter, 3))
            Case "COM", "LPT"
                ' piPtr is not used here; COM/LPT printers get their own open, write, read and
                ' close cycle.
                If PortOpen(psPrinter, liPort, 9600, 0, 1000, 8) = False Then
                    psErrMsg = _T("無法開啟通訊埠:" & psPrinter, "")
                    Exit Function
                End If
                PortPut(liPort, paCMD)
                Pause(0.1)
                ' The 0.1-second pause gives the device time to answer before the read, and the
                ' read result becomes the return value.
                lbRes = PortRead(liPort, paResponse, liLen, 0)
                PortClose(liPort)
            Case Else
                If InStr(psPrinter, ".") > 0 Then
                    '----------- 當作 IP印表機處理
                    lsPort = "9100" ' Port for IP Printer in EPSON = 9100 
                    Dim tcpClient As New System.Net.Sockets.TcpClient() '主機建立連結的Socket
                    '連接到IP印表機
                    If SockConnect(tcpClient, psPrinter, lsPort, psErrMsg, 5) = False Then
                        Exit Function
                    End If
                    Dim stm As NetworkStream = tcpClient.GetStream()
                    '送出到印表機
                    stm.Write(paCMD, 0, paCMD.Length)
                    Dim size As Int32
                    ' The read waits at most 5000 ms for data, and True is returned even when
                    ' fewer bytes than requested arrive.
                    stm.ReadTimeout = 5000 '讀取未完成的話，則等待5秒
                    size = stm.Read(paResponse, 0, liLen) '資料讀到response
                    stm.Close()
                    tcpClient.Close()
                    lbRes = True
                Else
                    ' Driver-only printers cannot exchange data this way, so they always return
                    ' False with this message.
                    psErrMsg = _T("無法對印表機驅動作Talk通訊", "")
                End If
        End Select
Err_Proc:
        On Error Resume Next
        Return lbRes
Err_:
        ErrorProc("EP_Talk")
        Resume Err_Proc
        Resume Next
    End Function

    ''' <summary>
    ''' 檢查網路印表機是否可連通
    ''' </summary>
    ''' <param name="psIP">印表機IP</param>
    ''' <param name="psErrMsg">錯誤訊息-傳回值</param>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    Public Function CheckNetPrinter(ByVal psIP As String, ByRef psErrMsg As String) As Boolean
        ' Tests a network printer by connecting to TCP port 9100, sending a status command and
        ' checking one reply byte.
        On Error GoTo Err_
        Dim lbRes As Boolean = False
        Dim lsPort As String = "9100" ' Port for IP Printer in EPSON = 9100
        Dim liBit As Integer
        Dim tcpClient As New System.Net.Sockets.TcpClient()
        If SockConnect(tcpClient, psIP, lsPort, psErrMsg, 5) = False Then
            ' This replaces any message SockConnect wrote into psErrMsg with a fixed text.
            psErrMsg = "連線失敗"
            Exit Function
        End If
        Dim stm As NetworkStream = tcpClient.GetStream()
        Dim liCMDs() As Byte = {CByte(16), 4, 1}
        stm.Write(liCMDs, 0, liCMDs.Length)
        Dim buff(1) As Byte
        Dim size, len, value As Int32
        len = 1
        ' Only one byte is requested, and a read returning 0 means the printer closed without
        ' answering.
        size = stm.Read(buff, 0, len)
        value = Convert.ToInt32(buff(0))
        ' The checks run in order: no reply, then an unreadable bit 3, then bit 3 set, which is
        ' reported as offline. Only a reply with bit 3 clear returns True.
        If size = 0 Then
            psErrMsg = _T("無回應", "")
        ElseIf GetBit(value, 3, liBit) = False Then
            psErrMsg = _T("狀態有問題", "")
        ElseIf liBit = 1 Then
            psErrMsg = _T("設備OffLine", "")
        Else
            lbRes = True
        End If
Err_Proc:
        On Error Resume Next
        ' The stream and client are closed on both the success and error paths that reach this
        ' label.
        stm.Close()
        tcpClient.Close()
        Return lbRes
Err_:
        ErrorProc("CheckNetPrinter")
        Resume Err_Proc
        Resume Next
    End Function

    ''' <summary>
    ''' 檢查 印表機是否可連通
    ''' </summary>
    ''' <param name="psComPort">Com/LPT</param>
    ''' <param name="psErrMsg">錯誤訊息-傳回值</param>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    Public Function CheckComPrinter(ByVal psComPort As String, ByRef psErrMsg As String) As Boolean
        ' Tests a COM or LPT printer by opening the port, sending ESC @ to initialise it, then
        ' reading one status character. Bit 3 of that character is treated the same way as in
        ' CheckNetPrinter.
        On Error GoTo Err_
        Dim lbRes As Boolean = False
        Dim liPort As IntPtr
        Dim lsErrMsg As String = ""
        Dim liVal As Integer
        Dim lsStr As String
        Dim lsVal As String = ""
        Dim liOfflineErr As Integer
        Dim liBit As Integer
        '=== 再用 printer port 檢查
        '=== 一般 PRINTER PORT
        Select Case UCase(Mid(psComPort, 1, 3))
            ' COM and LPT fall through with no action, while any other prefix is logged and
            ' rejected before any port is opened.
            Case "COM"
            Case "LPT"
            Case Else
                lsErrMsg = _T("只支援 COM/LPT 連接埠:", "") & psComPort
                WriteLog(lsErrMsg)
                psErrMsg = lsErrMsg
                GoTo Err_Proc
        End Select
        If PortOpen(psComPort, liPort, 9600, 0, 1000, 8) = False Then
            lsErrMsg = _T("無法開啟連接埠:", "") & psComPort
            psErrMsg = lsErrMsg
            GoTo Err_Proc
        End If
        DoEvents()
        lsVal = ""
        '17/04/12 新增初始化命令, 若沒有初始化會怪怪的
        ' ESC @ = chr(27)+"@"
        lsStr = Chr(27) & Chr(64)
        ' The pauses after each write give the printer time to process before the status read.
        PortPut(liPort, lsStr)
        DoEvents()
        Pause(0.1)
        lsStr = ""
        PortPut(liPort, lsStr)
        Pause(0.1)
        ' A missing reply leaves lsVal empty and counts as failure.
        PortRead(liPort, lsVal, 1, 0)
        If lsVal = "" Then GoTo Err_Proc
        ' A character code of 0 is also treated as no valid status.
        liVal = Asc(lsVal)
        If liVal = 0 Then GoTo Err_Proc
        ' A GetBit failure or bit 3 set means the printer is not ready, and in both cases the
        ' function returns False.
        If GetBit(liVal, 3, liOfflineErr) = False Then GoTo Err_Proc
        If liBit = 1 Or liOfflineErr = 1 Then GoTo Err_Proc
        lbRes = True
Err_Proc:
        On Error Resume Next
        ' The port is closed on every path, and failures log the raw character that was received.
        PortClose(liPort)
        If lbRes = False Then
            WriteLog("CheckComPrinter:ReturnCode:" & lsVal)
        End If
        Return lbRes
Err_:
        ErrorSave("CheckPrinterCOM", "")
        Resume Err_Proc
        Resume Next
    End Function


    ''' <summary>
    ''' 產生授權碼 8碼 00000000
    ''' </summary>
    ''' <param name="psCorpName">企業名稱</param>
    ''' <param name="psStoreID">企業客戶代號-店號</param>
    ''' <param name="psTEL">客戶聯絡電話</param>
    ''' <returns>授權碼-00000000</returns>
    ''' <remarks></remarks>
    Function GetAuthKey(ByVal psCorpName As String, ByVal psStoreID As String, ByVal psTEL As String) As String
        ' Builds an 8-digit authorisation code from the company name, store ID and phone number.
        ' All three are trimmed, and any one left empty yields an empty string.
        On Error GoTo Err_
        Dim ans As String = ""
        Dim lsCorpCode, lsStoreCode, lsTELCode As String
        Dim lsCheckCode As String
        Dim lsTmp As String
        Dim lsKey As String
        Dim llVal As Long
        psCorpName = Trim(psCorpName)
        If psCorpName = "" Then
            Return ans
        End If
        psStoreID = Trim(psStoreID)
        If psStoreID = "" Then
            Return ans
        End If
        psTEL = Trim(psTEL)
        If psTEL = "" Then
            Return ans
        End If
        lsTmp = psCorpName & psStoreID & psTEL
        '=== 有輸入參數, 可以開始運算了
        lsCorpCode = GetCRCCode(psCorpName)
        lsStoreCode = GetCRCCode(psStoreID)
        lsTELCode = GetCRCCode(psTEL)
        lsCheckCode = GetCRCCode(lsTmp)
        ' The key takes the first digits of the check, company, store and phone codes, then their
        ' last digits. For example, codes 12, 34, 56 and 78 give "13572468".
        lsKey = Microsoft.VisualBasic.Left(lsCheckCode, 1) & Microsoft.VisualBasic.Left(lsCorpCode, 1) & _
            Microsoft.VisualBasic.Left(lsStoreCode, 1) & Microsoft.VisualBasic.Left(lsTELCode, 1) & _
            Right(lsCheckCode, 1) & Right(lsCorpCode, 1) & Right(lsStoreCode, 1) & Right(lsTELCode, 1)
        ' The digit string is converted with Val, XORed with the constant, and zero-padded to at
        ' least 8 digits by Format.
        llVal = Val(lsKey) Xor &HC5DD7D '12967293
        ans = Format(llVal, "00000000")
Err_Proc:
        On Error Resume Next
        Return ans
Err_:
        ErrorProc("GetAuthKey")
        Resume Err_Proc
        Resume Next
    End Function


    ''' <summary>
    ''' 計算一個字串的 CRC 值, 傳回 "00"-"99"
    ''' </summary>
    ''' <param name="psInputString">輸入的字串(中文2個byte, 英文1個byte)</param>
    ''' <returns>crc 值-D2</returns>
    ''' <remarks></remarks>
    Public Function GetCRCCode(ByVal psInputString As Object) As String
        ' Returns a two-digit string derived by XOR-folding all bytes of the input and then XORing
        ' the result with &H63.
        On Error GoTo Err_
        Dim ans As String
        Dim lbBuff() As Byte
        Dim liTmp, liSum, i As Long

        ' UTF-16 encoding gives every character two bytes, so an ASCII letter contributes its code
        ' followed by a zero byte.
        lbBuff = System.Text.Encoding.Unicode.GetBytes(psInputString)
        liSum = 0
        liSum = 0
        ' The fold starts from the first byte. For example, "A" gives bytes 65 and 0, so the fold
        ' is 65, and 65 Xor 99 = 34, which returns "34".
        liTmp = lbBuff(0)
        For i = 1 To UBound(lbBuff)
            liTmp = liTmp Xor lbBuff(i)
        Next
        liTmp = liTmp Xor &H63 ' 結果 xor &H63 [同於 ^99]

        ' The folded value is between 0 and 255, so values from 100 upward keep only their last
        ' two decimal digits. For example, 150 becomes 50, giving "50".
        If liTmp >= 100 Then liTmp = Microsoft.VisualBasic.Right(liTmp, 2)
        ans = Format(liTmp, "00")
Err_Proc:
        On Error Resume Next
        Return ans
Err_:
        ErrorSave("GetCRCCode", "")
        Resume Err_Proc
        Resume Next
    End Function

    ''' <summary>
    ''' Returns True as soon as any open form reports itself as modal, and False when none do.
    ''' </summary>
    Public Function CheckModalForm() As Boolean
        On Error GoTo Err_
        Dim ans As Boolean = False
        For Each frm As Form In Application.OpenForms
            If frm.Modal = True Then ans = True : Exit For
        Next
Err_Proc:
        On Error Resume Next
        Return ans
Err_:
        ErrorProc("CheckModalForm")
        Resume Err_Proc
        Resume Next
    End Function

    ''' <summary>
    ''' Returns the byte sum of the first size elements modulo 256. For example, bytes &amp;H80 and
    ''' &amp;H90 sum to &amp;H110, which gives &amp;H10.
    ''' </summary>
    Function Crc8(ByVal data() As Byte, ByVal size As Integer) As Byte
        On Error Resume Next
        Dim i As Integer
        Dim Sum As Byte
        For i = 0 To size - 1
            Sum = (CInt(Sum) + data(i)) Mod &H100
        Next
        If Sum = 0 Then Crc8 = 0 : Exit Function
        Crc8 = Sum
    End Function

    ''' <summary>
    ''' 將視窗顯示在主螢幕
    ''' </summary>
    ''' <param name="frm"></param>
    ''' <remarks></remarks>
    Sub SetDispPM(ByVal frm As Form)
        ' Positions a form from the PARAM settings when DispPM is "Y" or the primary screen's
        ' working area is taller than it is wide.
        On Error GoTo Err_
        Dim lbDispPM As Decimal
        Dim lsDispTop As Decimal
        Dim lbDispW As Decimal
        Dim liDispH As Integer
        Dim liDispWP As Integer
        Dim lsTmp As String
        lsTmp = getIni("PARAM", "DispPM")
        liDispH = Screen.PrimaryScreen.WorkingArea.Height
        liDispWP = Screen.PrimaryScreen.WorkingArea.Width
        ' For example, a working area 1050 wide and 1680 high satisfies the height test, so the
        ' settings apply even without DispPM.
        If lsTmp = "Y" Or liDispH > liDispWP Then '直立式主螢幕 size:1050x1680
            lsTmp = getIni("PARAM", "DispTop")
            lsDispTop = ValFS(lsTmp)
            lsTmp = getIni("PARAM", "DispW")
            lbDispW = ValFS(lsTmp)
            ' A DispW of zero or missing means the full working-area width is used.
            If lbDispW = 0 Then
                lbDispW = liDispWP
            End If
            lsTmp = getIni("PARAM", "DispH")
            lbDispPM = ValFS(lsTmp)

            frm.WindowState = FormWindowState.Normal
            frm.StartPosition = FormStartPosition.Manual
            frm.Top = lsDispTop
            frm.Left = 0
            frm.Width = lbDispW
            ' Height is changed only when DispH is positive, so the form otherwise keeps its
            ' current height.
            If lbDispPM > 0 Then frm.Height = lbDispPM
        End If
Err_Proc:
        On Error Resume Next
        Exit Sub
Err_:
        ErrorProc("SetDispPM")
        Resume Err_Proc
        Resume Next
    End Sub

#End Region

End Module
