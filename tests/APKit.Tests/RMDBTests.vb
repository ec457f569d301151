Public Class RMDBTests
    ''' <summary>RMDB reads its settings from the connection string through ParamList.</summary>
    <Fact>
    Public Sub TheConnectionStringGivesTheCommandWidthAndAMissingHostIsRefused()
        Dim lDB As New RMDB("cmdlens=9;HOST=;Password=x")
        Assert.Equal(9, lDB.CommandLens)
        Assert.False(lDB.Open())
        Assert.Equal("未設定主機IP", lDB.ErrorMessage)
    End Sub

    ''' <summary>FitsData takes a row of an RMDB reply through RMRST.</summary>
    <Fact>
    Public Sub AReplyRowFillsFitsDataByFieldName()
        Dim lRST As New RMRST("Code" & vbTab & "Dscp" & vbCrLf & "A01" & vbTab & "Tea" & vbCrLf & "A02" & vbTab & "Cake")
        Dim lData As New FitsData("xxCODE")
        lRST.MoveNext()
        Assert.True(lData.GetDataByRM(lRST))
        Assert.Equal("Cake", lData.Item("dscp"))
        Assert.Equal("A02", lRST("CODE"))

        lRST.MoveNext()
        Assert.False(lData.GetDataByRM(lRST))
    End Sub
End Class
