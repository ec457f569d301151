' Collects diagnostics for this workstation and runs the restore of a replaced POS machine from
' its old disk. The constructor calls initForm, which sets the language flag and OS type, fills
' the drive pickers, calls InitCheck to write a machine report into txtP0, and fills txtP1 with
' usage notes from getP1text. cmdRecoverPOS_Click confirms with the user, refuses to start while
' listed POS processes run, then hands the chosen drive letters to RecoverFromDisk. Other handlers
' backfill missing OPDate values in four tables, update the executable, show a clock and exit.
' Most routines route errors through On Error to the shared ErrorProc and then to an ExitSub label
' that restores the UI. Option Compare Text makes every = and Select Case string comparison here
' case-insensitive.
Option Compare Text

Imports C1.Win.C1Command
Imports Microsoft.Win32
Imports System.IO

Partial Public Class fmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set by initForm to "WIN10" or "WIN7" from the OS name. Stays empty for any other Windows
    ''' name.
    ''' </summary>
    Private msOSType As String = ""
    ''' <summary>
    ''' Holds the first three octets, such as "192.168.1", of a local IPv4 address on 192.168.
    ''' InitCheck sets it, and it stays empty when no address matches.
    ''' </summary>
    Private msIPHead As String = ""
    ''' <summary>
    ''' Displayed in lblProgID by initForm.
    ''' </summary>
    Private msProgID As String = "R.220820"
    ''' <summary>
    ''' Filled by InitCheck from getMacAddress.
    ''' </summary>
    Private msMac As String = ""
    Private msCC1212_ID As String = ""
    Private msTeamViewerID As String = ""


    '20201020
    Private Sub cmdFixOPdate_Click(sender As Object, e As EventArgs) Handles cmdFixOPdate.Click
        ' Each of the four updates copies a row's own document date into a null OPDate. It does
        ' this only for rows that carry a check number and are dated strictly before the OPDate
        ' parameter. Hiding the sender blocks a second click while the updates run, and exitsub
        ' shows the button again even after an error.
        On Error GoTo ErrorProc
        Dim myConn As FitsConnection
        Dim liRecNo As Integer
        Dim lsLine As String
        Dim lsMsg As String

        sender.visible = False
        Dim sConn As String = "Provider=SQLOLEDB.1;Password=<password>;Persist Security Info=True;User ID=idsa;"
        sConn = sConn & "Initial Catalog=BKSQL;Data Source=(local)"
        myConn = New FitsConnection(sConn)
        CheckIDE()
        ' This is the cutoff date, and it comes from the connection's parameter store with "" as
        ' the default. Rows dated on or after it keep a null OPDate.
        Dim lsOPDate As String = myConn.Param("OPDate", "")

        Me.Cursor = Cursors.WaitCursor
        DoEvents()

        vSQL = "Update OrderH set OPDate = OrderDate "
        vSQL = vSQL & " Where OPDate is null "
        vSQL = vSQL & "   And CheckNo <> '' "
        vSQL = vSQL & _
               "   And OrderDate < " & myConn.QuotDate(lsOPDate)
        ' Reset before each statement so that each logged count belongs to that statement alone.
        liRecNo = 0
        myConn.Execute(vSQL, liRecNo)
        lsLine = "OrderH修正筆數: " & liRecNo
        WriteLog(lsLine)
        ' lsMsg starts as Nothing, and & treats Nothing as an empty string, so the first
        ' concatenation needs no initialisation.
        lsMsg = lsMsg & lsLine & vbCrLf

        vSQL = "Update OrderI set OPDate = OrderDate "
        vSQL = vSQL & " Where OPDate is null "
        vSQL = vSQL & "   And RefCheckNo <> '' "
        vSQL = vSQL & _
               "   And OrderDate < " & myConn.QuotDate(lsOPDate)
        liRecNo = 0
        myConn.Execute(vSQL, liRecNo)
        lsLine = "OrderI修正筆數: " & liRecNo
        WriteLog(lsLine)
        lsMsg = lsMsg & lsLine & vbCrLf

        vSQL = "Update Invoice set OPDate = InvDate "
        vSQL = vSQL & " Where OPDate is null "
        vSQL = vSQL & "   And CheckNo <> '' "
        vSQL = vSQL & _
               "   And InvDate < " & myConn.QuotDate(lsOPDate)
        liRecNo = 0
        myConn.Execute(vSQL, liRecNo)
        lsLine = "Invoice修正筆數: " & liRecNo
        WriteLog(lsLine)
        lsMsg = lsMsg & lsLine & vbCrLf

        vSQL = "Update OCheck set OPDate = CheckDate "
        vSQL = vSQL & " Where OPDate is null "
        vSQL = vSQL & "   And CheckNo <> '' "
        vSQL = vSQL & _
               "   And CheckDate < " & myConn.QuotDate(lsOPDate)
        liRecNo = 0
        myConn.Execute(vSQL, liRecNo)
        lsLine = "OCheck修正筆數: " & liRecNo
        WriteLog(lsLine)
        lsMsg = lsMsg & lsLine & vbCrLf

        ' The four counts appear together in txtP2 only after all updates succeed. On an error,
        ' only the log holds the counts already written.
        txtP2.AppendText(lsMsg)

exitsub:
        On Error Resume Next
        Me.Cursor = Cursors.Default
        sender.visible = True
        Exit Sub
ErrorProc:
        ErrorProc("cmdFixOPdate_Click")
        ' vSQL still holds the statement that was being built or run, so the log records which of
        ' the four updates failed.
        WriteLog("SQL:" & vSQL)
        GoTo exitsub

    End Sub

    ''' <summary>
    ''' When any process with this name exists, each one that has a main window is restored and
    ''' brought to the foreground, and nothing new is started. Processes without a window (handle
    ''' zero) are skipped. Otherwise the name is passed to Process.Start. Every exception is
    ''' swallowed.
    ''' </summary>
    Private Sub StartOrShowProcess(ByVal strProcessName As String)
        Try
            Dim lpszClassNmae As IntPtr
            Dim arrProcess() As Process
            arrProcess = Process.GetProcessesByName(strProcessName)

            If arrProcess.Count > 0 Then
                For Each p As Process In arrProcess
                    Console.WriteLine(p.MainWindowTitle)
                    lpszClassNmae = p.MainWindowHandle
                    If lpszClassNmae <> IntPtr.Zero Then
                        ShowWindow(lpszClassNmae, 9)
                        SetForegroundWindow(lpszClassNmae)
                    End If
                Next
                Exit Sub
            End If
            Process.Start(strProcessName)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Takes only the first adapter in the order GetAllNetworkInterfaces returns them.
    ''' PhysicalAddress.ToString gives hex digits with no separators, such as "001122AABBCC". With
    ''' no interfaces, the index throws to the caller.
    ''' </summary>
    Public Function getMacAddress() As String

        'for all network interface
        Dim adapters() As System.Net.NetworkInformation.NetworkInterface = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
        Return adapters(0).GetPhysicalAddress().ToString()
    End Function

    Private Sub initForm()
        On Error GoTo ErrorProc
        Dim loTT As ToolTip
        Dim oDrives As DriveInfo()
        Dim loDI As DriveInfo
        Dim lsOSVER As String

        ' The sizer stays disabled while controls are filled, and it is enabled again only after a
        ' successful run.
        Me.C1SizerLight1.Enabled = False

        Me.Cursor = Cursors.WaitCursor
        DoEvents()

        Timer1.Interval = 1000
        Timer1.Enabled = True

        loTT = New ToolTip()
        loTT.SetToolTip(Me.lblProgID, App.UpdateDate)
        Me.lblProgID.Text = msProgID

        Dim culture As System.Globalization.CultureInfo = _
           System.Globalization.CultureInfo.CurrentCulture

        ' Only the zh-CN culture selects the "GB" text set. Every other culture leaves LLID empty.
        Select Case culture.Name
            Case "zh-CN"
                LLID = "GB" ' Chinese (Simplified)_China
            Case Else
                LLID = "" '   Chinese (traditional)_Taiwan 
        End Select

        lsOSVER = My.Computer.Info.OSFullName

        '  Microsoft Windows 8.1 Pro
        '  Microsoft Windows 10 Pro
        If InStr(lsOSVER, "Windows 10", CompareMethod.Text) > 0 Then
            msOSType = "WIN10"
        ElseIf InStr(lsOSVER, "Windows 7", CompareMethod.Text) > 0 Then
            msOSType = "WIN7"
        End If

        ' These are relative paths, so the log and error files land in the current working
        ' directory, not necessarily beside the executable.
        gLOGFile = ".\APKit.LOG"
        gERRFile = ".\APKit.ERR"

        Timer1.Interval = 1000
        Timer1.Enabled = True

        initCaption(Me, False)

        Me.lblDate.Text = Format(Now, "yyyy/MM/dd")

        ' When CheckIDE reports a development run, the pickers are preset to test folders instead
        ' of real drives.
        If CheckIDE() Then
            Me.cboUsbDiskC.Text = "Z:\Downloads\TestC"
            Me.cboUsbDiskD.Text = "Z:\Downloads\TestD"
        End If

        initCaption(Me, False)

        Me.TabPage.SelectedIndex = 0
        ' Hides the fourth tab (index 3) while the first tab is selected.
        Me.TabPage.TabPages(3).TabVisible = False

        InitCheck()


        ' Every ready drive other than A: to D: is offered in both pickers. An old disk attached
        ' through USB mounts under later letters, while this machine's own C: and D: are left out.
        oDrives = DriveInfo.GetDrives()
        For Each loDI In oDrives
            Select Case loDI.Name
                Case "A:\", "B:\", "C:\", "D:\"
                Case Else
                    If loDI.IsReady Then
                        Me.cboUsbDiskC.Items.Add(loDI.Name)
                        Me.cboUsbDiskD.Items.Add(loDI.Name)
                    End If
            End Select
        Next

        Dim lsP1msg As String
        ' getP1text fills lsP1msg through its ByRef parameter.
        getP1text(lsP1msg)
        Me.txtP1.AppendText(lsP1msg)
        Me.txtP1.AppendText(vbCrLf)

        ' These fixed dates are only defaults for the date-range boxes.
        Me.txtDateB.Text = "2021/11/01"
        Me.txtDateE.Text = "2021/11/04"

        Me.Cursor = Cursors.Default
        DoEvents()

        Me.C1SizerLight1.Enabled = True

ExitSub:
        On Error Resume Next
        Exit Sub
ErrorProc:
        ErrorProc("initForm")
        GoTo ExitSub
    End Sub

    ''' <summary>
    ''' Joins the 17 entries (indexes 0 to 16) with CRLF. The empty first entry produces a leading
    ''' blank line. The text tells the user how to attach the old disk and which restore steps
    ''' follow.
    ''' </summary>
    Private Sub getP1text(ByRef psMsg As String)

        On Error GoTo ErrorProc

        Dim lsMsg As String
        Dim asMsg As String()

        lsMsg = ""
        Dim sBuf(16) As String

        sBuf(0) = ""
        sBuf(1) = "適用情況:    原POS機故障, 需更換不同型號機器(硬碟未毀損狀態下)"
        sBuf(2) = "使用方式:    新POS機用usb外接盒接上原pos機硬碟, 然後選擇對應舊硬碟的分區代號"
        sBuf(3) = "  ** 如果新舊硬碟是使用同一型號版本安裝, 有可能插上後會無法自動掛載. "
        sBuf(4) = "     (錯誤原因: 磁碟簽章衝突而離線) "
        sBuf(5) = "  ** 此時可用[磁碟機管理] 去選取外接磁碟作連線, 就可使用了"
        sBuf(6) = ""
        sBuf(7) = " *****  系統還原會自動進行以下作業  ***** "
        sBuf(8) = "01. 還原資料庫, 將原POS的 C:\BK35\SQLData複製到C:然後掛載使用."
        sBuf(9) = "02. 還原本機Registry設定, 使用原POS的C:\BK35下的Reg_備份檔."
        sBuf(10) = "03. 復原發票設定, 如果是電子發票, 使用D:\InvE的文字檔, 寫入Registry."
        sBuf(11) = "    作業完成後, 會顯示最後開出發票號及下一張發票號碼.以便核對"
        sBuf(12) = "04. 將原POS機C:下的各程式ini檔複製到本機. "
        sBuf(13) = "05. 會copy ECR/CTK/Image資料夾)"
        sBuf(14) = "06. 會copy 主要程式到新機, 如: "
        sBuf(15) = "    BKPOS01/BKPOS02/BKTCPSrv/BKKportSrv.."
        sBuf(16) = "    BK0001/BK0003/BK0103/BK0208/BK0209/BK0301.."

        asMsg = sBuf
        psMsg = Join(asMsg, vbCrLf)

ExitSub:
        On Error Resume Next
        Exit Sub
ErrorProc:
        ErrorProc("getP1text")
        GoTo ExitSub
    End Sub

    ''' <summary>
    ''' Passes this program's own file name, App.EXEName plus ".EXE", to FTPUpdateProg. The button
    ''' stays hidden until the call returns or fails.
    ''' </summary>
    Private Sub cmdUpdateEXE_Click(sender As Object, e As EventArgs) Handles cmdUpdateExe.Click

        On Error GoTo ErrorProc

        Me.cmdUpdateExe.Visible = False
        DoEvents()

        Dim lsEXENAME As String
        lsEXENAME = App.EXEName + ".EXE"
        FTPUpdateProg(lsEXENAME, True)

ExitSub:
        On Error Resume Next
        Me.cmdUpdateExe.Visible = True
        Exit Sub
ErrorProc:
        ErrorProc("cmdUpdateEXE_Click")
        GoTo ExitSub
    End Sub
    ''' <summary>
    ''' Appends the report to txtP0 in a fixed order: name, user, OS, date format and resolution,
    ''' memory, browser online state, IPv4 and MAC, C:/D: space, database size, then workstation ID.
    ''' An error stops the report at that point.
    ''' </summary>
    Private Sub InitCheck()
        ' 開機時檢查
        ' 1. 系統版本: Win7/Win8.1/win10
        ' 2. .net版本   
        ' 3. 記憶體
        ' 4. C:\ DISK空間
        ' 5. IE瀏覽器是否有連線

        ' ================================================= 20160920
        On Error GoTo ErrorProc

        Dim loDrives As DriveInfo()
        Dim loDI As DriveInfo
        Dim lnGB As Double

        Dim lsMsg As String = ""
        Me.txtP0.AppendText(_T("電腦名稱:", "") & Environment.MachineName)
        Me.txtP0.AppendText(vbCrLf)

        Dim lsOSVER As String
        Dim lsOrder As String

        Dim lsV As String
        Dim lsUSER As String

        lsOrder = InStr(My.User.Name, "\", CompareMethod.Text)
        ' Strips the domain part. For "SHOP\pos1", InStr gives 5 and Mid from 6 gives "pos1".
        ' Without a backslash, InStr gives 0, so Mid from 1 keeps the whole name.
        lsUSER = Mid(My.User.Name, InStr(My.User.Name, "\", CompareMethod.Text) + 1)
        Me.txtP0.AppendText(_T("User名稱:", "") & lsUSER)
        Me.txtP0.AppendText(vbCrLf)

        lsOSVER = My.Computer.Info.OSFullName

        Me.txtP0.AppendText(_T("作業系統:", "") & lsOSVER)
        If Environment.Is64BitOperatingSystem = True Then
            Me.txtP0.AppendText(_T("(64bit)", ""))
        Else
            Me.txtP0.AppendText(_T("(32bit)", ""))
        End If
        Me.txtP0.AppendText(vbCrLf)


        lsV = getNET_VERSION()

        ' 日期格式檢查
        Dim OSDateFormat As String

        Dim o As System.Globalization.CultureInfo = _
           System.Globalization.CultureInfo.CurrentCulture

        OSDateFormat = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
        ' The pattern is uppercased before comparing. For example, "yyyy/M/d" becomes "YYYY/M/D",
        ' which differs from "YYYY/MM/DD" and gets the "(*)" marker.
        OSDateFormat = UCase(OSDateFormat)
        If OSDateFormat <> "YYYY/MM/DD" Then
            Me.txtP0.AppendText("日期格式=" & OSDateFormat & "(*)")
        Else
            Me.txtP0.AppendText("日期格式=" & OSDateFormat)
        End If

        Dim Height As Integer = Screen.PrimaryScreen.Bounds.Height
        Dim Width As Integer = Screen.PrimaryScreen.Bounds.Width

        Me.txtP0.AppendText(", " & _T("解析度=", "") & Width & "X" & Height)
        Me.txtP0.AppendText(vbCrLf)

        Dim nAvailphy As Long
        Dim nTotalphy As Long
        ' Dividing bytes twice by 1024 gives MB, and assigning to Long rounds. For example,
        ' 8589934592 bytes gives 8192.
        nAvailphy = My.Computer.Info.AvailablePhysicalMemory / 1024 / 1024
        nTotalphy = My.Computer.Info.TotalPhysicalMemory / 1024 / 1024

        lsMsg = _T("總記憶體", "") & ": " & Format(nTotalphy, "#,##0") & "MB, " &
                _T("可用量", "") & ": " & Format(nAvailphy, "#,##0") & "MB"
        Me.lblMsg.Text = lsMsg
        Me.txtP0.AppendText(lsMsg)
        Me.txtP0.AppendText(vbCrLf)
        ' Opened writable because an offline setting is switched back to online here.
        Dim regIE As RegistryKey = Registry.CurrentUser _
                .OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Internet Settings", True)
        lsOrder = regIE.GetValue("GlobalUserOffline")
        ' A GlobalUserOffline value of 0 means online. Any non-zero value is overwritten with 0,
        ' and the change is reported.
        If Val(lsOrder) = 0 Then
            lsMsg = _T("IE瀏覽器已是連線狀態", "")
        Else
            regIE.SetValue("GlobalUserOffline", 0)
            lsMsg = _T("IE瀏覽器　為離線狀態=>更改設定OK", "")
        End If
        regIE.Close()
        Me.txtP0.AppendText(lsMsg)
        Me.txtP0.AppendText(vbCrLf)
        Me.txtP0.AppendText("==============================================")
        Me.txtP0.AppendText(vbCrLf)


        '   ========= 取IP
        Dim strIP As String
        Dim strEntry As System.Net.IPHostEntry
        Dim strIPA As System.Net.IPAddress
        'IP取得
        strEntry = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName())
        ' Only IPv4 entries are shown. Each 192.168 address overwrites msIPHead, so the last one
        ' wins.
        For Each strIPA In strEntry.AddressList
            If strIPA.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                strIP = strIPA.ToString()
                Me.txtP0.AppendText(_T("本機IP:", "") & strIP)
                Me.txtP0.AppendText(vbCrLf)
                If Mid(strIP, 1, 7) = "192.168" Then
                    msIPHead = Mid(strIP, 9)
                    msIPHead = "192.168." & Mid(msIPHead, 1, InStr(msIPHead, ".") - 1)
                    Me.txtP0.AppendText(_T("IP網段:", "") & msIPHead)
                    Me.txtP0.AppendText(vbCrLf)
                End If
            End If
        Next


        msMac = getMacAddress()
        Me.txtP0.AppendText(_T("本機MAC:", "") & msMac)
        Me.txtP0.AppendText(vbCrLf)

        Me.txtP0.AppendText("==============================================")
        Me.txtP0.AppendText(vbCrLf)

        loDrives = DriveInfo.GetDrives()
        For Each loDI In loDrives

            If loDI.Name = "C:\" Or
               loDI.Name = "D:\" Then
                If loDI.IsReady = True Then
                    Me.txtP0.AppendText("Disk: " & loDI.Name)
                    ' lnGB is Double, so the one-decimal string from Format converts back to a
                    ' rounded number. The 0.5 GB warning tests that rounded value: 0.44 becomes
                    ' 0.4 and is flagged, while 0.46 becomes 0.5 and is not.
                    lnGB = loDI.TotalSize / 1024 / 1024 / 1024
                    lnGB = Format(lnGB, "#,##0.0")
                    Me.txtP0.AppendText("=> " & _T("總共容量:", "") & lnGB & "GB")
                    lnGB = loDI.TotalFreeSpace / 1024 / 1024 / 1024
                    lnGB = Format(lnGB, "#,##0.0")
                    Me.txtP0.AppendText(",  " & _T("剩餘空間:", "") & lnGB & "GB")
                    If lnGB < 0.5 Then
                        Me.txtP0.AppendText(" !!! " & _T("空間太少", ""))
                    End If
                    Me.txtP0.AppendText(vbCrLf)
                End If
            End If
        Next
        Me.txtP0.AppendText("==============================================")
        Me.txtP0.AppendText(vbCrLf)

        Dim lnMB As Integer
        If DirExists("C:\BK35\SQLData") = True Then
            ' The size is converted from bytes to whole MB in an Integer, and anything over 100 MB
            ' is marked "!!". If the folder exists but the file does not, FileLen throws and the
            ' rest of the report is skipped.
            lnMB = FileLen("C:\BK35\SQLData\BKSQL.mdf") / 1024 / 1024
            lsMsg = "BKSQL.mdf檔案大小: " & lnMB & "MB "
            If lnMB > 100 Then
                lsMsg = lsMsg & "!!"
            End If
            Me.txtP0.AppendText(lsMsg)
            Me.txtP0.AppendText(vbCrLf)
        End If

        Me.txtP0.AppendText("==============================================")
        Me.txtP0.AppendText(vbCrLf)

        Dim lsPOSID As String
        ' Reads the POSID value under the BK3/SYS section of the VB application settings. A
        ' missing value gives "".
        lsPOSID = GetSetting("BK3", "SYS", "POSID")
        lsMsg = _T("工作站代號", "") & ":" & lsPOSID
        Me.txtP0.AppendText(lsMsg)
        Me.txtP0.AppendText(vbCrLf)

ExitSub:
        On Error Resume Next
        Exit Sub
ErrorProc:
        ErrorProc("InitCheck")
        GoTo ExitSub
    End Sub

    ''' <summary>
    ''' Lists the subkeys of the .NETFramework policy key for which LeftFS(sKEY, 1), uppercased, is
    ''' "V", joined with ", " after a label. For example, "v1.0", "v2.0" and "Standards" give ".NET
    ''' 版本:v1.0, v2.0". No match, or an error, returns "".
    ''' </summary>
    Public Function getNET_VERSION() As String
        On Error GoTo ErrorProc

        Dim lsV As String
        Dim lsVer As String
        Dim lsMsg As String

        Dim keyBase As RegistryKey
        Dim aKeyname As String()

        lsVer = ""
        lsMsg = ""
        getNET_VERSION = ""

        keyBase = My.Computer.Registry.LocalMachine _
              .OpenSubKey("SOFTWARE\Microsoft\.NETFramework\policy", False)

        aKeyname = keyBase.GetSubKeyNames()

        lsV = ""
        For Each sKEY As String In aKeyname
            If UCase(LeftFS(sKEY, 1)) = "V" Then
                If lsV = "" Then
                    lsV = ".NET 版本:" & sKEY
                Else
                    lsV = lsV & ", " & sKEY
                End If
            End If
        Next
        getNET_VERSION = lsV

ExitSub:
        On Error Resume Next
        Return getNET_VERSION
ErrorProc:
        ErrorProc("getNET_VERSION")
        GoTo ExitSub
    End Function

    ''' <summary>
    ''' A psType and psMessage of "-" together act as a reset signal that cuts the grid back to its
    ''' header row. Any other pair adds a tab-separated row of time, type and message, one part per
    ''' column, and also writes that row to the log.
    ''' </summary>
    Private Sub writeFG(ByVal psType As String, _
                        ByVal psMessage As String)
        On Error GoTo ErrorProc
        If psType = "-" And
           psMessage = "-" Then
            Me.fgList.Rows = 1
        Else
            Dim lsLine As String
            lsLine = Format(Now, "yyyy-MM-dd HH:mm:ss") & "" & vbTab &
                     psType & "" & vbTab &
                     psMessage
            fgList.AddItem(lsLine)
            WriteLog(psType & ":" & psMessage)
        End If
ExitSub:
        On Error Resume Next
        Exit Sub
ErrorProc:
        ErrorProc("writeFG")
        GoTo ExitSub

    End Sub


    ''' <summary>
    ''' End stops the process at once, without raising form closing events.
    ''' </summary>
    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        End
    End Sub

    Private Sub fmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
    ''' <summary>
    ''' Ticks every 1000 ms, as set in initForm, and shows the current time in lblMode.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Dim lsTime As String
        lsTime = Format(Now, "HH:mm:ss")
        Me.lblMode.Text = lsTime

    End Sub

    Private Sub cmdViewLog_Click(sender As Object, e As EventArgs)

        On Error GoTo ErrorProc
        Dim strName As String = System.Windows.Forms.Application.StartupPath()

ExitSub:
        On Error Resume Next
        Exit Sub
ErrorProc:
        ErrorProc("cmdViewLog_Click")
        GoTo ExitSub
    End Sub

    ''' <summary>
    ''' Sets the tooltip to the executable's creation time by joining the startup folder with the
    ''' running assembly's file name. This replaces the App.UpdateDate tooltip that initForm set.
    ''' </summary>
    Private Sub lblProgID_Click(sender As Object, e As EventArgs)

        On Error GoTo ErrorProc
        Dim FI As FileInfo

        Dim strName As String = System.Windows.Forms.Application.StartupPath()

        Dim fileName As String = System.Reflection.Assembly.GetExecutingAssembly().Location
        Dim fileOnly As String = System.IO.Path.GetFileName(fileName)

        FI = My.Computer.FileSystem.GetFileInfo(strName & "\" & fileOnly)
        Dim vDate As Object = FI.CreationTime
        Dim loTT As ToolTip
        loTT = New ToolTip()

        loTT.SetToolTip(Me.lblProgID, vDate)

ExitSub:
        On Error Resume Next
        Exit Sub
ErrorProc:
        ErrorProc("lblProgID_Click")
        GoTo ExitSub
    End Sub

    ''' <summary>
    ''' initForm runs inside the constructor, so the report and drive lists are filled before the
    ''' form first shows, and the Load handler has nothing to do.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        initForm()
    End Sub

#Region "Recover POS"

    ''' <summary>
    ''' Runs only after the user confirms that this machine's name and IP already match the old
    ''' machine.
    ''' </summary>
    Private Sub cmdRecoverPOS_Click(sender As Object, e As EventArgs) Handles cmdRecoverPOS.Click
        On Error GoTo ErrorProc

        Dim llCancel As Boolean
        Dim lsC As String
        Dim lsD As String
        Dim lsMsg As String
        Dim llGO As Boolean

        lsMsg = _T("再次提醒, 復原作業前, 新主機的電腦名稱和IP設定, 應該要和舊主機設定一致", "")
        lsMsg = lsMsg & vbCrLf & _T("是否繼續作業?", "")
        llGO = frmSure.ShowMsg(lsMsg, "", True)
        If llGO = False Then
            GoTo ExitSub
        End If

        Me.txtP1.Text = ""

        lsMsg = _T("開始作業", "")
        Me.txtP1.AppendText(lsMsg & vbCrLf)
        '========================================
        ' 目前用兩種變化 1. 硬碟分割槽
        ' 用HS8000機器. 原來的BK35硬碟, 分切成三段C:/D:/E:, E踩過是給pos止核用的, 就不管.
        ' 所以我要先把C:和D:分別掛到label x cboxUSBDiskC, xcboxUSBDIskD
        ' so 要檢查 cboxUSBDiskC/ cboxUSBDIskD兩個顯示是否有對象
        ' 否則就先do nothing

        Me.cmdRecoverPOS.Visible = False
        DoEvents()

        lsC = Me.cboUsbDiskC.Text
        lsD = Me.cboUsbDiskD.Text
        ' A source for the old C: is required. A missing D: only adds a warning, and recovery
        ' continues with an empty lsD.
        If lsC = "" Then
            lsMsg = _T("沒有指定原POS機換下的磁碟C:\代號", "")
            Me.txtP1.AppendText(lsMsg & vbCrLf)
            GoTo ExitSub
        End If
        If lsD = "" Then
            lsMsg = _T("沒有指定原POS機換下的磁碟D:\代號", "")
            Me.txtP1.AppendText(lsMsg & vbCrLf)
        End If

        ' Every listed process is checked before aborting, so the user sees all programs to close
        ' in one pass. A running javaw is reported as the invoice upload program.
        llCancel = False
        If IsProcessRunning("bktcpSrv") = True Then
            lsMsg = _T("請先關閉程式:", "") & "BKTCPSrv"
            Me.txtP1.AppendText(lsMsg & vbCrLf)
            llCancel = True
        End If
        If IsProcessRunning("BKKPortSrv") = True Then
            lsMsg = _T("請先關閉程式:", "") & "BKKPortSrv"
            Me.txtP1.AppendText(lsMsg & vbCrLf)
            llCancel = True
        End If

        If IsProcessRunning("BKISRV") = True Then
            lsMsg = _T("請先關閉程式:", "") & "BKISrv"
            Me.txtP1.AppendText(lsMsg & vbCrLf)
            llCancel = True
        End If

        If IsProcessRunning("BNServ") = True Then
            lsMsg = _T("請先關閉程式:", "") & "BNServ"
            Me.txtP1.AppendText(lsMsg & vbCrLf)
            llCancel = True
        End If

        If IsProcessRunning("AutoServ") = True Then
            lsMsg = _T("請先關閉程式:", "") & "AutoServ"
            Me.txtP1.AppendText(lsMsg & vbCrLf)
            llCancel = True
        End If

        If IsProcessRunning("AutoSC") = True Then
            lsMsg = _T("請先關閉程式:", "") & "AutoSC"
            Me.txtP1.AppendText(lsMsg & vbCrLf)
            llCancel = True
        End If

        If IsProcessRunning("BKClient") = True Then
            lsMsg = _T("請先關閉程式:", "") & "BKClient"
            Me.txtP1.AppendText(lsMsg & vbCrLf)
            llCancel = True
        End If
        If IsProcessRunning("AutoFits") = True Then
            lsMsg = _T("請先關閉程式:", "") & "AutoFits"
            Me.txtP1.AppendText(lsMsg & vbCrLf)
            llCancel = True
        End If
        If IsProcessRunning("KDS") = True Then
            lsMsg = _T("請先關閉程式:", "") & "KDS"
            Me.txtP1.AppendText(lsMsg & vbCrLf)
            llCancel = True
        End If
        If IsProcessRunning("javaw") = True Then
            lsMsg = _T("請先關閉電子發票上傳程式:", "") & "InvSrv"
            Me.txtP1.AppendText(lsMsg & vbCrLf)
            llCancel = True
        End If

        If llCancel = True Then
            lsMsg = _T("請先關閉所有開啟程式,再進行作業", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            GoTo ExitSub
        End If

        ' RecoverFromDisk receives the old C: and D: letters as chosen. The text from
        ' CheckPOSPrinters is then appended to the output.
        RecoverFromDisk(lsC, lsD)
        lsMsg = CheckPOSPrinters()
        Me.txtP1.AppendText(lsMsg & vbCrLf)

        lsMsg = _T("--------------- 作業完成 ---------------", "")
        Me.txtP1.AppendText(lsMsg & vbCrLf)

        lsMsg = _T("作業完成.", "")
        frmMsg.ShowMsg(lsMsg, "", False)

ExitSub:
        On Error Resume Next
        Me.cmdRecoverPOS.Visible = True
        Exit Sub
ErrorProc:
        ErrorProc("cmdRecoverFromDisklick")
        GoTo ExitSub
    End Sub


    ''' <summary>
    ''' Returns True when any installed printer name equals psPrinterName. Option Compare Text makes
    ''' the match case-insensitive. The function returns False when nothing matches or an error
    ''' occurs.
    ''' </summary>
    Private Function PrinterInstalled(ByVal psPrinterName As String)
        On Error GoTo ErrorProc
        Dim Printer As Object
        Dim found1 As Boolean = False
        PrinterInstalled = False

        For Each Printer In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            If psPrinterName = Printer Then
                found1 = True
                Exit For
            End If
        Next
        PrinterInstalled = found1
ExitSub:
        On Error Resume Next
        Exit Function
ErrorProc:
        ErrorProc("PrinterInstalled")
        GoTo ExitSub
    End Function

#End Region

End Class
