' Restores a point-of-sale machine onto a new computer from the drives of an old one, and checks
' that its configured receipt printers are installed. RecoverFromDisk drives the main flow: it
' restores the database, loads the saved registry file, has CheckDBInfo confirm the database
' details with the user, reports the invoice setup, then copies single files through RestoreFile
' and whole folders through RestorePath, logging each step to txtP1. CheckPOSPrinters reads
' printer names from the BK3 and AP7 registry sections and lists the ones not installed.
' X_Restore_InvE_X is a separate step that rebuilds e-invoice registry settings from text files in
' a backup folder, and it expects the database to be restored first. Every method uses On Error
' GoTo with an ExitHand label, so errors are reported and the method still returns normally;
' Option Compare Text makes the string comparisons here case-insensitive.
Option Compare Text

Imports System.IO
Imports C1.Win.C1FlexGrid
Imports APKit.bmBase
Imports APKit.bmBK3
Imports ADODB
Imports System.Text
Imports QRCodeEncrypter


Partial Public Class fmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' 檢查所有POS出單機
    ''' </summary>
    Private Function CheckPOSPrinters() As String
        ' Any runtime error goes to ErrorHand, is reported through ErrorProc, and resumes at
        ' ExitHand, so the caller still gets the lines gathered so far instead of an exception.
        On Error GoTo ErrorHand


        Dim lsRet As String
        Dim lsMsg As String, lsTmp As String
        Dim lsPrint As String, lsPrinter As String

        lsRet = ""
        lsMsg = ""

        lsPrint = ""
        lsPrinter = ""

        '----------------------------------
        '檢查 BK3
        lsPrint = GetSetting("BK3", "KP", "PrintCheck", "")
        ' CPrinter is checked only when PrintCheck holds a value; if PrintCheck is empty,
        ' lsPrinter stays "" and the check is skipped.
        If lsPrint <> "" Then lsPrinter = GetSetting("BK3", "KP", "CPrinter", "")
        If lsPrinter <> "" Then
            ' Any result other than True counts as not installed; each missing printer adds one
            ' line, so a name stored under two keys is listed twice.
            If PrinterInstalled(lsPrinter) <> True Then
                lsTmp = _T("需要安裝出單機:", "") & lsPrinter
                lsMsg = lsMsg & lsTmp & vbCrLf
            End If
        End If

        '檢查 BK3
        lsPrinter = ""
        ' lsPrinter is cleared just before this; without that, an empty PrintOrder would leave the
        ' CPrinter name in place and it would be checked a second time.
        lsPrint = GetSetting("BK3", "KP", "PrintOrder", "")
        If lsPrint <> "" Then lsPrinter = GetSetting("BK3", "KP", "OPrinter", "")
        If lsPrinter <> "" Then
            If PrinterInstalled(lsPrinter) <> True Then
                lsTmp = _T("需要安裝出單機:", "") & lsPrinter
                lsMsg = lsMsg & lsTmp & vbCrLf
            End If
        End If

        ' OPrinter2 has no enabling flag, so it is checked whenever a name is stored.
        lsPrinter = GetSetting("BK3", "KP", "OPrinter2", "")
        If lsPrinter <> "" Then
            If PrinterInstalled(lsPrinter) <> True Then
                lsTmp = _T("需要安裝出單機:", "") & lsPrinter
                lsMsg = lsMsg & lsTmp & vbCrLf
            End If
        End If


        '檢查 AP7
        lsPrinter = GetSetting("AP7", "KP", "CPrinter", "")
        ' The AP7 printers are likewise checked whenever a name is stored, with no flag setting to
        ' enable them.
        If lsPrinter <> "" Then
            If PrinterInstalled(lsPrinter) <> True Then
                lsTmp = _T("需要安裝出單機:", "") & lsPrinter
                lsMsg = lsMsg & lsTmp & vbCrLf
            End If
        End If

        lsPrinter = GetSetting("AP7", "KP", "BillPrinter", "")
        If lsPrinter <> "" Then
            If PrinterInstalled(lsPrinter) <> True Then
                lsTmp = _T("需要安裝出單機:", "") & lsPrinter
                lsMsg = lsMsg & lsTmp & vbCrLf
            End If
        End If

        lsPrinter = GetSetting("AP7", "KP", "OrderPrinter", "")
        If lsPrinter <> "" Then
            If PrinterInstalled(lsPrinter) <> True Then
                lsTmp = _T("需要安裝出單機:", "") & lsPrinter
                lsMsg = lsMsg & lsTmp & vbCrLf
            End If
        End If

        lsPrinter = GetSetting("AP7", "KP", "OK_Printer", "")
        If lsPrinter <> "" Then
            If PrinterInstalled(lsPrinter) <> True Then
                lsTmp = _T("需要安裝出單機:", "") & lsPrinter
                lsMsg = lsMsg & lsTmp & vbCrLf
            End If
        End If

        lsPrinter = GetSetting("AP7", "KP", "OB_Printer", "")
        If lsPrinter <> "" Then
            If PrinterInstalled(lsPrinter) <> True Then
                lsTmp = _T("需要安裝出單機:", "") & lsPrinter
                lsMsg = lsMsg & lsTmp & vbCrLf
            End If
        End If


        ' The completion line is always appended, so the result is never empty; with one missing
        ' printer the result holds two lines.
        lsTmp = _T("POS出單機檢查完成.", "")
        lsMsg = lsMsg & lsTmp & vbCrLf

ExitHand:
        On Error Resume Next
        Return lsMsg

ErrorHand:
        ErrorProc("CheckPOSPrinter")

        Resume ExitHand
        Resume Next
        Return lsRet

    End Function

    ''' <summary>
    ''' Copies the folder psDir to psNewDir and returns True only when the whole copy completes; an
    ''' existing target is moved aside first so old contents are kept instead of merged.
    ''' </summary>
    Public Function RestorePath(ByVal psDir As String, ByVal psNewDir As String) As Boolean
        On Error GoTo ErrorHand

        Dim lbRet As Boolean
        Dim lsMsg As String
        Dim lsNewDir As String


        lbRet = False

        If DirExists(psNewDir) Then
            ' The old folder is renamed with a 14-digit timestamp suffix, so C:\KDS becomes
            ' C:\KDS_ followed by yyyyMMddHHmmss; a later restore gets a different suffix.
            lsNewDir = psNewDir & "_" & FormatFS(Now(), "yyyyMMddHHmmss")
            Directory.Move(psNewDir, lsNewDir)
        End If

        ' By this point the rename has already happened, so if the copy fails and ErrorHand
        ' returns False, psNewDir may be absent while the old contents sit under the timestamped
        ' name.
        My.Computer.FileSystem.CopyDirectory(psDir, psNewDir, True)
        lsMsg = _T("復原資料夾", "") & psDir & "=>" & psNewDir
        txtP1.AppendText(lsMsg & vbCrLf)

        lbRet = True

ExitHand:
        On Error Resume Next
        Return lbRet

ErrorHand:
        ErrorSave("RestorePath", "")

        Resume ExitHand
        Resume Next
        Return lbRet

    End Function

    ''' <summary>
    ''' Copies one file into the folder psNewDir, keeping its file name and overwriting any file
    ''' already there, and returns True only after the copy succeeds.
    ''' </summary>
    Public Function RestoreFile(ByVal psIniFile As String, ByVal psNewDir As String) As Boolean
        On Error GoTo ErrorHand

        Dim lbRet As Boolean
        Dim lsIniFile As String        '來源檔
        Dim lsTartFile As String    '目的檔
        Dim lsMsg As String


        lbRet = False

        lsIniFile = psIniFile
        ' A missing source ends the method quietly with False and logs nothing; callers that need
        ' the file must check it themselves.
        If Not FileExists(lsIniFile) Then
            Exit Function
        End If

        If Not DirExists(psNewDir) Then
            ' The folder is created when absent, then checked again so that a failed MkDir shows a
            ' message instead of an error from File.Copy.
            MkDir(psNewDir)
        End If

        If Not DirExists(psNewDir) Then
            lsMsg = "資料夾不存在" & psNewDir
            frmMsg.ShowMsg(lsMsg, "", False)
            Exit Function
        End If

        ' The target is the folder plus the name GetFileName returns, so
        ' C:\Old\BK35\DAT\IDPARAM.ini copied to C:\BK35\DAT ends up as C:\BK35\DAT\IDPARAM.ini.
        lsTartFile = psNewDir & "\" & GetFileName(lsIniFile)
        File.Copy(lsIniFile, lsTartFile, True)
        lsMsg = _T("復原檔案:", "") & psIniFile
        txtP1.AppendText(lsMsg & vbCrLf)
        lbRet = True


ExitHand:
        On Error Resume Next
        Return lbRet

ErrorHand:
        ErrorProc("RestoreFile")

        Resume ExitHand
        Resume Next
        Return lbRet

    End Function

    ''' <summary>
    ''' psFromDiskC and psFromDiskD are the folders where the old machine's C and D drives can be
    ''' read, and all restore targets are fixed paths on this machine; the log shows numbered steps
    ''' 01 to 04.
    ''' </summary>
    Private Sub RecoverFromDisk(ByVal psFromDiskC As String, ByVal psFromDiskD As String)
        On Error GoTo ErrorHand

        Dim lsRegFile As String
        Dim lsTempPath As String
        Dim lsSQLPath As String
        Dim lsMsg As String, lsPOSID As String
        Dim lsRegPosName As String
        Dim lsPOSServer As String
        Dim lsInvNo_Last As String, lsBakPath As String
        Dim lsNextInvNo As String
        Dim lsBNo As String
        Dim lsInvE As String, lsInvType As String, lsInvPort As String
        Dim lsInvE_Dir As String

        ' Without the BK35 folder on the old C drive nothing is restored at all, not even the
        ' database.
        lsTempPath = AddBackslash(psFromDiskC, "\") & "BK35"
        If Not DirExists(lsTempPath) Then
            lsMsg = _T("沒找到原機BK35資料夾!", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            txtP1.AppendText(lsMsg & vbCrLf)
            Exit Sub
        End If
        '-------------------------------------------------
        lsSQLPath = AddBackslash(psFromDiskC, "\") & "BK35\SQLData"

        ' The result of RestoreDB is not checked, so step 01 is logged and the flow goes on
        ' whatever it does.
        RestoreDB(lsSQLPath)
        ' This machine's name is the SQL server used by CheckDBInfo and is also compared with the
        ' POS name from the registry file.
        lsPOSServer = System.Environment.MachineName


        lsMsg = _T("01. 資料庫還原檢查完成", "")
        txtP1.AppendText(lsMsg & vbCrLf)

        '------------------------------------------------
        lsRegPosName = ""
        ' lsRegFile and lsRegPosName are used after this call, so they come back filled by
        ' CheckRegFile; without a registry file the recovery stops here.
        If Not CheckRegFile(lsTempPath, lsRegFile, lsRegPosName) Then
            lsMsg = _T("沒找到Reg檔, 無法復原本機設定(Registry)", "")
            txtP1.AppendText(lsMsg & vbCrLf)
            Exit Sub
        Else
            ' The registry load comes before the GetSetting reads of POSID and the invoice keys
            ' below, which read the BK3 settings on this machine.
            If Not LoadBK35Reg(lsRegFile) Then Exit Sub

            lsMsg = _T("02. 本機設定還原完成", "")
            txtP1.AppendText(lsMsg & vbCrLf)
        End If

        '------------------------------------------------
        lsPOSID = ""
        lsPOSID = GetSetting("BK3", "SYS", "POSID", "")

        ' If the user declines, or the database check fails, recovery stops before any file is
        ' copied; on success lsInvNo_Last and lsBNo are filled for the invoice steps.
        If Not CheckDBInfo(lsPOSServer, lsPOSID, lsBakPath, lsInvNo_Last, lsBNo) Then Exit Sub

        ' Under Option Compare Text, names that differ only in case count as equal and give no
        ' warning.
        If lsPOSServer <> lsRegPosName Then
            lsMsg = _T("=>原POS電腦名稱與本機電腦名稱不符合, 作業完成後需修改電腦名稱", "")
            lsMsg = lsMsg & vbCrLf & _T("  原POS電腦名稱:", "") & lsRegPosName
            frmMsg.ShowMsg(lsMsg, "", False)
            txtP1.AppendText(lsMsg & vbCrLf)
        End If

        lsNextInvNo = GetSetting("BK3", "IP", "NextInvNo", "")

        lsInvE = "" : lsInvType = "" : lsInvPort = "" : lsInvE_Dir = ""
        ' InvE is upper-cased and compared with "Y", so "y" also selects the e-invoice branch.
        lsInvE = UCase(GetSetting("BK3", "SYS", "InvE", ""))
        lsInvType = GetSetting("BK3", "IP", "InvPrintType", "")
        lsInvPort = GetSetting("BK3", "IP", "InvPrintPort", "")
        lsInvE_Dir = UCase(GetSetting("BK3", "IP", "InvE_Dir", ""))
        '----------------------------------------------------------------------
        If lsInvE = "Y" Then
            lsMsg = _T("原機有設定使用電子發票", "")
            txtP1.AppendText(lsMsg & vbCrLf)

            Dim lsInvEPath As String
            ' Only an InvE_Dir of C:\INVE, in any case, reads from the old C drive; any other
            ' value, including empty or D:\InvE, reads the InvE folder from the old D drive.
            If UCase(lsInvE_Dir) = "C:\INVE" Then
                lsInvEPath = AddBackslash(psFromDiskC, "\") & "InvE"
            Else
                lsInvEPath = AddBackslash(psFromDiskD, "\") & "InvE"
            End If

            ' The RestoreInvE_Reg result only picks which step 03 message is logged; recovery
            ' continues either way.
            If RestoreInvE_Reg(lsBNo, lsInvPort, lsInvEPath) Then
                lsMsg = _T("03.電子發票資料復原完成", "")
                txtP1.AppendText(lsMsg & vbCrLf)
            Else
                lsMsg = _T("03.電子發票資料復原異常!", "")
                txtP1.AppendText(lsMsg & vbCrLf)
            End If

            lsMsg = _T("最後開出發票號:", "") & lsInvNo_Last
            txtP1.AppendText(lsMsg & vbCrLf)

            lsMsg = _T("下一張發票號碼:", "") & lsNextInvNo
            txtP1.AppendText(lsMsg & vbCrLf)


        Else

            ' Without e-invoicing, the step depends on the print type: empty means no invoice
            ' printing, RP420 also restores InvPost.ini, and any other type only logs the invoice
            ' numbers.
            Select Case lsInvType
                Case ""     '例如: 星套房
                    lsMsg = _T("03.原機不印發票", "")
                    txtP1.AppendText(lsMsg & vbCrLf)

                Case "RP420"    '要檢查是否有 InvPost.ini 有則復原
                    lsMsg = _T("原機發票印表設定型別:", "") & lsInvType
                    txtP1.AppendText(lsMsg & vbCrLf)


                    lsTempPath = AddBackslash(psFromDiskC, "\") & "BK35\AP7\InvPost.ini"
                    If FileExists(lsTempPath) Then
                        ' InvPost.ini always goes to C:\BK35\AP7, whatever the drive layout of the
                        ' old machine.
                        RestoreFile(lsTempPath, "C:\BK35\AP7")
                    End If

                    lsMsg = _T("03.發票設定復原完成", "")
                    txtP1.AppendText(lsMsg & vbCrLf)

                    lsMsg = _T("最後開出發票號:", "") & lsInvNo_Last
                    txtP1.AppendText(lsMsg & vbCrLf)

                    lsMsg = _T("下一張發票號碼:", "") & lsNextInvNo
                    txtP1.AppendText(lsMsg & vbCrLf)

                Case Else
                    lsMsg = _T("原機發票印表設定型別:", "") & lsInvType
                    txtP1.AppendText(lsMsg & vbCrLf)

                    If lsInvNo_Last <> "" Then
                        lsMsg = _T("最後開出發票號碼:", "") & lsInvNo_Last
                        txtP1.AppendText(lsMsg & vbCrLf)
                    End If

                    lsMsg = _T("03.發票設定復原完成", "")
                    txtP1.AppendText(lsMsg & vbCrLf)

                    lsMsg = _T("最後開出發票號:", "") & lsInvNo_Last
                    txtP1.AppendText(lsMsg & vbCrLf)

                    lsMsg = _T("下一張發票號碼:", "") & lsNextInvNo
                    txtP1.AppendText(lsMsg & vbCrLf)

            End Select
        End If

        ' The name mismatch was already logged above; here it shows again as a pop-up, now with
        ' the name the computer should get.
        If lsPOSServer <> lsRegPosName Then
            lsMsg = _T("本機電腦名稱與原POS不同, 複製ini作業後請修改電腦名稱為:" & lsRegPosName, "")
            frmMsg.ShowMsg(lsMsg, "", False)
        End If


        '-------------------------------------------------------
        '02.還原設定檔/介面程式
        lsTempPath = AddBackslash(psFromDiskC, "\") & "BK35\DAT\IDPARAM.ini"
        ' IDPARAM.ini is copied without an existence check; if it is missing, RestoreFile returns
        ' False and nothing is logged.
        RestoreFile(lsTempPath, "C:\BK35\DAT")


        ' Each optional file below is copied only when it exists under the old C drive, into the
        ' same folder name on this machine's C drive, overwriting the current copy.
        lsTempPath = AddBackslash(psFromDiskC, "\") & "BKKPortSrv\BKKPortSrv.ini"
        If FileExists(lsTempPath) Then
            RestoreFile(lsTempPath, "C:\BKKPortSrv")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "BKKPortSrv\BKKPortSrv.exe"
        If FileExists(lsTempPath) Then
            RestoreFile(lsTempPath, "C:\BKKPortSrv")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "BKTCPSrv\BKTCPSrv.ini"
        If FileExists(lsTempPath) Then
            RestoreFile(lsTempPath, "C:\BKTCPSrv")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "BKTCPSrv\BKTCPSrv.exe"
        If FileExists(lsTempPath) Then
            RestoreFile(lsTempPath, "C:\BKTCPSrv")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "BKClient\BKClient.ini"
        If FileExists(lsTempPath) Then
            RestoreFile(lsTempPath, "C:\BKClient")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "BK35\DAT\AP7.ini"
        If FileExists(lsTempPath) Then
            RestoreFile(lsTempPath, "C:\BK35\DAT")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "APClient\APClient.ini"
        If FileExists(lsTempPath) Then
            RestoreFile(lsTempPath, "C:\APClient")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "BNServ\BNServ.ini"
        If FileExists(lsTempPath) Then
            RestoreFile(lsTempPath, "C:\BNServ")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "BK35\EXE\BK0001.exe"
        If FileExists(lsTempPath) Then
            RestoreFile(lsTempPath, "C:\BK35\EXE")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "BK35\EXE\BK0003.exe"
        If FileExists(lsTempPath) Then
            RestoreFile(lsTempPath, "C:\BK35\EXE")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "BK35\EXE\BK0103.exe"
        If FileExists(lsTempPath) Then
            RestoreFile(lsTempPath, "C:\BK35\EXE")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "BK35\EXE\BKPOS01.exe"
        If FileExists(lsTempPath) Then
            RestoreFile(lsTempPath, "C:\BK35\EXE")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "BK35\EXE\BKPOS02.exe"
        If FileExists(lsTempPath) Then
            RestoreFile(lsTempPath, "C:\BK35\EXE")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "BK35\EXE\BK0208.exe"
        If FileExists(lsTempPath) Then
            RestoreFile(lsTempPath, "C:\BK35\EXE")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "BK35\EXE\BK0209.exe"
        If FileExists(lsTempPath) Then
            RestoreFile(lsTempPath, "C:\BK35\EXE")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "BK35\EXE\BK0213.exe"
        If FileExists(lsTempPath) Then
            RestoreFile(lsTempPath, "C:\BK35\EXE")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "BK35\EXE\BK0214.exe"
        If FileExists(lsTempPath) Then
            RestoreFile(lsTempPath, "C:\BK35\EXE")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "BK35\EXE\BK0220.exe"
        If FileExists(lsTempPath) Then
            RestoreFile(lsTempPath, "C:\BK35\EXE")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "BK35\EXE\BK0301.exe"
        If FileExists(lsTempPath) Then
            RestoreFile(lsTempPath, "C:\BK35\EXE")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "BK35\EXE\BK0309.exe"
        If FileExists(lsTempPath) Then
            RestoreFile(lsTempPath, "C:\BK35\EXE")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "BK35\AP7\AP03.exe"
        If FileExists(lsTempPath) Then
            RestoreFile(lsTempPath, "C:\BK35\AP7")
        End If

        ' Whole folders are restored through RestorePath, so any existing target such as C:\KDS is
        ' renamed with a timestamp rather than overwritten.
        lsTempPath = AddBackslash(psFromDiskC, "\") & "KDS"
        If DirExists(lsTempPath) Then
            RestorePath(lsTempPath, "C:\KDS")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "CTK"
        If DirExists(lsTempPath) Then
            RestorePath(lsTempPath, "C:\CTK")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "ECR"
        If DirExists(lsTempPath) Then
            RestorePath(lsTempPath, "C:\ECR")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "image"
        If DirExists(lsTempPath) Then
            RestorePath(lsTempPath, "C:\image")
        End If

        ' The image folder from the old D drive goes to D:\image, so this machine needs a D drive.
        lsTempPath = AddBackslash(psFromDiskD, "\") & "image"
        If DirExists(lsTempPath) Then
            RestorePath(lsTempPath, "D:\image")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "APClient"
        If DirExists(lsTempPath) Then
            RestorePath(lsTempPath, "C:\APClient")
        End If

        lsTempPath = AddBackslash(psFromDiskC, "\") & "InvSrv"
        If DirExists(lsTempPath) Then
            RestorePath(lsTempPath, "C:\InvSrv")
            ' The InvSrv note is logged each time the folder is copied.
            lsMsg = _T("已複製InvSrv, 請確認有裝JRE程式", "")
            txtP1.AppendText(lsMsg & vbCrLf)
        End If

        lsMsg = _T("04.復原設定檔/介面程式完成", "")
        txtP1.AppendText(lsMsg & vbCrLf)

        ' With e-invoicing on and no C:\InvSrv after the copies, the user is asked to install the
        ' e-invoice program by hand.
        If lsInvE = "Y" Then
            If DirExists("C:\InvSrv") Then
                'ok
            Else

                lsMsg = _T("請自行安裝電子發票處理程式", "")
                lsMsg = lsMsg & vbCrLf & "=> JRE/InvSrv程式"
                lsMsg = lsMsg & vbCrLf & "(不需要作初始化設定,安裝後就可使用)"
                lsMsg = lsMsg & vbCrLf & "(若使用AP03就不需要安裝)"
                frmMsg.ShowMsg(lsMsg, "", False)


            End If
        End If

ExitHand:
        On Error Resume Next
        Exit Sub

ErrorHand:
        ErrorProc("RecoverFromDisk")

        Resume ExitHand
        Resume Next

    End Sub

    ''' <summary>
    ''' Reads the whole file with Encoding.Default into a list, then writes every line to txtP1.
    ''' </summary>
    Private Sub CheckPOSFile(ByVal psPOSFile As String)
        On Error GoTo ErrorHand


        Dim lsLine As String

        Dim listLine As New List(Of String)
        Dim oFSr As New IO.StreamReader(psPOSFile, Encoding.Default)

        Do Until oFSr.EndOfStream = True
            lsLine = oFSr.ReadLine()
            listLine.Add(lsLine)
        Loop

        For Each ls As String In listLine
            txtP1.AppendText(ls & vbCrLf)
        Next

ExitHand:
        On Error Resume Next
        ' If the StreamReader was never created, Close fails here, and that error is ignored by
        ' the Resume Next above it.
        oFSr.Close()
        Exit Sub

ErrorHand:
        ErrorProc("CheckPOSFile")

        Resume ExitHand
        Resume Next

    End Sub

    ''' <summary>
    ''' Reads the store ID, company number, backup path and newest invoice for psPOSID from BKSQL on
    ''' psServer, shows them, and returns True only when the user confirms.
    ''' </summary>
    Private Function CheckDBInfo(ByVal psServer As String, ByVal psPOSID As String, _
            ByRef psBakPath As String, ByRef psLastInvNo As String, ByRef psBNo As String) As Boolean
        On Error GoTo ErrorHand

        Dim lbRet As Boolean
        Dim lsConn As String
        Dim cnDB As FitsConnection
        Dim lsSql As String
        Dim adoUp As FitsRS

        Dim lsMsg As String
        Dim liCnt As Integer
        Dim lsSrh As String, lsInv_Last As String, lsInvDate As String
        Dim lsShow As String, lsStoreID As String
        Dim lsBNo As String, lsBakPath As String

        lbRet = False

        lsConn = "Provider=SQLOLEDB.1;Password=<password>;Persist Security Info=True;User ID=idsa;Initial Catalog=BKSQL;Data Source=" & psServer
        cnDB = New FitsConnection(lsConn)

        lsSrh = ""
        lsBNo = ""
        lsBakPath = ""
        lsInv_Last = ""
        lsInvDate = ""
        lsStoreID = ""
        cnDB.GetParamValue("StoreID", lsStoreID)
        cnDB.GetParamValue("InvHead1", lsBNo)
        ' A leading "NO:" in any case is removed, so "no:12345678" gives "12345678".
        If UCase(Mid(lsBNo, 1, 3)) = "NO:" Then
            lsBNo = Mid(lsBNo, 4)
        End If

        ' psBNo is set before the confirmation, so the caller gets it even when the user declines;
        ' psLastInvNo and psBakPath are set only on confirmation.
        psBNo = lsBNo

        cnDB.GetParamValue("BakPath", lsBakPath)

        lsMsg = ""
        ' 收銀機有多機共用的時候, 要傳入 POSID 才不會取到別台機的備份資料路徑
        lsSql = "Select top 1 * From Invoice "
        ' Filtering by POSID keeps the newest invoice of another register sharing the database
        ' from being taken.
        lsSql = lsSql & " Where POSID = " & bmBase.QuotStr(psPOSID, False)
        lsSql = lsSql & " order by filedate desc "
        adoUp = cnDB.Execute(lsSql, liCnt)

        ' With no invoice rows, lsMsg stays empty and the last-invoice line is left out of the
        ' summary.
        If adoUp.EOF = False Then
            lsInv_Last = adoUp.Item("InvNo")
            lsInvDate = adoUp.Item("InvDate")
            lsMsg = "最後開出發票號碼:" & lsInv_Last & vbCrLf & _
                    _T("開出日期:", "") & lsInvDate
        End If
        adoUp.Close()

        lsShow = _T("店代號: ", "") & lsStoreID
        lsShow = lsShow & vbCrLf & _T("店家統編: ", "") & lsBNo
        lsShow = lsShow & vbCrLf & _T("備份目錄: ", "") & lsBakPath
        lsShow = lsShow & vbCrLf & _T(" POSID : ", "") & psPOSID
        lsShow = lsShow & vbCrLf & lsMsg

        'AP 轉回舊的電腦, 不需備份資料的備份目錄是D:\BK35_SD
        '就說要不要在復原時備份資料
        txtP1.AppendText(lsShow & vbCrLf)

        lsShow = lsShow & vbCrLf & _T("是否繼續作業?", "")
        If frmSure.ShowMsg(lsShow, "", True) Then
            ' Confirming writes BakPath back to the database as D:\BK35_SD, while psBakPath
            ' returns the value read before this change.
            cnDB.SetParamValue("BakPath", "D:\BK35_SD")

            psLastInvNo = lsInv_Last
            psBakPath = lsBakPath

            lbRet = True
        End If

ExitHand:
        On Error Resume Next
        ' The connection is closed in ExitHand, so it is released on success, on decline and after
        ' an error.
        cnDB.Close()
        Return lbRet

ErrorHand:
        ErrorProc("CheckDBInfo")

        Resume ExitHand
        Resume Next
        Return lbRet
    End Function


    ''' <summary>
    ''' 將原機的 Reg 與 INI 檔搬至空機
    ''' </summary>
    ''' <param name="psServer">
    ''' 電腦名稱
    ''' </param>
    ''' <param name="psDir">
    ''' 原機的資料室
    ''' </param>
    ''' <param name="psInvE_Dir">
    ''' 空機新設定資料夾
    ''' </param>
    Public Function X_Restore_InvE_X(ByVal psServer As String, ByVal psDir As String, ByVal psInvE_Dir As String) As Boolean
        ' Reads InvData.txt, invLast.txt, invNOBE.txt and the optional invNOBENext.txt from psDir,
        ' compares them with the database, copies psDir to psInvE_Dir, then writes the BK3
        ' e-invoice settings; it returns True only when all of these succeed.
        On Error GoTo ErrorHand

        Dim lbRet As Boolean
        Dim lsLine As String
        Dim lsMsg As String
        Dim oFSr As System.IO.StreamReader

        Dim lsConn As String
        Dim adoUp As FitsRS
        Dim cnDB As FitsConnection
        Dim lsInv_Last As String


        Dim lsSql As String
        Dim liCnt As Integer
        Dim asSplit() As String
        Dim lsCompID As String
        Dim lsTxtCompID As String
        Dim lsQRCodeKey As String

        Dim lsPOSID As String, lsNextBatch As String
        Dim lsNextInvNo As String
        Dim lsMinInvNo As String
        Dim lsMaxInvNo As String
        Dim lsApplyNumber As String
        Dim lsInvYear As String
        Dim lsInvMoth As String
        Dim lsInv_Last2 As String
        Dim lsNextInvNoBE As String


        lsInv_Last = ""
        '=============================================================
        lsMsg = "執行本作業前應先將原機資料庫或基本資料還原, 要繼續作業嗎?"
        ' Declining here leaves before anything is opened, so skipping ExitHand has nothing to
        ' close.
        If Not frmSure.ShowMsg(lsMsg, "", True) Then
            Exit Function
        End If

        '------------------------------------------------------
        lsConn = "Provider=SQLOLEDB.1;Password=<password>;Persist Security Info=True;User ID=idsa;Initial Catalog=BKSQL;Data Source=" & psServer
        cnDB = New FitsConnection(lsConn)

        lsCompID = ""
        cnDB.GetParamValue("InvHead1", lsCompID)
        If UCase(Mid(lsCompID, 1, 3)) = "NO:" Then
            lsCompID = Mid(lsCompID, 4)
        End If

        ' The first line must hold company number, POSID and QR code key separated by commas;
        ' fewer fields cause an index error, which goes to ErrorHand and returns False.
        oFSr = New System.IO.StreamReader(psDir & "\InvData.txt", System.Text.Encoding.Default)
        lsLine = oFSr.ReadLine()
        oFSr.Close()
        asSplit = Split(lsLine, ",", , CompareMethod.Text)
        lsTxtCompID = asSplit(0) : lsPOSID = asSplit(1) : lsQRCodeKey = asSplit(2)

        'DB
        lsInv_Last2 = ""
        ' The newest invoice is chosen by rno here, while CheckDBInfo orders by filedate.
        lsSql = " select top 1 * from invoice "
        lsSql = lsSql & " where posid =  " & bmBase.QuotStr(lsPOSID, False)
        lsSql = lsSql & "  order by rno desc  "
        adoUp = cnDB.Execute(lsSql, liCnt)
        If adoUp.EOF = False Then
            lsInv_Last2 = adoUp.Item("invno") & ""
        End If


        ' invLast.txt holds the next invoice number, then the last invoice number, on its first
        ' line.
        oFSr = New System.IO.StreamReader(psDir & "\invLast.txt", System.Text.Encoding.Default)
        lsLine = oFSr.ReadLine()
        asSplit = Split(lsLine, ",", , CompareMethod.Text)
        lsNextInvNo = asSplit(0) : lsInv_Last = asSplit(1)
        oFSr.Close()


        lsMinInvNo = ""
        lsMaxInvNo = ""
        lsApplyNumber = ""
        lsInvYear = ""
        lsInvMoth = ""
        ' invNOBE.txt needs five fields: minimum and maximum invoice number, apply number, year
        ' and month.
        oFSr = New System.IO.StreamReader(psDir & "\invNOBE.txt", System.Text.Encoding.Default)
        lsLine = oFSr.ReadLine()
        asSplit = Split(lsLine, ",", , CompareMethod.Text)
        lsMinInvNo = asSplit(0) : lsMaxInvNo = asSplit(1)
        lsApplyNumber = asSplit(2) : lsInvYear = asSplit(3)

        lsInvMoth = asSplit(4)
        oFSr.Close()


        lsNextBatch = ""
        lsNextInvNoBE = ""
        ' When the next-batch file is missing, NextBatch and InvNoBE_Next are saved as empty; when
        ' it exists, its first line is stored in both.
        If Not FileExists(psDir & "\invNOBENEXT.txt") Then
            lsNextBatch = ""
            lsNextInvNoBE = ""
        Else
            oFSr = New System.IO.StreamReader(psDir & "\invNOBENext.txt", System.Text.Encoding.Default)
            lsLine = oFSr.ReadLine()
            lsNextBatch = lsLine
            lsNextInvNoBE = lsLine
            oFSr.Close()
        End If


        '----------------------------------------------------
        If lsInv_Last <> lsInv_Last2 Then
            lsMsg = "備份文字檔的最後發票號碼:" & lsInv_Last
            lsMsg = lsMsg & vbCrLf & "資料庫的發票記錄最後發票號碼:" & lsInv_Last2
            lsMsg = lsMsg & vbCrLf & "是否要繼續復原?"
            If Not frmSure.ShowMsg(lsMsg, "", True) Then
                GoTo ExitHand
            End If
        End If

        If lsTxtCompID <> lsCompID Then
            lsMsg = "備份文字檔的公司統編:" & lsTxtCompID
            lsMsg = lsMsg & vbCrLf & "資料庫的公司統編:" & lsCompID
            lsMsg = lsMsg & vbCrLf & "是否要繼續復原?"
            If Not frmSure.ShowMsg(lsMsg, "", True) Then
                GoTo ExitHand
            End If
        End If

        ' The backup folder is copied before any setting is saved, so a failed copy leaves the
        ' registry unchanged.
        If Not RestorePath(psDir, psInvE_Dir) Then
            lsMsg = _T("備份目錄無法Copy到:", "") & psInvE_Dir
            frmMsg.ShowMsg(lsMsg, "", False)
            GoTo ExitHand
        End If

        SaveSetting("BK3", "IP", "InvE_Dir", psInvE_Dir)
        SaveSetting("BK3", "SYS", "POSID", lsPOSID)
        SaveSetting("BK3", "IP", "QRCodekey", lsQRCodeKey)

        SaveSetting("BK3", "IP", "LastInvNo", lsInv_Last)
        ' LastSend is stored as the fixed text 12:00:00_ followed by the last invoice number from
        ' invLast.txt.
        SaveSetting("BK3", "IP", "LastSend", "12:00:00_" & lsInv_Last)
        SaveSetting("BK3", "IP", "NextInvNo", lsNextInvNo)


        SaveSetting("BK3", "IP", "InvYear", lsInvYear)
        SaveSetting("BK3", "IP", "InvMonth", lsInvMoth)
        SaveSetting("BK3", "IP", "MinInvNo", lsMinInvNo)
        SaveSetting("BK3", "IP", "MaxInvNo", lsMaxInvNo)
        SaveSetting("BK3", "IP", "ApplyNumber", lsApplyNumber)

        SaveSetting("BK3", "IP", "NextBatch", lsNextBatch)
        SaveSetting("BK3", "IP", "InvNoBE_Next", lsNextInvNoBE)

        lbRet = True

ExitHand:
        On Error Resume Next
        ' Objects that were never opened raise errors here, and those errors are ignored, so an
        ' early exit can still reach the return.
        oFSr.Close()
        adoUp.Close()
        cnDB.Close()

        cnDB = Nothing


        Return lbRet

ErrorHand:
        ErrorProc("X_Restore_InvE_X")

        Resume ExitHand
        Resume Next
    End Function



End Class
