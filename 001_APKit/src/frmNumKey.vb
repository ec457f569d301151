' Shows a modal on-screen keypad that collects a number, a password, an IP address or an amount,
' and hands the typed text back to the caller. Each public entry function sets _inputType, the
' title, the extra key's caption and the masking, then calls ShowDialog. It copies txtKey into the
' ByRef argument only when the dialog closes with OK. The keypad buttons edit txtKey, and cmdOK
' checks the text against _inputType before it closes the form, so the mode must be set before the
' form is shown. Option Compare Text makes every string comparison here case-insensitive.
Option Compare Text
Public Class frmNumKey
    ''' <summary>
    ''' Holds the current mode, one of "Num", "PWD", "IP" or "Amt"; cmdOK_Click reads it to pick its
    ''' validation.
    ''' </summary>
    Private _inputType As String = "Num"

    Private Sub fmNumKey_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter acts like pressing OK, so the same validation runs.
        If e.KeyCode = Keys.Enter Then
            cmdOK.PerformClick()
        End If
    End Sub

    Private Sub fmMain_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load

    End Sub

    Private Sub cmdExit_Click(sender As System.Object, e As System.EventArgs) Handles cmdExit.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub


    Private Sub cmdClear_Click(sender As System.Object, e As System.EventArgs) Handles cmdClear.Click
        lblMsg.Text = ""
        txtKey.Text = ""
    End Sub

    Private Sub cmdBack_Click(sender As System.Object, e As System.EventArgs) Handles cmdBack.Click
        lblMsg.Text = ""
        ' Without this guard, Left would get a length of -1 on empty text and throw.
        If txtKey.Text = "" Then Exit Sub
        txtKey.Text = Strings.Left(txtKey.Text, txtKey.Text.Length - 1)

    End Sub

    Private Sub cmdNum0_Click(sender As System.Object, e As System.EventArgs) Handles _
     cmdNum1.Click, cmdNum0.Click, cmdNum00.Click, cmdNum2.Click, cmdNum3.Click, _
     cmdNum4.Click, cmdNum5.Click, cmdNum6.Click, cmdNum7.Click, cmdNum8.Click, _
     cmdNum9.Click, cmdNumP.Click
        Dim btn As System.Windows.Forms.Button
        btn = TryCast(sender, System.Windows.Forms.Button)
        lblMsg.Text = ""

        ' When the text is selected, for example a default value that an entry function selected,
        ' the first key press replaces it instead of appending.
        If txtKey.SelectionLength > 0 Then
            txtKey.Text = btn.Text
        Else
            txtKey.Text = txtKey.Text & btn.Text
        End If
        ' Moving the caret to the end keeps the next key appended after the last digit.
        txtKey.Focus()
        txtKey.SelectionStart = txtKey.Text.Length
    End Sub

    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        ' Only "Amt" and "IP" are checked; "Num" and "PWD" accept any text, including an empty
        ' one.
        Select Case _inputType
            Case "Amt"
                If Not IsNumeric(txtKey.Text.Trim()) Then
                    lblMsg.Text = _T("請輸入正確的格式", "")
                    Exit Sub
                End If
            Case "IP"
                If Not IsIPAddr(txtKey.Text.Trim()) Then
                    lblMsg.Text = _T("請輸入正確的IP位址", "")
                    Exit Sub
                End If
        End Select


        ' Setting DialogResult closes the modal form and returns OK to the waiting ShowDialog
        ' call.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Function ShowInput(ByRef psInputText As String, Optional ByVal psTitle As String = "", Optional ByVal psDefault As String = "") As Boolean
        ' The mode is reset on every call because one form instance can be reused for different
        ' input kinds.
        _inputType = "Num"

        If psTitle = "" Then
            Me.Text = _T("請輸入數字", "")
            lblMsg.Text = Me.Text
        Else
            Me.Text = psTitle
            lblMsg.Text = psTitle
        End If
        txtKey.Text = psDefault
        If psDefault <> "" Then
            txtKey.SelectAll()
        End If

        ' This clears the masking that InputPassword may have left on the shared text box.
        txtKey.PasswordChar = ""
        cmdNumP.Text = "."
        txtKey.Select()

        If Me.ShowDialog() = Windows.Forms.DialogResult.OK Then
            psInputText = txtKey.Text
        Else
            ' On cancel, psInputText keeps the caller's value.
            Return False
        End If
        Return True
    End Function

    Function InputPassword(ByRef psInputText As String, Optional ByVal psTitle As String = "") As Boolean
        _inputType = "PWD"

        If psTitle = "" Then
            Me.Text = _T("請輸入密碼", "")
        Else
            Me.Text = psTitle
        End If
        ' In password mode the extra key types "00" instead of a decimal point.
        cmdNumP.Text = "00"
        txtKey.PasswordChar = "*"
        txtKey.Text = ""

        If Me.ShowDialog() = Windows.Forms.DialogResult.OK Then
            psInputText = txtKey.Text
        Else
            Return False
        End If
        Return True

    End Function

    Function InputIPAddr(ByRef psInputText As String, Optional ByVal psTitle As String = "", Optional ByVal psDefault As String = "") As Boolean
        _inputType = "IP"
        If psTitle = "" Then
            Me.Text = _T("請輸入IP位址", "")
        Else
            Me.Text = psTitle
        End If

        txtKey.Text = psDefault
        If psDefault <> "" Then
            txtKey.SelectAll()
        End If
        cmdNumP.Text = "."
        txtKey.PasswordChar = ""

        If Me.ShowDialog() = Windows.Forms.DialogResult.OK Then
            psInputText = txtKey.Text
        Else
            Return False
        End If
        Return True
    End Function

    Function InputAmt(ByRef psInputText As String, Optional ByVal psTitle As String = "", Optional ByVal psDefault As String = "") As Boolean
        _inputType = "Amt"
        If psTitle = "" Then
            Me.Text = _T("請輸入金額", "")
        Else
            Me.Text = psTitle
        End If
        cmdNumP.Text = "."

        txtKey.Text = psDefault
        If psDefault <> "" Then
            txtKey.SelectAll()
        End If
        txtKey.PasswordChar = ""
        If Me.ShowDialog() = Windows.Forms.DialogResult.OK Then
            psInputText = txtKey.Text
        Else
            Return False
        End If
        Return True

    End Function

    Private Sub txtKey_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Select Case e.KeyChar
            ' Digits pass through; "." is allowed only in "Num" and "IP" modes, and any other
            ' character is dropped by replacing it with a null char.
            Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "."
                If _inputType = "Amt" Or _inputType = "PWD" Then
                    If (e.KeyChar = ".") Then
                        e.KeyChar = vbNullChar
                    End If
                End If
            Case Else
                e.KeyChar = vbNullChar
        End Select
    End Sub

    Private Function IsIPAddr(ByVal psIP As String) As Boolean
        Dim xx() As String = psIP.Split(".")
        Dim i As Integer
        If xx.Length <> 4 Then Return False
        For i = 0 To UBound(xx)
            If Val(xx(i)) > 255 Or Val(xx(i)) < 0 Then
                Return False
            End If
            If Trim(xx(i)) = "" Then
                Return False
            End If
            If (i = 3 Or i = 0) And Val(xx(i)) = 0 Then
                Return False
            End If
        Next
        Return True
    End Function

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Runs after InitializeComponent so the controls exist when the form is centred.
        init()
    End Sub
    Public Sub init()
        On Error GoTo L1
        CCenterForm(Me)

L0:
        On Error Resume Next
        Exit Sub
' Any error is passed to ErrorProc with this method's name; Resume L0 then clears the error and
' exits.
L1:
        ErrorProc("frmNumKey.init")
        Resume L0
    End Sub


End Class
