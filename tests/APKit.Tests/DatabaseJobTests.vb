Public Class DatabaseJobTests
    <Fact>
    Public Sub FixOPDateFillsTheMissingOPDateOfRowsBeforeTheCurrentOne()
        Run("BKSQL", "TRUNCATE xxPARAM, OrderH, OrderI, Invoice, OCheck")
        Run("BKSQL", "INSERT INTO xxPARAM (ParamID, ParamValue) VALUES (?, ?)", "opdate", "2024/03/10")
        Run("BKSQL", "INSERT INTO OrderH (CheckNo, OrderDate) VALUES (?, ?), (?, ?), (?, ?)", "C1", #3/9/2024#, "C2", #3/10/2024#, "", #3/1/2024#)
        Run("BKSQL", "INSERT INTO OrderI (RefCheckNo, OrderDate) VALUES (?, ?)", "C1", #3/9/2024#)
        Run("BKSQL", "INSERT INTO Invoice (CheckNo, InvDate, OPDate) VALUES (?, ?, ?), (?, ?, NULL)", "C1", #3/9/2024#, #3/8/2024#, "C3", #3/2/2024#)

        Using lMain As New fmMain
            Press(lMain.cmdFixOPdate)
            Assert.Contains("OrderH修正筆數: 1" & vbCrLf & "OrderI修正筆數: 1" & vbCrLf & "Invoice修正筆數: 1" & vbCrLf & "OCheck修正筆數: 0", lMain.txtP2.Text)
        End Using
        Assert.Equal({"C1 2024/03/09", "C2 ", " "}, Column("BKSQL", "SELECT CheckNo || ' ' || coalesce(to_char(OPDate, 'YYYY/MM/DD'), '') FROM OrderH ORDER BY RNo"))
        Assert.Equal({"2024/03/08", "2024/03/02"}, Column("BKSQL", "SELECT to_char(OPDate, 'YYYY/MM/DD') FROM Invoice ORDER BY RNo"))
    End Sub
End Class
