Option Compare Text
Public Class frmMsg

    ''' <summary>
    ''' Number of one-second timer ticks to allow before Timer1_Tick hides the form; it is set by
    ''' ShowGO and the timed ShowMsg and ShowMsgLF calls, and reset to 0 by the boolean ShowMsg.
    ''' </summary>
    Dim miWaitTime As Integer = 0
    ''' <summary>
    ''' Ticks counted since the current message was shown; every show method resets it to 0 so an
    ''' earlier countdown does not carry over.
    ''' </summary>
    Dim miTick As Integer = 0

#Region "顯示訊息 ShowGO"
    ''' <summary>
    ''' Shows the message without blocking (Show, not ShowDialog), so the caller continues at once
    ''' while Timer1 hides the form after piWaitTime ticks.
    ''' </summary>
    Public Sub ShowGO(ByVal psMsg As String, Optional ByVal psTitle As String = "", Optional ByVal piWaitTime As Integer = 7)
        '----- 顯示訊息 -----
        'psMsg: 訊息字串
        'psTitle: 視窗TITLE
        'piWaitTime: 等待關閉時間
        On Error GoTo ErrShow
        '-----
        Dim sProg As String = ""
        Dim sDate As String = ""
        '-----
        txtMsg.Text = psMsg         '將訊息放入控制項
        '   '將視窗標題
        If psTitle = "" Then            '未指定標題
            Me.Text = _T("訊息視窗", "")
        Else
            Me.Text = psTitle
        End If
        cmdOK.Visible = False
        miTick = 0             '結束計數
        miWaitTime = piWaitTime
        ' Timer1 is turned on without checking piWaitTime, so a wait of 0 still hides the form on
        ' the first tick, about one second later.
        Timer1.Interval = 1000
        Timer1.Enabled = True
        Me.Show()               '秀出表單
        '-----
ErrLayer:
        On Error Resume Next
        Exit Sub
' The normal path falls through to ErrLayer and exits; a runtime error comes here, is passed to
' ErrorProc, and Resume clears it before the shared exit.
ErrShow:
        Call ErrorProc("ShowGO")
        Resume ErrLayer
    End Sub
#End Region

#Region "顯示確定訊息 Sure "
    ''' <summary>
    ''' Asks a yes/no question modally and returns True only when ShowDialog reports
    ''' DialogResult.OK; any other way of closing, such as cmdExit hiding the form, gives False.
    ''' </summary>
    Public Function Sure(ByVal psMsg As String, Optional ByVal psTitle As String = "", Optional ByVal psOKButtonText As String = "", Optional ByVal psCancelButtonText As String = "") As Boolean
        txtMsg.Text = psMsg         '將訊息放入控制項
        If psTitle = "" Then            '未指定標題
            Me.Text = _T("訊息視窗", "")
        Else
            Me.Text = psTitle
        End If
        cmdOK.Visible = True
        If psOKButtonText = "" Then
            cmdOK.Text = _T("確定", "")
        Else
            cmdOK.Text = psOKButtonText
        End If
        If psCancelButtonText = "" Then
            cmdExit.Text = _T("取消", "")
        Else
            cmdExit.Text = psCancelButtonText
        End If

        ' The form may still be open modelessly from ShowGO, and ShowDialog cannot be called on a
        ' form that is already visible, so it is hidden first.
        If Me.Visible Then
            Me.Hide()
        End If
        ' Stops any countdown left by ShowGO so the question is not closed before the user
        ' answers.
        Timer1.Enabled = False
        If Me.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Sure = True
        Else
            Sure = False
        End If

    End Function
#End Region

#Region "顯示訊息 ShowMsg"
    ''' <summary>
    ''' Returns True if the dialog ends with OK, or whenever pbReturn is False; it returns False
    ''' only when the OK button was shown but the dialog closed another way.
    ''' </summary>
    Public Function ShowMsg(ByVal psMsg As String, Optional ByVal psTitle As String = "", Optional ByVal pbReturn As Boolean = False) As Boolean
        '----- 顯示訊息 -----
        'psMsg: 輸入的訊息(視窗訊息
        'psTitle: 視窗Title(若不指定,自動選定
        'pbReturn: 是否需要任何按鈕回傳(若不指定為 0 : 不需要;1,則需要)
        On Error GoTo ErrShow
        Dim sProg As String = ""        '程式段
        Dim sDate As String = ""        '發生時間
        ShowMsg = False
        If Me.Visible Then
            Me.Hide()
        End If
        '   '將訊息放入控制項
        txtMsg.Text = psMsg
        '   '將視窗標題
        If psTitle = "" Then
            Me.Text = _T("訊息視窗", "")
        Else
            Me.Text = psTitle
        End If
        ' The OK button is shown only when the caller wants a choice back; otherwise the user
        ' closes the form with cmdExit or by clicking the text.
        cmdOK.Visible = pbReturn    '依是
        miTick = 0             '結束計數
        miWaitTime = 0
        Timer1.Enabled = False

        If Me.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ShowMsg = True
            Exit Function
        End If
        Timer1.Enabled = False
        If pbReturn = False Then
            ShowMsg = True
            Exit Function
        End If
        Exit Function
        '-----
ErrLayer:
        On Error Resume Next
        Exit Function
ErrShow:
        Call ErrorSave("ShowMsg", "")
        Resume ErrLayer
    End Function
#End Region

#Region "顯示訊息 ShowMsgLF (大字型)"
    Public Sub ShowMsgLF(ByVal psMsg As String, ByVal piTimeOut As Integer, Optional ByVal pbMustWait As Boolean = False)
        '----- 顯示訊息 -----
        'psMsg: 訊息字串
        'piTimeOUt: 設定結束秒數(0表不自動結束
        'pbMustWait:必須待piTimeOut時間結束才能使用控制項
        On Error GoTo ErrShow
        '-----
        Dim sProg As String = ""
        Dim sDate As String = ""
        ' The large font is set on the form's text box and is never restored, so later messages on
        ' the same instance also use it.
        txtMsg.Font = New Font("新細明體", 28, FontStyle.Bold)
        txtMsg.Text = psMsg
        cmdOK.Visible = False
        miTick = 0             '結束計數
        miWaitTime = piTimeOut
        Timer1.Interval = 1000
        ' A timeout of 0 leaves the timer off, so the dialog stays open until the user closes it.
        Timer1.Enabled = (piTimeOut > 0)

        ' Hiding cmdExit stops the user from closing the dialog early; ErrLayer shows it again
        ' after the dialog returns.
        If pbMustWait = True Then
            cmdExit.Visible = False
        End If
        Me.ShowDialog()               '秀出表單

        '-----
ErrLayer:
        ' Both the normal and the error path reach this point, so the Exit button is always shown
        ' again and the timer is always stopped before returning.
        On Error Resume Next
        cmdExit.Visible = True
        Timer1.Enabled = False
        Exit Sub
ErrShow:
        Call ErrorProc("ShowMsgLF")
        Resume ErrLayer
    End Sub
#End Region

#Region "顯示訊息 ShowMsg"
    ''' <summary>
    ''' This is the same as ShowMsgLF but keeps the current font and title, and returns True once
    ''' the dialog has closed without an error.
    ''' </summary>
    Public Function ShowMsg(ByVal psMsg As String, ByVal piTimeOut As Integer, Optional ByVal pbMustWait As Boolean = False) As Boolean
        '----- 顯示訊息 -----
        'psMsg: 訊息字串
        'piTimeOUt: 設定結束秒數(0表不自動結束
        'pbMustWait:必須待piTimeOut時間結束才能使用控制項
        On Error GoTo ErrShow
        '-----
        Dim sProg As String = ""
        Dim sDate As String = ""
        ShowMsg = False
        txtMsg.Text = psMsg
        cmdOK.Visible = False
        miTick = 0             '結束計數
        miWaitTime = piTimeOut
        Timer1.Interval = 1000
        Timer1.Enabled = (piTimeOut > 0)

        If pbMustWait = True Then
            cmdExit.Visible = False
        End If
        Me.ShowDialog()               '秀出表單
        ShowMsg = True
        '-----
ErrLayer:
        On Error Resume Next
        cmdExit.Visible = True
        Timer1.Enabled = False
        Exit Function
ErrShow:
        Call ErrorProc("ShowMsg")
        Resume ErrLayer
    End Function
#End Region

#Region "顯示訊息 ShowMsg"
    Public Function ShowMsg(ByVal psMsg As String, ByVal psTitle As String, ByVal psReturn As String) As Boolean
        txtMsg.Text = psMsg '將訊息放入控制項
        Me.Text = psTitle   '將視窗標題

        ' The flag is compared case-insensitively, so "y" and "Y" both show the OK button.
        If UCase(psReturn) = "Y" Then
            cmdOK.Visible = True      '秀出確定鈕
        Else
            cmdOK.Visible = False
        End If
        '-----
        If Me.Visible Then
            Me.Hide()
        End If
        Timer1.Enabled = False
        If Me.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ShowMsg = True
            Exit Function
        End If
        ' Without an OK button there is no choice to report, so any close counts as success; with
        ' one, only OK returns True.
        If UCase(psReturn) <> "Y" Then
            ShowMsg = True
            Exit Function
        End If
        '-----
        ShowMsg = False
    End Function
#End Region

#Region "視窗Event"
    Private Sub fmMsg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error Resume Next
        ' TopMost keeps the message above the caller's other windows.
        Me.TopMost = True
    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
    End Sub
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        On Error Resume Next
        ' Hiding a form that was opened with ShowDialog ends the modal call, which returns a
        ' result other than OK.
        Me.Hide()
    End Sub
    Private Sub txtMsg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMsg.Click
        On Error Resume Next
        cmdExit.Focus()             '將焦點移到離開按鈕
        ' When no OK button is shown, a click on the text acts as a close, and focus moves to
        ' cmdExit first.
        If cmdOK.Visible = False Then
            Me.Hide()                       '隱藏本視窗
        End If
    End Sub
    Private Sub txtMsg_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMsg.TextChanged
    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        miTick = miTick + 1
        ' The check uses "greater than", so with miWaitTime = 7 ticks 1 to 7 pass and the form
        ' hides on tick 8, about eight seconds after it appears.
        If miTick > miWaitTime Then
            Me.Hide()
        End If
    End Sub
#End Region

#Region "視窗初值 initForm"
    Public Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        Call initForm()
    End Sub

    ''' <summary>
    ''' initForm is called from New after InitializeComponent, because the controls must exist
    ''' before the form is passed to CCenterForm; any error is logged through ErrorSave.
    ''' </summary>
    Public Sub initForm()
        On Error GoTo ErrInit
        CCenterForm(Me)
ErrLayer:
        On Error Resume Next
        Exit Sub
ErrInit:
        ErrorSave("frmMsg.initForm", "")
        GoTo ErrLayer
    End Sub
#End Region

End Class
