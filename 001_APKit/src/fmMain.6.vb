' Gives the main form its maintenance actions: checking, repairing and attaching databases,
' updating program files through the FTP helpers, uploading a chosen file, restoring a replaced
' workstation from its old drives, and opening system tools. Nearly every handler uses the same
' pattern: On Error GoTo e0 sends a failure to ErrorProc, then jumps to Ex, which undoes any UI
' locking. Long-running handlers hide the clicked button, show the wait cursor and disable the
' form, then call DoEvents before starting work. Ex later restores all three, so the form is
' usable again whether the work succeeds or fails. Option Compare Text makes the string = and
' Select Case comparisons case-insensitive, so "y" matches "Y" and a machine name matches
' regardless of case.
Option Compare Text
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports ADODB

Partial Public Class fmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The user picks one of six database names. CheckDB runs on it first, then two layers of
    ''' connection test follow, each reporting its own result: a raw ADO connection, then a
    ''' FitsConnection built on that ADO connection.
    ''' </summary>
    Private Sub cmdCheckDB_Click(sender As System.Object, e As System.EventArgs) Handles cmdCheckDB.Click
        On Error GoTo e0
        Dim c1 As ADODB.Connection
        Dim frm2 As New frmCombo
        Dim psDB As String

        frm2.AddItem("BKSQL")
        frm2.AddItem("BK35MENU")
        frm2.AddItem("BTR")
        frm2.AddItem("BTRMENU")
        frm2.AddItem("FIBO")
        frm2.AddItem("FIBOMENU")
        ' If the picker is cancelled, the handler returns before CheckDB or any connection
        ' attempt.
        If Not frm2.PickF1(psDB) Then Exit Sub

        CheckDB(psDB)

        ' Choosing BTR, for example, gives "...Initial Catalog=BTR;Data Source=" followed by this
        ' computer's name. There is no instance suffix, so the test always targets the default SQL
        ' Server instance on the local machine.
        Dim psCnt As String = "Provider=SQLOLEDB.1;Password=YOUR_PASSWORD;Persist Security Info=True;User ID=idsa;Initial Catalog=" + psDB
        psCnt += ";Data Source=" + Environment.MachineName
        Dim psMsg As String
        ' On success c1 holds the open connection, which is reused for the FitsConnection test and
        ' closed at Ex. The failure branch leaves through Exit Sub without passing Ex.
        If Not bmADODB.ConnectADO2(psCnt, c1, 10) Then
            psMsg = _T("ADO資料庫連線測試失敗:") + psDB
            frmMsg.ShowMsg(psMsg)
            Exit Sub
        Else
            psMsg = _T("ADO資料庫連線測試OK:") + psDB
            frmMsg.ShowMsg(psMsg)
        End If

        ' FitsConnection receives both the already open ADO connection and the same connection
        ' string. IsOpen is reported separately, so the ADO layer and this wrapper can pass or
        ' fail independently.
        Dim cnt As New FitsConnection(c1, psCnt)
        If Not cnt.IsOpen Then
            psMsg = _T("FitsConnection測試失敗.")
            frmMsg.ShowMsg(psMsg)
        Else
            psMsg = _T("FitsConnection連線測試OK.")
            frmMsg.ShowMsg(psMsg)
        End If
Ex:
        On Error Resume Next
        ' This runs after a normal finish and after ErrorProc. Resume Next keeps a failing Close
        ' from raising again inside the cleanup.
        If c1 IsNot Nothing Then c1.Close()
        Exit Sub

e0:
        ErrorProc("cmdCheckDB_Click")
        GoTo Ex
        Resume Next
    End Sub

    ''' <summary>
    ''' Creates a fresh connection object in the caller's pCnt, waits through bmBase.Pause(5) and
    ''' DoEvents, then opens it with client-side cursors. It uses the given connect timeout (10 by
    ''' default) and a fixed 30 for command timeout. Only a completed Open returns True; any
    ''' exception is logged through ErrorSave and the result stays False. No return type is
    ''' declared, so the Boolean comes back as an Object.
    ''' </summary>
    Function ConnectADOX(ByVal psCntStr As String, ByRef pCnt As Connection, Optional ByVal pvTimeOut As Integer = 10)
        ConnectADOX = False

        pCnt = New ConnectionClass

        bmBase.Pause(5)
        DoEvents()
        Dim timeout As Integer = pvTimeOut

        Try
            pCnt.ConnectionString = psCntStr
            pCnt.ConnectionTimeout = timeout
            pCnt.CursorLocation = CursorLocationEnum.adUseClient
            pCnt.CommandTimeout = 30
            ' User, password and options are passed empty, so credentials must come from the
            ' connection string itself.
            pCnt.Open("", "", "", ADODB.ConnectOptionEnum.adConnectUnspecified)
            ConnectADOX = True
        Catch ex As Exception
            ErrorSave("ConnectADO")
        End Try

    End Function

    ''' <summary>
    ''' Offers the same six database names as the check button, then hands the chosen name to
    ''' RepairDB; cancelling does nothing.
    ''' </summary>
    Private Sub cmdRepairDB_Click(sender As System.Object, e As System.EventArgs) Handles cmdRepairDB.Click
        On Error GoTo e0

        Dim frm2 As New frmCombo
        Dim psDB As String

        frm2.AddItem("BKSQL")
        frm2.AddItem("BK35MENU")
        frm2.AddItem("BTR")
        frm2.AddItem("BTRMENU")
        frm2.AddItem("FIBO")
        frm2.AddItem("FIBOMENU")
        If Not frm2.PickF1(psDB) Then Exit Sub

        RepairDB(psDB)
Ex:
        On Error Resume Next
        Exit Sub

e0:
        ErrorProc("cmdRepairDB_Click")
        GoTo Ex
        Resume Next

    End Sub

    ''' <summary>
    ''' Fills the grid with nine fixed program names first, then the folder's EXE files, then its
    ''' DLL files, in that order. It returns True only when the grid was rebuilt. The fixed names
    ''' are added without a duplicate check, so one that also exists in the folder is listed twice.
    ''' </summary>
    Private Function getBK35Files(ByRef pFG As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic) As Boolean
        On Error GoTo e0
        Dim psFile As String
        Dim vaAry As String()
        Dim bOK As Boolean = False
        Dim ary As New List(Of String)

        ary.Clear()

        ' Exit Function here skips Ex, so the function returns its default False and the grid is
        ' left untouched.
        If Not DirExists("C:\BK35\EXE") Then Exit Function

        vaAry = Directory.GetFiles("C:\BK35\EXE", "*.EXE")

        '存入 Arraylist
        psFile = "BKPOS01.EXE"
        ary.Add(psFile)
        psFile = "BKPOS02.EXE"
        ary.Add(psFile)
        psFile = "BK0101.EXE"
        ary.Add(psFile)
        psFile = "BK0103.EXE"
        ary.Add(psFile)
        psFile = "BK0220.EXE"
        ary.Add(psFile)
        psFile = "BK0209.EXE"
        ary.Add(psFile)
        psFile = "BK0301.EXE"
        ary.Add(psFile)
        psFile = "BK0208.EXE"
        ary.Add(psFile)
        psFile = "BK0213.EXE"
        ary.Add(psFile)
        For Each sName2 As String In vaAry
            psFile = GetFileName(sName2)
            ' StartsWith is a .NET method and is not governed by Option Compare Text, so this skip
            ' is case-sensitive.
            If psFile.StartsWith("unins") Then
                Continue For
            Else
                ' InStr does follow Option Compare Text. Any name with an underscore is left out,
                ' which includes timestamped backups such as those named in
                ' cmdUpdateBK35EXE_Click.
                If InStr(psFile, "_") > 0 Then
                    '沒有"_"的才增入
                Else
                    ary.Add(psFile)
                End If
            End If
        Next

        vaAry = Directory.GetFiles("C:\BK35\EXE", "*.dll")

        '存入 Arraylist
        For Each sName2 As String In vaAry
            psFile = GetFileName(sName2)

            ary.Add(psFile)
        Next

        ' Setting Rows to 1 keeps only row 0 and drops any previously listed files. AddItem then
        ' appends one row per name in list order.
        pFG.Rows = 1
        For Each Filename As String In ary
            pFG.AddItem(Filename)
        Next
        bOK = True

Ex:
        On Error Resume Next
        getBK35Files = bOK
        Exit Function

e0:
        ErrorProc("getBK35Files")
        GoTo Ex
        Resume Next

    End Function

    ''' <summary>
    ''' Wired to cmdUpdateSelectEXE. It takes the file name from column 0 of the grid's current row
    ''' and, after confirmation, passes it to FTPUpdateBK35 with the fixed folder C:\BK35\EXE.
    ''' </summary>
    Private Sub cmdUpdateBK35EXE_Click(sender As System.Object, e As System.EventArgs) Handles cmdUpdateSelectEXE.Click
        On Error GoTo e0

        Dim Idx As Integer
        Dim psSrcPath As String = "C:\BK35\EXE"
        Dim psSrcFile As String
        Dim psFile As String
        Dim psBakFile As String
        Dim psDelFile As String
        Dim psMsg As String

        Idx = fgBK35EXE.Row
        psFile = fgBK35EXE.Item(Idx, 0)
        psSrcFile = psSrcPath + "\" + psFile

        '檔案備份到該目錄下
        psBakFile = psSrcPath + "\" & GetFileNameNoExt(psFile) & "_" & Format(Now, "yyyyMMdd_hhmmss") & ".EXE"
        psDelFile = psSrcPath + "\" & GetFileNameNoExt(psFile) & ".tmp"

        psMsg = _T("更新程式") + ":" + psSrcFile
        If Not frmSure.ShowMsg(psMsg) Then GoTo Ex

        ' sender is typed Object, so the visible call is late-bound. The button, cursor and form
        ' state set here are all undone at Ex.
        sender.visible = False
        Me.Cursor = Cursors.WaitCursor
        Me.Enabled = False
        bmBase.Pause(0.5)  '確定開啟的程式已關閉
        DoEvents()

        ' Whatever FTPUpdateBK35 returns, control falls through to Ex, which restores the UI.
        If Not FTPUpdateBK35(psFile, psSrcPath) Then

        End If

Ex:
        On Error Resume Next
        Me.Cursor = Cursors.Default
        sender.visible = True
        Me.Enabled = True
        Exit Sub

e0:
        ErrorProc("cmdUpdateBK35EXE_Click")
        GoTo Ex
        Resume Next
    End Sub

    ''' <summary>
    ''' Each picker entry pairs a program name with its install folder. PickList returns both, and
    ''' both go to FTPUpdateBK35 exactly as for the BK35 programs.
    ''' </summary>
    Private Sub cmdUpdateOtherEXE_Click(sender As System.Object, e As System.EventArgs) Handles cmdUpdateOtherEXE.Click
        On Error GoTo e0
        Dim psFile As String
        Dim psSrcPath As String
        Dim frm2 As New frmCombo

        frm2.AddItem("BKTCPSrv.exe", "C:\BKTCPSrv")
        frm2.AddItem("BKKPortSrv.EXE", "C:\BKKPortSrv")
        frm2.AddItem("KDS.EXE", "C:\KDS")
        frm2.AddItem("CTK.EXE", "C:\CTK")
        frm2.AddItem("BKClient.EXE", "C:\BKClient")
        If Not frm2.PickList(psFile, psSrcPath, _T("程式"), _T("資料夾")) Then GoTo Ex

        sender.visible = False
        Me.Cursor = Cursors.WaitCursor
        Me.Enabled = False
        bmBase.Pause(0.5)  '確定開啟的程式已關閉
        DoEvents()

        If Not FTPUpdateBK35(psFile, psSrcPath) Then

        End If

Ex:
        On Error Resume Next
        Me.Cursor = Cursors.Default
        sender.visible = True
        Me.Enabled = True
        Exit Sub

e0:
        ErrorProc("cmdUpdateOtherEXE_Click")
        GoTo Ex
        Resume Next
    End Sub

    ''' <summary>
    ''' Zips a folder with 7za.exe taken from the application folder; if the tool is missing, the
    ''' user is told and False is returned. True means the tool was started and ShellAndWait
    ''' returned. The archive's result is not inspected here.
    ''' </summary>
    Function ZipDir(ByVal psDir As String, ByVal psZIPfile As String) As Boolean
        On Error GoTo e0
        Dim psMsg As String, psCmd As String
        Dim psTool As String
        ZipDir = False

        psTool = App.Path + "\7za.exe"
        If Not FileExists(psTool) Then
            psMsg = _T("沒找到壓縮工具程式:") + psTool
            frmMsg.ShowMsg(psMsg)
            Exit Function
        End If

        ' For psZIPfile "D:\a.zip" and psDir "D:\Data" this builds: 7za.exe a -tzip -mx1 -r
        ' "D:\a.zip" "D:\Data". Here -mx1 is the fastest compression level and -r recurses into
        ' subfolders. The two data paths are quoted, so spaces in them are allowed.
        psCmd = psTool + " a -tzip -mx1 -r """ + psZIPfile + """ """ + psDir + """"
        ShellAndWait(psCmd)

        ZipDir = True

Ex:
        On Error Resume Next
        Exit Function

e0:
        ErrorProc("ZipDir")
        GoTo Ex
        Resume Next
    End Function

    ''' <summary>
    ''' Calls AttachDB directly, with no confirmation or picker.
    ''' </summary>
    Private Sub cmdAttachDB_Click(sender As System.Object, e As System.EventArgs) Handles cmdAttachDB.Click
        On Error GoTo e0

        AttachDB()
Ex:
        On Error Resume Next
        Exit Sub

e0:
        ErrorProc("cmdDetachDB_Click")
        GoTo Ex
        Resume Next

    End Sub

    ''' <summary>
    ''' After confirmation the user chooses any file, starting in D:\. FTPUploadFits receives its
    ''' full path. Success is logged to txtP0 as the remote path download/CustUpload/ plus the file
    ''' name; failure shows a message box instead.
    ''' </summary>
    Private Sub cmdUploadCust_Click(sender As System.Object, e As System.EventArgs) Handles cmdUploadCust.Click
        On Error GoTo e0
        Dim psMsg As String, psFile As String, psFile2 As String, psDir As String
        Dim OpenFileDialog1 As OpenFileDialog

        psMsg = _T("本作業可選擇檔案上傳到download/CustUpload資料夾")
        psMsg += vbCrLf + _T("確定要執行嗎?")
        If Not frmSure.ShowMsg(psMsg) Then GoTo Ex

        '開始選擇檔案
        OpenFileDialog1 = New OpenFileDialog
        OpenFileDialog1.InitialDirectory = "D:\"
        OpenFileDialog1.Filter = "ALL files|*.*|ZIP files|*.zip|RAR files|*.rar"
        OpenFileDialog1.Title = _T("請選擇要上傳的檔案...")
        ' Cancelling jumps to Ex, which also clears lblMsg and restores the button and form. That
        ' is harmless because they have not been changed yet.
        If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then
            GoTo Ex
        End If

        psMsg = _T("檔案上傳中, 請稍候")
        DisplblMsg(lblMsg, psMsg, 0)
        Me.Cursor = Cursors.WaitCursor
        sender.visible = False
        Me.Enabled = False
        DoEvents()

        psFile = OpenFileDialog1.FileName
        psFile2 = GetFileName(psFile)
        psDir = GetPath(psFile)

        If Not FTPUploadFits(psFile) Then
            psMsg = _T("上傳失敗")
            frmMsg.ShowMsg(psMsg)
        Else
            psMsg = _T("上傳OK:") + "download/CustUpload/" + psFile2
            txtP0.AppendText(psMsg + vbCrLf)

        End If

Ex:
        On Error Resume Next
        lblMsg.Text = ""
        Me.Cursor = Cursors.Default
        sender.visible = True
        Me.Enabled = True
        Exit Sub

e0:
        ErrorProc("cmdUploadCust_Click")
        GoTo Ex
        Resume Next
    End Sub

    ''' <summary>
    ''' Wired to cmdUpdateBK35EXE. The chosen file is split into name and folder for FTPUpdateBK35,
    ''' so the update targets wherever the user browsed, not only C:\BK35\EXE. Only a successful
    ''' update is logged to txtP2.
    ''' </summary>
    Private Sub cmdSelectUpdate_Click(sender As System.Object, e As System.EventArgs) Handles cmdUpdateBK35EXE.Click
        On Error GoTo e0
        Dim psSrcFile As String
        Dim psFile As String
        Dim psSrcPath As String
        Dim OpenFileDialog1 As OpenFileDialog
        Dim psMsg As String

        OpenFileDialog1 = New OpenFileDialog
        OpenFileDialog1.DefaultExt = "exe"
        OpenFileDialog1.InitialDirectory = "c:\BK35\EXE"
        OpenFileDialog1.Filter = "EXE files|*.exe|DLL files|*.dll|All files|*.*"
        OpenFileDialog1.Title = _T("請選擇要更新的檔案...")

        If OpenFileDialog1.ShowDialog() <> System.Windows.Forms.DialogResult.Cancel Then
            psSrcFile = OpenFileDialog1.FileName
            psFile = GetFileName(psSrcFile)
            psSrcPath = GetPath(psSrcFile)

            psMsg = _T("確定要更新程式:") + psSrcFile + "?"
            If Not frmSure.ShowMsg(psMsg) Then GoTo Ex

            sender.visible = False
            Me.Cursor = Cursors.WaitCursor
            Me.Enabled = False
            bmBase.Pause(0.5)  '確定開啟的程式已關閉
            DoEvents()

            ' A failed update skips the txtP2 log line and goes straight to Ex.
            If Not FTPUpdateBK35(psFile, psSrcPath) Then GoTo Ex

            psMsg = _T("更新程式") + ":" + psSrcFile
            txtP2.AppendText(psMsg + vbCrLf)

        End If

Ex:
        On Error Resume Next
        Me.Cursor = Cursors.Default
        sender.visible = True
        Me.Enabled = True
        Exit Sub

e0:
        ErrorProc("cmdSelectUpdate_Click")
        GoTo Ex
        Resume Next
    End Sub

    ''' <summary>
    ''' Follows the same flow as cmdSelectUpdate_Click, but browses from C:\BK35\AP7 and calls
    ''' FTPUpdateAP7.
    ''' </summary>
    Private Sub cmdUpdateAP7EXE_Click(sender As System.Object, e As System.EventArgs) Handles cmdUpdateAP7EXE.Click
        On Error GoTo e0
        Dim psSrcFile As String
        Dim psFile As String
        Dim psSrcPath As String
        Dim OpenFileDialog1 As OpenFileDialog
        Dim psMsg As String

        OpenFileDialog1 = New OpenFileDialog
        OpenFileDialog1.DefaultExt = "exe"
        OpenFileDialog1.InitialDirectory = "c:\BK35\AP7"
        OpenFileDialog1.Filter = "EXE files|*.exe|DLL files|*.dll|All files|*.*"
        OpenFileDialog1.Title = _T("請選擇要更新的檔案...")

        If OpenFileDialog1.ShowDialog() <> System.Windows.Forms.DialogResult.Cancel Then
            psSrcFile = OpenFileDialog1.FileName
            psFile = GetFileName(psSrcFile)
            psSrcPath = GetPath(psSrcFile)

            psMsg = _T("確定要更新程式:") + psSrcFile + "?"
            If Not frmSure.ShowMsg(psMsg) Then GoTo Ex

            sender.visible = False
            Me.Cursor = Cursors.WaitCursor
            Me.Enabled = False
            bmBase.Pause(0.5)  '確定開啟的程式已關閉
            DoEvents()

            If Not FTPUpdateAP7(psFile, psSrcPath) Then GoTo Ex

            psMsg = _T("更新程式") + ":" + psSrcFile
            txtP2.AppendText(psMsg + vbCrLf)

        End If

Ex:
        On Error Resume Next
        Me.Cursor = Cursors.Default
        sender.visible = True
        Me.Enabled = True
        Exit Sub

e0:
        ErrorProc("cmdUpdateAP7EXE_Click")
        GoTo Ex
        Resume Next
    End Sub

    ''' <summary>
    ''' Starts Task Manager through StartProg with no arguments.
    ''' </summary>
    Private Sub cmdTaskMgr_Click(sender As System.Object, e As System.EventArgs) Handles cmdTaskMgr.Click
        On Error GoTo e0
        Dim psProg As String = "taskmgr.exe"

        StartProg(psProg, "", 1)
Ex:
        On Error Resume Next

        Exit Sub

e0:
        ErrorProc("cmdTaskMgr_Click")
        GoTo Ex
        Resume Next
    End Sub

    ''' <summary>
    ''' Rebuilds a workstation's settings from the old machine's drives, attached here as extra
    ''' disks chosen in cboUsbDiskC and cboUsbDiskD. The steps run in order: validate inputs, refuse
    ''' if javaw is running, confirm the host name, find the Reg file locally or on the host share,
    ''' load it (L1), then check database info. The restore section (L0) follows: invoice settings,
    ''' interface folders and a printer report. Every step is logged to txtP1.
    ''' </summary>
    Private Sub cmdRecoverWS_Click(sender As System.Object, e As System.EventArgs) Handles cmdRecoverWS.Click
        On Error GoTo e0
        txtP1.Text = ""
        Dim psMsg As String
        Dim bCancel As Boolean = False
        Dim psSrcFile As String
        Dim psMainDir As String, psPosDir As String
        Dim psUsbDiskC As String, psUsbDiskD As String
        Dim psRegFile As String
        Dim psLastInvNo As String, psBakPath As String, psBNo As String
        Dim psSrcPath As String
        Dim bNeedLoadMainRegFile As Boolean

        psMsg = _T("開始作業.....")
        txtP1.AppendText(psMsg + vbCrLf)

        sender.Visible = False

        DoEvents()

        '檢查操作輸入:
        'USB Disk 是否有指定
        psUsbDiskC = cboUsbDiskC.Text
        psUsbDiskD = cboUsbDiskD.Text
        ' The old C drive is required. A missing D drive is only logged and the run continues; the
        ' D-based lookups below are then built from an empty drive text.
        If (psUsbDiskC = "") Then
            psMsg = _T("沒有指定原POS機換下的磁碟C:\代號")
            txtP1.AppendText(psMsg + vbCrLf)
            GoTo Ex
        End If
        If (psUsbDiskD = "") Then
            psMsg = _T("沒有指定原POS機換下的磁碟D:\代號")
            txtP1.AppendText(psMsg + vbCrLf)
        End If

        '檢查是否有開啟程式
        bCancel = False
        ' The InvSrv folder is restored later, so a running javaw process stops the whole run
        ' before anything is changed.
        If IsProcessRunning("javaw") Then
            psMsg = _T("請先關閉電子發票上傳程式:") + "InvSrv"
            txtP1.AppendText(psMsg + vbCrLf)
            bCancel = True
        End If
        If bCancel Then
            psMsg = _T("請先關閉所有開啟程式,再進行作業")
            frmMsg.ShowMsg(psMsg)
            GoTo Ex
        End If

        '開始作業
        bNeedLoadMainRegFile = False
        psPosDir = ""

        psMainDir = "Server"
        ' The host name defaults to "Server"; cancelling the input aborts the run.
        If frmANumKey.ShowInput2(psMainDir, _T("請確認主機名稱"), psMainDir) = False Then
            GoTo Ex
        End If

        ' A Reg file found on the old drives jumps straight to L1. That skips the host prompt, the
        ' same-name check and the share test.
        If CheckLocalRegFile(psUsbDiskC, psUsbDiskD, psRegFile, psPosDir) Then
            '用本機找到的REG檔
            GoTo L1
        End If

        psMsg = _T("是否要連線到主機(取得Reg檔)")
        ' Declining the host connection jumps to L0, skipping the registry load and CheckDBInfo,
        ' so psBNo is never assigned before RestoreInvE_Reg is called.
        If Not frmSure.ShowMsg(psMsg) Then
            '只還原電子發票設定檔
            psMsg = _T("無法取得主機資料, 只復原本機電子發票設定檔")
            psMsg += vbCrLf + _T("(及CTK/EDC/KDS/InvSrv..")
            txtP1.AppendText(psMsg + vbCrLf)
            GoTo L0
        End If

        ' With Option Compare Text, a machine named "SERVER" matches a host entered as "Server".
        ' The run is refused because it is meant only for workstations.
        If Environment.MachineName = psMainDir Then
            psMsg = _T("本機電腦名稱不能和主機名稱相同!")
            psMsg += vbCrLf + _T("本作業只適用工作站的還原")
            frmMsg.ShowMsg(psMsg)
            txtP1.AppendText(psMsg + vbCrLf)
            GoTo Ex
        End If

        ' For host "Server" this tests \\Server\BK35. Reaching that share is the precondition for
        ' looking up the Reg file there.
        Dim psTestDir As String = "\\" + psMainDir + "\BK35"
        If Not DirExists(psTestDir) Then
            psMsg = _T("無法連線到主機共用資料夾")
            psMsg += vbCrLf + psTestDir
            frmMsg.ShowMsg(psMsg)
            txtP1.AppendText(psMsg + vbCrLf)
            GoTo Ex
        End If

        '資料夾有，再檢查
        psMsg = _T("01. 確認POS主機:") + psMainDir
        txtP1.AppendText(psMsg + vbCrLf)

        If Not CheckRegFile(psTestDir, psRegFile, psPosDir) Then
            psMsg = _T("沒找到Reg檔, 無法復原本機設定") + vbCrLf + psTestDir
            txtP1.AppendText(psMsg + vbCrLf)
            GoTo Ex
        End If
        '主機有Reg檔案才做下一步


L1:
        If Not LoadBK35Reg(psRegFile) Then GoTo Ex

        psMsg = _T("02. 本機設定還原完成")
        txtP1.AppendText(psMsg + vbCrLf)

        Dim psSrcName As String = ""
        ' POSID is read after LoadBK35Reg, so it reflects the settings just restored. CheckDBInfo
        ' fills the backup path, last invoice number and psBNo used later.
        psSrcName = GetSetting("BK3", "SYS", "POSID", "")
        If Not CheckDBInfo(psMainDir, psSrcName, psBakPath, psLastInvNo, psBNo) Then
            GoTo Ex
        End If

        ' psPosDir is the old POS computer name found with the Reg file. A mismatch only warns the
        ' user; the restore continues.
        If Environment.MachineName <> psPosDir Then
            psMsg = _T("=>原POS電腦名稱與本機電腦名稱不符合, 作業完成後需修改電腦名稱")
            psMsg += vbCrLf + _T("  原POS電腦名稱:") + psPosDir
            frmMsg.ShowMsg(psMsg)
            txtP1.AppendText(psMsg + vbCrLf)
        End If


        '-------------設定檔
L0:

        Dim psIniInvERE As String = ""
        Dim psInvPrintType As String = ""
        Dim psInvPrintPort As String = ""
        Dim psIniInvE_Dir As String = ""

        ' InvE and InvE_Dir are uppercased, and InvE = "Y" decides both the invoice restore and
        ' the InvSrv copy further down.
        psIniInvERE = UCase(GetSetting("BK3", "SYS", "InvE", ""))
        psInvPrintType = GetSetting("BK3", "IP", "InvPrintType", "")
        psInvPrintPort = GetSetting("BK3", "IP", "InvPrintPort", "")
        psIniInvE_Dir = UCase(GetSetting("BK3", "IP", "InvE_Dir", ""))

        If psIniInvERE = "Y" Then
            '復原電子發票參數設定
            psSrcPath = AddBackslash(psUsbDiskD, "\") + "InvE"
            If Not DirExists(psSrcPath) Then
                psSrcPath = AddBackslash(psUsbDiskC, "\") + "InvE"
                If Not DirExists(psSrcPath) Then
                    psMsg = _T("沒找到電子發票備份資料夾")
                    txtP1.AppendText(psMsg + vbCrLf)
                    psSrcPath = ""
                End If
            End If

            If psSrcPath <> "" Then
                psMsg = _T("..找到電子發票資料夾:") + psSrcPath
                txtP1.AppendText(psMsg + vbCrLf)
                If bmBK3.RestoreInvE_Reg(psBNo, psInvPrintPort, psSrcPath) Then
                    psMsg = _T("03.電子發票資料復原完成")
                    txtP1.AppendText(psMsg + vbCrLf)
                Else
                    psMsg = _T("03.電子發票資料復原異常!")
                    txtP1.AppendText(psMsg + vbCrLf)
                End If
            End If
        Else
            psMsg = _T("03. 請自行復原發票設定")
            txtP1.AppendText(psMsg + vbCrLf)
        End If

        'BKClient.ini
        psSrcFile = AddBackslash(psUsbDiskC, "\") + "BKClient\BKClient.ini"
        ' BKClient.ini is restored without checking that it exists, unlike the APClient file and
        ' the folders below.
        RestoreFile(psSrcFile, "C:\BKClient")
        'APClient
        psSrcFile = AddBackslash(psUsbDiskC, "\") + "APClient\APClient.ini"   '2015.3.4新增
        If FileExists(psSrcFile) Then
            RestoreFile(psSrcFile, "C:\APClient")
        End If
        'KDS:
        psSrcPath = AddBackslash(psUsbDiskC, "\") + "KDS"
        If DirExists(psSrcPath) Then
            RestorePath(psSrcPath, "C:\KDS")
        End If
        'CTK
        psSrcPath = AddBackslash(psUsbDiskC, "\") + "CTK"
        If DirExists(psSrcPath) Then
            RestorePath(psSrcPath, "C:\CTK")
        End If
        'ECR
        psSrcPath = AddBackslash(psUsbDiskC, "\") + "ECR"
        If DirExists(psSrcPath) Then
            RestorePath(psSrcPath, "C:\ECR")
        End If
        'image (name change)  (新P)
        psSrcPath = AddBackslash(psUsbDiskC, "\") + "image"
        If DirExists(psSrcPath) Then
            RestorePath(psSrcPath, "C:\image")
        End If
        'image : D->D (舊P)
        psSrcPath = AddBackslash(psUsbDiskD, "\") + "image"
        If DirExists(psSrcPath) Then
            RestorePath(psSrcPath, "D:\image")
        End If

        ' InvSrv is copied only when InvE is "Y", matching the invoice restore condition above.
        If psIniInvERE = "Y" Then
            'InvSrv(背景上傳程式)
            psSrcPath = AddBackslash(psUsbDiskC, "\") + "InvSrv"
            If DirExists(psSrcPath) Then
                RestorePath(psSrcPath, "C:\InvSrv")
                psMsg = _T("已複製InvSrv, 請確認有裝JRE程式")
                txtP1.AppendText(psMsg + vbCrLf)
            End If
        End If

        psMsg = _T("04.復原設定檔/介面程式完成")
        txtP1.AppendText(psMsg + vbCrLf)

        '檢查本機印表機設定:
        '1.POS傳票列印Port
        '2.電子發票列印Port
        psMsg = CheckPOSPrinters()
        txtP1.AppendText(psMsg + vbCrLf)

        psMsg = _T("--------------- 作業完成 ---------------")
        txtP1.AppendText(psMsg + vbCrLf)
        psMsg = _T("作業完成.")

        frmMsg.ShowMsg(psMsg)

Ex:
        On Error Resume Next
        ' This handler only hides the button, so Ex restores nothing else.
        sender.Visible = True
        Exit Sub

e0:
        ErrorProc("cmdRecoverWS_Click")
        GoTo Ex
        Resume Next
    End Sub

    Private Sub cmdInstallJRE_Click(sender As System.Object, e As System.EventArgs) Handles cmdInstallJRE.Click
        On Error GoTo e0

        ' Builds the download page address from My.Settings.ServerIP and hands it to the shell,
        ' which normally opens the default browser.
        Dim sUrl As String = "http://" & My.Settings.ServerIP & "/download/電子發票安裝/"
        System.Diagnostics.Process.Start(sUrl)

Ex:
        On Error Resume Next
        Exit Sub

e0:
        ErrorProc("cmdInstallJRE_Click")
        GoTo Ex
        Resume Next
    End Sub

    ''' <summary>
    ''' The list is rebuilt each time it opens. Drives A: to D: and drives that are not ready are
    ''' skipped, so only extra disks appear, named like "E:\".
    ''' </summary>
    Private Sub cboUsbDiskC_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboUsbDiskC.DropDown
        On Error GoTo e0

        cboUsbDiskC.Items.Clear()
        Dim drives() As DriveInfo = DriveInfo.GetDrives()
        For Each device In drives
            Select Case device.Name
                Case "A:\"
                Case "B:\"
                Case "C:\"
                Case "D:\"
                Case Else
                    If device.IsReady Then
                        cboUsbDiskC.Items.Add(device.Name)
                    End If
            End Select
        Next

Ex:
        On Error Resume Next
        Exit Sub

e0:
        ErrorProc("cboUsbDiskC_DropDown")
        GoTo Ex
        Resume Next

    End Sub

    ''' <summary>
    ''' Uses the same filter as cboUsbDiskC_DropDown, so both lists offer the same drives and the
    ''' user decides which one held D:.
    ''' </summary>
    Private Sub cboUsbDiskD_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboUsbDiskD.DropDown
        On Error GoTo e0

        cboUsbDiskD.Items.Clear()
        Dim drives() As DriveInfo = DriveInfo.GetDrives()
        For Each device In drives
            Select Case device.Name
                Case "A:\"
                Case "B:\"
                Case "C:\"
                Case "D:\"
                Case Else
                    If device.IsReady Then
                        cboUsbDiskD.Items.Add(device.Name)
                    End If
            End Select
        Next

Ex:
        On Error Resume Next
        Exit Sub

e0:
        ErrorProc("cboUsbDiskD_DropDown")
        GoTo Ex
        Resume Next

    End Sub


    ''' <summary>
    ''' Opens the Disk Management console through StartProg, where attached disks and their drive
    ''' letters can be checked.
    ''' </summary>
    Private Sub cmdDiskMgmt_Click(sender As System.Object, e As System.EventArgs) Handles cmdDiskMgmt.Click
        On Error GoTo e0
        Dim psProg As String = "diskmgmt.msc"

        StartProg(psProg, "", 1)
Ex:
        On Error Resume Next

        Exit Sub

e0:
        ErrorProc("cmdDiskMgmt_Click")
        GoTo Ex
        Resume Next
    End Sub


End Class
