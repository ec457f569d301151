' Maintenance routines on the main form for moving a setup between machines: they check an old
' inve folder, pick and confirm a Reg_*.txt settings export, write its rows into the settings
' store, and attach, detach, check, repair or rename the BK35MENU and BKSQL SQL Server databases.
' Database steps each write a .sql script and a .bat that calls osql with Windows authentication
' (-E), then start the batch with ShellAndWait. CheckRegFile and CheckLocalRegFile only pick and
' confirm a file and hand its path back through psFile, while LoadBK35Reg takes such a path and
' writes its rows with SaveSetting. Every function uses the same error pattern: ErrProc reports
' through ErrorProc by name, then ExitProc returns a result that stays at its default unless the
' last step was reached. Option Compare Text makes = and InStr comparisons on strings ignore
' letter case.
Option Compare Text
Imports System.IO
Imports System.Data.SqlClient
Imports ADODB
Partial Public Class fmMain
    Inherits System.Windows.Forms.Form

    Public Function getSQLVER(ByRef poFC As FitsConnection) As String
        On Error GoTo ErrProc
        Dim asTemp, msVER, msSql As String
        Dim iTemp As Integer
        Dim rs As FitsRS
        ' Set first so every early exit, including the error path, returns an empty string.
        getSQLVER = ""


        msVER = poFC.Dscp
        msSql = "select @@version as ver"
        rs = poFC.Execute(msSql, iTemp)
        If rs.EOF = False Then
            asTemp = rs("ver")
        Else
            GoTo ExitProc
        End If


        '未來如果有出2000，2008以外的SQL版本，要改
        If InStr(asTemp, " 2000 ", CompareMethod.Text) > 0 Then
            ' Spaces are required on both sides, so only the year as a standalone word counts, not
            ' the same digits inside a longer number.
            asTemp = "2000"
        ElseIf InStr(asTemp, " 2008 ", CompareMethod.Text) > 0 Then
            asTemp = "2008"
        Else
            ' Any other version, including later ones, falls through here with the full multi-line
            ' @@version text.
            asTemp = Trim(asTemp)
        End If
        getSQLVER = asTemp
ExitProc:
        On Error Resume Next
        Exit Function
' ErrorProc reports the failure by procedure name, and Resume ExitProc returns the default value
' to the caller instead of raising an exception.
ErrProc:
        Call ErrorProc("getSQLVER")
        Resume ExitProc
        Resume Next
    End Function

    ''' <summary>
    ''' Returns True only when psDir is non-empty and holds InvLast.txt, InvData.txt and
    ''' invNOBE.txt, and the first lines of InvData.txt and InvLast.txt split into at least three
    ''' and two comma-separated fields. Each missing item shows a message and returns False.
    ''' </summary>
    Private Function CheckInvEDir(ByRef psDir As String) As Boolean
        On Error GoTo ErrProc

        Dim asData() As String
        Dim msPass As Boolean = False

        Dim msBeginDate, msBeginTime, msCount As String
        Dim msEndDate, msEndTime As String
        Dim msTemp, msMSG As String
        Dim srFile As System.IO.StreamReader

        If psDir = "" Then
            msMSG = _T("找不到舊inve目錄,取消作業", "")
            frmMsg.ShowMsg(msMSG, "", False)
            GoTo ExitProc

        ElseIf FileExists(psDir & "\InvLast.txt") = False Then
            msMSG = _T("找不到舊invLast.txt,取消作業", "")
            frmMsg.ShowMsg(msMSG, "", False)
            GoTo ExitProc

        ElseIf FileExists(psDir & "\InvData.txt") = False Then
            msMSG = _T("找不到舊invData.txt,取消作業", "")
            frmMsg.ShowMsg(msMSG, "", False)
            GoTo ExitProc

        ElseIf FileExists(psDir & "\invNOBE.txt") = False Then
            msMSG = _T("找不到舊invNOBE.txt,取消作業", "")
            frmMsg.ShowMsg(msMSG, "", False)
            GoTo ExitProc

        End If

        ' Only the first line is read; a line with fewer than three fields makes asData(2) fail,
        ' and ErrProc turns that into a False result.
        srFile = New StreamReader(psDir & "\InvData.txt", System.Text.Encoding.Default)
        msTemp = srFile.ReadLine()
        srFile.Close()
        asData = Split(msTemp, ",")
        msBeginDate = asData(0)
        msBeginTime = asData(1)
        msCount = asData(2)

        msEndDate = ""
        msEndTime = ""

        srFile = New StreamReader(psDir & "\invLast.txt", System.Text.Encoding.Default)
        msTemp = srFile.ReadLine()
        srFile.Close()
        asData = Split(msTemp, ",")
        msEndDate = asData(0)
        msEndTime = asData(1)

        msPass = True


ExitProc:
        On Error Resume Next
        srFile = Nothing
        CheckInvEDir = msPass
        Exit Function
ErrProc:
        Call ErrorProc("CheckInvEDir")
        Resume ExitProc
        Resume Next
    End Function

    ''' <summary>
    ''' Replaces the BK3, BK35 and BKSendBHQ settings with the rows of a comma-separated file and
    ''' returns True once every line has been read. An empty or missing file name returns False with
    ''' the settings left untouched.
    ''' </summary>
    Private Function LoadBK35Reg(ByVal psRegFile As String) As Boolean
        On Error GoTo ErrProc
        Dim msFile As String = ""
        Dim asRow() As String
        Dim tmpfile As StreamReader
        Dim msTemp As String
        Dim msRTN As Boolean
        Dim miSE As Integer
        Dim iTemp As Integer

        msRTN = False

        If psRegFile = "" Then
            GoTo ExitProc
        Else
            msFile = psRegFile
        End If


        If FileExists(msFile) = False Then
            GoTo ExitProc
        End If

        '將原來的登錄刪除
        On Error Resume Next
        ' Errors are ignored because DeleteSetting raises when the section does not exist, as on a
        ' machine that never stored it.
        DeleteSetting("BK3")
        DeleteSetting("BK35")
        DeleteSetting("BKSendBHQ")

        On Error GoTo ErrProc
        tmpfile = New StreamReader(msFile, System.Text.Encoding.Default)
        ' Peek gives -1 only at end of stream, so blank lines are still read, split into one field
        ' and skipped by the length test.
        Do While tmpfile.Peek <> -1
            msTemp = tmpfile.ReadLine()
            asRow = Split(msTemp, ",")
            '=1：使用者0,key1,Value2 ，正式
            '=4：使用者0,key1,計算機2,Value3
            If asRow.Length >= 4 Then

                ' Because of Option Compare Text this matches SYS in any letter case; such rows
                ' are never written.
                If asRow(0) = "SYS" Then
                    Continue Do
                End If

                ' The single key is removed first with errors ignored, since it may not exist yet.
                On Error Resume Next
                DeleteSetting(CStr(asRow(0) & ""), _
                CStr(asRow(1) & ""), _
                asRow(2))

                ' Example: the row BK35,Setup,ShopNo,001 becomes SaveSetting("BK35", "Setup",
                ' "ShopNo", "001"), that is application, section, key and value.
                On Error GoTo ErrProc
                ' Fields past the fourth are dropped, so a value containing a comma is cut short.
                SaveSetting(CStr(asRow(0) & ""), _
                CStr(asRow(1) & ""), _
                CStr(asRow(2) & ""), _
                CStr(asRow(3) & ""))

                ' miSE counts the written rows; each row is logged as 001, 002 and so on only when
                ' CheckIDE returns True.
                miSE += 1
                If CheckIDE() Then
                    WriteLog(Format(miSE, "000") & ": " & msTemp)
                End If

            End If
        Loop
        msRTN = True


ExitProc:
        On Error Resume Next
        ' tmpfile is Nothing when the file name was empty or missing, and On Error Resume Next
        ' lets this Close fail quietly in that case.
        tmpfile.Close()

        LoadBK35Reg = msRTN
        Exit Function
ErrProc:
        Call ErrorProc("LoadBK35Reg")
        Resume ExitProc
        Resume Next
    End Function


    ''' <summary>
    ''' Lets the user pick a Reg_*.txt file from the BK35_SD folder on the two given drives, derives
    ''' the source computer name from its file name, and after one or two confirmations returns True
    ''' with psFile set to the full path. Cancelling any dialog returns False and leaves psFile
    ''' unchanged, but psComputerName is already set once a file is picked.
    ''' </summary>
    Private Function CheckLocalRegFile(ByVal psFromDiskC As String,
                                       ByVal psFromDiskD As String,
                                       ByRef psFile As String,
                                       ByRef psComputerName As String) As Boolean
        On Error GoTo ErrProc
        Dim msRTN As Boolean = False
        Dim msFolder As String
        Dim dateCreate As Date
        Dim msTemp, msMSG As String

        Dim di As IO.DirectoryInfo
        Dim diC As IO.DirectoryInfo
        Dim fiArr As IO.FileInfo()
        Dim fri As IO.FileInfo
        Dim diffDate As Integer
        Dim frm As New frmSelect


        '-------分隔線----------

        frm.fgList.Rows = 1
        ' The grid starts with only the header row; each file then adds a row of full path and
        ' last-write time separated by a tab, matching the two header columns.
        With frm
            Call FGSetHeader(.fgList, _T("檔案名稱|修改日期", ""))
        End With

        '-------Check D Disk----------
        di = New System.IO.DirectoryInfo(AddBackslash(psFromDiskD, "\") & "BK35_SD")
        ' A drive without the BK35_SD folder adds no files. Files on D are listed before those on C.
        fiArr = If(di.Exists, di.GetFiles("Reg_*.txt"), New IO.FileInfo() {})
        For Each fri In fiArr
            msTemp = ""
            msTemp = msTemp & fri.FullName & vbTab
            msTemp = msTemp & fri.LastWriteTime

            frm.fgList.AddItem(msTemp)
        Next
        '-------------

        '-------Check C Disk----------
        diC = New System.IO.DirectoryInfo(AddBackslash(psFromDiskC, "\") & "BK35_SD")
        fiArr = If(diC.Exists, diC.GetFiles("Reg_*.txt"), New IO.FileInfo() {})
        For Each fri In fiArr
            msTemp = ""
            msTemp = msTemp & fri.FullName & vbTab
            msTemp = msTemp & fri.LastWriteTime

            frm.fgList.AddItem(msTemp)

        Next
        '-------------

        If frm.PickList(_T("請選擇要使用的Reg檔", "")) = False Then
            GoTo ExitProc
        End If

        ' PickCode is used as the full path of the chosen row, so GetFileName strips the folder
        ' first. Example: ...\BK35_SD\Reg_SHOP1.txt gives Reg_SHOP1.txt, Mid from 5 gives
        ' SHOP1.txt, and dropping the last four characters gives SHOP1.
        msTemp = frm.PickCode
        msTemp = GetFileName(msTemp)
        msTemp = Mid(msTemp, 5)
        msTemp = Mid(msTemp, 1, msTemp.Length - 4)
        psComputerName = msTemp

        msFolder = frm.PickCode
        If FileExists(msFolder) = False Then
            GoTo ExitProc
        End If

        ' The age check uses the last-write time, the same value shown in the grid, not the
        ' creation time.
        dateCreate = File.GetLastWriteTime(msFolder)

        '算天數
        diffDate = DateDiff(DateInterval.Day, dateCreate, Date.Today, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

        ' Files that DateDiff counts as two or more days old get an extra confirmation naming the
        ' file and its date; declining returns False.
        If diffDate >= 2 Then
            msMSG = _T("Reg檔案:", "") & msFolder
            msMSG = msMSG & vbCrLf & _T("檔案日期:", "") & CStr(dateCreate)
            msMSG = msMSG & vbCrLf & "確定要使用此檔案復原嗎?"
            If frmSure.ShowMsg(msMSG, "", True) = False Then
                GoTo ExitProc
            End If
        End If


        msMSG = _T("Reg檔案:", "") & msFolder
        ' The three details go to the log box; AppendText adds no line break of its own.
        txtP1.AppendText(msMSG)
        msMSG = _T("原機電腦名稱:", "") & psComputerName
        txtP1.AppendText(msMSG)
        msMSG = "Reg檔案日期:" & CStr(dateCreate) & "(" & CStr(diffDate) & ")"
        txtP1.AppendText(msMSG)



        msMSG = _T("Reg檔案:", "") & msFolder
        msMSG = msMSG & vbCrLf & _T("檔案日期:", "") & CStr(dateCreate)
        msMSG = msMSG & vbCrLf & _T("原機電腦名稱:", "") & psComputerName
        msMSG = msMSG & vbCrLf & _T("確定轉入?", "")
        ' This final confirmation is shown for every file, and psFile is set only after it is
        ' accepted.
        If frmSure.ShowMsg(msMSG, "", True) = False Then
            GoTo ExitProc
        End If


        psFile = msFolder
        msRTN = True

ExitProc:
        On Error Resume Next
        CheckLocalRegFile = msRTN
        Exit Function
ErrProc:
        Call ErrorProc("CheckLocalRegFile")
        Resume ExitProc
        Resume Next
    End Function

    ''' <summary>
    ''' Same pick-and-confirm flow as CheckLocalRegFile but over the one folder psDir: returns False
    ''' when psDir does not exist or the user cancels, otherwise sets psFile to psDir plus the
    ''' chosen name and returns True. It shows only the age warning, with no final confirmation.
    ''' </summary>
    Private Function CheckRegFile(ByVal psDir As String,
                                  ByRef psFile As String,
                                  ByRef psComputerName As String) As Boolean
        On Error GoTo ErrProc
        Dim msRTN As Boolean = False
        Dim msFolder, msTemp, msMSG As String
        Dim dateCreate As Date
        Dim diffDate As Integer
        If DirExists(psDir) = False Then
            GoTo ExitProc
        End If

        Dim di As New IO.DirectoryInfo(psDir)
        Dim fiArr As IO.FileInfo()
        Dim fri As IO.FileInfo

        Dim frm As New frmSelect

        frm.fgList.Rows = 1
        With frm
            Call FGSetHeader(.fgList, _T("檔案名稱|修改日期", ""))

        End With

        ' The grid shows only the file name here, so PickCode needs no GetFileName and the full
        ' path is rebuilt below from psDir.
        fiArr = di.GetFiles("Reg_*.txt")
        For Each fri In fiArr
            msTemp = ""
            msTemp = msTemp & fri.Name & vbTab
            msTemp = msTemp & fri.LastWriteTime

            frm.fgList.AddItem(msTemp)
        Next

        If frm.PickList(_T("請選擇要使用的Reg檔", "")) = False Then
            GoTo ExitProc
        End If

        msTemp = frm.PickCode
        ' Reg_SHOP1.txt gives SHOP1: Mid from 5 drops the Reg_ prefix, then the last four
        ' characters, .txt, are cut.
        msTemp = Mid(msTemp, 5)
        msTemp = Mid(msTemp, 1, msTemp.Length - 4)
        psComputerName = msTemp


        msFolder = psDir & "\" & frm.PickCode
        If FileExists(msFolder) = False Then
            GoTo ExitProc
        End If

        dateCreate = File.GetLastWriteTime(msFolder)


        msMSG = _T("Reg檔案:", "") & msFolder
        txtP1.AppendText(msMSG)
        msMSG = _T("電腦名稱:", "") & psComputerName
        txtP1.AppendText(msMSG)

        '算天數
        diffDate = DateDiff(DateInterval.Day, dateCreate, Date.Today, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)


        msMSG = "Reg檔案日期:" & CStr(dateCreate) & "(" & CStr(diffDate) & ")"
        txtP1.AppendText(msMSG)


        If diffDate >= 2 Then
            msMSG = _T("Reg檔案:", "") & msFolder
            msMSG = msMSG & vbCrLf & _T("檔案日期:", "") & CStr(dateCreate)
            msMSG = msMSG & vbCrLf & "確定要使用此檔案復原嗎?"
            If frmSure.ShowMsg(msMSG, "", True) = False Then
                GoTo ExitProc
            End If
        End If

        msMSG = _T("Reg檔案:", "") & msFolder
        msMSG = msMSG & vbCrLf & _T("檔案日期:", "") & CStr(dateCreate)
        msMSG = msMSG & vbCrLf & _T("電腦名稱:", "") & psComputerName

        psFile = msFolder
        msRTN = True

ExitProc:
        On Error Resume Next
        CheckRegFile = msRTN
        Exit Function
ErrProc:
        Call ErrorProc("CheckRegFile")
        Resume ExitProc
        Resume Next
    End Function

    ''' <summary>
    ''' Writes AttachDB.sql and AttachDB.bat in App.Path and runs the batch, which attaches BK35MENU
    ''' and BKSQL from C:\BK35\SQLDATA and gives the idsa login db_owner rights in both. True means
    ''' only that the files were written and ShellAndWait returned; osql's own result is not read.
    ''' </summary>
    Private Function AttachDB() As Boolean
        On Error GoTo ErrProc
        Dim msRTN As Boolean = False
        Dim msBat As String = App.Path & "\AttachDB.bat"
        Dim msTemp As String
        Dim msFile As String = App.Path & "\AttachDB.sql"

        '開始轉入SQL
        If FileExists(msBat) Then
            ' Both files are removed first so the script and batch hold only the lines written
            ' below by the repeated WriteText calls.
            Kill(msBat)
        End If

        If FileExists(msFile) Then
            Kill(msFile)
        End If

        msTemp = "exec sp_attach_db 'BK35MENU', 'C:\BK35\SQLDATA\BK35MENU.mdf', 'C:\BK35\SQLDATA\BK35MENU.ldf'"
        WriteText(msTemp, msFile, Nothing)
        ' GO ends each osql batch, so each group of statements is sent to the server separately.
        msTemp = "GO "
        WriteText(msTemp, msFile, Nothing)


        msTemp = "exec sp_attach_db 'BKSQL', 'C:\BK35\SQLDATA\BKSQL.mdf', 'C:\BK35\SQLDATA\BKSQL.ldf'"
        WriteText(msTemp, msFile, Nothing)
        msTemp = "GO "
        WriteText(msTemp, msFile, Nothing)

        msTemp = "use master"
        WriteText(msTemp, msFile, Nothing)

        ' The login is created only when master has none named idsa, so a repeat run skips
        ' creating it; its default database is BK35MENU.
        msTemp = "if not exists (select * from master..syslogins where name = N'idsa')"
        WriteText(msTemp, msFile, Nothing)

        msTemp = " EXEC sp_addlogin N'idsa', N'<password>', 'BK35MENU', 'us_english'"
        WriteText(msTemp, msFile, Nothing)

        msTemp = "GO "
        WriteText(msTemp, msFile, Nothing)

        msTemp = "Use BK35MENU "
        WriteText(msTemp, msFile, Nothing)

        ' Any idsa user in the database is dropped and added again for the idsa login, so the user
        ' maps to this server's login, then it is made a db_owner member.
        msTemp = "EXEC sp_revokedbaccess 'idsa' "
        WriteText(msTemp, msFile, Nothing)

        msTemp = "EXEC sp_grantdbaccess N'idsa', N'idsa' "
        WriteText(msTemp, msFile, Nothing)

        msTemp = "exec sp_addrolemember N'db_owner', N'idsa' "
        WriteText(msTemp, msFile, Nothing)


        msTemp = "GO "
        WriteText(msTemp, msFile, Nothing)



        msTemp = "Use BKSQL "
        WriteText(msTemp, msFile, Nothing)
        msTemp = "EXEC sp_revokedbaccess 'idsa' "
        WriteText(msTemp, msFile, Nothing)

        msTemp = "EXEC sp_grantdbaccess N'idsa', N'idsa' "
        WriteText(msTemp, msFile, Nothing)

        msTemp = "exec sp_addrolemember N'db_owner', N'idsa' "
        WriteText(msTemp, msFile, Nothing)


        msTemp = "GO "
        WriteText(msTemp, msFile, Nothing)


        msTemp = "@ECHO OFF"
        WriteText(msTemp, msBat, Nothing)

        msTemp = "CD . "
        WriteText(msTemp, msBat, Nothing)

        ' -E uses the Windows account running the batch; the script is named without a folder and
        ' CD . leaves the directory unchanged, so it is looked up in the directory the batch
        ' starts in.
        msTemp = "osql -E -i AttachDB.sql"
        WriteText(msTemp, msBat, Nothing)

        ' pause keeps the console open with the completion text until a key is pressed.
        msTemp = "pause " & _T("作業完成", "")
        WriteText(msTemp, msBat, Nothing)

        '執行
        ShellAndWait(msBat, 1, 0)

        msRTN = True
ExitProc:
        On Error Resume Next
        AttachDB = msRTN
        Exit Function
ErrProc:
        Call ErrorProc("AttachDB")
        Resume ExitProc
        Resume Next
    End Function

    ''' <summary>
    ''' Renames the log and data files of BK35MENU and BKSQL in C:\BK35\SQLData by adding a leading
    ''' underscore, e.g. BKSQL.mdf becomes _BKSQL.mdf. Absent files are skipped; any failure in
    ''' File.Delete or File.Move stops the remaining renames and returns False.
    ''' </summary>
    Private Function RenameDBFile() As Boolean
        On Error GoTo ErrProc
        Dim msRTN As Boolean = False
        Dim msOLD, msNew As String
        msOLD = "C:\BK35\SQLData\BK35MENU.ldf"
        msNew = "C:\BK35\SQLData\_BK35MENU.ldf"
        If FileExists(msOLD) Then
            ' File.Move throws when the destination exists, so an older underscore copy is deleted
            ' first and is lost.
            If FileExists(msNew) Then
                File.Delete(msNew)
            End If
            File.Move(msOLD, msNew)
        End If

        msOLD = "C:\BK35\SQLData\BK35MENU.mdf"
        msNew = "C:\BK35\SQLData\_BK35MENU.mdf"
        If FileExists(msOLD) Then
            If FileExists(msNew) Then
                File.Delete(msNew)
            End If
            File.Move(msOLD, msNew)
        End If


        msOLD = "C:\BK35\SQLData\BKSQL.ldf"
        msNew = "C:\BK35\SQLData\_BKSQL.ldf"
        If FileExists(msOLD) Then
            If FileExists(msNew) Then
                File.Delete(msNew)
            End If
            File.Move(msOLD, msNew)
        End If

        msOLD = "C:\BK35\SQLData\BKSQL.mdf"
        msNew = "C:\BK35\SQLData\_BKSQL.mdf"
        If FileExists(msOLD) Then
            If FileExists(msNew) Then
                File.Delete(msNew)
            End If
            File.Move(msOLD, msNew)
        End If

        msRTN = True
ExitProc:
        On Error Resume Next
        RenameDBFile = msRTN
        Exit Function
ErrProc:
        Call ErrorProc("RenameDBFile")
        Resume ExitProc
        Resume Next
    End Function

    ''' <summary>
    ''' Runs DBCC CHECKDB on the named database through a generated script and batch, as AttachDB
    ''' does; the findings appear only in the console window, and True means ShellAndWait returned.
    ''' </summary>
    Private Function CheckDB(ByVal psDBName As String) As Boolean
        On Error GoTo ErrProc
        Dim msRTN As Boolean = False
        Dim msBat As String = App.Path & "\CheckDB.bat"
        Dim msTemp As String
        Dim msFile As String = App.Path & "\CheckDB.sql"

        '開始轉入SQL
        If FileExists(msBat) Then
            Kill(msBat)
        End If

        If FileExists(msFile) Then
            Kill(msFile)
        End If

        msTemp = "USE master; "
        WriteText(msTemp, msFile, Nothing)
        msTemp = "GO "
        WriteText(msTemp, msFile, Nothing)

        ' Single quotes in the name are doubled so it stays one string literal: O'Neil becomes
        ' 'O''Neil'.
        msTemp = "DBCC CHECKDB ('" & Replace(psDBName, "'", "''") & "');"
        WriteText(msTemp, msFile, Nothing)
        msTemp = "GO "
        WriteText(msTemp, msFile, Nothing)


        msTemp = "@ECHO OFF"
        WriteText(msTemp, msBat, Nothing)

        msTemp = "CD . "
        WriteText(msTemp, msBat, Nothing)

        ' The script's full path is quoted, so a space in App.Path does not split the argument.
        msTemp = "osql -E -i """ & msFile & """"
        WriteText(msTemp, msBat, Nothing)

        msTemp = "pause " & _T("作業完成", "")
        WriteText(msTemp, msBat, Nothing)

        '執行
        ShellAndWait(msBat, 1, 0)

        msRTN = True
ExitProc:
        On Error Resume Next
        CheckDB = msRTN
        Exit Function
ErrProc:
        Call ErrorProc("RepairDB")
        Resume ExitProc
        Resume Next
    End Function

    ''' <summary>
    ''' Forces the database into single-user mode, runs DBCC CHECKDB with REPAIR_ALLOW_DATA_LOSS,
    ''' then returns it to multi-user mode, all from one generated osql script. That repair option
    ''' may delete damaged data to make the database consistent.
    ''' </summary>
    Private Function RepairDB(ByVal psDBName As String) As Boolean
        On Error GoTo ErrProc
        Dim msRTN As Boolean = False
        Dim msBat As String = App.Path & "\RepairDB.bat"
        Dim msTemp As String
        Dim msFile As String = App.Path & "\RepairDB.sql"
        ' Bracket-quoted with any ] doubled, e.g. BK]SQL becomes [BK]]SQL], because ALTER DATABASE
        ' takes an identifier while DBCC CHECKDB below takes a quoted string.
        Dim msDBName As String = "[" & Replace(psDBName, "]", "]]") & "]"

        '開始轉入SQL
        If FileExists(msBat) Then
            Kill(msBat)
        End If

        If FileExists(msFile) Then
            Kill(msFile)
        End If

        msTemp = "USE master; "
        WriteText(msTemp, msFile, Nothing)
        msTemp = "GO "
        WriteText(msTemp, msFile, Nothing)

        ' DBCC CHECKDB repair options require single-user mode; ROLLBACK IMMEDIATE rolls back and
        ' disconnects other sessions so the switch does not wait for them.
        msTemp = "ALTER DATABASE " & msDBName & " SET SINGLE_USER WITH ROLLBACK IMMEDIATE;"
        WriteText(msTemp, msFile, Nothing)
        msTemp = "GO "
        WriteText(msTemp, msFile, Nothing)

        msTemp = "DBCC CHECKDB ('" & Replace(psDBName, "'", "''") & "',  REPAIR_ALLOW_DATA_LOSS);"
        WriteText(msTemp, msFile, Nothing)
        msTemp = "GO "
        WriteText(msTemp, msFile, Nothing)

        ' Kept as its own batch after a GO, so osql still sends it when the repair batch reports
        ' an error.
        msTemp = "ALTER DATABASE " & msDBName & " SET MULTI_USER;"
        WriteText(msTemp, msFile, Nothing)
        msTemp = "GO "
        WriteText(msTemp, msFile, Nothing)


        msTemp = "@ECHO OFF"
        WriteText(msTemp, msBat, Nothing)

        msTemp = "CD . "
        WriteText(msTemp, msBat, Nothing)

        msTemp = "osql -E -i """ & msFile & """"
        WriteText(msTemp, msBat, Nothing)

        msTemp = "pause " & _T("作業完成", "")
        WriteText(msTemp, msBat, Nothing)

        '執行
        ShellAndWait(msBat, 1, 0)

        msRTN = True
ExitProc:
        On Error Resume Next
        RepairDB = msRTN
        Exit Function
ErrProc:
        Call ErrorProc("RepairDB")
        Resume ExitProc
        Resume Next
    End Function

    ''' <summary>
    ''' Detaches BK35MENU and BKSQL through a generated script run by osql, leaving their files on
    ''' disk; it is the reverse of AttachDB.
    ''' </summary>
    Private Function DetachDB() As Boolean
        On Error GoTo ErrProc
        Dim msRTN As Boolean = False
        Dim msBat As String = App.Path & "\DetachDB.bat"
        Dim msTemp As String
        Dim msFile As String = App.Path & "\DetachDB.sql"

        '開始轉入SQL
        If FileExists(msBat) Then
            Kill(msBat)
        End If

        If FileExists(msFile) Then
            Kill(msFile)
        End If


        msTemp = "exec sp_detach_db 'BK35MENU'"
        WriteText(msTemp, msFile, Nothing)
        msTemp = "GO "
        WriteText(msTemp, msFile, Nothing)

        msTemp = "exec sp_detach_db 'BKSQL'"
        WriteText(msTemp, msFile, Nothing)
        msTemp = "GO "
        WriteText(msTemp, msFile, Nothing)


        msTemp = "@ECHO OFF"
        WriteText(msTemp, msBat, Nothing)

        msTemp = "CD . "
        WriteText(msTemp, msBat, Nothing)

        ' The script name has no folder, as in AttachDB, so it is found in the batch's starting
        ' directory.
        msTemp = "osql -E -i DetachDB.sql"
        WriteText(msTemp, msBat, Nothing)

        msTemp = "pause " & _T("作業完成", "")
        WriteText(msTemp, msBat, Nothing)

        '執行
        ShellAndWait(msBat, 1, 0)

        msRTN = True
ExitProc:
        On Error Resume Next
        DetachDB = msRTN
        Exit Function
ErrProc:
        Call ErrorProc("DetachDB")
        Resume ExitProc
        Resume Next
    End Function

    ''' <summary>
    ''' Sums the sizes of the four database files in psSQLDataDir in megabytes and returns True only
    ''' if drive C: has at least that much free. Example: files of 800, 600, 50 and 50 MB total 1500
    ''' MB, so 1200 MB free fails and 2000 MB passes.
    ''' </summary>
    Private Function CheckWorkSpaceC(ByVal psSQLDataDir) As Boolean
        On Error GoTo ErrProc
        Dim msRTN As Boolean = False
        Dim dcTotal, dcFree As Decimal
        Dim dsMDF, dsMDGF, dsLDGF, dsLDF As Decimal

        Dim msFile, msTemp As String
        Dim drv() As DriveInfo
        Dim drvCur As DriveInfo

        ' Each file must exist; the first missing one is logged and ends the check with False, so
        ' the log names only that one.
        msFile = psSQLDataDir & "\BK35MENU.MDF"
        If FileExists(msFile) = False Then
            msTemp = _T("檔案沒找到:", "") & msFile
            txtP1.AppendText(msTemp & vbCrLf)

            GoTo ExitProc
        Else
            ' FileLen gives bytes; dividing twice by 1024 gives megabytes with a fraction, e.g.
            ' 5,242,880 bytes gives 5.
            dcTotal += (FileLen(msFile) / 1024 / 1024)
        End If

        msFile = psSQLDataDir & "\BKSQL.MDF"
        If FileExists(msFile) = False Then
            msTemp = _T("檔案沒找到:", "") & msFile
            txtP1.AppendText(msTemp & vbCrLf)

            GoTo ExitProc
        Else
            dcTotal += (FileLen(msFile) / 1024 / 1024)
        End If

        msFile = psSQLDataDir & "\BK35MENU.LDF"
        If FileExists(msFile) = False Then
            msTemp = _T("檔案沒找到:", "") & msFile
            txtP1.AppendText(msTemp & vbCrLf)

            GoTo ExitProc
        Else
            dcTotal += (FileLen(msFile) / 1024 / 1024)
        End If

        msFile = psSQLDataDir & "\BKSQL.LDF"
        If FileExists(msFile) = False Then
            msTemp = _T("檔案沒找到:", "") & msFile
            txtP1.AppendText(msTemp & vbCrLf)

            GoTo ExitProc
        Else
            dcTotal += (FileLen(msFile) / 1024 / 1024)
        End If
        msTemp = _T("DB檔案大小:", "") & CStr(RoundFS(dcTotal)) & "MB"
        txtP1.AppendText(msTemp & vbCrLf)

        '-------------------------------------------------
        drv = DriveInfo.GetDrives

        ' Option Compare Text lets c:\ match as well; if C: is not ready dcFree stays 0, so any
        ' non-empty set of files fails the test below.
        For Each drvCur In drv
            If drvCur.Name = "C:\" And drvCur.IsReady = True Then
                dcFree = drvCur.TotalFreeSpace / 1024 / 1024
                msTemp = _T("C:剩餘空間:", "") & CStr(RoundFS(dcFree)) & "MB"
                txtP1.AppendText(msTemp & vbCrLf)

            End If

        Next
        '-------------------------------------------------

        If dcTotal > dcFree Then
            msTemp = _T("C槽剩餘空間不足,無法複製舊SQL到C槽", "")
            txtP1.AppendText(msTemp & vbCrLf)

            GoTo ExitProc
        End If


        msRTN = True
ExitProc:
        On Error Resume Next
        CheckWorkSpaceC = msRTN
        Exit Function
ErrProc:
        Call ErrorProc("CheckWorkSpaceC")
        Resume ExitProc
        Resume Next
    End Function

    ''' <summary>
    ''' Returns True when a connection with the given string can be opened, and False after
    ''' ErrorProc reports the failure.
    ''' </summary>
    Private Function TestSQLConn(ByVal psCntStr) As Boolean
        On Error GoTo ErrProc
        Dim cnt As New SqlConnection(psCntStr)
        Dim msRTN As Boolean = False

        cnt.Open()

        DoEvents()
        cnt.Close()
        cnt.Dispose()
        ' Closing only returns the connection to the pool; clearing every pool drops the physical
        ' connections so none stays open to the server after the test.
        SqlConnection.ClearAllPools()
        msRTN = True

ExitProc:
        On Error Resume Next
        TestSQLConn = msRTN
        Exit Function
ErrProc:
        Call ErrorProc("TestSQLConn")
        Resume ExitProc
        Resume Next
        msRTN = True
        Return msRTN
    End Function

    ''' <summary>
    ''' Asks for a folder and passes it to RestoreDB, hiding cmdRecoverPOS while the work runs;
    ''' cancelling the dialog logs a message and stops.
    ''' </summary>
    Private Sub cmdRestoreDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRestoreDB.Click
        On Error GoTo ErrProc
        Dim msMSG, msFS As String

        msMSG = _T("開始作業", "")
        txtP1.AppendText(msMSG & vbCrLf)
        ' ExitProc shows the button again on every path, including cancel and error.
        cmdRecoverPOS.Visible = False
        ' DoEvents lets the log text and the hidden button repaint before the folder dialog opens.
        DoEvents()

        Dim Folder1 As FolderBrowserDialog = New FolderBrowserDialog
        Folder1.ShowNewFolderButton = True
        If (Folder1.ShowDialog() = DialogResult.OK) Then
            msFS = Folder1.SelectedPath
        Else
            msMSG = _T("沒選擇到目錄,取消作業", "")
            txtP1.AppendText(msMSG & vbCrLf)
            GoTo ExitProc
        End If

        RestoreDB(msFS)

        msMSG = _T("作業完成", "")
        frmMsg.ShowMsg(msMSG, "", False)

ExitProc:
        On Error Resume Next
        cmdRecoverPOS.Visible = True

        Exit Sub
ErrProc:
        ErrorProc("cmdRecoverFromDisklick")
        Resume ExitProc
        Resume Next
    End Sub

End Class
