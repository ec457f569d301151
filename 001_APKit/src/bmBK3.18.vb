' Voids and un-voids invoices in the database, writes the matching e-invoice upload text files,
' restores e-invoice registration settings from a backup folder, and makes a daily CSV backup of
' e-invoice rows. InvoiceVoid and InvoiceUnVoid both read the invoice row by number and, when
' e-invoicing is on, allow changes only on the issuing POS. They then change DelMark, write or
' delete a file under the InvE_Dir folder, and can pass the linked bill to CheckVoid or
' CheckUnVoid. RestoreInvE_Reg copies a backup folder into InvE_Dir, reads the first line of its
' text files, checks them against the business day, and saves them as settings. Option Compare
' Text makes every string comparison here case-insensitive, so "x" matches "X".
Option Compare Text
Partial Module bmBK3
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Every validation step exits with False before the database changes. The function returns
    ''' True only when the update touched exactly one row and, if pbVoidCheck is set, CheckVoid also
    ''' succeeded. A failed upload-file write after the update shows a message but does not change
    ''' the result.
    ''' </summary>
    Public Function InvoiceVoid(ByVal psInvNo As String, _
            Optional ByVal pbVoidCheck As Boolean = True) As Boolean
        'INPUT:InvNo
        'OUT  :發票作廢更新 + 電子發票上傳檔案
        'Return  True:成功, False:失敗
        On Error GoTo ErrHand

        ' Set first so that every early Exit Function reports failure.
        InvoiceVoid = False
        Dim eRS As FitsRS, vFD As Object
        Dim vFN As String, vInvoiceDate As String
        Dim vCheckNo As Object, vCheckDate As Object
        Dim vmark As Object, vRNo As Object
        Dim vFiller As Object, vNow As String = ""
        Dim vBNo As Object, vOPDate As String
        Dim vsFileName As String, vInvEPath As String

        ' InvE_Dir is read in every case, but it is only validated when gvInvE is "Y". The Void
        ' file path below is still built from it.
        vInvEPath = GetSetting("BK3", "IP", "InvE_Dir", "")
        If gvInvE = "Y" Then
            If vInvEPath = "" Then
                vMsg = "備份路徑錯誤(InvE_Dir)"
                frmMsg.ShowMsg(vMsg, "", False)
                Exit Function
            Else
                If DirExists(vInvEPath) = False Then
                    vMsg = "備份路徑錯誤:" & vInvEPath
                    frmMsg.ShowMsg(vMsg, "", False)
                    Exit Function
                End If
            End If
        End If

        If psInvNo = "" Then
            vMsg = "參數錯誤"
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Function
        End If

        goFC.SQL = " select * from invoice where invno = " & QuotStr(psInvNo, False)
        eRS = goFC.Execute("", 0)
        ' An unknown invoice number returns False with no message.
        If eRS.EOF Then Exit Function

        ' Appending "" turns database nulls into empty strings, so the comparisons with "" below
        ' work on null columns.
        vRNo = eRS("rno") & ""
        vOPDate = eRS("opdate") & ""
        vInvoiceDate = eRS("invdate") & ""
        vmark = eRS("delmark") & ""
        vCheckNo = eRS("checkno") & ""
        vFiller = eRS("POSID") & ""
        vBNo = eRS("BNo") & ""
        ' Any non-empty DelMark counts as already voided, and the mark itself is added to the
        ' message.
        If vmark <> "" Then
            vMsg = "本發票已作廢, 無法執行" & vmark
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Function
        End If

        ' When pbVoidCheck is False, the bill is not looked at here and CheckVoid is skipped at
        ' the end. A bill number with no OCHECK row also lets the void continue.
        If pbVoidCheck Then
            vSQL = "Select * From OCHECK "
            vSQL = vSQL & " WHERE CheckNo = " & QuotStr(vCheckNo, False)
            eRS = goFC.Execute(vSQL, 0)
            If Not eRS.EOF Then
                vCheckDate = eRS("DelMark") & ""
                If vCheckDate = "X" Then
                    vMsg = "對應帳單已作廢, 請用[設定做廢記號]處理, 帳單號:" & vCheckNo
                    frmMsg.ShowMsg(vMsg, "", False)
                    Exit Function
                End If
            End If
        End If

        If gvUseInvE = "Y" Then '是否使用電子發票
            ' The POSID stored on the invoice must equal this machine's gPOSID. Because of Option
            ' Compare Text, this comparison ignores case.
            If vFiller <> gPOSID Then
                vMsg = "電子發票必需在同一台POS機上作異動處理"
                frmMsg.ShowMsg(vMsg, "", False)
                Exit Function
            End If
        End If

        ' DelMark 'X' is the void mark that the check above and InvoiceUnVoid work with.
        vSQL = "UPDATE INVOICE SET DelMark = 'X' "
        vSQL = vSQL & " , UpdDate = " & gGetDate
        vSQL = vSQL & " WHERE InvNo = " & QuotStr(psInvNo, False)
        Call goFC.Execute(vSQL, vRecAffected)
        ' vRecAffected is filled by Execute. Any count other than one returns False without
        ' writing the log.
        If vRecAffected = 1 Then
            Call WriteAPLog(App.EXEName, "發票作廢", "發票號碼:" & psInvNo, Nothing)
        Else
            Exit Function
        End If
        ' From here on, errors in the file work do not reach ErrHand. The invoice is already
        ' marked, and a file failure is only reported through Err.Number.
        On Error Resume Next
        ' Cleared so that the check after WriteText sees only errors from the file steps.
        Err.Number = 0

        ' An empty invoice date falls back to the business date stored on the row.
        If vInvoiceDate = "" Then
            vInvoiceDate = vOPDate
        End If

        ' The file holds one comma-separated line with four fields: invoice date, today as
        ' yyyy/MM/dd, the time as HH:mm:ss, and BNo.
        vFD = vInvoiceDate & ","
        vFD = vFD & FormatFS(Now, "yyyy/MM/dd") & ","
        vFD = vFD & FormatFS(Now, "HH:mm:ss") & ","
        vFD = vFD & vBNo

        ' For example, if InvE_Dir is D:\InvE and the invoice number is N, the file is
        ' D:\InvE\Void\N.TXT.
        vsFileName = AddBackslash(vInvEPath, "\") & "Void\" & psInvNo & ".TXT"
        ' An existing file is removed even when gvInvE is not "Y", so no earlier Void file for
        ' this number is left behind.
        If FileExists(vsFileName) Then
            IO.File.Delete(vsFileName)
            DoEvents()
        End If
        If gvInvE = "Y" Then
            Call WriteText(vFD, vsFileName, Nothing)
            If Err.Number <> 0 Then
                vMsg = "寫入電子發票上傳檔案有問題" & psInvNo
                WriteAPLog(App.EXEName, "發票作廢", vMsg, Nothing)
                frmMsg.ShowMsg(vMsg, "", False)
            End If
        End If

        ' Error trapping is turned back on so that a failure inside CheckVoid goes to ErrHand.
        On Error GoTo ErrHand

        DoEvents()
        If pbVoidCheck = True Then   '發票作廢,產生帳單負向交易
            ' If CheckVoid fails, the invoice stays marked void but the function returns False.
            If CheckVoid(vCheckNo) = False Then Exit Function
        End If
        InvoiceVoid = True
AllExit:
        On Error Resume Next
        Exit Function
ErrHand:
        ' ErrorProc reports the error, and Resume AllExit returns whatever result was set, which
        ' is False at every point before the final assignment.
        Call ErrorProc("InvoiceVoid")
        Resume AllExit
    End Function

    ''' <summary>
    ''' Clears the void mark, found by RNo, and then can un-void the linked bill. With e-invoicing
    ''' on, an existing Void file is simply deleted. If there is none, an Unvoid file is written
    ''' instead.
    ''' </summary>
    Public Function InvoiceUnVoid(ByVal psInvNo As String, Optional ByVal pbUnVoidCheck As Boolean = True) As Boolean
        'INPUT:InvNo
        'OUT  :發票作廢取消更新 + 電子發票刪除上傳檔案記錄
        'Return  True:成功, False:失敗
        On Error GoTo ErrHand

        InvoiceUnVoid = False
        ' Unlike InvoiceVoid, an empty number or a missing InvE_Dir returns False with no message.
        If psInvNo = "" Then Exit Function
        Dim eRS As FitsRS, vFD As String
        Dim vFN As String, vInvoiceDate As String
        Dim vCheckNo As Object, vCheckDate As Object
        Dim vmark As Object, vRNo As Object
        Dim vFiller As Object
        Dim vBNo As String, vOPDate As Object

        Dim vsFileName As String, vInvEPath As String
        vInvEPath = GetSetting("BK3", "IP", "InvE_Dir", "")
        If gvInvE = "Y" Then
            If vInvEPath = "" Then Exit Function
            If DirExists(vInvEPath) = False Then Exit Function
        End If

        goFC.SQL = " select * from invoice where invno = " & QuotStr(psInvNo, False)
        eRS = goFC.Execute("", 0)
        If eRS.EOF Then Exit Function

        ' Appending "" turns nulls into empty strings, the same as in InvoiceVoid.
        vInvoiceDate = eRS("InvDate") & ""
        vRNo = eRS("rno") & ""
        vOPDate = eRS("opdate") & ""
        vmark = eRS("delmark") & ""
        vCheckNo = eRS("checkno") & ""
        vFiller = eRS("POSID") & ""
        vBNo = eRS("BNo") & ""

        If gvUseInvE = "Y" Then '是否使用電子發票
            If vFiller <> gPOSID Then
                vMsg = "電子發票必需在同一台POS機上作異動處理"
                frmMsg.ShowMsg(vMsg, "", False)
                Exit Function
            End If
        End If

        ' The branch depends on whether the Void file for this invoice is still in the folder.
        If gvInvE = "Y" Then
            vsFileName = AddBackslash(vInvEPath, "\") & "Void\" & psInvNo & ".TXT"
            If FileExists(vsFileName) Then
                IO.File.Delete(vsFileName)
                vSQL = "UPDATE INVOICE SET DelMark = '' "
                vSQL = vSQL & " , UpdDate = " & goFC.GetDateString
                ' RNo is joined into the SQL without quotes, so the value is used as a number.
                vSQL = vSQL & " WHERE RNo = " & vRNo
                Call goFC.Execute(vSQL, vRecAffected)
                Call WriteAPLog(App.EXEName, "發票作廢取消", "電子發票號碼:" & psInvNo, Nothing)
            Else
                ' The Unvoid line has six fields: invoice number, invoice date as yyyy/MM/dd, BNo,
                ' today's date, the time, and the fixed reason text. An empty or unparsable
                ' InvDate makes CVDate raise an error, which goes to ErrHand and returns False.
                vsFileName = AddBackslash(vInvEPath, "\") & "Unvoid\" & psInvNo & ".TXT"
                Dim pvText As String
                pvText = ""
                pvText = psInvNo
                pvText = pvText & "," & Format(CVDate(vInvoiceDate), "yyyy/MM/dd")
                pvText = pvText & "," & vBNo
                pvText = pvText & "," & Format(Now, "yyyy/MM/dd")
                pvText = pvText & "," & Format(Now, "HH:mm:ss")
                pvText = pvText & ",操作錯誤"
                ' An existing Unvoid file is only logged. WriteText still runs for it.
                If FileExists(vsFileName) Then
                    vMsg = "已做過回復發票作業!" & psInvNo
                    Call WriteAPLog(App.EXEName, "發票作廢", vMsg, Nothing)
                End If
                Call WriteText(pvText, vsFileName, Nothing)
                If Err.Number <> 0 Then '寫入電子發票上傳檔案失敗
                    vMsg = "寫入電子發票上傳檔案有問題,無法回復作廢發票:" & psInvNo
                    WriteAPLog(App.EXEName, "發票作廢", vMsg, Nothing)
                    frmMsg.ShowMsg(vMsg, "", False)
                    Exit Function
                End If
            End If
        End If
        ' Both branches end here, so DelMark is cleared whether or not e-invoicing is on.
        vSQL = "UPDATE INVOICE SET DelMark = '' "
        vSQL = vSQL & " , UpdDate = " & goFC.GetDateString
        vSQL = vSQL & " WHERE RNo = " & vRNo
        Call goFC.Execute(vSQL, vRecAffected)
        Call WriteAPLog(App.EXEName, "發票作廢取消", "發票號碼:" & psInvNo, Nothing)
        If pbUnVoidCheck Then
            ' If CheckUnVoid fails, the invoice stays un-voided but the result is False.
            If CheckUnVoid(vCheckNo) = False Then
                Exit Function
            End If
        End If
        InvoiceUnVoid = True
AllExit:
        On Error Resume Next
        Exit Function
ErrHand:
        Call ErrorProc("InvoiceUnVoid")
        Resume AllExit
    End Function

    '裝機後電子發票註冊資料復原
    Public Function RestoreInvE_Reg(ByRef psBNoDB As String, ByVal psComPort As String,
                                    Optional ByVal psRecoverDir As String = "") As Boolean
        '參數:
        'psBNoDB: 資料庫內的統編
        'psComPort: Com Port 代號, ex:COM2  
        'psRecoverDir:退回目錄=""顯示Folder BrowserDialog
        '傳回物件 psBNoDB 的統編值
        '如果復原失敗, 傳回值 False
        Dim vRecoverDir As String, ii As Integer, vInvEDir As String
        ' Reads four settings files and an optional fifth from a chosen folder, checks them, and
        ' writes them to the BK3 settings. Settings are saved before the BNo comparison, and a BNo
        ' mismatch only shows a message, so the function can still return True.
        Dim txt As String, r As IO.StreamWriter, pvSR As IO.StreamReader
        Dim bSameFolder As Boolean, vMsg As String
        On Error GoTo ErrHand
        Dim vStr() As String
        RestoreInvE_Reg = False
        Dim vPath As String, vExists As Boolean
        Dim InvLastFile As String
        Dim InvNoBEFile As String, InvNoBENextFile As String
        Dim vLastInvNo As String, vQR As String, vMinNo As String, vMaxNo As String, vNextNo As String
        Dim vBEMinNo As String, vBEMaxNo As String, vBEApplyNo As String
        Dim vInvYear As String, vInvMonth As String, vBNO As String, vAPIPWD As String, vApplyNo As String
        Dim vNextZero As String
        Dim vPOSID As String
        Dim vNextInvNoBE As String
        Dim vComPort As String
        Dim NowYear As String
        Dim NowInvTerm As String
        Dim InvNumFile As String

        vRecoverDir = ""
        '檢查基本資料夾
        vPath = "D:\"
        ' D:\ is used when it exists, otherwise C:\. This base is only used when no InvE_Dir
        ' setting exists yet.
        vExists = System.IO.Directory.Exists(vPath)
        If vExists = False Then
            vPath = "C:\"
        End If
        vNextZero = ""

        vInvEDir = GetSetting("BK3", "IP", "InvE_Dir", "")
        ' For example, with no setting on a machine that has a D: drive, D:\InvE is saved as the
        ' new InvE_Dir.
        If vInvEDir = "" Then
            vInvEDir = vPath & "InvE"
            SaveSetting("BK3", "IP", "InvE_Dir", vInvEDir)
        End If

        bSameFolder = False  '要還原的資料夾與還實際資料所在的資料夾為相同時
        ' An empty argument opens a folder picker that starts at InvE_Dir. Cancelling returns
        ' False.
        If psRecoverDir = "" Then
            Dim fBrowser As New System.Windows.Forms.FolderBrowserDialog
            fBrowser.ShowNewFolderButton = False
            If DirExists(vInvEDir) Then
                fBrowser.SelectedPath = vInvEDir
            End If
            If fBrowser.ShowDialog <> Windows.Forms.DialogResult.OK Then GoTo AllExit
            vRecoverDir = fBrowser.SelectedPath
        Else
            If DirExists(psRecoverDir) = False Then
                vMsg = _T("沒找到電子發票備份資料夾:", "") & psRecoverDir
                frmMsg.ShowMsg(vMsg, "", False)
                GoTo AllExit
            Else
                vRecoverDir = psRecoverDir
            End If
        End If
        ' This is a case-insensitive text comparison, so "d:\inve" equals "D:\InvE". A trailing
        ' backslash still makes the two differ.
        If vRecoverDir <> vInvEDir Then '要還原的資料夾與還實際資料所在的資料夾不相同
            bSameFolder = False
            If System.IO.Directory.Exists(vInvEDir) = False Then
                If MakeDirPath(vInvEDir) = False Then
                    vMsg = _T("無法建立資料夾:", "") & vInvEDir
                    Call frmMsg.ShowMsg(vMsg, "", False)
                    GoTo AllExit
                End If
            Else
                ' RenameDirectory takes only a new name, so D:\InvE becomes a sibling folder InvE_
                ' followed by the timestamp. An empty InvE_Dir is then created in its place.
                My.Computer.FileSystem.RenameDirectory(vInvEDir,
                                    "InvE_" & Format(DateTime.Now, "yyyyMMddhhmm"))
                If MakeDirPath(vInvEDir) = False Then
                    vMsg = _T("無法建立資料夾:", "") & vInvEDir
                    Call frmMsg.ShowMsg(vMsg, "", False)
                    GoTo AllExit
                End If
            End If

            '復原指定的資料夾 (/ADD, /VOID)
            If MakeDirPath(vInvEDir & "\ADD") = False Then
                vMsg = _T("無法建立資料夾:", "") & (vInvEDir & "\ADD")
                Call frmMsg.ShowMsg(vMsg, "", False)
                GoTo AllExit
            Else
                ' Each of ADD, VOID, UNVOID and ERR is created, then filled from the source with
                ' overwrite only when the source has that subfolder.
                If DirExists(vRecoverDir & "\ADD") Then
                    My.Computer.FileSystem.CopyDirectory(vRecoverDir & "\ADD", vInvEDir & "\ADD", True)
                End If
            End If
            Dim vPath2 As String
            vPath2 = vInvEDir & "\VOID"
            If MakeDirPath(vPath2) = False Then
                vMsg = _T("無法建立資料夾:", "") & (vPath2)
                Call frmMsg.ShowMsg(vMsg, "", False)
                GoTo AllExit
            Else
                If DirExists(vRecoverDir & "\VOID") Then
                    My.Computer.FileSystem.CopyDirectory(vRecoverDir & "\VOID", vInvEDir & "\VOID", True)
                End If
            End If

            vPath2 = vInvEDir & "\UNVOID"
            If MakeDirPath(vPath2) = False Then
                vMsg = _T("無法建立資料夾:", "") & (vPath2)
                Call frmMsg.ShowMsg(vMsg, "", False)
                GoTo AllExit
            Else
                If DirExists(vRecoverDir & "\UNVOID") Then
                    My.Computer.FileSystem.CopyDirectory(vRecoverDir & "\UNVOID", vInvEDir & "\UNVOID", True)
                End If
            End If

            vPath2 = vInvEDir & "\ERR"
            If MakeDirPath(vPath2) = False Then
                vMsg = _T("無法建立資料夾:", "") & (vPath2)
                Call frmMsg.ShowMsg(vMsg, "", False)
                GoTo AllExit
            Else
                If DirExists(vRecoverDir & "\ERR") Then
                    My.Computer.FileSystem.CopyDirectory(vRecoverDir & "\ERR", vInvEDir & "\ERR", True)
                End If
            End If

        Else '要還原的資料夾與還實際資料所在的資料夾為相同時
            ' When the folders are the same, nothing is copied and the files are read where they
            ' are.
            bSameFolder = True
        End If

        '開始處理復原訊息
        InvNumFile = vRecoverDir & "\InvData.txt"
        ' InvData.txt, InvLast.txt and InvNoBE.txt are required. InvNoBENext.txt and
        ' InvNextTerm.txt may be missing.
        If FileExists(InvNumFile) = False Then
            vMsg = _T("無法還原設定:InvData.txt找不到", "")
            Call frmMsg.ShowMsg(vMsg, "", False)
            GoTo AllExit
        End If

        If bSameFolder = False Then
            ' File.Copy is called without overwrite. The target root was just created empty, so no
            ' file of that name is there yet.
            System.IO.File.Copy(InvNumFile, vInvEDir & "\InvData.txt")
        End If
        ' After copying, every path points at the InvE_Dir copy.
        InvNumFile = vInvEDir & "\InvData.txt"

        InvLastFile = vRecoverDir & "\InvLast.txt"
        If FileExists(InvLastFile) = False Then
            vMsg = _T("無法還原設定:InvLast.txt找不到", "")
            Call frmMsg.ShowMsg(vMsg, "", False)
            GoTo AllExit
        End If

        If bSameFolder = False Then
            System.IO.File.Copy(InvLastFile, vInvEDir & "\InvLast.txt")
        End If

        InvLastFile = vInvEDir & "\InvLast.txt"

        InvNoBEFile = vRecoverDir & "\InvNoBE.txt"
        If FileExists(InvNoBEFile) = False Then
            vMsg = _T("無法還原設定:InvNoBE.txt找不到", "")
            Call frmMsg.ShowMsg(vMsg, "", False)
            GoTo AllExit
        End If

        If bSameFolder = False Then
            System.IO.File.Copy(InvNoBEFile, vInvEDir & "\InvNoBE.txt")
        End If
        InvNoBEFile = vInvEDir & "\InvNoBE.txt"

        InvNoBENextFile = vRecoverDir & "\InvNoBENext.txt"
        ' When the next-batch file is missing, the path still points at the source. The FileExists
        ' check further down fails again, and InvNoBE_Next is saved as empty.
        If FileExists(InvNoBENextFile) = False Then
        Else
            If bSameFolder = False Then
                System.IO.File.Copy(InvNoBENextFile, vInvEDir & "\InvNoBENext.txt")
            End If
            InvNoBENextFile = vInvEDir & "\InvNoBENext.txt"
        End If

        Dim InvNextTermFile As String
        InvNextTermFile = vRecoverDir & "\InvNextTerm.txt"
        ' InvNextTerm.txt is only copied. Nothing here reads it.
        If FileExists(InvNextTermFile) = False Then
            '兼容舊版 ,先找不到不作，設定期別且本期為最後一期到時會報錯
        Else
            If bSameFolder = False Then
                System.IO.File.Copy(InvNextTermFile, vInvEDir & "\InvNextTerm.txt")
            End If
        End If

        'Row /1
        '開始寫入發票號碼資料記錄
        pvSR = New System.IO.StreamReader(InvNumFile, System.Text.Encoding.Default)
        ' Only the first line of each file is used.
        If pvSR.EndOfStream Then ' 檔案是空的
            vMsg = _T("無法還原設定:InvData.txt檔案無資料", "")
            Call frmMsg.ShowMsg(vMsg, "", False)
            GoTo AllExit '設定失敗
        End If

        txt = pvSR.ReadLine
        pvSR.Close()
        vStr = Split(txt, ",")
        ' InvData.txt fields are: 0 BNo, 1 POSID, 2 QR code, 3 to 6 number-range values, and an
        ' optional 7 API password. The min, max and next numbers that get saved come from
        ' InvNoBE.txt and InvLast.txt instead.
        If vStr.Length < 7 Then
            vMsg = _T("檔案格式錯誤:InvData.txt", "")
            Call frmMsg.ShowMsg(vMsg, "", False)
            GoTo AllExit
        End If

        '開始填入輸入欄位
        vBNO = vStr(0)
        vPOSID = vStr(1)
        vQR = vStr(2)
        vMinNo = vStr(3)
        vMaxNo = vStr(4)
        vNextNo = vStr(5)
        vApplyNo = vStr(6)
        If vStr.Length > 7 Then
            vAPIPWD = vStr(7)
        Else
            vAPIPWD = ""
        End If

        'Row /2
        '開始寫入發票本兆號
        pvSR = New System.IO.StreamReader(InvLastFile, System.Text.Encoding.Default)
        If pvSR.EndOfStream Then ' 檔案是空的
            vMsg = _T("無法還原設定,檔案無資料:" & InvLastFile, "")
            Call frmMsg.ShowMsg(vMsg, "", False)
            GoTo AllExit
        End If

        txt = pvSR.ReadLine
        pvSR.Close()
        vStr = Split(txt, ",")
        If vStr.Length < 1 Then
            vMsg = _T("檔案格式錯誤:" & InvLastFile, "")
            Call frmMsg.ShowMsg(vMsg, "", False)
            GoTo AllExit
        End If
        ' The first field of InvLast.txt is saved as NextInvNo.
        vLastInvNo = vStr(0)

        'Row /3
        '寫入發票本期
        pvSR = New System.IO.StreamReader(InvNoBEFile, System.Text.Encoding.Default)
        If pvSR.EndOfStream Then ' 檔案是空的
            vMsg = _T("無法還原設定,檔案無資料:" & InvNoBEFile, "")
            Call frmMsg.ShowMsg(vMsg, "", False)
            GoTo AllExit
        End If
        txt = pvSR.ReadLine
        pvSR.Close()
        vStr = Split(txt, ",")
        ' The line needs at least 5 fields: MinNo, MaxNo, ApplyNo, InvYear and InvMonth.
        If vStr.Length < 5 Then
            vMsg = _T("檔案格式錯誤:" & InvNoBEFile, "")
            Call frmMsg.ShowMsg(vMsg, "", False)
            GoTo AllExit
        End If

        vBEMinNo = vStr(0)
        vBEMaxNo = vStr(1)
        vBEApplyNo = vStr(2)
        vInvYear = vStr(3)
        vInvMonth = vStr(4)

        ' Only the first two characters are compared. For example, AB12345000 and AB12345678 pass,
        ' but a last number starting with CD is rejected.
        If LeftFS(vBEMinNo, 2) <> LeftFS(vLastInvNo, 2) Then
            vMsg = "本批號碼字軌與下一張號碼字軌不符, 無法作業"
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo AllExit
        End If

        ' An empty business day defaults to today in gCalendar format.
        If gOPDate = "" Then gOPDate = Format(Today, gCalendar)
        If getInvYearTerm(gOPDate, NowYear, NowInvTerm) = False Then GoTo AllExit
        ' This is an exact text comparison with the term from getInvYearTerm, so a term written in
        ' a different format, such as "1" against "01", is rejected.
        If vInvMonth <> NowInvTerm Then

            vMsg = _T("復原資料期別為:", "") & vInvMonth
            vMsg = vMsg & vbCrLf & _T("系統營業日為:", "") & gOPDate
            vMsg = vMsg & vbCrLf & _T("對應不符,請檢查營業日設定", "")
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo AllExit
        End If

        '寫入下期本批記錄
        If FileExists(InvNoBENextFile) Then
            pvSR = New System.IO.StreamReader(InvNoBENextFile, System.Text.Encoding.Default)
            If pvSR.EndOfStream Then ' 檔案是空的
                vMsg = _T("無法還原設定,檔案無資料:" & InvNoBENextFile, "")
                Call frmMsg.ShowMsg(vMsg, "", False)
                GoTo AllExit
            End If
            ' The whole first line is stored unparsed as the InvNoBE_Next setting.
            vNextInvNoBE = pvSR.ReadLine
            pvSR.Close()
        Else
            vNextInvNoBE = ""
        End If

        '基本資料設定
        vComPort = psComPort
        ' POSID is written under both AP7 and BK3. InvE is set to "Y" last, after all the values
        ' are stored.
        SaveSetting("AP7", "SYS", "POSID", vPOSID)
        SaveSetting("BK3", "SYS", "POSID", vPOSID)
        SaveSetting("BK3", "IP", "QRCode", vQR)
        SaveSetting("BK3", "IP", "MinInvNo", vBEMinNo)
        SaveSetting("BK3", "IP", "MaxInvNo", vBEMaxNo)
        SaveSetting("BK3", "IP", "NextInvNo", vLastInvNo)

        SaveSetting("BK3", "IP", "InvYear", vInvYear)
        SaveSetting("BK3", "IP", "InvMonth", vInvMonth)
        SaveSetting("BK3", "IP", "BNO", vBNO)
        SaveSetting("BK3", "IP", "APIPassword", vAPIPWD)
        SaveSetting("BK3", "IP", "ApplyNumber", vBEApplyNo)
        SaveSetting("BK3", "IP", "InvNoBE_Next", vNextInvNoBE)
        SaveSetting("BK3", "IP", "InvPrintPort", vComPort)
        SaveSetting("BK3", "SYS", "InvE", "Y")
        '以上主機的InvData.txt已讀入系統

        'Row /4
        '還原統編Check
        If psBNoDB = "XX" Then '沒有傳入統編時,使用備份資料的統編
            psBNoDB = vBNO
        ElseIf vBNO <> psBNoDB Then
            vMsg = "要還原的資料統編為:" & vBNO
            vMsg = vMsg & vbCrLf & "與參數檔設定不符合:" & psBNoDB
            vMsg = vMsg & vbCrLf & ", 請檢查."
            frmMsg.ShowMsg(vMsg, "", False)
        End If

        RestoreInvE_Reg = True
AllExit:
        On Error Resume Next
        ' Closes the reader when a GoTo left it open. Resume Next hides the error when no reader
        ' was ever opened.
        pvSR.Close()
        Exit Function
ErrHand:
        Call ErrorProc("RestoreInvE_Reg")
        Resume AllExit
    End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Writes every InvE row for one business date, in RNo order, to a CSV file named InvD plus the
    ''' date plus the store ID. It then deletes the file from exactly 120 days before. Files are
    ''' written to the given folder, or App.Path\..\DAT, or App.Path, whichever is found first.
    ''' </summary>
    Public Function DailyInvEBakup(ByVal pvOPDate As String,
                            ByVal pvBakPath As String) As Boolean
        On Error GoTo ErrHand
        DailyInvEBakup = False
        Dim pvFileName As Object
        ' The date is normalized to gCalendar so that QuotDate and FormatFS get a consistent
        ' format.
        pvOPDate = FormatFS(pvOPDate, gCalendar)

        vSQL = "SELECT "
        vSQL = vSQL & " OPDate, InvNo, ListNo,"
        vSQL = vSQL & "   LineType, LineText, Remark,"
        vSQL = vSQL & "   POSID , StoreID, FileDate"
        vSQL = vSQL & " From InvE"
        vSQL = vSQL & " WHERE OPDate = " & goFC.QuotDate(pvOPDate)
        vSQL = vSQL & "   ORDER BY RNo"
        Dim eRS = goFC.Execute(vSQL, 0)

        Dim vPath As String
        vPath = pvBakPath
        If DirExists(vPath) = False Then
            vPath = App.Path & "\..\DAT"
            If DirExists(vPath) = False Then
                vPath = App.Path
            End If
        End If

        ' For example, store S01 gives InvD followed by the date as yyyyMMdd, then _S01.txt.
        pvFileName = vPath & "\InvD" & FormatFS(pvOPDate, "yyyyMMdd") & "_" & gStoreID & ".txt"
        eRS.WriteToCSV(pvFileName, "", False)
        Call WriteLog("InvE備份:" & pvFileName)
        '刪除舊檔
        Dim pvCDate2 As Date
        ' Only the single file exactly 120 days back is deleted. A file for a day on which no
        ' backup ran is never reached by later runs.
        pvCDate2 = DateAdd(DateInterval.Day, -120, CVDate(pvOPDate))
        pvFileName = vPath & "\InvD" & Format$(pvCDate2, "yyyyMMdd") & "_" & gStoreID & ".txt"
        ' Kill raises an error when that file is missing. Resume Next keeps the error from
        ' reaching ErrHand, so the result is still True.
        On Error Resume Next
        Kill(pvFileName)

        DailyInvEBakup = True
AllExit:
        On Error Resume Next
        Exit Function
ErrHand:
        Call ErrorProc("bmBK3_DailyInvEBakup")
        Resume AllExit
    End Function

End Module
