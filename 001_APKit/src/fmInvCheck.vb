' A modal keypad dialog for entering an invoice number made of a two-character head and eight
' digits. Callers use SetNextInvNo, SetUpdInvNo or Login to fill the fields, open the form with
' ShowDialog, and read Me.Tag once it closes. Me.Tag carries both the mode and the result:
' "SetUpdInvNo" makes cmdEnter_Click return without saving, and "OK" means the user confirmed.
' Before accepting a number, cmdEnter_Click checks the Invoice table for duplicates through
' CheckInvDup. The head and the stored numbers are read from and written to the "BK3"/"IP"
' application settings. Option Compare Text makes string comparisons here, including the Tag
' checks, case-insensitive.
Option Compare Text
Imports APKit.bmBase
Imports ADODB


Public Class fmInvCheck

#Region "Variable Define"
    ''' <summary>
    ''' Reset to 0 by SetNextInvNo and SetUpdInvNo, and shown in lblMsg when the input box is
    ''' clicked.
    ''' </summary>
    Private mvInputIdx
    Private mvUserID
    Private mvUserName
    Private mvGrpID

#End Region

#Region "Function Define"
    ''' <summary>
    ''' The sizer is disabled while captions are applied and re-enabled afterwards. As in every
    ''' handler here, an error goes to L1, where ErrorProc runs and Resume Next continues with the
    ''' statement after the one that failed.
    ''' </summary>
    Private Sub initForm()
        On Error GoTo L1
        C1SizerLight1.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        DoEvents()
        initCaption(Me, False)
        lblMode.Text = ""
        Me.Cursor = Cursors.Default
        DoEvents()

        C1SizerLight1.Enabled = True

L0:     On Error Resume Next
        Exit Sub
L1:
        bmBase.ErrorProc("initForm")
        Resume Next
    End Sub

    ''' <summary>
    ''' Splits the given number into head and digits, so "AB12345678" shows "AB" and "12345678". The
    ''' empty Tag sends cmdEnter_Click down its save path. The function returns True only if the
    ''' dialog closed with Tag "OK".
    ''' </summary>
    Function SetNextInvNo(ByVal pvNextInvNo As String) As Boolean
        On Error GoTo L1
        SetNextInvNo = False

        CCenterForm(Me)

        mvInputIdx = 0

        txtOpDate.Text = gOPDate
        txtUserID.Text = gUserID
        txtInvHead.Text = LeftFS(pvNextInvNo, 2)
        txtInput.Text = Mid(pvNextInvNo, 3)

        Me.Tag = ""
        Me.ShowDialog()
        If Me.Tag <> "OK" Then
            Exit Function
        End If
        Me.Tag = ""
        SetNextInvNo = True
L0:     On Error Resume Next
        Exit Function
L1:
        bmBase.ErrorProc("fmInvCheck_SetNextInvNo")
        Resume Next
    End Function

    ''' <summary>
    ''' The "SetUpdInvNo" tag makes cmdEnter_Click close the form right after validation, so this
    ''' function saves the result to UpdInvNo rather than NextInvNo. It also returns the full number
    ''' through the ByRef argument.
    ''' </summary>
    Function SetUpdInvNo(ByRef pvNextInvNo As String) As Boolean
        On Error GoTo L1
        SetUpdInvNo = False
        Dim vNxtInvNo

        CCenterForm(Me)

        Me.Tag = "SetUpdInvNo"

        mvInputIdx = 0

        txtOpDate.Text = gOPDate
        txtUserID.Text = gUserID

        ' The head always comes from the stored NextInvNo, whatever head the argument has.
        vNxtInvNo = GetSetting("BK3", "IP", "NextInvNo", "")
        txtInput.Text = ""
        txtInvHead.Text = LeftFS(vNxtInvNo, 2)

        ' Ten characters means two for the head plus eight digits. Any other length leaves the
        ' digit box empty.
        If pvNextInvNo.Length = 10 Then
            txtInput.Text = Mid(pvNextInvNo, 3)
        End If

        Me.ShowDialog()
        If Me.Tag <> "OK" Then
            Exit Function
        End If

        vNxtInvNo = txtInput.Text
        ' The length is checked again after the dialog returns, so only an eight-digit body is
        ' saved.
        If Len(vNxtInvNo) <> 8 Then
            Exit Function
        End If

        vNxtInvNo = txtInvHead.Text & vNxtInvNo
        SaveSetting("BK3", "IP", "UpdInvNo", vNxtInvNo)

        pvNextInvNo = vNxtInvNo

        Me.Tag = ""
        SetUpdInvNo = True
L0:     On Error Resume Next
        Exit Function
L1:
        bmBase.ErrorProc("SetUpdInvNo")
        Resume Next
    End Function


    ''' <summary>
    ''' Works like SetNextInvNo, but the digit box starts empty and the head comes from the stored
    ''' NextInvNo.
    ''' </summary>
    Function Login() As Boolean
        On Error GoTo L1
        Login = False

        CCenterForm(Me)

        Me.Tag = ""

        txtOpDate.Text = gOPDate

        txtInput.Text = ""
        txtUserID.Text = gUserID
        Dim vNextInvNo = GetSetting("BK3", "IP", "NextInvNo", "")
        txtInvHead.Text = LeftFS(vNextInvNo, 2)

        Me.ShowDialog()
        If Me.Tag <> "OK" Then
            Exit Function
        End If
        Login = True

L0:     On Error Resume Next
        Exit Function
L1:
        bmBase.ErrorProc("Login")
        Resume Next
    End Function

    ''' <summary>
    ''' A "-"/"-" pair is skipped. Anything else is passed to WriteLog as "type:message", without
    ''' the timestamp built below.
    ''' </summary>
    Private Sub writeFG(ByVal psType As String, ByVal psMessage As String)
        On Error GoTo L1

        '不記錄間隔行
        If psType = "-" And psMessage = "-" Then Exit Sub

        Dim vCurTime As String = Format(Now(), "yyyy-MM-dd HH:mm:ss") & vbTab
        Dim vMessage As String = vCurTime & psType & vbTab & psMessage

        bmBase.WriteLog(psType & ":" & psMessage)

L0:     On Error Resume Next
        Exit Sub
L1:
        bmBase.ErrorProc("writeFG")
        Resume Next
    End Sub
#End Region

#Region "Buttons"


#Region "Panel Setting"
    ''' <summary>
    ''' Hides the form without setting Tag to "OK", so the calling function sees a cancel and
    ''' returns False.
    ''' </summary>
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Me.Hide()
    End Sub


#End Region

    Private Sub fmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

#Region " Timer "

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

    End Sub

#End Region

#Region "  User Function "

    Private Sub cmdViewLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        On Error GoTo L1

        Dim vFileName As String
        Dim vPath As String

        vPath = Application.StartupPath

L0:     On Error Resume Next
        Exit Sub
L1:
        bmBase.ErrorProc("cmdViewLog_Click")
        Resume Next

    End Sub

    ''' <summary>
    ''' Locates the running executable by file name under the startup path and reads its creation
    ''' time.
    ''' </summary>
    Private Sub lblProgID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error GoTo L1
        Dim vModuleDir As String
        Dim vExeLoc As String
        Dim vExeName As String
        Dim vSPos As Short
        Dim vLPos As Short
        Dim vI As Short
        Dim vFileTime
        Dim vCurDir As String
        Dim FileObj As System.IO.FileInfo

        vCurDir = Application.StartupPath
        vExeLoc = System.Reflection.Assembly.GetExecutingAssembly.Location
        vExeName = System.IO.Path.GetFileName(vExeLoc)
        FileObj = My.Computer.FileSystem.GetFileInfo(vCurDir & "\" & vExeName)
        vFileTime = FileObj.CreationTime
        Dim vTip As New System.Windows.Forms.ToolTip


L0:     On Error Resume Next
        Exit Sub
L1:
        bmBase.ErrorProc("lblProgID_Click")
        Resume Next

    End Sub


    Private Sub cmdExec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub cmdViewLog_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
#End Region
#End Region

    ''' <summary>
    ''' initForm must run after InitializeComponent because it uses the controls that call creates.
    ''' </summary>
    Public Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        initForm()
    End Sub

    Private Sub cmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBack.Click
        On Error GoTo L1
        Dim vFldNm As String = ""
        Dim vReturn As String = ""
        Dim vLen As String = ""

        ' Len returns a number that is held in a String and converted back when compared and
        ' subtracted. With "123" the box becomes "12"; an empty box is left unchanged.
        vLen = Len(txtInput.Text)
        If vLen > 0 Then
            txtInput.Text = LeftFS(txtInput.Text, vLen - 1)
        End If

L0:     On Error Resume Next
        Exit Sub
L1:
        bmBase.ErrorProc("cmdBack_Click")
        Resume Next
    End Sub

    Private Sub cmdDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDel.Click
        On Error GoTo L1
        Dim vFldNm As String = ""
        Dim vReturn As String = ""

        txtInput.Text = ""

L0:     On Error Resume Next
        Exit Sub
L1:
        bmBase.ErrorProc("cmdDel_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Checks run in this order: not empty, exactly eight characters, then a duplicate warning the
    ''' user may override. Only after these does the Tag decide how the form closes.
    ''' </summary>
    Private Sub cmdEnter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnter.Click
        On Error GoTo L1
        Dim vMsg As String = ""
        Dim vFldNm As String = ""

        If Trim(txtInput.Text) = "" Then
            vMsg = _T("請輸入下一張發票號碼", "")
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Sub
        End If

        If Len(txtInput.Text) <> 8 Then
            vMsg = _T("輸入發票號碼長度錯誤", "")
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Sub
        End If

        Dim vDupInvDate As String = ""
        If CheckInvDup(vDupInvDate) = True Then
            vMsg = _T("設定的發票號碼已在", "") & vDupInvDate & _T("使用過, 要重覆使用嗎?", "")
            If frmSure.ShowMsg(vMsg, "", True) = False Then
                Exit Sub
            End If
        End If

        ' In update mode nothing is saved here; SetUpdInvNo stores the value after ShowDialog
        ' returns.
        If Me.Tag = "SetUpdInvNo" Then
            Me.Tag = "OK"
            Me.Hide()
            Exit Sub
        End If

        Dim vNxtInvNo = GetSetting("BK3", "IP", "NextInvNo", "")
        ' Characters 3 to 10 of the stored value are its digit part. If the entry matches them,
        ' the form accepts it without confirmation or logging.
        If Trim(txtInput.Text) = Mid(vNxtInvNo, 3, 8) Then
            Me.Tag = "OK"
            Me.Hide()
            Exit Sub
        End If

        Dim vNewNo As String
        vNewNo = txtInvHead.Text & txtInput.Text

        vMsg = _T("確定將下一張發票號碼設定為:", "") & vNewNo
        If frmSure.ShowMsg(vMsg, "", True) = False Then
            Exit Sub
        End If

        ' The new full number is saved only after the user confirms, and the old and new values
        ' are written to the application log.
        SaveSetting("BK3", "IP", "NextInvNo", vNewNo)
        vMsg = _T("原號碼:", "") & vNxtInvNo & _T(" 改為:", "") & vNewNo
        WriteAPLog(App.EXEName, _T("修改發票號碼", ""), vMsg, Nothing)

        Me.Tag = "OK"
        Me.Hide()

L0:     On Error Resume Next
        Exit Sub
L1:
        bmBase.ErrorProc("cmdEnter_Click")
        Resume Next

    End Sub

    ''' <summary>
    ''' Looks up the trimmed head plus digits in Invoice. On a match it returns True and passes back
    ''' the first row's InvDate; appending "" turns a null date into an empty string. The function
    ''' has no declared type, so it returns Object.
    ''' </summary>
    Private Function CheckInvDup(ByRef pvDupInvDate As String)
        On Error GoTo L1
        CheckInvDup = False
        Dim vSrcInv As FitsRS
        Dim vInvNo
        Dim vAllInvNo

        vInvNo = Trim(txtInvHead.Text)
        vInvNo = vInvNo & Trim(txtInput.Text)

        vSQL = "Select * From Invoice"
        vSQL = vSQL & " Where InvNo = " & QuotStr(vInvNo, False)
        vSrcInv = goFC.Execute(vSQL, 0)
        If vSrcInv.EOF = False Then
            pvDupInvDate = vSrcInv("InvDate") & ""
            CheckInvDup = True
            Exit Function
        End If

L0:     On Error Resume Next
        Exit Function
L1:
        bmBase.ErrorProc("fmShiftLogin_CheckInvDup")
        Resume Next
    End Function



    Private Sub txtInput_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInput.Click
        On Error GoTo L1
        Dim vFldNm As String = ""
        Dim vReturn As String = ""

        ' Shows the index counter reset by the calling functions.
        lblMsg.Text = mvInputIdx

L0:     On Error Resume Next
        Exit Sub
L1:
        bmBase.ErrorProc("txtInput_Click")
        Resume Next
    End Sub


    Private Sub txtInput_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInput.TextChanged

    End Sub


    ''' <summary>
    ''' The keypad only appends digits and sets no length limit here; the eight-character rule is
    ''' enforced in cmdEnter_Click.
    ''' </summary>
    Private Sub cmdNum0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum0.Click
        txtInput.Text = txtInput.Text & "0"
    End Sub

#Region "Number"
    Private Sub cmdNum1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum1.Click
        txtInput.Text = txtInput.Text & "1"
    End Sub

    Private Sub cmdNum2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum2.Click
        txtInput.Text = txtInput.Text & "2"
    End Sub

    Private Sub cmdNum3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum3.Click
        txtInput.Text = txtInput.Text & "3"
    End Sub

    Private Sub cmdNum4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum4.Click
        txtInput.Text = txtInput.Text & "4"
    End Sub

    Private Sub cmdNum5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum5.Click
        txtInput.Text = txtInput.Text & "5"
    End Sub

    Private Sub cmdNum6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum6.Click
        txtInput.Text = txtInput.Text & "6"
    End Sub

    Private Sub cmdNum7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum7.Click
        txtInput.Text = txtInput.Text & "7"
    End Sub

    Private Sub cmdNum8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum8.Click
        txtInput.Text = txtInput.Text & "8"
    End Sub

    Private Sub cmdNum9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum9.Click
        txtInput.Text = txtInput.Text & "9"
    End Sub

    ''' <summary>
    ''' This key adds two characters, so a seven-digit entry becomes nine and will fail the length
    ''' check.
    ''' </summary>
    Private Sub cmd00_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd00.Click
        txtInput.Text = txtInput.Text & "00"
    End Sub
#End Region

End Class
