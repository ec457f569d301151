' Maintenance tools for a point-of-sale install: they detach, back up, reset and restore the SQL
' Server database files in C:\BK35\SQLData, start and stop the SQL Server service, test the server
' socket link, and restore or clear local settings and e-invoice setup. Progress is appended to
' the txtP0 and txtP1 text boxes, frmSure asks yes/no questions and frmMsg shows notices. Every
' routine traps errors with On Error GoTo L1, passes the routine name to ErrorProc, then resumes
' at L0, where cleanup runs with errors suppressed. The file-copy steps expect the databases to be
' detached first, or the SQL service stopped, and the messages ask the user for this. Option
' Compare Text makes every string comparison and Select Case here case-insensitive.
Option Compare Text

Imports System.IO
Imports ADODB
Imports bkc.bkclass
Imports System.Net.Sockets
Imports System.Text
Imports C1.Win.C1FlexGrid
Imports APKit.bmBase

Partial Public Class fmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replaces the live database files with the four .mdf/.ldf files from psSQLDataDir. Each step
    ''' logs to txtP1 and stops at the first failure: folder check, free space on C:, detach, rename
    ''' of the current files, copy, attach. A late failure leaves the earlier steps done, so a
    ''' failed attach leaves the new files copied but not attached.
    ''' </summary>
    Private Sub RestoreDB(ByVal psSQLDataDir As String)
        On Error GoTo L1
        Dim lsFile0 As String
        Dim lsFile1 As String
        Dim lsSQLDataDir As String
        Dim lsMsg1 As String

        lsSQLDataDir = psSQLDataDir

        If Not bmBase.DirExists(lsSQLDataDir) Then
            lsMsg1 = bmBase._T("沒找到SQLData資料夾:" & lsSQLDataDir, "")
            txtP1.AppendText(lsMsg1 & ControlChars.NewLine)
            Exit Sub
        End If

        lsMsg1 = bmBase._T("找到資料夾:" & lsSQLDataDir, "")
        txtP1.AppendText(lsMsg1 & ControlChars.NewLine)

        ' Space is checked against the source folder before anything is detached, so a full disk
        ' stops the work while the databases are still attached.
        If CheckWorkSpaceC(lsSQLDataDir) = False Then
            lsMsg1 = bmBase._T("本機C:空間不足!!", "")
            txtP1.AppendText(lsMsg1 & ControlChars.NewLine)
            Exit Sub
        End If

        ' SQL Server keeps attached database files open, so they must be detached before they can
        ' be renamed or overwritten.
        If Not DetachDB() Then
            lsMsg1 = bmBase._T("無法Detach資料庫!!", "")
            txtP1.AppendText(lsMsg1 & ControlChars.NewLine)
            Exit Sub
        End If

        lsMsg1 = bmBase._T("Detach資料庫OK.", "")
        txtP1.AppendText(lsMsg1 & ControlChars.NewLine)

        If Not RenameDBFile() Then Exit Sub

        lsMsg1 = bmBase._T("File Rename OK", "")
        txtP1.AppendText(lsMsg1 & ControlChars.NewLine)

        ' File.Copy is called without the overwrite flag, so any target that still exists raises
        ' an error and jumps to L1. Only the renaming step above clears the way for these copies.
        lsFile0 = lsSQLDataDir & "\BK35MENU.ldf"
        lsFile1 = "C:\BK35\SQLData\BK35MENU.ldf"
        File.Copy(lsFile0, lsFile1)

        lsFile0 = lsSQLDataDir & "\BK35MENU.mdf"
        lsFile1 = "C:\BK35\SQLData\BK35MENU.mdf"
        File.Copy(lsFile0, lsFile1)

        lsFile0 = lsSQLDataDir & "\BKSQL.ldf"
        lsFile1 = "C:\BK35\SQLData\BKSQL.ldf"
        File.Copy(lsFile0, lsFile1)

        lsFile0 = lsSQLDataDir & "\BKSQL.mdf"
        lsFile1 = "C:\BK35\SQLData\BKSQL.mdf"
        File.Copy(lsFile0, lsFile1)

        lsMsg1 = bmBase._T("資料庫檔案複製OK.", "")
        txtP1.AppendText(lsMsg1 & ControlChars.NewLine)

        ' Attaching comes last so SQL Server only opens the new files once all four are in place.
        If Not AttachDB() Then Exit Sub

        lsMsg1 = bmBase._T("Attach資料庫OK.", "")
        txtP1.AppendText(lsMsg1 & ControlChars.NewLine)
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("RestoreDB")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Connects to the configured server on port 3501 and sends two fixed requests. The reply to
    ''' the second request is decoded to show the machine's public IP address.
    ''' </summary>
    Private Sub cmdInternetTest_Click(sender As Object, e As EventArgs) Handles cmdInternetTest.Click
        On Error GoTo L1

        Dim lsMsg As String = ""
        Dim lsIP As String

        txtP0.AppendText("==================================")
        txtP0.AppendText(ControlChars.NewLine)
        Dim oClnt As New TcpClient
        If Not SockConnect(oClnt, My.Settings.ServerIP, "3501", 3, 5) Then
            txtP0.AppendText("Connect DrataTec " & _T("失敗", ""))
            txtP0.AppendText(ControlChars.NewLine)
        Else
            lsMsg = ""
            Dim s As NetworkStream = oClnt.GetStream()
            ' Both requests reuse lsMsg, so only the reply to the second request is examined
            ' below.
            If Not SockSendRecv(s, "BK35TCPCNT001111", lsMsg, "N", 30) Then
                txtP0.AppendText("SockSendRecv " & _T("失敗", ""))
                txtP0.AppendText(ControlChars.NewLine)
            End If

            If Not SockSendRecv(s, "BK35ECHOSV001111", lsMsg, "N", 30) Then
                txtP0.AppendText("SockSendRecv " & _T("失敗", ""))
                txtP0.AppendText(ControlChars.NewLine)
            End If

            ' Mid is 1-based. A reply with "00" in characters 11 and 12 counts as success, and the
            ' IP is everything from character 19 to the end. With a 25-character reply, that is
            ' characters 19 to 25. Mid gives "" if the reply is shorter than 19 characters.
            If Mid(lsMsg, 11, 2) = "00" Then
                lsIP = Mid(lsMsg, 19)
                txtP0.AppendText(_T("對外IP:", "") & lsIP)
                txtP0.AppendText(ControlChars.NewLine)
            Else
                ' Any other reply is shown as the message text, and it is passed through _T first
                ' only when LLID is "GB".
                If LLID = "GB" Then lsMsg = _T(lsMsg, "")
                txtP0.AppendText(lsMsg)
                txtP0.AppendText(ControlChars.NewLine)
            End If
            s.Close()
        End If

L0:
        On Error Resume Next

        ' The client is closed at L0 so the socket is released on the success, failure and error
        ' paths alike.
        oClnt.Close()
        oClnt = Nothing

        Exit Sub
L1:
        ErrorProc("ProcessName")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Shows a pick list of ports, and psPort is set only when it returns True. The list has a
    ''' blank row, COM1, COM2, a guessed printer IP, "NIP" and "..."; "..." opens free text entry.
    ''' On cancel or error, psPort keeps its old value and the result stays False.
    ''' </summary>
    Private Function PickCOMPORT(ByRef psPort As String, Optional ByVal psTitle As String = "") As Boolean
        On Error GoTo L1

        Dim loFrm As frmCombo
        PickCOMPORT = False
        Dim lsMemo As String = ""
        Dim lsIP As String = ""

        loFrm = New frmCombo

        If psTitle = "" Then
            loFrm.Text = _T("請選擇連接埠或IP", "")
        Else
            loFrm.Text = psTitle
        End If

        ' Row 0 is the header. Column 1 is hidden, so the user only sees the port text in column
        ' 0.
        loFrm.fgCode.Rows = 1
        loFrm.fgCode(0, 0) = _T("連接埠", "")
        loFrm.fgCode.ColWidth(0) = loFrm.fgCode.Width - 3
        loFrm.fgCode.ColHidden(1) = True

        loFrm.fgCode.AddItem("")
        loFrm.fgCode.AddItem("COM1")
        loFrm.fgCode.AddItem("COM2")
        lsIP = getIPHead()
        If lsIP = "" Then
            loFrm.fgCode.AddItem("192.168.1.69")
        Else
            loFrm.fgCode.AddItem(lsIP & ".69")
        End If
        loFrm.fgCode.AddItem("NIP")
        loFrm.fgCode.AddItem("...")

        With loFrm
            ' lsIP is reused here to receive the picked value, which replaces the suggested
            ' address.
            If Not .PickList(lsIP, "", "", "") Then Exit Function

            If lsIP = "..." Then
                If frmANumKey.ShowInput2(lsIP, "COM6/COM7/IP...", "") = False Then Exit Function
            End If

            psPort = lsIP
            PickCOMPORT = True
        End With
L0:
        On Error Resume Next
        loFrm = Nothing

        Exit Function
L1:
        ErrorProc("PickCOMPORT")
        Resume L0
        Resume Next
    End Function

    ''' <summary>
    ''' Restores the e-invoice registry setup for the port chosen by the user. It then optionally
    ''' compares the restored business number with the InvHead1 parameter in the BKSQL database.
    ''' </summary>
    Private Sub cmdRestoreInvE_Click(sender As Object, e As EventArgs) Handles cmdRestoreInvE.Click
        On Error GoTo L1

        Dim lsCOM As String
        Dim lsRegFile As String
        Dim loCnn As FitsConnection
        Dim lsConnStr As String
        Dim lsServer As String
        Dim lsMsg As String
        Dim lsIDB_INVNO As String
        Dim lsW_INVNO_H As String
        Dim lsRet As String

        lsMsg = _T("開始作業", "")
        txtP1.AppendText(lsMsg & ControlChars.NewLine)
        ' The button is hidden while the work runs so it cannot be clicked again. DoEvents lets
        ' the form repaint first. L0 shows the button again on every exit, including after an
        ' error.
        sender.Visible = False
        DoEvents()

        lsMsg = "復原本機電子發票設定, 要繼續作業嗎?"
        If frmSure.ShowMsg(lsMsg, "", True) = False Then GoTo L0

        lsRegFile = ""

        If PickCOMPORT(lsCOM, _T("設定發票機連接埠", "")) = False Then
            lsMsg = _T("設定錯誤", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            GoTo L0
        End If

        ' The blank first row in the pick list returns "" with True, so an empty port is rejected
        ' here.
        If lsCOM = "" Then
            lsMsg = _T("需指定連接埠", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            GoTo L0
        End If

        lsRegFile = lsCOM

        lsW_INVNO_H = ""
        lsIDB_INVNO = "XX"
        If Not RestoreInvE_Reg(lsIDB_INVNO, lsRegFile, "") Then GoTo L0

        lsMsg = _T("電子發票設定還原OK, 是否要與參數檔設定比對統編設定?", "")
        If Not frmSure.ShowMsg(lsMsg, "", True) Then GoTo L0

        lsServer = "(LOCAL)"

        If frmANumKey.ShowInput2(lsServer, _T("請確認BK35主機名稱", ""), lsServer) = False Then GoTo L0

        lsConnStr = "Provider=SQLOLEDB.1;Password=YOUR_DB_PASSWORD;Persist Security Info=True;User ID=idsa;Initial Catalog=BKSQL;Data Source=" & lsServer
        loCnn = New FitsConnection(lsConnStr)
        lsRet = ""
        loCnn.GetParamValue("InvHead1", lsW_INVNO_H)
        ' A stored value such as "No:12345678" has its prefix stripped, giving "12345678". UCase
        ' makes the prefix test case-insensitive. Under Option Compare Text, the equality test
        ' that follows ignores case as well.
        If Mid(UCase(lsW_INVNO_H), 1, 3) = "NO:" Then lsW_INVNO_H = Mid(lsW_INVNO_H, 4)
        If lsIDB_INVNO = lsW_INVNO_H Then
            lsMsg = "還原的資料統編為:" & lsIDB_INVNO
            lsMsg = lsMsg & ControlChars.NewLine & "與參數檔設定一致."
            frmMsg.ShowMsg(lsMsg, "", False)
        Else
            lsMsg = "還原的資料統編為:" & lsIDB_INVNO
            lsMsg = lsMsg & ControlChars.NewLine & "與參數檔設定不符合:" & lsW_INVNO_H
            lsMsg = lsMsg & ControlChars.NewLine & ", 請檢查."
            frmMsg.ShowMsg(lsMsg, "", False)
        End If
L0:
        On Error Resume Next
        sender.Visible = True
        Exit Sub
L1:
        ErrorProc("cmdRecoverFromDisklick")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Blanks every e-invoice value under the "BK3" settings, "IP" section, plus the InvE flag
    ''' under "SYS". SaveSetting stores empty strings and does not delete the keys, so a later
    ''' GetSetting returns "" and not its own default.
    ''' </summary>
    Private Sub cmdClearInvE_Click(sender As Object, e As EventArgs) Handles cmdClearInvE.Click
        On Error GoTo L1

        Dim lsMsg As String

        lsMsg = "確定要清除電子發票設定資料?"
        If Not frmSure.ShowMsg(lsMsg, "", True) Then Exit Sub

        SaveSetting("BK3", "IP", "InvE_Dir", "")
        SaveSetting("BK3", "IP", "APIPassword", "")
        SaveSetting("BK3", "IP", "InvNoBE_Next", "")
        SaveSetting("BK3", "IP", "ApplyNumber", "")
        SaveSetting("BK3", "IP", "MinInvNo", "")
        SaveSetting("BK3", "IP", "MaxInvNo", "")
        SaveSetting("BK3", "IP", "NextInvNo", "")
        SaveSetting("BK3", "IP", "InvYear", "")
        SaveSetting("BK3", "IP", "InvMonth", "")
        SaveSetting("BK3", "IP", "BNO", "")
        SaveSetting("BK3", "IP", "QRCode", "")
        SaveSetting("BK3", "IP", "InvPrintType", "")
        SaveSetting("BK3", "IP", "InvPrintPort", "")
        SaveSetting("BK3", "IP", "PrintInvoice", "")
        SaveSetting("BK3", "IP", "PrintDetail", "")

        SaveSetting("BK3", "SYS", "InvE", "")

        lsMsg = _T("已清除電子發票設定", "")
        frmMsg.ShowMsg(lsMsg, "", False)
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdClearInvE_Click")
        Resume L0
        Resume Next
    End Sub

    Private Sub lblMsg_Click(sender As Object, e As EventArgs) Handles lblMsg.Click

    End Sub

    ''' <summary>
    ''' Lets the user pick a saved settings file and shows its age. After a second confirmation, it
    ''' hands the file to LoadBK35Reg.
    ''' </summary>
    Private Sub cmdRestoreReg_Click(sender As Object, e As EventArgs) Handles cmdRestoreReg.Click
        On Error GoTo L1

        Dim OpenFileDialog1 As New OpenFileDialog()
        Dim lsFile As String
        Dim lsMsg As String
        Dim ldDate As Date
        Dim lnDay As Integer

        OpenFileDialog1.Filter = "Reg files (Reg_*.txt)|Reg_*.txt|All files (*.*)|*.*"
        OpenFileDialog1.RestoreDirectory = True

        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            lsFile = OpenFileDialog1.FileName
        Else
            Exit Sub
        End If

        lsMsg = ""
        If bmBase.FileExists(lsFile) Then
            ldDate = System.IO.File.GetLastWriteTime(lsFile)
            ' DateDiff by day counts calendar-day boundaries, not 24-hour spans. A file last
            ' written yesterday at 23:59 is reported as 1 day old.
            lnDay = DateDiff(DateInterval.Day, ldDate, Date.Today)

            lsMsg = _T("Reg檔案:", "") & lsFile
            lsMsg = lsMsg & ControlChars.NewLine & _T("檔案日期:", "") & CStr(ldDate)
            lsMsg = lsMsg & ControlChars.NewLine & "修改日期: " & CStr(lnDay) & "天前"
            lsMsg = lsMsg & ControlChars.NewLine & "確定要使用此檔案復原嗎?"

            If Not frmSure.ShowMsg(lsMsg, "", True) Then Exit Sub

            ' The same file details are written to txtP1 once the user confirms, so the log
            ' records which file was used.
            lsMsg = _T("Reg檔案:", "") & lsFile
            lsMsg = lsMsg & ControlChars.NewLine & _T("檔案日期:", "") & CStr(ldDate)
            lsMsg = lsMsg & ControlChars.NewLine & "修改日期: " & CStr(lnDay) & "天前"
            txtP1.AppendText(lsMsg)

            If LoadBK35Reg(lsFile) = False Then GoTo L0
            lsMsg = _T("本機設定復原完成", "")
            txtP1.AppendText(vbCrLf & lsMsg & vbCrLf)

        End If
L0:
        On Error Resume Next

        Exit Sub
L1:
        ErrorProc("cmdRestoreReg_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Shows a POS text file from the drive of a replaced POS machine. POS_Server.TXT under BK35 on
    ''' that drive is used directly if it was written within the last 2 days. Otherwise the user
    ''' picks a POS_*.txt file.
    ''' </summary>
    Private Sub cmdViewPOStxt_Click(sender As Object, e As EventArgs) Handles cmdViewPOStxt.Click
        On Error GoTo L1

        Dim lsUsbDiskC As String
        Dim lsPOSSrv As String
        Dim lsLine As String
        Dim loEx As IO.StreamReader
        Dim lsaRet As List(Of String)
        Dim lsValue As String
        Dim lsPOSSrvTime As String
        Dim ldTime As Date
        Dim ln As Integer
        Dim lsMsg As String

        lsUsbDiskC = cboUsbDiskC.Text
        If lsUsbDiskC = "" Then
            lsMsg = _T("沒有指定原POS機換下的磁碟C:\代號", "")
            txtP1.AppendText(lsMsg & ControlChars.NewLine)

            Exit Sub
        End If

        lsPOSSrvTime = ""
        lsPOSSrv = bmBase.AddBackslash(lsUsbDiskC, "\") & "BK35\POS_Server.TXT"
        If Not bmBase.FileExists(lsPOSSrv) Then
            lsPOSSrv = ""
        Else
            ldTime = System.IO.File.GetLastWriteTime(lsPOSSrv)
            ln = DateDiff(DateInterval.Day, ldTime, Date.Today)
            ' With ln <= 2, a file last written two days ago by calendar date still counts as
            ' current; one written three days ago sends the user to the file dialog.
            If ln <= 2 Then
                lsPOSSrvTime = "Server"
            Else
                lsPOSSrv = ""
            End If
        End If

        If lsPOSSrv = "" Then
            Dim OpenFileDialog1 As New OpenFileDialog()
            OpenFileDialog1.InitialDirectory = bmBase.AddBackslash(lsUsbDiskC, "\") & "BK35"
            OpenFileDialog1.Filter = "POS files (POS_*.txt)|POS_*.txt|All files (*.*)|*.*"
            OpenFileDialog1.RestoreDirectory = True

            If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                lsPOSSrv = OpenFileDialog1.FileName
            Else
                Exit Sub
            End If
        End If

        lsaRet = New List(Of String)
        ' Encoding.Default reads the file in the system's ANSI code page.
        loEx = New IO.StreamReader(lsPOSSrv, System.Text.Encoding.Default)

        ' All lines are read into the list before any are appended, so the text box is only filled
        ' after the whole file has been read.
        While Not loEx.EndOfStream
            lsLine = loEx.ReadLine()
            lsaRet.Add(lsLine)
        End While

        For Each lsValue In lsaRet
            txtP1.AppendText(lsValue & ControlChars.NewLine)
        Next
L0:
        On Error Resume Next
        ' If an error occurs before the reader is created, loEx is Nothing. The resulting error is
        ' swallowed by On Error Resume Next.
        loEx.Close()
        Exit Sub
L1:
        ErrorProc("cmdViewPOStxt_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Runs only when CheckIDE returns True. It connects to the local BKSQL database, asks
    ''' GetNextXXNo for the next "MPX" number in "YYYYMMDD" form, and shows the result in message
    ''' boxes.
    ''' </summary>
    Private Sub lblTitle_Click(sender As Object, e As EventArgs) Handles lblTitle.Click
        On Error GoTo L1

        Dim lnXXNo As Integer
        Dim lsMsg As String
        Dim lsCnctStrng As String
        Dim loCnct As ADODB.Connection
        Dim lsXXNo As String

        If Not CheckIDE() Then Exit Sub

        lsCnctStrng = "Provider=SQLOLEDB;data source=(local);initial catalog=BKSQL;User ID=sa;Password=;"
        If bmADODB.ConnectADO(lsCnctStrng, loCnct, 7) = False Then
            frmMsg.ShowMsg("mCnt fail", "", False)
            Exit Sub
        Else
            frmMsg.ShowMsg("mCnt OK", "", False)
        End If
        ' The database type is set from the same connection string before the numbering call.
        bmADODB.SetDBType(lsCnctStrng)

        If Not bmADODB.GetNextXXNo("MPX", "YYYYMMDD", lnXXNo, lsXXNo, loCnct) Then
            lsMsg = _T("自動編號程序錯誤", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            GoTo L0
        Else
            lsMsg = "Get:" & CStr(lnXXNo)
            frmMsg.ShowMsg(lsMsg, "", False)
        End If
L0:
        On Error Resume Next
        loCnct.Close()
        Exit Sub
L1:
        ErrorProc("lblTitle_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' On "WIN10" or "WIN7", ssms.exe is started through the shell, which resolves it by name.
    ''' Every other OS type goes through StartDoc with "sqlmangr".
    ''' </summary>
    Private Sub cmdSQLmangr_Click(sender As Object, e As EventArgs) Handles cmdSQLmangr.Click
        On Error GoTo L1

        Select Case msOSType
            Case "WIN10", "WIN7"
                System.Diagnostics.Process.Start("ssms.exe")
            Case Else
                StartDoc("sqlmangr", 1)
        End Select

L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdSQLmangr_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' FindWindow's first argument is a window class name, so FileName must match a window class
    ''' before any process is examined. Then the first process whose name contains FileName,
    ''' ignoring case, has its main window brought to the front and True is returned. The process
    ''' window need not be the window FindWindow found. Without both matches, the result stays
    ''' False.
    ''' </summary>
    Public Function BringProgForeground(ByVal FileName As String) As Boolean
        On Error GoTo L1

        BringProgForeground = False
        Dim p As System.Diagnostics.Process = Nothing
        Dim s() As System.Diagnostics.Process
        Dim sTitle As String = FileName
        Dim wndwHandle As IntPtr
        Dim i As Integer

        wndwHandle = FindWindow(FileName, vbNullString)
        If wndwHandle.Equals(IntPtr.Zero) Then Exit Function

        s = System.Diagnostics.Process.GetProcesses

        For i = 0 To s.Length - 1
            p = s(i)
            If InStr(p.ProcessName, sTitle, vbTextCompare) > 0 Then
                Dim ncode As Long
                ncode = SetForegroundWindow(p.MainWindowHandle)
                Return True
            End If
        Next
L0:
        On Error Resume Next

        Exit Function
L1:
        ErrorProc("bringProgForeground")
        Resume L0
        Resume Next
    End Function

    Private Sub cmdDetachDB_Click(sender As Object, e As EventArgs) Handles cmdDetachDB.Click
        On Error GoTo L1

        Dim lsMsg As String
        Dim lbStopBK3 As Boolean

        ' Each program is checked in turn without stopping early, so txtP0 lists every running
        ' program that must be closed before the refusal below.
        txtP0.Clear()
        lbStopBK3 = False
        If IsProcessRunning("bktcpSrv") Then
            lsMsg = _T("請先關閉程式:", "") & "BKTCPSrv"
            txtP0.AppendText(lsMsg & ControlChars.NewLine)
            lbStopBK3 = True
        End If

        If IsProcessRunning("BKKPortSrv") Then
            lsMsg = _T("請先關閉程式:", "") & "BKKPortSrv"
            txtP0.AppendText(lsMsg & ControlChars.NewLine)
            lbStopBK3 = True
        End If

        If IsProcessRunning("BKISRV") Then
            lsMsg = _T("請先關閉程式:", "") & "BKISrv"
            txtP0.AppendText(lsMsg & ControlChars.NewLine)
            lbStopBK3 = True
        End If

        If IsProcessRunning("BNServ") Then
            lsMsg = _T("請先關閉程式:", "") & "BNServ"
            txtP0.AppendText(lsMsg & ControlChars.NewLine)
            lbStopBK3 = True
        End If

        If IsProcessRunning("AutoServ") Then
            lsMsg = _T("請先關閉程式:", "") & "AutoServ"
            txtP0.AppendText(lsMsg & ControlChars.NewLine)
            lbStopBK3 = True
        End If

        If IsProcessRunning("AutoSC") Then
            lsMsg = _T("請先關閉程式:", "") & "AutoSC"
            txtP0.AppendText(lsMsg & ControlChars.NewLine)
            lbStopBK3 = True
        End If

        If IsProcessRunning("BKClient") Then
            lsMsg = _T("請先關閉程式:", "") & "BKClient"
            txtP0.AppendText(lsMsg & ControlChars.NewLine)
            lbStopBK3 = True
        End If

        If IsProcessRunning("AutoFits") Then
            lsMsg = _T("請先關閉程式:", "") & "AutoFits"
            txtP0.AppendText(lsMsg & ControlChars.NewLine)
            lbStopBK3 = True
        End If

        If IsProcessRunning("KDS") Then
            lsMsg = _T("請先關閉程式:", "") & "KDS"
            txtP0.AppendText(lsMsg & ControlChars.NewLine)
            lbStopBK3 = True
        End If

        ' Any running javaw process is treated as the e-invoice upload program, so an unrelated
        ' Java program also blocks the detach.
        If IsProcessRunning("javaw") Then
            lsMsg = _T("請先關閉電子發票上傳程式:", "") & "InvSrv"
            txtP0.AppendText(lsMsg & ControlChars.NewLine)
            lbStopBK3 = True
        End If

        If lbStopBK3 Then
            lsMsg = _T("請先關閉所有開啟程式,再進行作業", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            Exit Sub
        Else
            lsMsg = _T("本作業會將BK35\SQLData下的資料庫卸載(detach)", "")
            lsMsg = lsMsg & ControlChars.NewLine & _T("確定要執行嗎?", "")
            If Not frmSure.ShowMsg(lsMsg, "", True) Then Exit Sub

            DetachDB()
        End If
L0:
        On Error Resume Next

        Exit Sub
L1:
        ErrorProc("cmdDetachDB_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Copies the four database files from C:\BK35\SQLData into a new time-stamped folder. The
    ''' folder goes on D:\ if the user agrees, and beside the application otherwise. The user can
    ''' then zip the folder, and the folder is handed to StartDoc.
    ''' </summary>
    Private Sub cmdBackupSQLData_Click(sender As Object, e As EventArgs) Handles cmdBackupSQLData.Click
        On Error GoTo L1

        Dim lsTime As String
        Dim lsMsg As String
        Dim lsDir As String
        Dim lsFile1 As String
        Dim lsFile2 As String
        Dim lsZIP As String
        Dim lsSQLDataDDir As String

        lsTime = "SQLData_" & Format(Now(), "yyyyMMdd_hhmmss")

        lsMsg = _T("是否備份到D:?", "")
        If frmSure.ShowMsg(lsMsg, "", True) Then
            lsDir = "D:\" & lsTime
        Else
            lsDir = App.Path & "\" & lsTime
        End If

        ' The folder is checked again after MkDir, so a folder that could not be created ends the
        ' backup with a message.
        If Not bmBase.DirExists(lsDir) Then MkDir(lsDir)
        If Not bmBase.DirExists(lsDir) Then
            lsMsg = _T("無法建備份路徑", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            Exit Sub
        End If

        lsMsg = _T("備份資料夾:", "") & lsDir
        txtP0.AppendText(lsMsg & ControlChars.NewLine)

        lsMsg = _T("本作業會將BK35\SQLData下的資料庫檔案備份到:", "") & lsDir
        lsMsg = lsMsg & ControlChars.NewLine & _T("作業前需先作卸載或停止SQL服務", "")
        lsMsg = lsMsg & ControlChars.NewLine & _T("確定要執行嗎?", "")
        ' The copies fail while SQL Server holds the files open, which is why the prompt asks for
        ' a detach or a stopped service first.
        If Not frmSure.ShowMsg(lsMsg, "", True) Then Exit Sub

        lsSQLDataDDir = "C:\BK35\SQLData"

        lsFile1 = lsSQLDataDDir & "\BK35MENU.ldf"
        lsFile2 = lsDir & "\BK35MENU.ldf"
        ' The copies have no overwrite flag. They go into the folder just created, and any error
        ' jumps to L1 without the ZIP step.
        File.Copy(lsFile1, lsFile2)

        lsFile1 = lsSQLDataDDir & "\BK35MENU.mdf"
        lsFile2 = lsDir & "\BK35MENU.mdf"
        File.Copy(lsFile1, lsFile2)

        lsFile1 = lsSQLDataDDir & "\BKSQL.ldf"
        lsFile2 = lsDir & "\BKSQL.ldf"
        File.Copy(lsFile1, lsFile2)

        lsFile1 = lsSQLDataDDir & "\BKSQL.mdf"
        lsFile2 = lsDir & "\BKSQL.mdf"
        File.Copy(lsFile1, lsFile2)

        lsMsg = _T("資料庫檔案複製OK=>" & lsDir, "")
        txtP0.AppendText(lsMsg & ControlChars.NewLine)

        lsMsg = _T("是否要將資料庫檔案壓縮為ZIP檔?", "")
        If frmSure.ShowMsg(lsMsg, "", True) Then
            ' The ZIP is written beside the backup folder, on the location the user chose.
            lsZIP = lsDir & ".zip"
            If ZipDir(lsDir, lsZIP) Then
                lsMsg = _T("產生壓縮檔:", "") & lsZIP

            End If
        End If

        StartDoc(lsDir, 1)

L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdBackupSQLData_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Resets the databases by copying the template .mdf/.ldf files from the application's own
    ''' SQLData folder onto C:\BK35\SQLData, then attaching them. Unlike RestoreDB, it does not
    ''' detach first; the prompt asks the user to have done that already.
    ''' </summary>
    Private Sub cmdInitSQLData_Click(sender As Object, e As EventArgs) Handles cmdInitSQLData.Click
        On Error GoTo L1

        Dim lsMsg As String
        Dim lsFileS As String
        Dim lsFileT As String
        Dim lsSQLDataDir As String
        Dim lsSQLDataDDir As String

        lsSQLDataDir = App.Path & "\SQLData"
        If Not bmBase.DirExists(lsSQLDataDir) Then
            lsMsg = _T("沒找到SQLData的安裝檔", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            Exit Sub
        End If

        lsMsg = _T("本作業會將BK35\SQLData下的資料庫清空重置", "")
        lsMsg = lsMsg & ControlChars.NewLine & _T("(需先將資料庫卸載)", "")
        lsMsg = lsMsg & ControlChars.NewLine & _T("確定要執行嗎?", "")
        If Not frmSure.ShowMsg(lsMsg, "", True) Then Exit Sub

        ' The current files are renamed before the copy. The copies below pass True for overwrite,
        ' so they also succeed over any file that is still in place.
        RenameDBFile()

        lsSQLDataDDir = "C:\BK35\SQLData"

        lsFileT = lsSQLDataDDir & "\BK35MENU.ldf"
        lsFileS = lsSQLDataDir & "\BK35MENU.ldf"
        File.Copy(lsFileS, lsFileT, True)

        lsFileT = lsSQLDataDDir & "\BK35MENU.mdf"
        lsFileS = lsSQLDataDir & "\BK35MENU.mdf"
        File.Copy(lsFileS, lsFileT, True)

        lsFileT = lsSQLDataDDir & "\BKSQL.ldf"
        lsFileS = lsSQLDataDir & "\BKSQL.ldf"
        File.Copy(lsFileS, lsFileT, True)

        lsFileT = lsSQLDataDDir & "\BKSQL.mdf"
        lsFileS = lsSQLDataDir & "\BKSQL.mdf"
        File.Copy(lsFileS, lsFileT, True)

        lsMsg = _T("資料庫檔案複製OK=>" & lsSQLDataDir, "")
        txtP0.AppendText(lsMsg & ControlChars.NewLine)

        If Not AttachDB() Then Exit Sub

        StartDoc(lsSQLDataDDir, 1)
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdInitSQLData_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Stops the default SQL Server instance, whose service is named MSSQLSERVER. On "WIN10",
    ''' cmd.exe runs the command with the "runas" verb, which asks for elevation first. Every other
    ''' OS type, including "WIN7", passes the command line to StartDoc.
    ''' </summary>
    Private Sub cmdStopSQL_Click(sender As Object, e As EventArgs) Handles cmdStopSQL.Click
        On Error GoTo L1

        Dim lsCmd As String
        lsCmd = "net stop MSSQLSERVER"
        Select Case msOSType
            Case "WIN10"
                Dim pi As System.Diagnostics.ProcessStartInfo
                pi = New System.Diagnostics.ProcessStartInfo()
                pi.Verb = "runas"
                pi.FileName = "cmd.exe"
                pi.Arguments = "/c " & lsCmd
                System.Diagnostics.Process.Start(pi)
            Case Else
                StartDoc(lsCmd, 1)
        End Select

L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdStopSQL_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' This mirrors the stop routine with "net start": it elevates through "runas" on "WIN10" only,
    ''' and passes the command line to StartDoc everywhere else.
    ''' </summary>
    Private Sub cmdStartSQL_Click(sender As Object, e As EventArgs) Handles cmdStartSQL.Click
        On Error GoTo L1
        Dim lsCmd As String
        lsCmd = "net start MSSQLSERVER"
        Select Case msOSType
            Case "WIN10"
                Dim pi As System.Diagnostics.ProcessStartInfo
                pi = New System.Diagnostics.ProcessStartInfo()
                pi.Verb = "runas"
                pi.FileName = "cmd.exe"
                pi.Arguments = "/c " & lsCmd
                System.Diagnostics.Process.Start(pi)
            Case Else
                StartDoc(lsCmd, 1)
        End Select
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdStartSQL_Click")
        Resume L0
        Resume Next
    End Sub

End Class
