''' <summary>發票稅額修正重轉(NT): cmdFixInvE_RPSC rebuilds the InvE lines of the invoices in the date range.</summary>
Public Class InvoiceRebuildTests
    ''' <summary>
    ''' Path of the check file that the job reads to learn which invoices to rebuild. Seed rewrites
    ''' it, and one test rewrites it again with a different amount.
    ''' </summary>
    Private Shared ReadOnly CheckFile As String = Path.Combine(App.Path, "TALBEMEX_ChkInv.txt")

    ''' <summary>INV5 (bill C5: 2 tea at 30, 1 NT cake at 50, invoice 100) is listed in the check file; INV6 is not.</summary>
    Private Shared Sub Seed(ByVal psCustApp As String, ByVal pnDiscount As Decimal)
        ' Emptying every table the job reads lets each test start from the same rows. Later
        ' inserts can then use fixed keys without clashing.
        Run("BKSQL", "TRUNCATE xxPARAM, xxCODE, Invoice, InvE, OCheck, OrderI")
        Run("BKSQL", "INSERT INTO xxPARAM (ParamID, ParamValue) VALUES ('CustApp', ?)", psCustApp)
        Run("BKSQL", "INSERT INTO xxCODE (CodeType, Code, Dscp) VALUES ('KPType', 'K1', ?)", "飲料")
        ' Two invoices share the business day and the POS. Only INV5 carries the bill C5 that has
        ' order lines, and only INV5 appears in the check file, so INV6 must produce no output.
        Run("BKSQL", "INSERT INTO Invoice (InvNo, InvDate, CheckNo, POSID, StoreID, BNo, InvAmt, OPDate, FileDate) VALUES " &
                     "(?, ?, ?, 'POS01', 'S01', '', ?, ?, ?), (?, ?, ?, 'POS01', 'S01', '', ?, ?, ?)",
            "INV5", #3/5/2024#, "C5", 100, #3/5/2024#, #3/5/2024 10:00:00 AM#, "INV6", #3/5/2024#, "C6", 10, #3/5/2024#, #3/5/2024 11:00:00 AM#)
        ' The bill's Discount comes from the caller. The TALBEMEX test passes 30, which comes back
        ' as a -30 member adjustment line.
        Run("BKSQL", "INSERT INTO OCheck (CheckNo, PayType, Discount) VALUES ('C5', '', ?)", pnDiscount)
        ' Tea uses kitchen type K1, which xxCODE names; Cake uses K2, which has no xxCODE row. Tea
        ' is taxed and Cake is NT, so items sum to 110 against an invoice of 100.
        Run("BKSQL", "INSERT INTO OrderI (OrderPID, ListNo, RefCheckNo, RefKPType, ItemName, ItemType, Price, Qty, Amt) VALUES " &
                     "('P1', 1, 'C5', 'K1', ?, '', 30, 2, 60), ('P1', 2, 'C5', 'K2', ?, 'NT', 50, 1, 50)", "Tea", "Cake")
        ' Only INV5 is listed, with amount 100, so the result message counts one invoice.
        File.WriteAllLines(CheckFile, {"No,InvNo,Date,Time,Amt", "1,INV5,2024/03/05,10:00,100"})
    End Sub

    ''' <summary>
    ''' Shows the main form, fills the third tab's date range, presses the rebuild button, and
    ''' returns the lines of INV5's text file. The caller then checks the InvE rows separately.
    ''' </summary>
    Private Shared Function RunJob() As List(Of String)
        Dim lsPath As String = Path.Combine(App.Path, "InvTXT_" & Format(Now, "yyyyMMdd"))
        ' Deleting the day's output folder first ensures any file read afterwards was written by
        ' this run.
        If Directory.Exists(lsPath) Then Directory.Delete(lsPath, True)
        Using lMain As New fmMain, lDialogs As New Dialogs
            lMain.Show()
            lMain.TabPage.SelectedIndex = 2
            lMain.txtDateB.Text = "2024/03/01"
            lMain.txtDateE.Text = "2024/03/31"
            Dim lbHidden As Boolean
            ' The frmMsg answer runs while the job's closing message is up. At that moment it
            ' records whether the button is hidden, then closes the message. The MsgBox answer
            ' queued after it must also be used, or Dispose fails the test.
            lDialogs.Answer(Of frmMsg)(Sub(f)
                                           lbHidden = Not lMain.cmdFixInvE_RPSC.Visible
                                           f.cmdExit.PerformClick()
                                       End Sub).AnswerMsgBox()
            Press(lMain.cmdFixInvE_RPSC)

            Assert.True(lbHidden)
            Assert.True(lMain.cmdFixInvE_RPSC.Visible)
            ' Seen(0) is the frmMsg text, giving the processed and fixed counts and the output
            ' folder.
            Assert.Equal("處理發票筆數:1, 修正筆數:1" & vbCrLf & "轉出資料夾:" & App.Path & "\InvTXT_" & Format(Now, "yyyyMMdd"), lDialogs.Seen(0))
        End Using
        ' INV6 is absent from the check file, so it gets no text file even though it falls in the
        ' date range.
        Assert.False(File.Exists(Path.Combine(lsPath, "INV6.txt")))
        Return File.ReadAllLines(Path.Combine(lsPath, "INV5.txt")).ToList()
    End Function

    Private Shared Function Lines() As String()
        ' The Random line is left out because its text changes on every run; the first test checks
        ' only its shape. Rows come out ordered by ListNo, with header lines at ListNo 0.
        Return Column("BKSQL", "SELECT ListNo || ' ' || coalesce(LineType, '') || ' ' || LineText FROM InvE WHERE InvNo = 'INV5' AND LineType <> 'Random' ORDER BY ListNo, RNo")
    End Function

    <Fact>
    Public Sub TheButtonRebuildsTheItemLinesWithTheDiscountTakenFromTheTaxedPart()
        Seed("", 0)
        Run("BKSQL", "UPDATE Invoice SET InvAmt = 100")

        Dim lsFile As List(Of String) = RunJob()

        ' Worked figures: items sum to 60 + 50 = 110 against an invoice of 100, so a -10 discount
        ' line is added. It is taken from the taxed part, giving a pre-tax amount of 60 - 10 = 50,
        ' with NTAmt 50 for the cake.
        Assert.Equal({"0 CheckNo C5", "0 PayType ", "0 InvPayType 1", "0 InvAmt 100", "0 InvPreTaxAmt 50", "0 NTAmt 50",
                      "1  Tea:2:30: :60", "2  Cake:1:50:NT:50", "3  折扣:1:-10:  :-10"}, Lines())
        Assert.Matches("^\d{4}$", Column("BKSQL", "SELECT LineText FROM InvE WHERE LineType = 'Random'")(0))
        Assert.Equal({"Tea:2:30: :60", "Cake:1:50:NT:50", "折扣:1:-10:  :-10"}, lsFile.Skip(1))
        Assert.StartsWith("2024/03/05,10:00:00,C5,,,,", lsFile(0))
    End Sub

    <Fact>
    Public Sub AnInvoiceWithABuyerIDTakesPreTaxPricesAndAShortfallBecomesASaleLine()
        Seed("", 0)
        Run("BKSQL", "UPDATE Invoice SET InvAmt = 126, BNo = '12345678'")
        Run("BKSQL", "UPDATE OrderI SET Price = 21, Amt = 42 WHERE ItemName = 'Tea'")
        ' These stale InvE rows, including an extra line at ListNo 7, must be replaced. None of
        ' them appear in the expected lines.
        Run("BKSQL", "INSERT INTO InvE (InvNo, ListNo, LineType, LineText) VALUES ('INV5', 0, 'InvPreTaxAmt', '1'), ('INV5', 0, 'NTAmt', '1'), ('INV5', 7, '', 'old')")
        File.WriteAllLines(CheckFile, {"No,InvNo,Date,Time,Amt", "1,INV5,2024/03/05,10:00,126"})

        RunJob()

        ' The expected figures fit a 5% tax on buyer-ID invoices. The taxed part is 126 - 50 = 76,
        ' and 76 / 1.05 gives 72.381, shown as 72. Tea's 42 becomes 40 (price 20), so the
        ' remaining 72.381 - 40 = 32.381 becomes a sale line.
        Assert.Equal({"0 InvPreTaxAmt 72", "0 NTAmt 50", "1  Tea:2:20: :42", "2  Cake:1:50:NT:50", "3  銷售:1:32.381:  :32.381"}, Lines())
    End Sub

    <Fact>
    Public Sub ForTALBEMEXEveryLineIsTaxFreeUnderItsKitchenNameWithTheMemberDiscount()
        Seed("TALBEMEX", 30)

        RunJob()

        ' All lines are NT, and Tea takes its kitchen type's name from xxCODE. Worked figures: 60
        ' + 50 - 30 = 80 against an invoice of 100, so a 20 line makes up the shortfall.
        Assert.Equal({"0 CheckNo C5", "0 PayType ", "0 InvPayType 1", "0 InvAmt 100", "0 InvPreTaxAmt 100", "0 NTAmt 100",
                      "1  飲料:2:30:NT:60", "2  Cake:1:50:NT:50", "3  會員調價:1:-30:NT:-30", "4  副食品:1:20:NT:20"}, Lines())
    End Sub
End Class
