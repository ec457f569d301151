' Stand-in for ComponentOne's C1DockingTab and C1DockingTabPage (C1.Win.C1Command), which are
' not to be had here: a WinForms TabControl whose pages can be hidden and shown again.
Namespace C1Command
    Public Enum TabStyleEnum
        [Default] = 0
    End Enum

    Public Enum VisualStyle
        Custom = 0
    End Enum

    Public Class C1DockingTab
        Inherits TabControl
        Implements ISupportInitialize

        Private ReadOnly _pages As New List(Of C1DockingTabPage)

        Public Event SelectedTabChanged As EventHandler

        ''' <summary>
        ''' These three are only stored and change nothing drawn here, whereas in C1DockingTab they
        ''' set the spacing between tabs, the tab shape and the visual style.
        ''' </summary>
        Public Property TabsSpacing As Integer
        Public Property TabStyle As TabStyleEnum
        Public Property VisualStyleBase As VisualStyle

        ''' <summary>Every page added, shown or hidden, in the order it was added.</summary>
        Public Shadows ReadOnly Property TabPages As List(Of C1DockingTabPage)
            Get
                Return _pages
            End Get
        End Property

        Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            Dim loPage As C1DockingTabPage = TryCast(e.Control, C1DockingTabPage)
            If loPage IsNot Nothing AndAlso Not _pages.Contains(loPage) Then _pages.Add(loPage)
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent SelectedTabChanged(Me, e)
        End Sub

        ''' <summary>Puts a page back among the visible tabs, before the visible pages that follow it.</summary>
        Friend Sub ShowPage(ByVal pPage As C1DockingTabPage)
            If MyBase.TabPages.Contains(pPage) Then Exit Sub
            Dim liAt As Integer = 0
            For Each loPage As C1DockingTabPage In _pages
                If loPage Is pPage Then Exit For
                If MyBase.TabPages.Contains(loPage) Then liAt += 1
            Next
            MyBase.TabPages.Insert(liAt, pPage)
        End Sub

        Friend Sub HidePage(ByVal pPage As C1DockingTabPage)
            MyBase.TabPages.Remove(pPage)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class C1DockingTabPage
        Inherits TabPage

        Private _tabVisible As Boolean = True
        Private _owner As C1DockingTab

        Public Property TabBackColor As Color

        Public Property CaptionText As String

        Public Property TabVisible As Boolean
            Get
                Return _tabVisible
            End Get
            Set(ByVal value As Boolean)
                _tabVisible = value
                If _owner Is Nothing Then _owner = TryCast(Parent, C1DockingTab)
                If _owner Is Nothing Then Exit Property
                If value Then _owner.ShowPage(Me) Else _owner.HidePage(Me)
            End Set
        End Property
    End Class
End Namespace
