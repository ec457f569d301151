' Two maintenance buttons live in this part of the main form. The invoice button reads invoices in
' a date range from a PostgreSQL database through FitsConnection and recomputes a 5% tax split for
' each one. It writes the invoice text files and void records into a dated folder, and lists the
' invoices whose stored tax disagrees with the recomputed value. The copy button copies program
' folders from the old POS machine's drive to C: after the user confirms. Both handlers use On
' Error with an ErrExit label that restores state and closes resources on normal and error paths
' alike.
Option Compare Text
Option Explicit On

Imports System.IO
Imports System.Text


Partial Public Class fmMain
    Inherits System.Windows.Forms.Form

    Private Sub cmdFixInvE_FIBO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFixInvE_FIBO.Click
        On Error GoTo ErrHand
        Dim strFiboPath As String
        Dim sFile As String
        
        Dim cnFI As FitsConnection = Nothing
        Dim rsI As FitsRS
        Dim xSQL As String
        Dim I As Integer, J As Integer
        Dim P1 As String, P2 As String
        Dim BZ As String
        
        Dim BKEINV As String
        
        ' The global gvInvE_D is saved and cleared here, then set to "Y" before each WriteInvE
        ' call. ErrExit restores it, so the previous value comes back even after an error.
        BKEINV = gvInvE_D
        gvInvE_D = ""
        xSQL = "DRIVER={POSTGRESQL UNICODE};DATABASE=FIBO;SERVER=" & My.Settings.ServerIP & ";UID=<user>;PORT=5432;PWD=<password>;"
        cnFI = New FitsConnection(xSQL)
        
        ' The folder is named by today's date under the application path. If it cannot be created,
        ' output falls back to App.Path itself, and Void is then created there.
        strFiboPath = App.Path & "\InvTXT_" & Format(Now, "yyyyMMdd")
        If Not DirExists(strFiboPath) Then MkDir(strFiboPath)
        If Not DirExists(strFiboPath) Then
            BZ = _T("無法產生建備份路徑", "")
            WriteLog(BZ)
            strFiboPath = App.Path
        End If
        BZ = _T("備份資料夾:", "") & strFiboPath
        WriteLog(BZ)
        If Not DirExists(strFiboPath & "\Void") Then MkDir(strFiboPath & "\Void")

        Call CheckIDE()
        sFile = strFiboPath & "\InvNoList.TXT"

        ' Append is False, so the list file is overwritten on each run. It is written in the
        ' system default encoding.
        Dim InvFile As StreamWriter = New StreamWriter(sFile, False, System.Text.Encoding.Default)
        
        I = 0
        J = 0
        
        Dim InvItems As List(Of String) = New List(Of String)
        Dim InvH As InvExt = Nothing
        Dim CurrentInv As String
        Dim CurrentMark As String
        Dim CurrentUpd As String
        Dim paxTax As Decimal, paxPreTax As Decimal
        vSQL = "SELECT * "
        vSQL = vSQL & " From INVOICE"
        vSQL = vSQL & " WHERE OPDate >= " & cnFI.QuotDate(txtDateB.Text)
        vSQL = vSQL & "   And OPDate <= " & cnFI.QuotDate(txtDateE.Text)
        vSQL = vSQL & " ORDER BY RNo"
        rsI = cnFI.Execute(vSQL, 0)
        Do Until rsI.EOF
            I = I + 1
            
            CurrentInv = rsI("InvNo") & ""
            CurrentMark = rsI("DelMark") & ""
            CurrentUpd = rsI("UpdDate") & ""
            If Not getInvExtData(cnFI, CurrentInv, InvH, InvItems) Then
                GoTo NextRec
            End If
            ' Moving a negative pre-tax amount into NTAmt keeps the sum NTAmt + InvPreTaxAmt
            ' unchanged, so paxTax below is unaffected.
            If InvH.InvPreTaxAmt < 0 Then
                InvH.NTAmt = InvH.NTAmt + InvH.InvPreTaxAmt
                InvH.InvPreTaxAmt = 0
            End If
            ' With no buyer ID the expected tax is 0, so any nonzero stored tax counts as a
            ' mismatch. With a buyer ID, the tax is taken out of the tax-inclusive amount and
            ' rounded half up. For example, 1050 gives 50, and 100 gives Int(4.76+0.5) = 5.
            If InvH.BNo = "" Then
                paxTax = (InvH.InvAmt - InvH.NTAmt - InvH.InvPreTaxAmt)
                paxPreTax = 0
            Else
                paxTax = (InvH.InvAmt - InvH.NTAmt - InvH.InvPreTaxAmt)
                paxPreTax = Int((CDbl(InvH.InvAmt - InvH.NTAmt) / 1.05) * 0.05 + 0.5)
            End If
            ' Matching invoices are skipped only when chkFixOnly is checked. Otherwise they are
            ' still rewritten below but are not listed.
            If paxTax = paxPreTax Then
                If chkFixOnly.Checked Then GoTo NextRec
            Else
                '列出發票清單
                P1 = CurrentInv
                InvFile.WriteLine(P1)
                J = J + 1
            End If

            ' The pre-tax amount is replaced by the amount left after NTAmt and the recomputed
            ' tax. For example, InvAmt 1050 with a buyer ID and NTAmt 0 becomes 1000. An invoice
            ' that is entirely NTAmt keeps NTAmt.
            If InvH.InvAmt = InvH.NTAmt Then
                InvH.InvPreTaxAmt = InvH.NTAmt
            Else
                InvH.InvPreTaxAmt = (InvH.InvAmt - InvH.NTAmt - paxPreTax)

            End If
            ' Builds the comma-separated header passed to WriteInvE, with the corrected pre-tax
            ' amount followed by the recomputed tax.
            P1 = ""
            P1 = InvH.InvDate
            P1 = P1 & "," & FormatFS(InvH.FileDate, "HH:mm:SS")
            P1 = P1 & "," & InvH.CheckNo
            P1 = P1 & "," & InvH.BNo
            P1 = P1 & "," & InvH.CarrierCode
            P1 = P1 & "," & InvH.LoveCode
            P1 = P1 & "," & InvH.RandomCode
            P1 = P1 & "," & InvH.InvPreTaxAmt
            P1 = P1 & "," & paxPreTax
            P1 = P1 & "," & InvH.InvAmt
            P1 = P1 & "," & InvH.PayType
            P1 = P1 & "," & InvH.CarrierType
            P1 = P1 & "," & InvH.SpecialAcctName
            P1 = P1 & "," & InvH.NTAmt
            ' Only the last four characters of the card number are written.
            If InvH.CardNo <> "" Then
                P1 = P1 & ",卡號末四碼:" & RightFS(InvH.CardNo, 4)
            End If

            gvInvE_D = "Y"
            ' A failed write only shows a message, and the loop goes on to the next invoice.
            If Not WriteInvE(P1, InvItems, strFiboPath & "\" & CurrentInv & ".txt") Then
                BZ = "發票文字檔寫入錯誤"
                frmMsg.ShowMsg(BZ, "", False)
            End If

            ' A nonempty DelMark produces a void record in the Void subfolder. When UpdDate is
            ' empty, FileDate is used instead. Resume Next is scoped to this write so that a
            ' failure is reported per invoice rather than ending the run.
            If CurrentMark <> "" Then
                If CurrentUpd = "" Then CurrentUpd = InvH.FileDate
                On Error Resume Next
                Err.Number = 0
                P1 = InvH.InvDate & ","
                P1 = P1 & FormatFS(CurrentUpd, "yyyy/MM/dd") & ","
                P1 = P1 & FormatFS(CurrentUpd, "HH:mm:ss") & ","
                P1 = P1 & InvH.BNo
                WriteText(P1, strFiboPath & "\Void\" & CurrentInv & ".txt", Nothing)
                If Err.Number <> 0 Then
                    BZ = "寫入電子發票作廢檔案有問題" & CurrentInv
                    frmMsg.ShowMsg(BZ, "", False)
                End If
                On Error GoTo ErrHand
            End If
NextRec:
            rsI.MoveNext()
        Loop
        ' The summary shows both counters and the folder. StartDoc is called on the folder only
        ' when at least one mismatch was listed.
        BZ = "處理發票筆數:" & I & ", 修正筆數:" & J
        BZ = BZ & vbCrLf & "轉出資料夾:" & strFiboPath
        frmMsg.ShowMsg(BZ, "", False)
        If J > 0 Then Call StartDoc(strFiboPath, 1)
ErrExit:
        ' Resume Next lets cleanup close every object even when the error happened before an
        ' object was opened.
        On Error Resume Next
        gvInvE_D = BKEINV
        InvFile.Close()
        rsI.Close()
        cnFI.Close()
        Exit Sub
ErrHand:
        Call ErrorProc("cmdFixInvE_FIBO_Click")
        Resume ErrExit

    End Sub
    ''' <summary>
    ''' Holds one invoice's header as filled by getInvExtData. The amounts use Decimal, so the sums
    ''' above stay exact.
    ''' </summary>
    Private Structure InvExt
        Dim InvDate As String     '01 A(8)*	Invoice Date(日期格式:YYYYMMDD)
        Dim FileDate As String    '5 YYYYMMDDHHNNSS
        Dim CheckNo As String     '02 A(7)*	Invoice No 
        Dim BNo As String         '03 A(8)*	Buyer ID
        Dim CarrierCode As String
        Dim LoveCode As String
        Dim PayType As String     '12 A(1)*	付款方式(1:現金, 2:信用卡, 3:支票, 4:其他)
        Dim CarrierType As String '13 A(1)	載具型式 (MOICA, EasyCard, iPass,...)
        Dim SpecialAcctName As String '14 A(20)	特定帳戶名稱
        Dim RandomCode As String    '編號
        Dim InvPreTaxAmt As Decimal      '04 A(11)*	未稅銷售額
        Dim InvAmt As Decimal     '06 A(11)*	含稅總金額
        Dim TaxAmt As Decimal     '07 A(11)*Tax 05 A(11)*	稅額
        Dim NTAmt As Decimal '小費
        Dim CardNo As String    '信用卡號
        Dim PosID As String
    End Structure
    
    ''' <summary>
    ''' Copies BK35\EXE from the drive picked in cboUsbDiskC over C:\BK35\EXE. BKTCPSrv.exe and
    ''' BKKPortSrv.exe are then copied only if each source folder exists and its own prompt is
    ''' accepted. The button is hidden while the copy runs.
    ''' </summary>
    Private Sub cmdCopyEXE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopyEXE.Click
        On Error GoTo ErrHand
        Dim strExeSource As String
        Dim C As String, D As String, A As String
        Dim B As String
        
        C = cboUsbDiskC.Text
        If C = "" Then
            D = _T("沒有指定原POS機換下的磁碟C:\代號", "")
            txtP1.AppendText(D & vbCrLf)
            GoTo ErrExit
        End If
        strExeSource = AddBackslash(C, "\") & "BK35\EXE"
        B = "C:\BK35\EXE"
        sender.Visible = False

        ' Both the source and the target folder must already exist. Otherwise the missing one is
        ' logged and nothing is copied.
        If Not DirExists(strExeSource) Then
            D = _T("沒有找到原POS機的", "") & strExeSource
            txtP1.AppendText(D & vbCrLf)
        ElseIf Not DirExists(B) Then
            D = _T("沒有找到新POS機的", "") & B
            txtP1.AppendText(D & vbCrLf)
        Else
            D = "確定要將" & strExeSource & "複製到:" & vbCrLf & B & "?"
            If Not frmSure.ShowMsg(D, "", True) Then GoTo ErrExit
            
            Me.Cursor = Cursors.WaitCursor
            DoEvents

            ' Overwrite True replaces existing files in the target.
            My.Computer.FileSystem.CopyDirectory(strExeSource, B, True)
            D = _T("複製完成:", "") & B
            txtP1.AppendText(D & vbCrLf)
            
            strExeSource = AddBackslash(C, "\") & "BKTCPSrv"
            If DirExists(strExeSource) Then
                D = "是否複製BKTCPSrv?"
                If frmSure.ShowMsg(D, "", True) Then

                    strExeSource = AddBackslash(C, "\") & "BKTCPSrv"
                    B = "C:\BKTCPSrv"
                    File.Copy(strExeSource & "\BKTCPSrv.exe", B & "\BKTCPSrv.exe", True)
                    D = _T("複製完成:", "") & B
                    txtP1.AppendText(D & vbCrLf)
                End If
            End If
            

            strExeSource = AddBackslash(C, "\") & "BKKPortSrv"
            If DirExists(strExeSource) Then
                D = "是否複製BKKPortSrv?"
                If frmSure.ShowMsg(D, "", True) Then

                    B = "C:\BKKPortSrv"
                    File.Copy(strExeSource & "\BKKPortSrv.exe", B & "\BKKPortSrv.exe", True)
                    D = _T("複製完成:", "") & B
                    txtP1.AppendText(D & vbCrLf)
                End If
            End If

        End If
' Every exit path passes through here, including a missing drive or a declined prompt, so the
' button and cursor are always restored.
ErrExit:
        On Error Resume Next
        sender.Visible = True
        Me.Cursor = Cursors.Default
        DoEvents
        Exit Sub
ErrHand:
        Call ErrorProc("cmdCopyEXE_Click")
        Resume ErrExit
        
    End Sub

    Private Sub TabPage_SelectedTabChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabPage.SelectedTabChanged

    End Sub

End Class
