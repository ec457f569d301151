''' <summary>
''' Answers the program's modal dialogs as a user would: each answer waits until its dialog is
''' shown, then acts on it (picks a row, types, presses a button), in the order given. The text
''' of each frmMsg and frmSure shown, and the title of each MsgBox, is kept in Seen.
''' </summary>
Public Class Dialogs
    Implements IDisposable

    Private ReadOnly _answers As New Queue(Of KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form)))
    Private WithEvents _timer As New Timer With {.Interval = 50, .Enabled = True}
    Public ReadOnly Seen As New List(Of String)
    Public ReadOnly Unexpected As New List(Of String)

    Public Function Answer(Of T As Form)(ByVal pAction As Action(Of T)) As Dialogs
        Return Answer(Function(f) TypeOf f Is T, Sub(f) pAction(CType(f, T)))
    End Function

    ''' <summary>A MsgBox, such as ErrorProc's error box, answered with OK.</summary>
    Public Function AnswerMsgBox() As Dialogs
        Return Answer(Function(f) f.GetType().Name = "MessageBoxForm", Sub(f) f.DialogResult = DialogResult.OK)
    End Function

    ''' <summary>A folder dialog (Mono's FolderBrowserDialog form): the folder is taken as picked and OK given.</summary>
    Public Function AnswerFolder(ByVal psFolder As String) As Dialogs
        Return Answer(Function(f) f.GetType().Name = "DialogForm", Sub(f)
                                                                       Dim lDialog As Object = f.GetType().GetField("owner", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f)
                                                                       lDialog.GetType().GetField("selectedPath", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(lDialog, psFolder)
                                                                       f.DialogResult = DialogResult.OK
                                                                   End Sub)
    End Function

    ''' <summary>A file dialog (Mono's OpenFileDialog form): the file name is typed and Open pressed.</summary>
    Public Function AnswerFile(ByVal psFile As String) As Dialogs
        Return Answer(Function(f) f.GetType().Name = "DialogForm", Sub(f)
                                                                       Dim lDialog As Object = f.GetType().GetField("owner", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f)
                                                                       CType(GetType(FileDialog).GetField("fileNameComboBox", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(lDialog), ComboBox).Text = psFile
                                                                       CType(f.AcceptButton, Button).PerformClick()
                                                                   End Sub)
    End Function

    Private Function Answer(ByVal pIs As Func(Of Form, Boolean), ByVal pAction As Action(Of Form)) As Dialogs
        _answers.Enqueue(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(pIs, pAction))
        _timer.Start()
        Return Me
    End Function

    Private Sub Tick(sender As Object, e As EventArgs) Handles _timer.Tick
        Dim lForm As Form = Nothing
        If _answers.Count > 0 Then lForm = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso _answers.Peek().Key(f))
        If lForm Is Nothing Then
            ' An error box no answer waits for is closed and kept, so the test fails rather than hangs.
            Dim lBox As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso f.GetType().Name = "MessageBoxForm")
            If lBox IsNot Nothing Then
                Unexpected.Add(lBox.Text)
                lBox.BeginInvoke(New Action(Sub() lBox.DialogResult = DialogResult.OK))
            End If
            Exit Sub
        End If
        Dim lNext = _answers.Peek()
        _answers.Dequeue()
        If TypeOf lForm Is frmMsg Then Seen.Add(CType(lForm, frmMsg).txtMsg.Text)
        If TypeOf lForm Is frmSure Then Seen.Add(CType(lForm, frmSure).txtMsg.Text)
        If lForm.GetType().Name = "MessageBoxForm" Then Seen.Add(lForm.Text)
        ' Acts after this tick returns, so a dialog that the action opens is answered too.
        lForm.BeginInvoke(lNext.Value, lForm)
    End Sub

    ''' <summary>Every answer given was used, and no error box came unasked.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
        Assert.Empty(_answers)
        Assert.Empty(Unexpected)
    End Sub
End Class

Public Module UserActions
    ''' <summary>
    ''' IsProcessRunning stops with an error box when a process exits while it reads the process list
    ''' (the database backend of a connection an earlier test left to the collector, say): the jobs
    ''' that use it are started once such connections are collected and the list holds still.
    ''' </summary>
    Public Sub WaitForSteadyProcesses()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        Dim liLast As Integer() = {}
        For liTry As Integer = 1 To 50
            Dim liNow As Integer() = Process.GetProcesses().Select(Function(p) p.Id).OrderBy(Function(i) i).ToArray()
            If liNow.SequenceEqual(liLast) Then Exit Sub
            liLast = liNow
            Threading.Thread.Sleep(200)
        Next
    End Sub

    ''' <summary>Raises a control's event as a user's click (or double-click) does, on whatever tab it stands.</summary>
    Public Sub Press(ByVal pControl As Control, Optional ByVal psRaise As String = "OnClick")
        pControl.GetType().GetMethod(psRaise, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(pControl, {EventArgs.Empty})
    End Sub
End Module
