''' <summary>The first tab's jobs: they run to the Windows program they start, a stand-in here (stubs/host on PATH).</summary>
Public Class SystemJobTests
    Private Const BKSQL As String = "Provider=SQLOLEDB.1;User ID=idsa;Initial Catalog=BKSQL;Data Source=(local)"

    ''' <summary>The vendor's server address the jobs read points at this machine.</summary>
    Public Sub New()
        ' xUnit builds a new instance for each test, so every test below starts with this setting
        ' in place.
        APKit.My.Settings("ServerIP") = "127.0.0.1"
    End Sub
    ''' <summary>
    ''' The environment variable overrides the log path. The fixed path is used only when the
    ''' variable is unset.
    ''' </summary>
    Private Shared ReadOnly HostLog As String = If(Environment.GetEnvironmentVariable("APKIT_HOST_LOG"), "/tmp/apkit-host.log")

    ''' <summary>
    ''' Opens a FitsConnection to BKSQL on the local server and returns whether it opened. Close is
    ''' called in both outcomes, so repeated polling does not leave connections behind.
    ''' </summary>
    Private Shared Function ServerUp() As Boolean
        Dim lFC As New FitsConnection(BKSQL)
        ServerUp = lFC.IsOpen
        lFC.Close()
    End Function

    ''' <summary>
    ''' Polls every 200 ms until the server state equals pbUp, for at most 20 seconds. On timeout it
    ''' returns silently, so callers must assert the state themselves.
    ''' </summary>
    Private Shared Sub WaitFor(ByVal pbUp As Boolean)
        Dim lStop As Date = Now.AddSeconds(20)
        While ServerUp() <> pbUp AndAlso Now < lStop
            Threading.Thread.Sleep(200)
        End While
    End Sub

    <Fact>
    Public Sub StopAndStartSQLStopAndStartTheDatabaseService()
        Using lMain As New fmMain
            ' Stop runs before Start, so the start step is checked from a server that is down. The
            ' test ends with the server up again.
            Press(lMain.cmdStopSQL)
            WaitFor(False)
            Assert.False(ServerUp())

            Press(lMain.cmdStartSQL)
            WaitFor(True)
            Assert.True(ServerUp())
        End Using
    End Sub

    <Fact>
    Public Sub TheWindowsToolsAreStarted()
        ' Deleting the log first means only lines written after these three presses are counted.
        File.Delete(HostLog)
        Using lMain As New fmMain
            Press(lMain.cmdSQLmangr)
            Press(lMain.cmdTaskMgr)
            Press(lMain.cmdDiskMgmt)
        End Using
        ' The tools are started without waiting, so the test polls for up to 10 seconds until the
        ' log exists and holds at least three lines.
        Dim lStop As Date = Now.AddSeconds(10)
        While (Not File.Exists(HostLog) OrElse File.ReadAllLines(HostLog).Length < 3) AndAlso Now < lStop
            Threading.Thread.Sleep(100)
        End While
        ' Only the first space-separated word of each line, the program name, is compared. Sorting
        ' with an ordinal comparer removes any dependence on the order in which the three launches
        ' logged.
        Assert.Equal({"diskmgmt.msc", "sqlmangr", "taskmgr.exe"}, File.ReadAllLines(HostLog).Select(Function(l) l.Split(" "c)(0)).OrderBy(Function(n) n, StringComparer.Ordinal))
    End Sub

    ''' <summary>No handler opens a URL here: the job ends in that call, which reports the failure.</summary>
    <Fact>
    Public Sub InstallJREOpensTheDownloadPage()
        Using lMain As New fmMain, lDialogs As New Dialogs
            lDialogs.AnswerMsgBox()
            Press(lMain.cmdInstallJRE)
            ' Seen holding a single entry shows that exactly one message box appeared during the
            ' job.
            Assert.Equal({"cmdInstallJRE_Click"}, lDialogs.Seen)
        End Using
    End Sub

    Private Shared Function Script(ByVal psName As String) As String()
        Return File.ReadAllLines(Path.Combine(App.Path, psName))
    End Function

    <Fact>
    Public Sub TheDatabaseJobsWriteTheirScriptsForThePickedDatabase()
        Using lMain As New fmMain, lDialogs As New Dialogs
            ' The chained answers must follow the order in which the four jobs below open their
            ' dialogs, so reordering the presses or the answers feeds a reply to the wrong job.
            lDialogs.Answer(Of frmCombo)(Sub(f)
                                             f.fgCode.Row = 2
                                             f.cmdOK.PerformClick()
                                         End Sub) _
                    .Answer(Of frmMsg)(Sub(f) f.cmdExit.PerformClick()) _
                    .Answer(Of frmMsg)(Sub(f) f.cmdExit.PerformClick()) _
                    .Answer(Of frmCombo)(Sub(f)
                                             f.fgCode.Row = 1
                                             f.cmdOK.PerformClick()
                                         End Sub) _
                    .Answer(Of frmSure)(Sub(f) f.cmdOK.PerformClick())
            Press(lMain.cmdCheckDB)
            Press(lMain.cmdRepairDB)
            Press(lMain.cmdAttachDB)
            ' The detach job checks which programs are running (see
            ' DetachIsRefusedWhileAPOSProgramRuns), so processes left by the attach job are
            ' allowed to settle first.
            WaitForSteadyProcesses()
            Press(lMain.cmdDetachDB)
        End Using
        Assert.Equal({"USE master; ", "GO ", "DBCC CHECKDB ('BK35MENU');", "GO "}, Script("CheckDB.sql"))
        Assert.Contains("osql -E -i """ & App.Path & "\CheckDB.sql""", Script("CheckDB.bat"))
        Assert.Contains("osql -E -i """ & App.Path & "\RepairDB.sql""", Script("RepairDB.bat"))
        ' Only the lines naming BKSQL are compared, so other lines of the script do not affect the
        ' result. The double space inside CHECKDB is part of the expected text.
        Assert.Equal({"ALTER DATABASE [BKSQL] SET SINGLE_USER WITH ROLLBACK IMMEDIATE;", "DBCC CHECKDB ('BKSQL',  REPAIR_ALLOW_DATA_LOSS);", "ALTER DATABASE [BKSQL] SET MULTI_USER;"},
                     Script("RepairDB.sql").Where(Function(l) l.Contains("BKSQL")))
        Assert.Equal({"exec sp_attach_db 'BK35MENU', 'C:\BK35\SQLDATA\BK35MENU.mdf', 'C:\BK35\SQLDATA\BK35MENU.ldf'", "exec sp_attach_db 'BKSQL', 'C:\BK35\SQLDATA\BKSQL.mdf', 'C:\BK35\SQLDATA\BKSQL.ldf'"},
                     Script("AttachDB.sql").Where(Function(l) l.Contains("sp_attach_db")))
        Assert.Equal({"exec sp_detach_db 'BK35MENU'", "GO ", "exec sp_detach_db 'BKSQL'", "GO "}, Script("DetachDB.sql"))
    End Sub

    <Fact>
    Public Sub ShellAndWaitRunsAProgramWhosePathHoldsASpace()
        ' The folder name contains a space, so the program path only runs if it reaches the
        ' process intact. /bin/true exits at once with success.
        Dim lsProgram As String = Path.Combine(Path.GetTempPath(), "apkit space", "true")
        Directory.CreateDirectory(Path.GetDirectoryName(lsProgram))
        File.Copy("/bin/true", lsProgram, True)
        Assert.True(ShellAndWait(lsProgram, 0, 5))
    End Sub

    <Fact>
    Public Sub DetachIsRefusedWhileAPOSProgramRuns()
        ' Removing any earlier script lets the final assert show that the refused detach wrote
        ' none.
        File.Delete(Path.Combine(App.Path, "DetachDB.sql"))
        ' The copy is named BKClient, so the sleeping process carries the program name the detach
        ' job looks for. The argument 60 keeps it alive during the press.
        Dim lsProgram As String = Path.Combine(Path.GetTempPath(), "BKClient")
        File.Copy("/bin/sleep", lsProgram, True)
        Using lPOS As Process = Process.Start(lsProgram, "60"), lMain As New fmMain, lDialogs As New Dialogs
            lDialogs.Answer(Of frmMsg)(Sub(f) f.cmdExit.PerformClick())
            WaitForSteadyProcesses()
            Press(lMain.cmdDetachDB)
            ' The process is killed and awaited so it does not outlive the test.
            lPOS.Kill()
            lPOS.WaitForExit()
            Assert.Equal("請先關閉程式:BKClient" & vbCrLf, lMain.txtP0.Text)
        End Using
        Assert.False(File.Exists(Path.Combine(App.Path, "DetachDB.sql")))
    End Sub

    ''' <summary>The backup folder is made beside the program; the copy stops at C:\BK35\SQLData, a drive this machine lacks.</summary>
    <Fact>
    Public Sub BackupSQLDataMakesTheBackupFolderBeforeCopying()
        Using lMain As New fmMain, lDialogs As New Dialogs
            lDialogs.Answer(Of frmSure)(Sub(f) f.cmdExit.PerformClick()) _
                    .Answer(Of frmSure)(Sub(f) f.cmdOK.PerformClick()) _
                    .AnswerMsgBox()
            Press(lMain.cmdBackupSQLData)
            ' Substring(6) drops the six-character label before the path on the last matching
            ' line.
            Dim lsDir As String = lMain.txtP0.Lines.Last(Function(l) l.StartsWith("備份資料夾:")).Substring(6)
            ' The folder name must end in SQLData_ followed by an eight-digit and a six-digit
            ' stamp.
            Assert.Matches("SQLData_\d{8}_\d{6}$", lsDir)
            Assert.True(Directory.Exists(lsDir))
            Assert.Equal("cmdBackupSQLData_Click", lDialogs.Seen.Last())
        End Using
    End Sub

    ''' <summary>The clean database files come from SQLData beside the program; the copy stops at C:\BK35\SQLData.</summary>
    <Fact>
    Public Sub InitSQLDataNeedsTheCleanDatabaseFilesBesideTheProgram()
        Dim lsClean As String = Path.Combine(App.Path, "SQLData")
        ' With the clean folder gone, the first press takes the missing-files path, which is
        ' answered by frmMsg. Creating the folder afterwards lets the second press reach the
        ' confirmation.
        If Directory.Exists(lsClean) Then Directory.Delete(lsClean, True)
        Using lMain As New fmMain, lDialogs As New Dialogs
            lDialogs.Answer(Of frmMsg)(Sub(f) f.cmdExit.PerformClick())
            Press(lMain.cmdInitSQLData)

            Directory.CreateDirectory(lsClean)
            lDialogs.Answer(Of frmSure)(Sub(f) f.cmdOK.PerformClick()).AnswerMsgBox()
            Press(lMain.cmdInitSQLData)
            ' Seen records both dialog texts and the final message box in the order they appeared.
            Assert.Equal({"沒找到SQLData的安裝檔", "本作業會將BK35\SQLData下的資料庫清空重置" & vbCrLf & "(需先將資料庫卸載)" & vbCrLf & "確定要執行嗎?", "cmdInitSQLData_Click"}, lDialogs.Seen)
        End Using
    End Sub
End Class
