' Stand-in for ComponentOne's C1SizerLight (C1.Win.C1Sizer), which is not to be had here.
' The real component scales a form's controls as the form is resized; this one only holds the
' settings the forms give it, so the forms lay out as designed.
Namespace C1Sizer
    Public Class C1SizerLight
        Inherits Component
        Implements ISupportInitialize

        Public Property Enabled As Boolean = True
        Public Property ResizeFonts As Boolean = True

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        Public Sub SetAutoResize(ByVal pControl As Control, ByVal pbAutoResize As Boolean)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
