' A reusable modal yes/no message box: each public function fills txtMsg, the caption and the
' button labels, shows the form with ShowDialog and turns the dialog result into a Boolean. Sure
' always shows both buttons, while the two ShowMsg overloads can hide cmdOK and then count any
' close as True.
Option Compare Text
Imports System.Windows.Forms

Public Class frmSure

    Public Function Sure(ByVal psMsg As String, Optional ByVal psTitle As String = "", Optional ByVal psOKButtonText As String = "", Optional ByVal psCancelButtonText As String = "") As Boolean
        txtMsg.Text = psMsg
        If psTitle = "" Then
            Me.Text = _T("訊息視窗")
        Else
            Me.Text = psTitle
        End If
        ' ShowMsg can hide cmdOK, so it is made visible again in case the same instance is reused.
        cmdOK.Visible = True

        If psOKButtonText = "" Then
            cmdOK.Text = _T("是")
        Else
            cmdOK.Text = psOKButtonText
        End If
        If psCancelButtonText = "" Then
            cmdExit.Text = _T("否")
        Else
            cmdExit.Text = psCancelButtonText
        End If

        ' Only an OK result gives True; closing any other way, such as with cmdExit or the close
        ' box, gives False.
        If Me.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Return True
        End If
        Return False
    End Function

    Public Function ShowMsg(ByVal psMsg As String, Optional ByVal psTitle As String = "", Optional ByVal pbReturn As Boolean = True) As Boolean
        txtMsg.Text = psMsg
        If psTitle = "" Then
            Me.Text = _T("訊息視窗")
        Else
            Me.Text = psTitle
        End If
        cmdOK.Text = _T("是")
        cmdExit.Text = _T("否")

        ' With pbReturn False only cmdExit is shown and focused, so the box just acknowledges a
        ' message.
        cmdOK.Visible = pbReturn
        If pbReturn Then
            cmdOK.Select()
        Else
            cmdExit.Select()
        End If

        If Me.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Return True
        Else
            ' When cmdOK was hidden, any close counts as True.
            If pbReturn = False Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Function ShowMsg(ByVal psMsg As String, ByVal psTitle As String, ByVal psReturn As String, Optional ByVal psButtonOKTitle As String = "", Optional ByVal psButtonCancelTitle As String = "") As Boolean
        txtMsg.Text = psMsg
        Me.Text = psTitle
        If UCase$(psReturn) = "Y" Then
            cmdOK.Visible = True
        Else
            cmdOK.Visible = False
        End If
        cmdOK.Text = _T("是")
        cmdExit.Text = _T("否")

        If psButtonOKTitle <> "" Then
            cmdOK.Text = psButtonOKTitle
        End If
        If psButtonCancelTitle <> "" Then
            cmdExit.Text = psButtonCancelTitle
        End If

        If Me.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Return True
        Else
            If UCase$(psReturn) <> "Y" Then
                Return True
            End If
        End If
        Return False
    End Function

    Private Sub fmMsg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error Resume Next
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
    End Sub

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
    End Sub

    Public Sub New()
        InitializeComponent()
        initForm()
    End Sub
    Public Sub initForm()
        ' Any error from CCenterForm is logged by ErrorSave, then control returns to L0 and
        ' leaves, so a failure to center never stops construction.
        On Error GoTo L1
        CCenterForm(Me)
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorSave("frmSure.initForm", "")
        GoTo L0
        Resume Next
    End Sub
End Class
