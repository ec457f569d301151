' An application exception that carries only a message string as its reason.
Option Compare Text

Class CommException
    Inherits ApplicationException
    Public Sub New(ByVal Reason As String)
        MyBase.New(Reason)
    End Sub
End Class
