''' <summary>
''' Checks FitsConnection, FitsData, FitsRS and the import LoadBK3DDfile directly against the BKSQL
''' database, with no forms. Each test first empties the tables it reads, restarting the identity
''' where RNo values are asserted, and reads the rows back through SQL with Column.
''' </summary>
Public Class DatabaseRuleTests
    Private Const BKSQL As String = "Provider=SQLOLEDB.1;Password=<password>;Persist Security Info=True;User ID=idsa;Initial Catalog=BKSQL;Data Source=(local)"

    <Fact>
    Public Sub ParametersAreInsertedOnceThenUpdatedAndReadInAnyCase()
        Run("BKSQL", "TRUNCATE xxPARAM")
        Dim lFC As New FitsConnection(BKSQL)
        Dim lsValue As String = ""

        ' The second call differs only in case, so it updates the existing row, which keeps the
        ' ParamID spelling of the first insert.
        Assert.True(lFC.SetParamValue("BakPath", "D:\BK35_SD"))
        Assert.True(lFC.SetParamValue("bakpath", "E:\Bak"))
        Assert.Equal({"BakPath E:\Bak"}, Column("BKSQL", "SELECT ParamID || ' ' || ParamValue FROM xxPARAM"))
        Assert.True(lFC.GetParamValue("BAKPATH", lsValue))
        Assert.Equal("E:\Bak", lsValue)

        ' A missing parameter gives False and clears the ByRef value to empty, while Param falls
        ' back to the default passed.
        Assert.False(lFC.GetParamValue("NoSuchParam", lsValue))
        Assert.Equal("", lsValue)
        Assert.Equal("dflt", lFC.Param("NoSuchParam", "dflt"))
    End Sub

    <Fact>
    Public Sub QuotDateQuotesADateAndGivesNullForAnythingElse()
        Dim lFC As New FitsConnection(BKSQL)
        ' Surrounding spaces are trimmed before the date is quoted; month 13 fails, giving the
        ' unquoted SQL null.
        Assert.Equal("'2024/03/05'", lFC.QuotDate(" 2024/03/05 "))
        Assert.Equal("null", lFC.QuotDate("2024/13/05"))
    End Sub

    <Fact>
    Public Sub AddNewInsertsTheTablesColumnsAndKeepsTheNewRNo()
        ' RESTART IDENTITY plus one seed row means the new row must take RNo 2.
        Run("BKSQL", "TRUNCATE InvE RESTART IDENTITY")
        Run("BKSQL", "INSERT INTO InvE (InvNo) VALUES (?)", "INV0")
        Dim lFC As New FitsConnection(BKSQL)
        Dim lData As New FitsData("InvE", lFC)
        lData.Item("InvNo") = "INV9"
        lData.Item("ListNo") = "3"
        lData.Item("LineText") = "O'Tea"
        ' A name with no matching column is expected to be left out of the insert rather than fail
        ' it.
        lData.Item("NoSuchColumn") = "x"

        Assert.True(lData.AddNew(lFC))
        Assert.Equal(2, lData.RNo)
        Assert.Equal(2, lFC.GetNewRNo())
        ' The apostrophe in O'Tea survives as text, and FileDate is filled though no value was
        ' given for it.
        Assert.Equal({"INV9 3 O'Tea set"}, Column("BKSQL", "SELECT InvNo || ' ' || ListNo || ' ' || LineText || ' ' || CASE WHEN FileDate IS NULL THEN '' ELSE 'set' END FROM InvE WHERE RNo = 2"))
    End Sub

    <Fact>
    Public Sub RecordsetsGiveNullsAsEmptyTextAndFormatNumbersAndDates()
        Run("BKSQL", "TRUNCATE Invoice")
        Run("BKSQL", "INSERT INTO Invoice (InvNo, InvAmt, InvDate, FileDate) VALUES (?, ?, ?, ?), (?, ?, NULL, NULL)", "INV1", 1050, #3/5/2024#, #3/5/2024 10:11:12 AM#, "INV2", 12.5)
        Dim lRS As FitsRS = New FitsConnection(BKSQL).Execute("SELECT InvNo, InvAmt, InvDate, FileDate, DelMark FROM Invoice ORDER BY RNo")

        Assert.Equal({FitsDataType.Text, FitsDataType.Numeric, FitsDataType.DateTime}, {lRS.DataType(0), lRS.DataType(1), lRS.DataType(2)})
        ' Values come back as text: 1050 stays 1050, a date gives 2024/03/05, a timestamp adds
        ' 10:11:12, and a NULL DelMark gives an empty string.
        Assert.Equal({"INV1", "1050", "2024/03/05", "2024/03/05 10:11:12", ""}, Enumerable.Range(0, 5).Select(Function(i) lRS(i)))
        lRS.MoveNext()
        ' 12.5 comes back with two decimals as 12.50, and the NULL dates as empty strings.
        Assert.Equal({"INV2", "12.50", "", "", ""}, Enumerable.Range(0, 5).Select(Function(i) lRS(i)))
        ' The column name matches regardless of case.
        Assert.Equal(2, lRS.IndexOf("invDATE"))
        ' Moving past the last of the two rows returns False and sets EOF.
        Assert.False(lRS.MoveNext())
        Assert.True(lRS.EOF)
    End Sub

    ''' <summary>An import file's text goes in as values: a quote stays in the text, an empty field is NULL.</summary>
    <Fact>
    Public Sub LoadBK3DDfileInsertsTheFilesFieldsAsValues()
        Run("BKSQL", "TRUNCATE xxPARAM")
        Dim lsFile As String = Path.Combine(Path.GetTempPath(), "DD20261217_01.txt")
        ' The first line names the table and the second the columns. Fields are wrapped in #, and
        ' the empty second field of the last line is expected to become NULL.
        File.WriteAllLines(lsFile, {"TABLECSV,xxPARAM", "ParamID,ParamValue", "#Buyer#,#O'Brien#", "#Empty#,"})
        ' LoadBK3DDfile works through goFC, so it is set here and closed in Finally even when the
        ' assertion fails.
        goFC = New FitsConnection(BKSQL)
        Dim liCount As Integer
        Try
            Assert.True(LoadBK3DDfile(lsFile, liCount))
        Finally
            goFC.Close()
            goFC = Nothing
        End Try
        Assert.Equal(2, liCount)
        Assert.Equal({"Buyer O'Brien", "Empty NULL"}, Column("BKSQL", "SELECT ParamID || ' ' || coalesce(ParamValue, 'NULL') FROM xxPARAM ORDER BY RNo"))
    End Sub
End Class
