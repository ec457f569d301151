Option Compare Text
''' <summary>
''' A pick list: fgCode holds a header row, then one row a choice with its code in column 0 and
''' its description in column 1.
''' </summary>
Public Class frmCombo

    Public Sub AddItem(ByVal psCode As String, Optional ByVal psDscp As String = "")
        fgCode.AddItem(psCode & vbTab & psDscp)
    End Sub

    ''' <summary>Shows the codes alone and returns the one picked.</summary>
    Public Function PickF1(ByRef psCode As String) As Boolean
        fgCode.ColHidden(1) = True
        Return PickList(psCode, "", "", "")
    End Function

    ''' <summary>
    ''' Titles that are not empty head the two columns. False when the user cancels; otherwise
    ''' the picked row's code and description.
    ''' </summary>
    Public Function PickList(ByRef psCode As String, ByRef psDscp As String, ByVal psTitle1 As String, ByVal psTitle2 As String) As Boolean
        If psTitle1 <> "" Then fgCode(0, 0) = psTitle1
        If psTitle2 <> "" Then fgCode(0, 1) = psTitle2
        If fgCode.Rows > fgCode.FixedRows Then fgCode.Row = fgCode.FixedRows

        If Me.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return False

        psCode = fgCode(fgCode.Row, 0)
        psDscp = fgCode(fgCode.Row, 1)
        Return True
    End Function

    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        ' Row 0 is the header, so a row below 1 means nothing is picked yet.
        If fgCode.Row < fgCode.FixedRows Then
            frmMsg.ShowMsg(_T("請選擇一筆資料, 或按[取消]", ""), "", False)
            Exit Sub
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Public Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        fgCode.ColWidth(0) = 200
        fgCode.ColWidth(1) = 260
    End Sub
End Class
