' Modal on-screen keyboard that edits a single text box and hands the result back to the caller.
' Digit, letter and symbol buttons all route through KeyIn, which appends one character within the
' box's MaxLength, while Back and Clear trim or empty the text. ShowInput, ShowInput2 and EnterPWD
' each reset the mbInputOK flag, prime the box, run ShowDialog and then copy the box text to the
' caller's ByRef argument. OK (or Enter) and Exit decide that flag, and the flag alone decides
' what the Show function returns. Because the form is reused, PasswordChar, the title and the
' label carry over between calls unless a Show function resets them.
Option Compare Text
Option Strict Off
Option Explicit On

''' <summary>
''' Touch keyboard dialog. Each Show function opens it modally and returns True only when the user
''' confirms. OK and Exit set DialogResult, which ends ShowDialog and hides the form without
''' disposing it, so the instance and its text stay available to the caller.
''' </summary>
Public Class frmANumKey
    ''' <summary>
    ''' Holds the last default passed to a Show function; only initForm copies it into the box, and
    ''' initForm runs once from the constructor, while msDefault is still empty.
    ''' </summary>
    Private msDefault As String = ""
    ''' <summary>
    ''' True only after OK; every Show function clears it before ShowDialog so a confirmation from
    ''' an earlier call cannot leak into the next result.
    ''' </summary>
    Private mbInputOK As Boolean = False

    ''' <summary>
    ''' Win32 buffer size for a layout name: eight hex digits plus the terminating null.
    ''' </summary>
    Private Const KL_NAMELENGTH As Integer = 9

    ''' <summary>
    ''' Win32 pseudo-handles that ActivateKeyboardLayout accepts to step to the next or previous
    ''' installed layout.
    ''' </summary>
    Private Const HKL_NEXT As Integer = 1
    Private Const HKL_PREV As Integer = 0

    ' 將特定的鍵盤Layout載入作業系統中
    Private Declare Function ActivateKeyboardLayout Lib "user32" (ByVal HKL As Integer, ByVal flags As Integer) As Integer
    ' 取得目前系統的鍵盤Layout
    Private Declare Function GetKeyboardLayout Lib "user32" (ByVal dwLayout As Integer) As Integer
    Private Declare Function GetKeyboardLayoutName Lib "user32" Alias "GetKeyboardLayoutNameA" (ByVal pwszKLID As String) As Integer

    Private Sub SwitchKB()
        On Error GoTo L1
        Dim RetNumi As Integer
        Dim KeyLayoutName As String = ""

        ' Passing 0 asks for the layout of the calling thread.
        RetNumi = GetKeyboardLayout(0)
        GetKeyboardLayoutName(KeyLayoutName)
        If LeftFS(KeyLayoutName, 4) <> "0000" Then
        End If
L0:
        On Error GoTo 0
        Exit Sub
L1:
        ' On any error, log it under this routine's name and resume at L0 so the sub exits
        ' quietly.
        ErrorProc("frmANumKey_SwitchKB")
        Resume L0
    End Sub

    ' Initialize Form
    Private Sub initForm()
        On Error GoTo L1
        ' Runs from the constructor after InitializeComponent, so the controls already exist here.
        Me.Cursor = Cursors.WaitCursor

        txtKey.Text = msDefault
        ' Puts the caret after any default text so typing appends.
        txtKey.SelectionStart = Len(txtKey.Text)
        mbInputOK = False
        CCenterForm(Me)
        Me.Text = ""

        Me.Cursor = Cursors.Default
L0:
        On Error GoTo 0
        Exit Sub
L1:
        ErrorSave("initForm", "")
        Resume L0
    End Sub

    Private Sub fmKB_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter goes through cmdOK's click handler, so it takes exactly the same confirm path as
        ' tapping OK.
        If e.KeyCode = Keys.Enter Then
            cmdOK.PerformClick()
            Return
        End If
    End Sub


    Private Sub fmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        ' Resume Next keeps a focus failure from skipping the DialogResult assignment that closes
        ' the dialog.
        On Error Resume Next
        mbInputOK = False
        txtKey.Focus()
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        txtKey.Text = ""
        txtKey.Focus()
    End Sub
    Private Sub cmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBack.Click
        Dim vsKey, vnLen
        vsKey = txtKey.Text
        vnLen = txtKey.TextLength
        If vnLen > 0 Then
            ' Keeps the first vnLen-1 characters, so "123" becomes "12"; when the box is empty,
            ' nothing changes.
            vsKey = Mid(vsKey, 1, vnLen - 1)
            txtKey.Text = vsKey
        End If
        txtKey.Focus()
        ' Setting Text moves the caret to the start, so it is pushed back to the end after every
        ' edit.
        txtKey.SelectionStart = txtKey.Text.Length
    End Sub

    Private Sub KeyIn(ByVal psKey As String)
        Dim sKey As String = ""
        sKey = txtKey.Text & psKey
        ' Rejects the whole keystroke rather than truncating; with MaxLength 4 and text "1234",
        ' pressing 5 gives "12345", which is longer than 4 and is dropped.
        If Len(sKey) <= txtKey.MaxLength Then
            txtKey.Text = sKey
        End If
        txtKey.Focus()
        txtKey.SelectionStart = txtKey.Text.Length
    End Sub

    Private Sub cmdNum0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum0.Click
        KeyIn("0")
    End Sub

    Private Sub cmdNum1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum1.Click
        KeyIn("1")
    End Sub

    Private Sub cmdNum2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum2.Click
        KeyIn("2")
    End Sub

    Private Sub cmdNum3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum3.Click
        KeyIn("3")
    End Sub

    Private Sub cmdNum4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum4.Click
        KeyIn("4")
    End Sub

    Private Sub cmdNum5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum5.Click
        KeyIn("5")
    End Sub

    Private Sub cmdNum6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum6.Click
        KeyIn("6")
    End Sub

    Private Sub cmdNum7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum7.Click
        KeyIn("7")
    End Sub

    Private Sub cmdNum8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum8.Click
        KeyIn("8")
    End Sub

    Private Sub cmdNum9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum9.Click
        KeyIn("9")
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        On Error Resume Next
        mbInputOK = True
        txtKey.Focus()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    ' ---------------------------------------------------------------
    '   Show KB
    ' ---------------------------------------------------------------
    Function ShowInput(ByRef psInputText As String, Optional ByVal psDefault As String = "")
        ShowInput = False
        mbInputOK = False
        msDefault = psDefault
        lblMsg.Text = ""
        Me.Text = ""
        ' Sets the box text directly, because initForm does not rerun for later calls.
        txtKey.Text = psDefault
        txtKey.Focus()
        txtKey.SelectionStart = Len(txtKey.Text)
        Try
            ' Needed because EnterPWD leaves "*" on this reused instance.
            txtKey.PasswordChar = ""
            ' Any exception from ShowDialog is swallowed, so the text and flag below are still
            ' read.
            Me.ShowDialog()
        Catch ex As Exception
            ' ??? 離開時 出錯 ???
        End Try
        ' The text is returned even on Exit, so callers must check the return value before using
        ' it.
        psInputText = txtKey.Text
        If mbInputOK = True Then ShowInput = True
    End Function
    Function ShowInput2(ByRef psInputText As String, ByVal psLabel As String, Optional ByVal psDefault As String = "")
        ShowInput2 = False
        mbInputOK = False
        msDefault = psDefault
        lblMsg.Text = psLabel
        txtKey.Text = psDefault
        ' The prompt appears both in the label and in the window title.
        Me.Text = psLabel
        txtKey.Focus()
        txtKey.SelectionStart = Len(txtKey.Text)
        Try
            txtKey.PasswordChar = ""
            Me.ShowDialog()
        Catch ex As Exception
            ' ??? 離開時 出錯 ???
        End Try
        psInputText = txtKey.Text
        If mbInputOK = True Then ShowInput2 = True
    End Function

    ' ---------------------------------------------------------------
    '   Enter Password
    ' ---------------------------------------------------------------
    Function EnterPWD(ByRef psInputText As String, Optional ByVal psDefault As String = "")
        ' An error jumps to L1, which logs it and exits; EnterPWD was already set to False, so a
        ' failure reads as not confirmed.
        On Error GoTo L1
        Dim vsKey As String = "", vsCode As String = ""
        EnterPWD = False
        mbInputOK = False

        ' The box always starts empty; psDefault is only stored in msDefault and never shown.
        txtKey.Text = ""

        msDefault = psDefault
        ' This mask persists on the form until ShowInput or ShowInput2 resets it; the label and
        ' title from an earlier ShowInput2 are also left as they were.
        txtKey.PasswordChar = "*"
        Me.ShowDialog()
        psInputText = txtKey.Text
        If mbInputOK = True Then EnterPWD = True
L0:
        On Error GoTo 0
        Exit Function
L1:
        ErrorProc("EnterPWD")
        Resume L0
    End Function

    Private Sub cmdKeyA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyA.Click
        KeyIn("A")
    End Sub


    Private Sub pnlKey_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlKey.Paint

    End Sub

    Private Sub cmdKeyQ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyQ.Click
        KeyIn("Q")
    End Sub

    Private Sub cmdKeyZ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyZ.Click
        KeyIn("Z")
    End Sub

    Private Sub cmdKeyW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyW.Click
        KeyIn("W")
    End Sub

    Private Sub cmdKeyE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyE.Click
        KeyIn("E")
    End Sub

    Private Sub cmdKeyR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyR.Click
        KeyIn("R")
    End Sub

    Private Sub cmdKeyT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyT.Click
        KeyIn("T")
    End Sub

    Private Sub cmdKeyY_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyY.Click
        KeyIn("Y")
    End Sub

    Private Sub cmdKeyU_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyU.Click
        KeyIn("U")
    End Sub

    Private Sub cmdKeyI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyI.Click
        KeyIn("I")
    End Sub

    Private Sub cmdKeyO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyO.Click
        KeyIn("O")
    End Sub

    Private Sub cmdKeyP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyP.Click
        KeyIn("P")
    End Sub

    ''' <summary>
    ''' The symbol buttons' names do not follow the characters they enter, so cmdKey1 enters "%".
    ''' </summary>
    Private Sub cmdKey1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKey1.Click
        KeyIn("%")
    End Sub

    Private Sub cmdKeyS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyS.Click
        KeyIn("S")
    End Sub

    Private Sub cmdKeyD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyD.Click
        KeyIn("D")
    End Sub

    Private Sub cmdKeyF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyF.Click
        KeyIn("F")
    End Sub

    Private Sub cmdKeyG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyG.Click
        KeyIn("G")
    End Sub

    Private Sub cmdKeyH_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyH.Click
        KeyIn("H")
    End Sub

    Private Sub cmdKeyJ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyJ.Click
        KeyIn("J")
    End Sub

    Private Sub cmdKeyK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyK.Click
        KeyIn("K")
    End Sub

    Private Sub cmdKeyL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyL.Click
        KeyIn("L")
    End Sub

    Private Sub cmdKeyX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyX.Click
        KeyIn("X")
    End Sub

    Private Sub cmdKeyC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyC.Click
        KeyIn("C")
    End Sub

    Private Sub cmdKeyV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyV.Click
        KeyIn("V")
    End Sub

    Private Sub cmdKeyB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyB.Click
        KeyIn("B")
    End Sub

    Private Sub cmdKeyN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyN.Click
        KeyIn("N")
    End Sub

    Private Sub cmdKeyM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyM.Click
        KeyIn("M")
    End Sub

    Private Sub cmdKey3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKey3.Click
        KeyIn(".")
    End Sub

    Private Sub cmdKey2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKey2.Click
        KeyIn("/")
    End Sub

    Private Sub cmdKey4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKey4.Click
        KeyIn("-")
    End Sub

    Public Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' The box is filled from msDefault here, when it is still empty; each Show function fills
        ' it again itself.
        initForm()
    End Sub

    Private Sub cmdKey5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKey5.Click
        KeyIn(":")
    End Sub

    Private Sub cmdKey6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKey6.Click
        KeyIn("_")
    End Sub

    Private Sub cmdKey7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKey7.Click
        KeyIn("+")
    End Sub

End Class
