''' <summary>
''' Drives fmMain's maintenance buttons, and one of its private methods, against seeded databases,
''' then checks the text, messages and files the jobs leave behind. Each test truncates the tables
''' it touches before seeding, so counts and RNo order start from a known state. Dialog answers are
''' queued with Answer before the button is pressed, and Seen is expected to list the messages
''' shown, in order. The invoice tests share SeedInvoices for their rows and InvTxtFolder for a
''' fresh output folder, and check the exported files once fmMain is disposed.
''' </summary>
Public Class DatabaseJobTests
    <Fact>
    Public Sub FixOPDateFillsTheMissingOPDateOfRowsBeforeTheCurrentOne()
        Run("BKSQL", "TRUNCATE xxPARAM, OrderH, OrderI, Invoice, OCheck")
        Run("BKSQL", "INSERT INTO xxPARAM (ParamID, ParamValue) VALUES (?, ?)", "opdate", "2024/03/10")
        ' Against opdate 2024/03/10, C1 (dated the 9th) is expected to get its OPDate. C2 (dated
        ' the 10th, the current day) and the row with an empty CheckNo are expected to stay
        ' without one, which gives OrderH its count of 1.
        Run("BKSQL", "INSERT INTO OrderH (CheckNo, OrderDate) VALUES (?, ?), (?, ?), (?, ?)", "C1", #3/9/2024#, "C2", #3/10/2024#, "", #3/1/2024#)
        Run("BKSQL", "INSERT INTO OrderI (RefCheckNo, OrderDate) VALUES (?, ?)", "C1", #3/9/2024#)
        ' Invoice C1 already has OPDate 2024/03/08 and keeps it; only C3, whose OPDate is NULL, is
        ' filled, from its InvDate 2024/03/02.
        Run("BKSQL", "INSERT INTO Invoice (CheckNo, InvDate, OPDate) VALUES (?, ?, ?), (?, ?, NULL)", "C1", #3/9/2024#, #3/8/2024#, "C3", #3/2/2024#)

        Using lMain As New fmMain
            Press(lMain.cmdFixOPdate)
            ' OCheck was truncated and given no rows, so its count is 0.
            Assert.Contains("OrderH修正筆數: 1" & vbCrLf & "OrderI修正筆數: 1" & vbCrLf & "Invoice修正筆數: 1" & vbCrLf & "OCheck修正筆數: 0", lMain.txtP2.Text)
        End Using
        ' RNo follows insertion order, and coalesce turns a NULL OPDate into an empty string,
        ' giving "C2 " and " " for the rows left untouched.
        Assert.Equal({"C1 2024/03/09", "C2 ", " "}, Column("BKSQL", "SELECT CheckNo || ' ' || coalesce(to_char(OPDate, 'YYYY/MM/DD'), '') FROM OrderH ORDER BY RNo"))
        Assert.Equal({"2024/03/08", "2024/03/02"}, Column("BKSQL", "SELECT to_char(OPDate, 'YYYY/MM/DD') FROM Invoice ORDER BY RNo"))
    End Sub

    ''' <summary>
    ''' Two invoices in the date range: INV1's stored tax (50 of 1050) is right, INV2's (0 of 100,
    ''' with a buyer ID) is not and INV2 is void; INV0 lies before the range.
    ''' </summary>
    Private Shared Sub SeedInvoices(ByVal psDB As String)
        Run(psDB, "TRUNCATE Invoice, InvE")
        ' DelMark X makes INV2 the void invoice, and its UpdDate supplies the void file's date and
        ' time; FileDate supplies the time written in each invoice file.
        Run(psDB, "INSERT INTO Invoice (InvNo, InvDate, CheckNo, BNo, InvAmt, OPDate, DelMark, FileDate, UpdDate) VALUES " &
                  "(?, ?, ?, ?, ?, ?, ?, ?, ?), (?, ?, ?, ?, ?, ?, ?, ?, ?), (?, ?, ?, ?, ?, ?, ?, ?, ?)",
            "INV0", #3/1/2024#, "C0", "", 10, #3/1/2024#, "", #3/1/2024 9:00:00 AM#, DBNull.Value,
            "INV1", #3/5/2024#, "C1", "12345678", 1050, #3/5/2024#, "", #3/5/2024 10:11:12 AM#, DBNull.Value,
            "INV2", #3/6/2024#, "C2", "12345678", 100, #3/6/2024#, "X", #3/6/2024 8:00:00 AM#, #3/7/2024 1:02:03 PM#)
        ' Each invoice in range gets a Random line, an InvPreTaxAmt line and one Item line; INV0
        ' has only a Random line, and no file is expected for it.
        Run(psDB, "INSERT INTO InvE (InvNo, ListNo, LineType, LineText) VALUES " &
                  "(?, 0, 'Random', '1234'), (?, 0, 'InvPreTaxAmt', '1000'), (?, 1, 'Item', 'Tea:1:1050:'), " &
                  "(?, 0, 'Random', '5678'), (?, 0, 'InvPreTaxAmt', '100'), (?, 1, 'Item', 'Cake:1:100:'), (?, 0, 'Random', '0000')",
            "INV1", "INV1", "INV1", "INV2", "INV2", "INV2", "INV0")
    End Sub

    Private Shared Function InvTxtFolder() As String
        ' The folder is named from today's date, as the job's message reports it; deleting it
        ' first keeps files of an earlier run out of the ReadAllLines and File.Exists checks.
        Dim lsPath As String = Path.Combine(App.Path, "InvTXT_" & Format(Now, "yyyyMMdd"))
        If Directory.Exists(lsPath) Then Directory.Delete(lsPath, True)
        Return lsPath
    End Function

    <Fact>
    Public Sub TaxFixListsTheWrongInvoicesAndWritesTheInvoiceAndVoidFiles()
        SeedInvoices("BKSQL")
        Dim lsPath As String = InvTxtFolder()
        Using lMain As New fmMain, lDialogs As New Dialogs
            lMain.txtDateB.Text = "2024/03/02"
            lMain.txtDateE.Text = "2024/03/31"
            ' Answers are queued before Press because the dialogs open during the press; the job
            ' is expected to show its summary message and then StartDoc.
            lDialogs.Answer(Of frmMsg)(Sub(f) f.cmdExit.PerformClick()).AnswerMsgBox()
            Press(lMain.cmdFix200804)
            ' The range 2024/03/02 to 2024/03/31 holds INV1 and INV2 (INV0's 03/01 falls before
            ' it), so 2 invoices are processed and only INV2, whose stored tax is wrong, is fixed.
            Assert.Equal({"處理發票筆數:2, 修正筆數:1" & vbCrLf & "轉出資料夾:" & App.Path & "\InvTXT_" & Format(Now, "yyyyMMdd"), "StartDoc"}, lDialogs.Seen)
        End Using

        ' InvNoList holds only the invoices that were fixed, so INV1 is absent.
        Assert.Equal({"INV2"}, File.ReadAllLines(Path.Combine(lsPath, "InvNoList.TXT")))
        ' INV1's fields are date, FileDate's time, CheckNo, buyer ID, random 1234, pre-tax 1000,
        ' tax 50 and total 1050; since 1000 × 1.05 = 1050, the stored split stands.
        Assert.Equal({"2024/03/05,10:11:12,C1,12345678,,,1234,1000,50,1050,,,,0"}, File.ReadAllLines(Path.Combine(lsPath, "INV1.txt")))
        ' INV2's total 100 with a buyer ID is split afresh: 100 / 1.05 ≈ 95.24 gives pre-tax 95
        ' and tax 5 in place of the stored 100 and 0. Only the first line is checked because item
        ' lines follow.
        Assert.Equal("2024/03/06,08:00:00,C2,12345678,,,5678,95,5,100,,,,0", File.ReadAllLines(Path.Combine(lsPath, "INV2.txt"))(0))
        ' The void record holds InvDate, then UpdDate split into 2024/03/07 and 13:02:03, then the
        ' buyer ID.
        Assert.Equal({"2024/03/06,2024/03/07,13:02:03,12345678"}, File.ReadAllLines(Path.Combine(lsPath, "Void", "INV2.txt")))
        Assert.False(File.Exists(Path.Combine(lsPath, "INV0.txt")))
    End Sub

    <Fact>
    Public Sub FiboFixReadsTheFiboDatabaseAndWritesTheItemLines()
        ' The rows go into FIBO while BKSQL's copies are emptied, so any output must have been
        ' read from FIBO.
        SeedInvoices("FIBO")
        Run("BKSQL", "TRUNCATE Invoice, InvE")
        Dim lsPath As String = InvTxtFolder()
        Using lMain As New fmMain, lDialogs As New Dialogs
            lMain.txtDateB.Text = "2024/03/02"
            lMain.txtDateE.Text = "2024/03/31"
            ' With chkFixOnly set, only the invoice that needed a fix gets a file, which is why
            ' INV1.txt must be absent.
            lMain.chkFixOnly.Checked = True
            lDialogs.Answer(Of frmMsg)(Sub(f) f.cmdExit.PerformClick()).AnswerMsgBox()
            Press(lMain.cmdFixInvE_FIBO)
            ' This only checks that the processed count 2 appears somewhere in the first message.
            Assert.Contains("2", lDialogs.Seen(0))
        End Using

        Assert.Equal({"INV2"}, File.ReadAllLines(Path.Combine(lsPath, "InvNoList.TXT")))
        Assert.False(File.Exists(Path.Combine(lsPath, "INV1.txt")))
        ' Here the whole file is checked: the corrected header line, then the Item line's text as
        ' stored in InvE.
        Assert.Equal({"2024/03/06,08:00:00,C2,12345678,,,5678,95,5,100,,,,0", "Cake:1:100:"}, File.ReadAllLines(Path.Combine(lsPath, "INV2.txt")))
    End Sub

    <Fact>
    Public Sub CheckDBTestsTheConnectionToThePickedDatabase()
        Using lMain As New fmMain, lDialogs As New Dialogs
            lDialogs.Answer(Of frmCombo)(Sub(f)
                                             ' Row 5 of the pick list is expected to be FIBO, the
                                             ' name the first message reports.
                                             f.fgCode.Row = 5
                                             f.cmdOK.PerformClick()
                                         End Sub) _
                    .Answer(Of frmMsg)(Sub(f) f.cmdExit.PerformClick()) _
                    .Answer(Of frmMsg)(Sub(f) f.cmdExit.PerformClick())
            ' Two frmMsg answers were queued, one for the ADO test message and one for the
            ' FitsConnection test message.
            Press(lMain.cmdCheckDB)
            Assert.Equal({"ADO資料庫連線測試OK:FIBO", "FitsConnection連線測試OK."}, lDialogs.Seen)
        End Using
    End Sub

    ''' <summary>lblTitle_Click's steps (its handler runs only under a debugger): SQL Server's getNoNext procedure.</summary>
    <Fact>
    Public Sub TheNextNumberComesFromTheNumberProcedure()
        ' Emptying xxNO makes the MPX counter start at 1.
        Run("BKSQL", "TRUNCATE xxNO")
        Dim lsCnt As String = "Provider=SQLOLEDB;data source=(local);initial catalog=BKSQL;User ID=sa;Password=;"
        Dim loCnt As ADODB.Connection = Nothing
        Dim lnNo As Integer, lsNo As String = ""
        Assert.True(bmADODB.ConnectADO(lsCnt, loCnt, 7))
        bmADODB.SetDBType(lsCnt)
        Assert.True(bmADODB.GetNextXXNo("MPX", "20240301", lnNo, lsNo, loCnt))
        ' The number comes back both as an integer and as key, hyphen and three digits: 1 gives
        ' 20240301-001.
        Assert.Equal({1, "20240301-001"}, New Object() {lnNo, lsNo})

        Dim loFC As New FitsConnection(lsCnt)
        ' FitsConnection reads the same xxNO counter as bmADODB, so its call continues at 2.
        Assert.True(loFC.GetNextXXNo("MPX", "20240301", lnNo, lsNo))
        Assert.Equal({2, "20240301-002"}, New Object() {lnNo, lsNo})
    End Sub

    ''' <summary>The database step of the restore jobs: the POS's last invoice and tax ID shown, BakPath written on yes.</summary>
    <Fact>
    Public Sub RestoreShowsTheLastInvoiceOfThePOSAndKeepsTheBackupPathOnYes()
        Run("BKSQL", "TRUNCATE xxPARAM, Invoice")
        Run("BKSQL", "INSERT INTO xxPARAM (ParamID, ParamValue) VALUES ('StoreID', ?), ('InvHead1', ?), ('BakPath', ?)", "S01", "No:12345678", "E:\Bak")
        ' POS01's last invoice is AB00000002; AB00000003 is later but belongs to POS02, so it must
        ' not be picked.
        Run("BKSQL", "INSERT INTO Invoice (InvNo, InvDate, POSID, FileDate) VALUES (?, ?, ?, ?), (?, ?, ?, ?), (?, ?, ?, ?)",
            "AB00000001", #3/1/2024#, "POS01", #3/1/2024 9:00:00 AM#, "AB00000002", #3/2/2024#, "POS01", #3/2/2024 9:00:00 AM#,
            "AB00000003", #3/3/2024#, "POS02", #3/3/2024 9:00:00 AM#)
        Using lMain As New fmMain, lDialogs As New Dialogs
            ' MethodBase.Invoke copies ByRef results back into this array, which is how the
            ' outputs are read after the call.
            Dim lsArgs As Object() = {"(local)", "POS01", "", "", ""}
            ' cmdOK on frmSure is the yes answer that lets the backup path be written.
            lDialogs.Answer(Of frmSure)(Sub(f) f.cmdOK.PerformClick())
            Assert.True(CBool(GetType(fmMain).GetMethod("CheckDBInfo", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(lMain, lsArgs)))

            ' InvHead1's "No:12345678" yields the tax ID 12345678 without its prefix.
            Assert.Equal({"(local)", "POS01", "E:\Bak", "AB00000002", "12345678"}, lsArgs)
            Assert.Contains("店代號: S01" & vbCrLf & "店家統編: 12345678" & vbCrLf & "備份目錄: E:\Bak", lMain.txtP1.Text)
            Assert.Contains("最後開出發票號碼:AB00000002", lDialogs.Seen(0))
        End Using
        ' After the yes answer, BakPath no longer holds E:\Bak but D:\BK35_SD.
        Assert.Equal({"D:\BK35_SD"}, Column("BKSQL", "SELECT ParamValue FROM xxPARAM WHERE ParamID = ?", "BakPath"))
    End Sub
End Class
