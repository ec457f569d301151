''' <summary>The local shop databases (tests/run.sh starts them): rows are written through the ADODB stand-in with ? parameters.</summary>
Public Module Shop
    Public Function Run(ByVal psDB As String, ByVal psSQL As String, ByVal ParamArray pValues() As Object) As ADODB.Recordset
        Dim lCnt As New ADODB.Connection
        lCnt.Open("Provider=SQLOLEDB;User ID=idsa;Initial Catalog=" & psDB)
        Dim lCmd As New ADODB.Command With {.ActiveConnection = lCnt, .CommandText = psSQL}
        For Each lValue As Object In pValues
            lCmd.Parameters.Append(lCmd.CreateParameter(pValue:=lValue))
        Next
        Run = lCmd.Execute()
        lCnt.Close()
    End Function

    ''' <summary>The first column of every row, as text.</summary>
    Public Function Column(ByVal psDB As String, ByVal psSQL As String, ByVal ParamArray pValues() As Object) As String()
        Dim lRS As ADODB.Recordset = Run(psDB, psSQL, pValues)
        Dim lsValues As New List(Of String)
        While Not lRS.EOF
            lsValues.Add(lRS.Fields(0).Value & "")
            lRS.MoveNext()
        End While
        Return lsValues.ToArray()
    End Function
End Module
