''' <summary>The second tab's jobs, on an old disk laid out in a test folder.</summary>
Public Class RestoreTests
    Private Shared ReadOnly OldC As String = Path.Combine(Path.GetTempPath(), "apkit-old", "C")
    Private Shared ReadOnly OldD As String = Path.Combine(Path.GetTempPath(), "apkit-old", "D")

    ''' <summary>
    ''' The whole temporary tree is wiped so each test starts with an empty old disk, then C:\BK35
    ''' and D: are recreated. The lines passed in become Reg_POS01.txt, the Reg file the restore
    ''' jobs list.
    ''' </summary>
    Private Shared Sub LayOutOldDisk(ByVal ParamArray psRegLines() As String)
        If Directory.Exists(Path.GetDirectoryName(OldC)) Then Directory.Delete(Path.GetDirectoryName(OldC), True)
        Directory.CreateDirectory(Path.Combine(OldC, "BK35"))
        Directory.CreateDirectory(OldD)
        File.WriteAllLines(Path.Combine(OldC, "BK35", "Reg_POS01.txt"), psRegLines)
    End Sub

    <Fact>
    Public Sub RecoverPOSRestoresTheSettingsShowsTheDatabaseAndWarnsOfMissingPrinters()
        Run("BKSQL", "TRUNCATE xxPARAM, Invoice")
        Run("BKSQL", "INSERT INTO xxPARAM (ParamID, ParamValue) VALUES ('StoreID', 'S01')")
        ' This setting is absent from the Reg file. The restore must clear it, which is checked
        ' after the form closes.
        SaveSetting("BK35", "Old", "Key", "gone")
        ' The file mixes valid settings with a line outside the BK3/BK35/AP7 roots and a line with
        ' only three fields. The last check confirms the short line sets nothing.
        LayOutOldDisk("BK3,SYS,POSID,POS01", "BK3,SYS,InvE,N", "AP7,KP,CPrinter,NoSuchPrinter", "SYS,A,B,C", "BK3,ABC,Only3")
        Using lMain As New fmMain, lDialogs As New Dialogs
            lMain.Show()
            lMain.cboUsbDiskC.Text = OldC
            lMain.cboUsbDiskD.Text = OldD
            ' The answers run in order: confirm, pick the first Reg file, confirm again, then
            ' close three messages. Seen ends with the final "作業完成." text.
            lDialogs.Answer(Of frmSure)(Sub(f) f.cmdOK.PerformClick()) _
                    .Answer(Of frmSelect)(Sub(f)
                                              f.fgList.Row = 1
                                              f.cmdOK.PerformClick()
                                          End Sub) _
                    .Answer(Of frmSure)(Sub(f) f.cmdOK.PerformClick()) _
                    .Answer(Of frmMsg)(Sub(f) f.cmdExit.PerformClick()) _
                    .Answer(Of frmMsg)(Sub(f) f.cmdExit.PerformClick()) _
                    .Answer(Of frmMsg)(Sub(f) f.cmdExit.PerformClick())
            ' The job reads the process list, so the list is allowed to settle first, as
            ' WaitForSteadyProcesses explains.
            WaitForSteadyProcesses()
            Press(lMain.cmdRecoverPOS)

            Assert.Equal("作業完成.", lDialogs.Seen.Last())
            Assert.Contains("沒找到SQLData資料夾:", lMain.txtP1.Text)
            Assert.Contains("02. 本機設定還原完成", lMain.txtP1.Text)
            Assert.Contains("店代號: S01", lMain.txtP1.Text)
            Assert.Contains("03.原機不印發票", lMain.txtP1.Text)
            Assert.Contains("需要安裝出單機:NoSuchPrinter" & vbCrLf & "POS出單機檢查完成.", lMain.txtP1.Text)
            ' The form must be enabled again once the job finishes, or the user would be left with
            ' a locked window.
            Assert.True(lMain.Enabled)
        End Using
        Assert.Equal("POS01", GetSetting("BK3", "SYS", "POSID"))
        Assert.Equal("", GetSetting("BK35", "Old", "Key"))
        Assert.Equal("", GetSetting("BK3", "ABC", "Only3"))
    End Sub

    <Fact>
    Public Sub RecoverPOSRefusesWhileAPOSProgramRuns()
        Dim lsProgram As String = Path.Combine(Path.GetTempPath(), "AutoFits")
        ' A copy of sleep named AutoFits runs for 60 seconds as a running POS program that the job
        ' must notice by name.
        File.Copy("/bin/sleep", lsProgram, True)
        Using lPOS As Process = Process.Start(lsProgram, "60"), lMain As New fmMain, lDialogs As New Dialogs
            lMain.cboUsbDiskC.Text = OldC
            lDialogs.Answer(Of frmSure)(Sub(f) f.cmdOK.PerformClick()) _
                    .Answer(Of frmMsg)(Sub(f) f.cmdExit.PerformClick())
            WaitForSteadyProcesses()
            Press(lMain.cmdRecoverPOS)
            ' Killing the process and waiting for it to exit keeps it from outliving the test and
            ' upsetting later process-list reads.
            lPOS.Kill()
            lPOS.WaitForExit()

            Assert.Equal("請先關閉所有開啟程式,再進行作業", lDialogs.Seen.Last())
            Assert.Contains("請先關閉程式:AutoFits", lMain.txtP1.Text)
            ' No "01." step appears, because the job stopped before doing any restoring.
            Assert.DoesNotContain("01.", lMain.txtP1.Text)
        End Using
    End Sub

    ''' <summary>The e-invoice backup: InvData (BNo, POSID, QR, numbers), InvLast (next number), InvNoBE (batch and term).</summary>
    Private Shared Function LayOutInvEBackup(ByVal psTerm As String) As String
        ' The backup is laid out under the old D: so RestoreInvE_Reg can be pointed straight at
        ' it.
        Dim lsBackup As String = Path.Combine(OldD, "InvE")
        Directory.CreateDirectory(Path.Combine(lsBackup, "ADD"))
        File.WriteAllText(Path.Combine(lsBackup, "ADD", "AB00000009.xml"), "x")
        File.WriteAllLines(Path.Combine(lsBackup, "InvData.txt"), {"12345678,POS01,QRKEY,AB00000001,AB00000050,AB00000010,APPLY1,PWD"})
        File.WriteAllLines(Path.Combine(lsBackup, "InvLast.txt"), {"AB00000011"})
        ' The last field is the term. RestoreInvE_Reg compares it with the business day's month.
        File.WriteAllLines(Path.Combine(lsBackup, "InvNoBE.txt"), {"AB00000001,AB00000050,APPLY1,2026," & psTerm})
        Return lsBackup
    End Function

    <Fact>
    Public Sub TheInvoiceSettingsAreRestoredOnlyForTheCurrentTermAndTheOldFolderIsKept()
        LayOutOldDisk()
        ' The business day falls in the third month, outside term 01-02. The first call must
        ' refuse with a message and leave NextInvNo as "before".
        Dim lsBackup As String = LayOutInvEBackup("01-02")
        Dim lsInvE As String = Path.Combine(Path.GetDirectoryName(OldC), "New", "InvE")
        SaveSetting("BK3", "IP", "InvE_Dir", lsInvE)
        SaveSetting("BK3", "IP", "NextInvNo", "before")
        gOPDate = "2026/03/05"
        ' lsBNo is passed by reference and comes back as the tax ID from InvData.txt.
        Dim lsBNo As String = "XX"
        Using lDialogs As New Dialogs
            lDialogs.Answer(Of frmMsg)(Sub(f) f.cmdExit.PerformClick())
            Assert.False(RestoreInvE_Reg(lsBNo, "COM2", lsBackup))
            Assert.StartsWith("復原資料期別為:01-02" & vbCrLf & "系統營業日為:2026/03/05", lDialogs.Seen(0))
        End Using
        Assert.Equal("before", GetSetting("BK3", "IP", "NextInvNo"))

        ' Both the backup and the target are removed so the second call starts from a fresh layout
        ' with term 03-04.
        Directory.Delete(Path.Combine(OldD, "InvE"), True)
        Directory.Delete(lsInvE, True)
        lsBackup = LayOutInvEBackup("03-04")
        Directory.CreateDirectory(lsInvE)
        ' A file already in the target must survive in a renamed InvE_* folder beside it.
        File.WriteAllText(Path.Combine(lsInvE, "InvLast.txt"), "old")
        Assert.True(RestoreInvE_Reg(lsBNo, "COM2", lsBackup))

        Assert.Equal("12345678", lsBNo)
        ' The settings come from the backup: next number from InvLast, range from InvNoBE, the
        ' term, the tax ID, the port passed in, InvE turned on, and POSID from InvData.
        Assert.Equal({"AB00000011", "AB00000001", "AB00000050", "03-04", "12345678", "COM2", "Y", "POS01"},
                     {GetSetting("BK3", "IP", "NextInvNo"), GetSetting("BK3", "IP", "MinInvNo"), GetSetting("BK3", "IP", "MaxInvNo"),
                      GetSetting("BK3", "IP", "InvMonth"), GetSetting("BK3", "IP", "BNO"), GetSetting("BK3", "IP", "InvPrintPort"),
                      GetSetting("BK3", "SYS", "InvE"), GetSetting("AP7", "SYS", "POSID")})
        Assert.True(File.Exists(Path.Combine(lsInvE, "ADD", "AB00000009.xml")))
        Assert.True(File.Exists(Path.Combine(lsInvE, "InvData.txt")))
        Assert.Equal("old", File.ReadAllText(Path.Combine(Directory.GetDirectories(Path.GetDirectoryName(lsInvE), "InvE_*").Single(), "InvLast.txt")))
    End Sub

    <Fact>
    Public Sub ClearInvEEmptiesTheInvoiceSettings()
        SaveSetting("BK3", "IP", "NextInvNo", "AB00000011")
        SaveSetting("BK3", "SYS", "InvE", "Y")
        Using lMain As New fmMain, lDialogs As New Dialogs
            lDialogs.Answer(Of frmSure)(Sub(f) f.cmdOK.PerformClick()).Answer(Of frmMsg)(Sub(f) f.cmdExit.PerformClick())
            Press(lMain.cmdClearInvE)
            Assert.Equal("已清除電子發票設定", lDialogs.Seen.Last())
        End Using
        ' GetSetting returns its default "x" only for a missing key, so "" shows the keys were
        ' kept but emptied.
        Assert.Equal({"", ""}, {GetSetting("BK3", "IP", "NextInvNo", "x"), GetSetting("BK3", "SYS", "InvE", "x")})
    End Sub

    <Fact>
    Public Sub RestoredFoldersKeepTheOldTargetUnderATimeStampedName()
        LayOutOldDisk()
        Dim lsSource As String = Path.Combine(OldC, "KDS")
        Dim lsTarget As String = Path.Combine(OldD, "KDS")
        Directory.CreateDirectory(lsSource)
        Directory.CreateDirectory(lsTarget)
        File.WriteAllText(Path.Combine(lsSource, "kds.ini"), "new")
        File.WriteAllText(Path.Combine(lsTarget, "kds.ini"), "old")
        Using lMain As New fmMain
            Assert.True(lMain.RestorePath(lsSource, lsTarget))
            ' RestoreFile copies a single file into the folder it is given. A missing source
            ' returns False, as the next call checks.
            Assert.True(lMain.RestoreFile(Path.Combine(lsSource, "kds.ini"), Path.Combine(OldD, "DAT")))
            Assert.False(lMain.RestoreFile(Path.Combine(lsSource, "none.ini"), Path.Combine(OldD, "DAT")))
        End Using
        Assert.Equal("new", File.ReadAllText(Path.Combine(lsTarget, "kds.ini")))
        Assert.Equal("new", File.ReadAllText(Path.Combine(OldD, "DAT", "kds.ini")))
        Dim lsKept As String = Directory.GetDirectories(OldD, "KDS_*").Single()
        ' The old target is renamed with a 14-digit time stamp suffix.
        Assert.Matches("KDS_\d{14}$", lsKept)
        Assert.Equal("old", File.ReadAllText(Path.Combine(lsKept, "kds.ini")))
    End Sub

    <Fact>
    Public Sub TheDiskListsOfferTheReadyDrivesAndThePOSLogIsShown()
        LayOutOldDisk()
        File.WriteAllLines(Path.Combine(OldC, "BK35", "POS_Server.TXT"), {"POS01 192.168.1.10", "POS02 192.168.1.11"})
        Using lMain As New fmMain
            ' Raising the drop-down fills the list with drives. On Linux the root "/" is among
            ' them.
            Press(lMain.cboUsbDiskC, "OnDropDown")
            Assert.Contains("/", lMain.cboUsbDiskC.Items.Cast(Of String))

            lMain.cboUsbDiskC.Text = OldC
            Press(lMain.cmdViewPOStxt)
            ' The POS log's lines are appended to the output box as they stand.
            Assert.EndsWith("POS01 192.168.1.10" & vbCrLf & "POS02 192.168.1.11" & vbCrLf, lMain.txtP1.Text)
        End Using
    End Sub

    ''' <summary>cmdRestoreInvE: the port, the backup folder, then the tax ID compared with the shop database's InvHead1.</summary>
    <Fact>
    Public Sub RestoreInvEComparesTheRestoredTaxIDWithTheDatabase()
        LayOutOldDisk()
        Dim lsBackup As String = LayOutInvEBackup("03-04")
        SaveSetting("BK3", "IP", "InvE_Dir", Path.Combine(Path.GetDirectoryName(OldC), "New", "InvE"))
        gOPDate = "2026/03/05"
        Run("BKSQL", "TRUNCATE xxPARAM")
        ' The database's tax ID, 87654321, differs from the backup's 12345678, so the job must
        ' warn after restoring.
        Run("BKSQL", "INSERT INTO xxPARAM (ParamID, ParamValue) VALUES ('InvHead1', 'no:87654321')")
        Using lMain As New fmMain, lDialogs As New Dialogs
            lMain.Show()
            lDialogs.Answer(Of frmSure)(Sub(f) f.cmdOK.PerformClick()) _
                    .Answer(Of frmCombo)(Sub(f)
                                             ' Rows 1 to 3 are the blank choice, COM1 and COM2, so
                                             ' row 3 picks COM2, which is the port checked at the
                                             ' end.
                                             f.fgCode.Row = 3
                                             f.cmdOK.PerformClick()
                                         End Sub) _
                    .AnswerFolder(lsBackup) _
                    .Answer(Of frmSure)(Sub(f) f.cmdOK.PerformClick()) _
                    .Answer(Of frmANumKey)(Sub(f) f.cmdOK.PerformClick()) _
                    .Answer(Of frmMsg)(Sub(f) f.cmdExit.PerformClick())
            Press(lMain.cmdRestoreInvE)

            Assert.Equal("還原的資料統編為:12345678" & vbCrLf & "與參數檔設定不符合:87654321" & vbCrLf & ", 請檢查.", lDialogs.Seen.Last())
            Assert.True(lMain.Enabled)
        End Using
        ' The port setting was saved even though the tax ID check warned.
        Assert.Equal("COM2", GetSetting("BK3", "IP", "InvPrintPort"))
    End Sub

    <Fact>
    Public Sub RestoreRegLoadsThePickedRegFileAfterShowingItsAge()
        ' The Reg file sets POSID to POS07, which the last assertion reads back once the load
        ' succeeds.
        LayOutOldDisk("BK3,SYS,POSID,POS07")
        Using lMain As New fmMain, lDialogs As New Dialogs
            lDialogs.AnswerFile(Path.Combine(OldC, "BK35", "Reg_POS01.txt")).Answer(Of frmSure)(Sub(f) f.cmdOK.PerformClick())
            Press(lMain.cmdRestoreReg)
            ' The file was written moments ago, so its age shows as 0 days.
            Assert.EndsWith("修改日期: 0天前" & vbCrLf & "確定要使用此檔案復原嗎?", lDialogs.Seen(0))
            Assert.EndsWith("本機設定復原完成" & vbCrLf, lMain.txtP1.Text)
        End Using
        Assert.Equal("POS07", GetSetting("BK3", "SYS", "POSID"))
    End Sub

    ''' <summary>Found on the old disk's C:, whose D: has no BK35_SD folder, the workstation's Reg file is loaded and its database read.</summary>
    <Fact>
    Public Sub RecoverWSLoadsTheWorkstationsRegFileAndReadsTheHostsDatabase()
        Run("BKSQL", "TRUNCATE xxPARAM, Invoice")
        LayOutOldDisk()
        ' The workstation's Reg file is placed in C:\BK35_SD, which is where this job looks for it
        ' on the old disk.
        Directory.CreateDirectory(Path.Combine(OldC, "BK35_SD"))
        File.WriteAllLines(Path.Combine(OldC, "BK35_SD", "Reg_WS01.txt"), {"BK3,SYS,POSID,WS01", "BK3,SYS,InvE,N"})
        Using lMain As New fmMain, lDialogs As New Dialogs
            lMain.Show()
            lMain.cboUsbDiskC.Text = OldC
            lMain.cboUsbDiskD.Text = OldD
            ' The first dialog is frmANumKey and is accepted as shown. Seen(0) is therefore the
            ' first frmSure, which names the old workstation.
            lDialogs.Answer(Of frmANumKey)(Sub(f) f.cmdOK.PerformClick()) _
                    .Answer(Of frmSelect)(Sub(f)
                                              f.fgList.Row = 1
                                              f.cmdOK.PerformClick()
                                          End Sub) _
                    .Answer(Of frmSure)(Sub(f) f.cmdOK.PerformClick()) _
                    .Answer(Of frmSure)(Sub(f) f.cmdOK.PerformClick()) _
                    .Answer(Of frmMsg)(Sub(f) f.cmdExit.PerformClick()) _
                    .Answer(Of frmMsg)(Sub(f) f.cmdExit.PerformClick())
            WaitForSteadyProcesses()
            Press(lMain.cmdRecoverWS)

            Assert.EndsWith("原機電腦名稱:WS01" & vbCrLf & "確定轉入?", lDialogs.Seen(0))
            Assert.Contains("02. 本機設定還原完成", lMain.txtP1.Text)
            Assert.Contains("03. 請自行復原發票設定", lMain.txtP1.Text)
            Assert.Equal("作業完成.", lDialogs.Seen.Last())
            Assert.True(lMain.Enabled)
        End Using
        Assert.Equal("WS01", GetSetting("BK3", "SYS", "POSID"))
    End Sub

    ''' <summary>The database files are found and measured; the copy stops at the free space of C:, a drive this machine lacks.</summary>
    <Fact>
    Public Sub RestoreDBMeasuresTheDatabaseFilesBeforeTheCopy()
        LayOutOldDisk()
        Dim lsData As String = Path.Combine(OldC, "BK35", "SQLData")
        Directory.CreateDirectory(lsData)
        For Each lsName As String In {"BK35MENU.MDF", "BKSQL.MDF", "BK35MENU.LDF", "BKSQL.LDF"}
            ' Four files of 1 MiB each make the reported database size 4MB.
            File.WriteAllBytes(Path.Combine(lsData, lsName), New Byte(1024 * 1024 - 1) {})
        Next
        Using lMain As New fmMain, lDialogs As New Dialogs
            lDialogs.AnswerFolder(lsData).Answer(Of frmMsg)(Sub(f) f.cmdExit.PerformClick())
            Press(lMain.cmdRestoreDB)
            Assert.Contains("找到資料夾:" & lsData & vbCrLf & "DB檔案大小:4MB" & vbCrLf & "C槽剩餘空間不足,無法複製舊SQL到C槽", lMain.txtP1.Text)
        End Using
    End Sub

    <Fact>
    Public Sub CopyEXEFindsTheOldProgramFolderAndStopsWithoutTheNewOne()
        LayOutOldDisk()
        ' Only the old disk's EXE folder exists, so the job finds it and then stops for lack of
        ' the new machine's folder.
        Directory.CreateDirectory(Path.Combine(OldC, "BK35", "EXE"))
        Using lMain As New fmMain
            lMain.cboUsbDiskC.Text = OldC
            Press(lMain.cmdCopyEXE)
            Assert.EndsWith("沒有找到新POS機的C:\BK35\EXE" & vbCrLf, lMain.txtP1.Text)
        End Using
    End Sub
End Class
