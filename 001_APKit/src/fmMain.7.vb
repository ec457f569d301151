' Regenerates electronic-invoice text files for every invoice whose OPDate lies between the dates
' in txtDateB and txtDateE. Both button handlers query Invoice, fill an InvExt and an item list
' per invoice from the Invoice and InvE tables, join the header fields into one comma-separated
' line, and pass it with the items to WriteInvE; invoices with a DelMark also get a void file.
' Output goes to a dated InvTXT folder under the application path, with InvNoList.TXT naming the
' invoices of note. Each handler swaps the global gvInvE_D for its run and restores it on exit,
' even after an error. Option Compare Text makes the string comparisons here case-insensitive,
' such as the "C/N:" prefix and the "TALBEMEX" check.
Option Compare Text
Partial Public Class fmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents cmdFixInvE_TALBEMEX As System.Windows.Forms.Button

    ''' <summary>
    ''' Double-clicking the start-date box opens the shared date picker and copies the chosen date
    ''' in only when PickDate returns True, so a cancelled pick leaves the text unchanged.
    ''' </summary>
    Private Sub txtDateB_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDateB.DoubleClick
        On Error GoTo ErrorHandler
        Dim S As String = ""
        Dim lsFL As String = ""

        If frmDate.PickDate("", "") Then
            txtDateB.Text = frmDate.DatePicked
        End If

ProgramExit:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        ErrorProc("txtDateB_DoubleClick")
        Resume ProgramExit
        Resume Next

    End Sub

    ''' <summary>
    ''' Same picker flow as the start date, feeding the end of the OPDate range used by both button
    ''' handlers.
    ''' </summary>
    Private Sub txtDateE_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDateE.DoubleClick
        On Error GoTo ErrorHandler
        Dim S As String = ""
        Dim lsFL As String = ""

        If frmDate.PickDate("", "") Then
            txtDateE.Text = frmDate.DatePicked
        End If

ProgramExit:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        ErrorProc("txtDateE_DoubleClick")
        Resume ProgramExit
        Resume Next

    End Sub

    Private Sub cmdFix200804_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFix200804.Click
        '200804修正
        On Error GoTo ErrorHandler
        Dim lnZero As Decimal
        Dim lnNTAmt As Decimal
        Dim lnCount As Integer, lnFixCount As Integer
        Dim lsItems As List(Of String)
        Dim oFC As FitsConnection
        Dim oRS As FitsRS
        Dim lsPath As String, sCS As String, lsNo As String, lsDelMk As String, lsUpd As String
        Dim lsMsg As String
        ' gvInvE_D is cleared for this run so whatever reads it while files are written sees an
        ' empty value; ProgramExit puts the saved value back.
        Dim saveInvE As String = gvInvE_D
        gvInvE_D = ""

        sCS = "Provider=SQLOLEDB.1;Password=<password>;Persist Security Info=True;User ID=idsa;"
        sCS &= "Initial Catalog=BKSQL;Data Source=(local)"
        oFC = New FitsConnection(sCS)

        ' Files go into a per-day folder; if it still does not exist after MkDir, the run falls
        ' back to the application folder itself.
        lsPath = App.Path & "\InvTXT_" & Format(Now, "yyyyMMdd")
        If Not DirExists(lsPath) Then MkDir(lsPath)
        If Not DirExists(lsPath) Then
            WriteLog(_T("無法產生建備份路徑", ""))
            lsPath = App.Path
        End If
        WriteLog(_T("備份資料夾:", "") & lsPath)
        If Not DirExists(lsPath & "\Void") Then MkDir(lsPath & "\Void")
        CheckIDE()

        Dim lsOut As String = lsPath & "\InvNoList.TXT"
        Dim SW As New System.IO.StreamWriter(lsOut, False, System.Text.Encoding.Default)
        Dim S As String, sFile As String
        lnCount = 0
        lnFixCount = 0
        lsItems = New List(Of String)
        Dim poInv As InvExt = Nothing
        vSQL = "SELECT * "
        vSQL &= " From INVOICE"
        ' Both bounds are inclusive and the rows come back in RNo order, so the files and the list
        ' are produced in that order.
        vSQL &= " WHERE OPDate >= " & oFC.QuotDate(txtDateB.Text)
        vSQL &= "   And OPDate <= " & oFC.QuotDate(txtDateE.Text)
        vSQL &= " ORDER BY RNo"
        oRS = oFC.Execute(vSQL, 0)
        Do While Not oRS.EOF
            lnCount += 1
            lsNo = oRS("InvNo") & ""
            lsDelMk = oRS("DelMark") & ""
            lsUpd = oRS("UpdDate") & ""
            ' getInvExtData returns False when the invoice or its InvE lines are missing; such
            ' invoices are skipped without a file.
            If Not getInvExtData(oFC, lsNo, poInv, lsItems) Then GoTo NextData
            ' A negative pre-tax amount is folded into NTAmt, e.g. PreTax -20 with NTAmt 100
            ' becomes PreTax 0 and NTAmt 80.
            If poInv.InvPreTaxAmt < 0 Then
                poInv.NTAmt += poInv.InvPreTaxAmt
                poInv.InvPreTaxAmt = 0
            End If
            ' lnNTAmt is the amount left after NTAmt and pre-tax are taken off, which should equal
            ' the tax; lnZero is the expected tax, 0 without a BNo.
            If poInv.BNo = "" Then
                lnNTAmt = poInv.InvAmt - poInv.NTAmt - poInv.InvPreTaxAmt
                lnZero = 0
            Else
                lnNTAmt = poInv.InvAmt - poInv.NTAmt - poInv.InvPreTaxAmt
                ' Tax is backed out of a 5% tax-inclusive taxable part and rounded half up: InvAmt
                ' 1050, NTAmt 0 gives 1050/1.05*0.05 = 50, plus 0.5 then Int gives 50.
                lnZero = Int((poInv.InvAmt - poInv.NTAmt) / 1.05 * 0.05 + 0.5)
            End If
            ' When stored amounts already agree, the invoice is skipped only if chkFixOnly is
            ' ticked; any mismatch is listed in InvNoList.TXT and counted, and files are rewritten
            ' either way.
            If lnNTAmt = lnZero Then
                If chkFixOnly.Checked Then GoTo NextData
            Else
                sFile = lsNo
                SW.WriteLine(sFile)
                lnFixCount += 1
            End If

            ' Pre-tax is recomputed so the parts add up: InvAmt 1050, NTAmt 0, tax 50 gives 1000;
            ' when the whole amount is NTAmt, lnZero is 0 and pre-tax equals NTAmt.
            If poInv.InvAmt = poInv.NTAmt Then
                poInv.InvPreTaxAmt = poInv.NTAmt
            Else
                poInv.InvPreTaxAmt = poInv.InvAmt - poInv.NTAmt - lnZero
            End If
            S = ""
            S = poInv.InvDate
            ' Field order in this line is the layout WriteInvE receives; the tax slot carries the
            ' recomputed lnZero rather than a stored value.
            S &= "," & FormatFS(poInv.FileDate, "HH:mm:SS")
            S &= "," & poInv.CheckNo
            S &= "," & poInv.BNo 'BNO
            S &= "," & poInv.CarrierCode
            S &= "," & poInv.LoveCode
            S &= "," & poInv.RandomCode
            S &= "," & poInv.InvPreTaxAmt
            S &= "," & lnZero
            S &= "," & poInv.InvAmt
            S &= "," & poInv.PayType
            S &= "," & poInv.CarrierType
            S &= "," & poInv.SpecialAcctName
            S &= "," & poInv.NTAmt
            If poInv.CardNo <> "" Then S &= ",卡號末四碼:" & RightFS(poInv.CardNo, 4)

            If Not WriteInvE(S, lsItems, lsPath & "\" & lsNo & ".txt") Then
                lsMsg = "發票文字檔寫入錯誤"
                frmMsg.ShowMsg(lsMsg, "", False)
            End If

            ' Deleted invoices also get a void file with invoice date, update date and time, and
            ' BNo; UpdDate falls back to FileDate when empty.
            If lsDelMk <> "" Then
                If lsUpd = "" Then lsUpd = poInv.FileDate
                ' Errors are trapped locally so one failed void file shows a message and the loop
                ' goes on; the normal handler is switched back on afterwards.
                On Error Resume Next
                Err.Number = 0
                S = poInv.InvDate & ","
                S &= FormatFS(lsUpd, "yyyy/MM/dd") & ","
                S &= FormatFS(lsUpd, "HH:mm:ss") & ","
                S &= poInv.BNo 'BNO
                WriteText(S, lsPath & "\Void\" & lsNo & ".txt", Nothing)
                If Err.Number <> 0 Then
                    lsMsg = "寫入電子發票作廢檔案有問題" & lsNo
                    frmMsg.ShowMsg(lsMsg, "", False)
                End If
                On Error GoTo ErrorHandler
            End If
NextData:
            oRS.MoveNext()
        Loop

        lsMsg = "處理發票筆數:" & lnCount & ", 修正筆數:" & lnFixCount
        lsMsg &= vbCrLf & "轉出資料夾:" & lsPath
        frmMsg.ShowMsg(lsMsg, "", False)
        ' The output folder is opened only when at least one invoice was listed as needing a fix.
        If lnFixCount > 0 Then StartDoc(lsPath, 1)

ProgramExit:
        On Error Resume Next
        gvInvE_D = saveInvE
        SW.Close()
        Exit Sub

ErrorHandler:
        ErrorProc("cmdFix200804_Click")
        Resume ProgramExit
        Resume Next

    End Sub

    Private Function getInvExtData(ByVal poFC As FitsConnection, ByVal psInvNo As String, _
            ByRef puInvExt As InvExt, ByRef plsItems As List(Of String)) As Boolean
        On Error GoTo ErrorHandler
        ' The result stays False unless both tables yield rows, so every early exit reports
        ' failure to the caller.
        getInvExtData = False

        'Reset ByRef
        puInvExt.InvDate = ""
        puInvExt.CheckNo = ""
        puInvExt.BNo = ""
        puInvExt.FileDate = ""
        puInvExt.InvAmt = 0
        puInvExt.CardNo = ""
        puInvExt.RandomCode = ""
        puInvExt.CarrierType = "" '載具類型
        puInvExt.CarrierCode = "" '載具編號
        puInvExt.LoveCode = "" '捐助碼
        puInvExt.PayType = "" '付款方式
        puInvExt.SpecialAcctName = "" '存入專戶名稱
        puInvExt.InvPreTaxAmt = 0 '未稅金額
        puInvExt.TaxAmt = 0 '稅額
        puInvExt.NTAmt = 0 '免稅銷售額

        Dim liIndex As Integer
        Dim poRs As FitsRS
        Dim lsValue As String, lsType As String, lsErr As String, lsRemk As String
        Dim S As String = ""

        vSQL = "Select * From Invoice Where InvNo = " & QuotStr(psInvNo, False)
        poRs = poFC.Execute(vSQL, 0)
        If poRs.EOF Then
            lsErr = "查不到發票資料"
            frmMsg.ShowMsg(lsErr, "", False)
            GoTo ProgramExit
        End If
        puInvExt.InvDate = poRs("InvDate") & ""
        puInvExt.CheckNo = poRs("CheckNo") & ""
        puInvExt.BNo = poRs("BNo") & ""
        puInvExt.FileDate = poRs("FileDate") & ""
        puInvExt.InvAmt = ValFS(poRs("InvAmt") & "")
        lsRemk = poRs("Remark") & ""
        ' A remark such as "C/N:1234" stores its last four characters; a bare "C/N:" is ignored by
        ' the length check.
        If LeftFS(lsRemk, 4) = "C/N:" And Len(lsRemk) > 4 Then
            puInvExt.CardNo = "卡號末四碼:" & RightFS(lsRemk, 4)
        End If

        vSQL = "Select * From InvE Where InvNo = " & QuotStr(psInvNo, False)
        vSQL &= " Order By ListNo "
        poRs = poFC.Execute(vSQL, 0)
        If poRs.EOF Then
            lsErr = "查不到InvE發票明細:" & psInvNo
            WriteLog(lsErr)
            GoTo ProgramExit
        End If

        ' The item list is cleared only once InvE rows are known to exist; on the earlier exits it
        ' keeps the previous contents, but the False result makes the caller skip it.
        plsItems.Clear()

        Do While Not poRs.EOF
            liIndex = CInt(ValFS(poRs("ListNo") & ""))
            lsType = poRs("LineType") & ""
            lsValue = poRs("LineText") & ""
            ' Lines with ListNo above zero are item lines, kept in ListNo order; other lines are
            ' header values keyed by LineType, and unknown types are ignored.
            If liIndex > 0 Then
                plsItems.Add(lsValue)
            Else
                Select Case lsType

                Case "Random" : puInvExt.RandomCode = lsValue '隨機碼
                Case "CarrierType" : puInvExt.CarrierType = lsValue '載具類型
                Case "CarrierCode" : puInvExt.CarrierCode = lsValue '載具編號
                Case "LoveCode" : puInvExt.LoveCode = lsValue '捐助碼
                Case "InvPayType" : puInvExt.PayType = lsValue '付款方式
                ' An InvAmt line in InvE overrides the amount read from the Invoice table.
                Case "InvAmt" : puInvExt.InvAmt = ValFS(lsValue)
                Case "InvPreTaxAmt" : puInvExt.InvPreTaxAmt = ValFS(lsValue)
                Case "NTAmt" : puInvExt.NTAmt = ValFS(lsValue)

                End Select
            End If
            poRs.MoveNext()
        Loop

        getInvExtData = True

ProgramExit:
        On Error Resume Next
        Exit Function

ErrorHandler:
        ErrorProc("getInvExtData")
        Resume ProgramExit
        Resume Next

    End Function

    ''' <summary>
    ''' Runs on cmdFixInvE_RPSC clicks and rewrites files for every invoice in range from getSetInvE
    ''' or getSetInvE_TALBEMEX, with gvInvE_D set to "Y" while it runs.
    ''' </summary>
    Private Sub cmdFixInvE_TALBEMEX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFixInvE_RPSC.Click
        '重新計算電子發票資料
        On Error GoTo ErrorHandler
        Dim lnNTAmt As Decimal
        Dim lnInvAmt As Decimal, lnVerify As Decimal
        Dim lnCount As Integer, lnFixCount As Integer
        Dim lsItems As List(Of String)
        Dim oFC As FitsConnection
        Dim oRS As FitsRS
        Dim lsPath As String, sCS As String, lsNo As String, lsDelMk As String, lsUpd As String
        Dim lsMsg As String
        Dim saveInvE As String = gvInvE_D
        gvInvE_D = "Y"

        sCS = "Provider=SQLOLEDB.1;Password=<password>;Persist Security Info=True;User ID=idsa;"
        sCS &= "Initial Catalog=BKSQL;Data Source=(local)"
        oFC = New FitsConnection(sCS)

        lsPath = App.Path & "\InvTXT_" & Format(Now, "yyyyMMdd")
        If Not DirExists(lsPath) Then MkDir(lsPath)
        If Not DirExists(lsPath) Then
            WriteLog(_T("無法產生建備份路徑", ""))
            lsPath = App.Path
        End If
        WriteLog(_T("備份資料夾:", "") & lsPath)
        If Not DirExists(lsPath & "\Void") Then MkDir(lsPath & "\Void")

        ' CustApp picks the loader below; if the parameter cannot be read it is treated as empty
        ' and the general getSetInvE is used.
        If Not oFC.GetParamValue("CustApp", gvCustApp) Then gvCustApp = ""
        WriteLog("CustApp = " & gvCustApp)

        'Read TALBEMEX OrigData
        fgCheckInv.Rows = 0
        ' lsNo holds the check-file path here before being reused for invoice numbers in the loop.
        lsNo = App.Path & "\TALBEMEX_ChkInv.txt"
        Dim SW As System.IO.StreamWriter, S As String, sFile As String
        If FileExists(lsNo) Then
            Dim FR As System.IO.StreamReader = New System.IO.StreamReader(lsNo, System.Text.Encoding.Default)
            Do While FR.EndOfStream = False
                ' Each check-file line becomes a grid row, commas turned into tabs so fields land
                ' in columns; column 0 holds the invoice number and column 4 the listed amount.
                fgCheckInv.AddItem(FR.ReadLine().Replace(",", vbTab))
            Loop
            FR.Close()
            DoEvents()
            fgCheckInv.Visible = True
            lblMsg.Text = "Read:" & fgCheckInv.Rows - 1
        End If
        CheckIDE()
        Dim lnFirstRow As Integer
        ' The button is hidden and the cursor set to wait while DoEvents lets the form repaint,
        ' and both are restored at ProgramExit.
        cmdFixInvE_RPSC.Visible = False
        Me.Cursor = Cursors.WaitCursor
        DoEvents()

        Dim lsOut As String = lsPath & "\InvNoList.TXT"
        SW = New System.IO.StreamWriter(lsOut, False, System.Text.Encoding.Default)
        lnCount = 0
        lnFixCount = 0
        lsItems = New List(Of String)
        Dim poInv As InvExt = Nothing
        vSQL = "SELECT * "
        vSQL &= " From INVOICE"
        vSQL &= " WHERE OPDate >= " & oFC.QuotDate(txtDateB.Text)
        vSQL &= "   And OPDate <= " & oFC.QuotDate(txtDateE.Text)
        vSQL &= " ORDER BY RNo"
        oRS = oFC.Execute(vSQL, 0)
        Do While Not oRS.EOF
            lsNo = oRS("InvNo") & ""
            lnInvAmt = ValFS(oRS("InvAmt") & "")

            lnVerify = lnInvAmt
            'Verify TALBEMEX OrigData
            If fgCheckInv.Rows > 0 Then
                lnFirstRow = fgCheckInv.FindRow(lsNo, 0, 1)
                If lnFirstRow < 1 Then GoTo NextData
                lnVerify = ValFS(fgCheckInv(lnFirstRow, 4))
                ' An amount mismatch is logged here and also written to InvNoList.TXT below, but
                ' the invoice is still processed.
                If lnVerify <> lnInvAmt Then '發票與核對檔金額不同
                    WriteLog("核對發票金額不符:" & lsNo & ",實開:" & lnInvAmt & " <> 表列:" & lnVerify)
                End If
            End If

            lnCount += 1
            lsNo = oRS("InvNo") & ""
            lsDelMk = oRS("DelMark") & ""
            lsUpd = oRS("UpdDate") & ""

            If gvCustApp = "TALBEMEX" Then
                If Not getSetInvE_TALBEMEX(oFC, lsNo, poInv, lsItems) Then
                    WriteLog("getSetInvE_RPSC錯誤:" & lsNo)
                    GoTo NextData
                End If
            ElseIf Not getSetInvE(oFC, lsNo, poInv, lsItems) Then
                WriteLog("getSetInvE_RPSC錯誤:" & lsNo)
                GoTo NextData
            End If

            sFile = lsNo
            If lnVerify <> lnInvAmt Then
                sFile = lsNo & "=> 核對檔發票金額不符, 實開:" & lnInvAmt & " <> 表列:" & lnVerify
                SW.WriteLine(sFile)
            End If
            ' Here every invoice that loads is counted as fixed, so lnFixCount equals lnCount less
            ' loader failures.
            lnFixCount += 1
            ' The tax slot of the header line is written as 0 in this routine, unlike the
            ' recomputed tax in cmdFix200804_Click.
            lnNTAmt = 0
            S = ""
            S = poInv.InvDate
            S &= "," & FormatFS(poInv.FileDate, "HH:mm:SS")
            S &= "," & poInv.CheckNo
            S &= "," & poInv.BNo 'BNO
            S &= "," & poInv.CarrierCode
            S &= "," & poInv.LoveCode
            S &= "," & poInv.RandomCode
            S &= "," & poInv.InvPreTaxAmt
            S &= "," & lnNTAmt
            S &= "," & poInv.InvAmt
            S &= "," & poInv.PayType
            S &= "," & poInv.CarrierType
            S &= "," & poInv.SpecialAcctName
            S &= "," & poInv.NTAmt
            If poInv.CardNo <> "" Then S &= ",卡號末四碼:" & RightFS(poInv.CardNo, 4)

            gvInvE_D = "Y"
            If Not WriteInvE(S, lsItems, lsPath & "\" & lsNo & ".txt") Then
                lsMsg = "發票文字檔寫入錯誤"
                frmMsg.ShowMsg(lsMsg, "", False)
            End If

            ' Void files follow the same rule and local error trap as in cmdFix200804_Click.
            If lsDelMk <> "" Then
                If lsUpd = "" Then lsUpd = poInv.FileDate
                On Error Resume Next
                Err.Number = 0
                S = poInv.InvDate & ","
                S &= FormatFS(lsUpd, "yyyy/MM/dd") & ","
                S &= FormatFS(lsUpd, "HH:mm:ss") & ","
                S &= poInv.BNo 'BNO
                WriteText(S, lsPath & "\Void\" & lsNo & ".txt", Nothing)
                If Err.Number <> 0 Then
                    lsMsg = "寫入電子發票作廢檔案有問題" & lsNo
                    frmMsg.ShowMsg(lsMsg, "", False)
                End If
                On Error GoTo ErrorHandler
            End If

NextData:
            oRS.MoveNext()
        Loop
        lsMsg = "處理發票筆數:" & lnCount & ", 修正筆數:" & lnFixCount
        lsMsg &= vbCrLf & "轉出資料夾:" & lsPath
        frmMsg.ShowMsg(lsMsg, "", False)
        If lnFixCount > 0 Then StartDoc(lsPath, 1)

ProgramExit:
        On Error Resume Next
        ' Cleanup runs with errors ignored, so the global flag, the list file, the button and the
        ' cursor are restored even after a failure.
        gvInvE_D = saveInvE
        SW.Close()
        cmdFixInvE_RPSC.Visible = True
        Me.Cursor = Cursors.Default
        DoEvents()
        Exit Sub

ErrorHandler:
        ErrorProc("cmdFixInvE_TALBEMEX")
        Resume ProgramExit
        Resume Next
    End Sub

End Class
