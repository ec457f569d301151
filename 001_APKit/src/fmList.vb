' Dialog that lists ID/host pairs read from ID.txt under App.Path and hands back the ID the user
' picks. The caller invokes ShowForm, which fills lvCust and blocks on ShowDialog; cmdOK_Click
' stores the selected row's first column in msID and hides the form, which ends ShowDialog so that
' ShowForm can copy msID into psID. Cancel empties msID first, while cmdEditID_Click hides the
' form and leaves msID as it was.
Option Compare Text
Option Explicit On
Option Strict On

Public Class fmList
    Dim msID As String

    Private Sub initForm()
        On Error GoTo ErrorHandler
        Dim sTmp As String = ""
        Dim sMsg As String = ""
        lvCust.View = View.Details
        lvCust.GridLines = True

ExitHandler:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("initForm")
        Resume ExitHandler
        Resume Next
    End Sub

    Public Sub ShowForm(ByRef psID As String)
        On Error GoTo ErrorHandler
        Dim sTmp As String = ""
        Dim sLine As String = ""
        Dim sAry() As String
        Dim sPath As String
        Dim sReader As System.IO.StreamReader

        lvCust.Items.Clear()

        Dim IDCol As ColumnHeader = New ColumnHeader()
        Dim ipCol As ColumnHeader = New ColumnHeader()
        IDCol.Width = 150
        ipCol.Width = 250
        IDCol.Text = _T("連線ID", "")
        ipCol.Text = _T("客戶主機", "")
        lvCust.Columns.Add(IDCol)
        lvCust.Columns.Add(ipCol)

        sPath = App.Path & "\ID.txt"
        sReader = New System.IO.StreamReader(sPath, System.Text.Encoding.Default)
        Do Until sReader.EndOfStream
            sLine = sReader.ReadLine
            ' Column 0 becomes the row text and column 1 the second column, and further fields are
            ' ignored; a line without a comma raises an out-of-range error that jumps to
            ' ErrorHandler, skipping ShowDialog and leaving psID unchanged.
            sAry = Split(sLine, ",")
            Dim lvi As New ListViewItem
            lvi.Text = sAry(0)
            lvi.SubItems.Add(sAry(1))
            lvCust.Items.Add(lvi)
        Loop
        sReader.Close()
        Me.ShowDialog()
        psID = msID
ExitHandler:
        On Error Resume Next
        ' On the error path the reader may still be open, so it is closed here; On Error Resume
        ' Next ignores a second Close after the normal path.
        If sReader IsNot Nothing Then sReader.Close()
        Exit Sub
ErrorHandler:
        ErrorProc("ShowForm")
        Resume ExitHandler
        Resume Next
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        On Error GoTo ErrorHandler
        Dim iIdx As Integer
        Dim iCnt As Integer
        Dim sMsg As String = ""
        Dim sID As String = ""

        iCnt = lvCust.SelectedIndices.Count
        If iCnt < 1 Then
            sMsg = _T("先選擇連線ID", "")
            MsgBox(sMsg)
            Exit Sub
        End If
        ' The first selected index picks the row whose ID is returned.
        iIdx = lvCust.SelectedIndices(0)

        sID = lvCust.Items(iIdx).Text
        msID = sID
        Me.Hide()
ExitHandler:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("cmdOK_Click")
        Resume ExitHandler
        Resume Next
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        msID = ""
        Me.Hide()
    End Sub

    Private Sub cmdEditID_Click(sender As Object, e As EventArgs) Handles cmdEditID.Click
        On Error GoTo ErrorHandler
        Dim sExe As String = ""
        Dim sPath As String = ""

        OpenTxtFile(App.Path & "\ID.txt")
        Me.Hide()
ExitHandler:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("cmdEditID_Click")
        Resume ExitHandler
        Resume Next
    End Sub
End Class
