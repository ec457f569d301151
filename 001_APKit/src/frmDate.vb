Option Compare Text
''' <summary>
''' A date picker. PickDate shows the calendar at psDate (today when it is not a date) and, on
''' OK, leaves the date in DatePicked as yyyy/MM/dd, the form of the date boxes.
''' </summary>
Public Class frmDate
    Private msDatePicked As String = ""

    Public ReadOnly Property DatePicked As String
        Get
            Return msDatePicked
        End Get
    End Property

    Public Function PickDate(ByVal psDate As String, ByVal psTitle As String) As Boolean
        calDate.SetDate(If(IsDate(psDate), CDate(psDate), Today))
        If psTitle <> "" Then Me.Text = psTitle

        If Me.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return False

        msDatePicked = Format(calDate.SelectionStart, "yyyy/MM/dd")
        Return True
    End Function
End Class
