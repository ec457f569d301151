Option Compare Text
''' <summary>
''' The settings of a connection string such as "host=1.2.3.4;Port=3501;Password=x". Keys are
''' read in any case; a key that is not there reads as "".
''' </summary>
Public Class ParamList
    Private ReadOnly _params As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal psConnectionString As String)
        For Each lsPair As String In psConnectionString.Split(";"c)
            Dim liAt As Integer = lsPair.IndexOf("="c)
            If liAt > 0 Then _params(lsPair.Substring(0, liAt).Trim) = lsPair.Substring(liAt + 1).Trim
        Next
    End Sub

    Default Public ReadOnly Property Item(ByVal psKey As String) As String
        Get
            Dim lsValue As String = ""
            _params.TryGetValue(psKey, lsValue)
            Return lsValue
        End Get
    End Property
End Class
