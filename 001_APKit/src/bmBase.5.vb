' Drives customer-facing pole displays over a serial port: each DispCD call opens the given port,
' writes model-specific control sequences and text lines, then closes the port. Empty or
' screen-type display types return before any port is touched. An unrecognised type is logged and
' then sent a generic reset followed by two 20-wide lines. Option Compare Text makes the Select
' Case matches on model names and label text case-insensitive, so "led8n" selects the LED8N
' branch.
Option Compare Text
Imports System
Imports System.Data.SqlTypes
Imports System.Data.Sql
Imports System.Security.Cryptography
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Drawing.Printing
Imports System.Xml.Serialization
Imports System.Xml.XPath
Imports System.Xml.Schema
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic

Imports APKit.CryptorEngine.QRCode
Imports APKit.IniClass
Imports APKit.OLE_Structure
Imports APKit.nclsTabKey
Imports APKit.clsRptSpec
Imports APKit.Win32API
Imports APKit.MimeTypes
Imports APKit.RegClass
Imports APKit.ReportClass

Partial Module bmBase
#Region "COM Port"
    '客顯器控制碼
    Private Const ESC As String = Chr(27)
    ''' <summary>
    ''' Sent first to the D300, WD304 and CD8240 models, before their text lines.
    ''' </summary>
    Private Const CTRLL As String = Chr(12)
    ''' <summary>
    ''' Sent first only to the PD7220 model.
    ''' </summary>
    Private Const NAK As String = Chr(21)

    Public Sub DispCD(ByVal pvCDtype As String, ByVal psCDPort As String, ByVal pvLine1 As String, ByVal pvLine2 As String, ByVal pvLine3 As String)
        '顯示客顯器內容
        Dim pnCD As IntPtr '客顯通訊
        ' Errhand calls ErrorProc and resumes at the following statement, so a failed write does
        ' not skip the remaining writes or the PortClose call.
        On Error GoTo Errhand
        ' Every model uses 9600 baud except LED8N, which is lowered to 2400 below.
        Dim msg As String = "", pnBaudRate As Integer = 9600

        Select Case pvCDtype
            Case "", "SCREEN", "SCREENFS"
                '不用處理
                Exit Sub
            Case "LED8N"
                pnBaudRate = 2400
        End Select
        ' If the port cannot be opened, the failure is logged and the sub returns without sending
        ' anything or calling PortClose.
        If Not PortOpen(psCDPort, pnCD, pnBaudRate, 0, 1000, 8) Then
            msg = _T("客顯器通訊埠開啟錯誤:" & psCDPort, "")
            WriteLog(msg)
            Exit Sub
        End If

        Select Case pvCDtype
            Case "LED8N"
                PortPut(pnCD, ESC & "QA" & pvLine1 & vbCr)
                ' On LED8N, pvLine2 chooses an indicator by matching translated labels: the four
                ' labels give s1 to s4 and "OFF" gives s0. Any other value overwrites the number
                ' already sent in pvLine1 with 0.0 and lights s1.
                Select Case pvLine2
                    Case _T("單價", "")
                        PortPut(pnCD, ESC & "s1")
                    Case _T("總計", "")
                        PortPut(pnCD, ESC & "s2")
                    Case _T("收款", "")
                        PortPut(pnCD, ESC & "s3")
                    Case _T("找零", "")
                        PortPut(pnCD, ESC & "s4")
                    Case "OFF"
                        PortPut(pnCD, ESC & "s0")
                    Case Else
                        PortPut(pnCD, ESC & "QA0.0" & vbCr)
                        PortPut(pnCD, ESC & "s1")
                End Select
            Case "D110" 'ORD1249 '*** NFD DEMO ***
                PortPut(pnCD, ESC & "@")
                ' The pause separates the ESC @ reset from the text writes that follow.
                Pause(0.05)
                PortPut(pnCD, FixLenLeft(pvLine1, 20)) '第一行,共20個中文字
                PortPut(pnCD, FixLenLeft(pvLine2, 20)) '第二行,共20個中文字
            Case "CD7110" '慶揚-替代淳安儀(支援中文)
                PortPut(pnCD, ESC & "@")
                Pause(0.05)
                PortPut(pnCD, FixLenRight(pvLine1, 10)) '只有一行,共10個中文字
            Case "D300"
                PortPut(pnCD, CTRLL) '啟動無敵操作(小張)
                DoEvents()
                PortPut(pnCD, FixLenLeft(pvLine1, 20) & vbCr)
                PortPut(pnCD, FixLenLeft(pvLine2, 20) & vbCr)
                PortPut(pnCD, FixLenLeft(pvLine3, 30) & vbCr)
            Case "WD304"
                PortPut(pnCD, CTRLL) '啟動無敵操作 for 四行型號
                PortPut(pnCD, ESC & "qA" & FixLenLeft(pvLine1, 30) & vbCr)
                PortPut(pnCD, ESC & "qB" & FixLenLeft(pvLine2, 30) & vbCr)
                PortPut(pnCD, ESC & "qC" & FixLenLeft(pvLine3, 30) & vbCr)
            Case "Noritake"
                PortPut(pnCD, ChrW(14))
                PortPut(pnCD, ESC & "H" & vbNullChar)
                PortPut(pnCD, FixLenLeft(pvLine1, 20)) '第一行,共20個中文字
                PortPut(pnCD, FixLenLeft(pvLine2, 20)) '第二行,共20個中文字
            Case "CD8240" '慶揚-替代優佳儀(支援中文)
                PortPut(pnCD, CTRLL)
                PortPut(pnCD, ESC & "QA" & FixLenLeft(pvLine1, 15) & vbCr) '第1行,共15個中文字
                PortPut(pnCD, ESC & "QB" & FixLenLeft(pvLine2, 15) & vbCr) '第2行,共15個中文字
                PortPut(pnCD, ESC & "QC" & FixLenLeft(pvLine3, 15) & vbCr) '第3行,共15個中文字
            Case "PD7120" '小P-俊安座扣顯示器
                '第1行,共18個中文字
                PortPut(pnCD, "")
                Pause(0.01)
                PortPut(pnCD, FixLenLeft(pvLine1, 18))
                '第2行,共18個中文字
                PortPut(pnCD, FixLenLeft(pvLine2, 18))
            Case "PD7220" '小P-俊安螢幕式顯示器
                PortPut(pnCD, NAK)
                Pause(0.01)
                ' Unlike the other models, these lines are only cut to 18 characters with Left,
                ' not passed through a FixLen helper, so shorter text is sent at its own length.
                PortPut(pnCD, Left(pvLine1, 18))
                PortPut(pnCD, "")
                PortPut(pnCD, Left(pvLine2, 18))
            ' This fallback logs the bad type, then still writes the first two lines to the
            ' display.
            Case Else
                msg = _T("客顯器型別設定錯誤:" & pvCDtype, "")
                WriteLog(msg)
                PortPut(pnCD, ESC & "@")
                Pause(0.05)
                PortPut(pnCD, FixLenLeft(pvLine1, 20)) '第一行,共20個中文字
                PortPut(pnCD, FixLenLeft(pvLine2, 20)) '第二行,共20個中文字
        End Select
        ' This is reached even after a write error, because the handler resumes at the next
        ' statement.
        PortClose(pnCD)
        On Error Resume Next
        Exit Sub

Errhand:
        ErrorProc("DispCD")
        Resume Next
    End Sub
#End Region


End Module
