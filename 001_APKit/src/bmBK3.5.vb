' Switches the electronic-invoice number batch from one two-month term to the next, using text
' files in the InvE folder and settings under BK3/IP. getInvYearTerm maps a date to its year and a
' term such as "05-06". CheckINVTerm compares that term with field 4 of invNoBE.txt. When the term
' has changed and this POS has no unsettled invoices, it places the next batch in InvNoBENext.txt
' and lets SetInvNoBE turn it into invNoBE.txt. CheckInvE_Next launches InvPost.exe ahead of time,
' so InvNextTerm.txt can already exist when CheckINVTerm runs. Every routine logs errors through
' ErrorProc and resumes at the next statement, so a failing step does not end the function.
Option Compare Text

Imports System.Text
Imports System.IO
Imports ADODB
Imports APCommLib
Imports APKit.bmADODB


Partial Module bmBK3

    ''' <summary>
    ''' Returns True when the stored batch already matches the term of gOPDate, or when the switch
    ''' to the next batch completed. Every failed check logs and shows a message, then returns
    ''' False.
    ''' </summary>
    Function CheckINVTerm(ByVal pvPath) As Boolean
        'pvPath 為invNOBE.txt 所在的備份路徑
        'return True,False
        On Error GoTo EH

        Dim liln As String = ""
        Dim lrRS As FitsRS
        Dim moIn As StreamReader
        Dim lsSQL As String, lsDir As String = ""

        Dim lsYear As String, lsTerm As String
        Dim lsTerm_Current As String
        Dim lsNote As String, liRC As Integer
        Dim lsFN, lsFN_Next As String

        CheckINVTerm = False

        lsYear = ""
        lsTerm = ""
        ' The term of the operating date, e.g. "03-04" for any day in March or April, is the value
        ' field 4 of invNOBE.txt must equal.
        If getInvYearTerm(bmBK3.gOPDate, lsYear, lsTerm) = False Then
            liln = "期別判斷錯誤:" & bmBK3.gOPDate
            bmBase.WriteLog(liln)
            frmMsg.ShowMsg(liln, "", False)
            Exit Function
        End If

        pvPath = AddBackslash(pvPath, "\")

        lsFN = "invNOBE.txt"
        lsDir = pvPath & lsFN
        lsTerm_Current = ""

        If Not FileExists(lsDir) Then
            liln = _T("在備份路徑找不到本批發票設定資料,請重新取號", "") & lsDir
            bmBase.WriteLog("CheckInvTerm:" & liln)
            frmMsg.ShowMsg(liln, "", False)
            Exit Function
        End If

        ' Only the first line is read; it holds the comma-separated batch fields that SetInvNoBE
        ' also parses.
        moIn = New StreamReader(lsDir, System.Text.Encoding.Default)
        lsSQL = moIn.ReadLine()
        moIn.Close()

        lsSQL = Trim(lsSQL)
        If lsSQL <> "" Then
            Dim lsAry As String()
            lsAry = Split(lsSQL, ",")
            ' Field 4 is the term, the same position SetInvNoBE stores as InvMonth. A line with
            ' fewer than five fields raises an error here. ErrorProc logs it and Resume Next skips
            ' the assignment, so lsTerm_Current stays empty and the check below stops the
            ' function.
            lsTerm_Current = lsAry(4)
        End If

        If lsTerm_Current = "" Then
            liln = _T("沒電子發票設定檔資料錯誤(invNOBE.txt),無法開立發票", "")
            bmBase.WriteLog("CheckInvTerm:" & liln)
            frmMsg.ShowMsg(liln, "", False)
            Exit Function
        End If

        ' Option Compare Text makes this comparison case-insensitive. A file term of "03-04" on an
        ' April operating date matches, and nothing else is done.
        If lsTerm_Current = lsTerm Then
            CheckINVTerm = True
            Exit Function
        End If

        '與目前期別不同, 表示期別已變換, 
        '是否可以即時下期別發票, 須視目前有沒有未上傳的branInvoice 
        '首先檢查有無尚未結帳的交易

        FitsDB.goFC.SQL = "select * from invoice where opdate is null and posid = " & bmBase.QuotStr(bmBK3.gPOSID, False)
        ' Invoice rows of this POS with a null opdate count as unsettled; any such row blocks the
        ' term change.
        lrRS = FitsDB.goFC.Execute("", liRC)
        If lrRS.EOF = False Then
            liln = _T("尚有未結帳交易，不可以換期別", "")
            bmBase.WriteLog("CheckInvTerm:" & liln)
            frmMsg.ShowMsg(liln, "", False)
            Exit Function
        End If

        '不用呼叫 invPost unlock, invPost SetTerm, invPost DownTerm, invpost autosend
        '已於另一個TIMER 中呼叫,有命就等
        '記錄DB 頁, 換期別成功
        lsFN = pvPath & "\invNextTerm.txt"
        lsFN_Next = pvPath & "\" & "InvNoBENext.txt"
        ' A leftover next-batch file is removed first, so its existence afterwards shows that it
        ' came from this run, either from InvPost or from the move below.
        File.Delete(lsFN_Next)
        bmBase.DoEvents()

        ' Without a prefetched next-term file, InvPost GetNext runs through ShellAndWait, and its
        ' result must appear as InvNoBENext.txt.
        If FileExists(lsFN) = False Then

            File.Delete(lsFN_Next)
            bmBase.DoEvents()

            lsNote = "InvPost GetNext " & lsYear & "," & lsTerm
            ShellAndWait(lsNote, 0, 15)
            If FileExists(lsFN_Next) = False Then
                liln = _T("取下一批號碼錯誤, 檔案找不到:" & lsFN_Next, "")
                bmBase.WriteLog("CheckInvTerm:" & liln)
                frmMsg.ShowMsg(liln, "", False)
                Exit Function
            End If

        Else
            ' The prefetched next-term file becomes the next batch. File.Move fails when the
            ' target exists, which the delete above prevents.
            File.Move(lsFN, lsFN_Next)
        End If

        '將invNoBENext.txt 改名為invNoBE.txt
        Dim lsLastInvNo As String = GetSetting("BK3", "IP", "LastInvNo", "")
        ' The stored LastInvNo is only passed on; SetInvNoBE writes it into InvLast.txt.
        If SetInvNoBE(pvPath, lsLastInvNo) = False Then
            liln = _T("發票換期失敗, 下一批發票設定資料錯誤:" & lsFN_Next, "")
            bmBase.WriteLog("CheckInvTerm:" & liln)
            frmMsg.ShowMsg(liln, "", False)
            Exit Function
        End If

        liln = _T("發票換期成功:" & lsTerm, "")

        ' Success goes both to the AP log through WriteAPLog and to the file log.
        bmADODB.WriteAPLog(App.EXEName, "CheckInvTerm", liln, Nothing)

        bmBase.WriteLog("CheckInvTerm:" & liln)

        ' 只下載本期別的發票, 不下載下期別的發票
        CheckINVTerm = True
        Exit Function

EH:
        ErrorProc("CheckINVTerm")
        Resume Next
    End Function

    ''' <summary>
    ''' Returns True once both checks have run, even when the next-term file is still missing after
    ''' the wait. Returns False when InvE_Dir is unset or absent, or a term cannot be computed.
    ''' </summary>
    Function CheckInvE_Next()
        '檢查下一批號碼是否已下載
        '下一批號碼另存在InvNoBENext.txt
        '偶數月且距下一期不超過3日時, 檢查下一期的發票號碼是否已下載
        On Error GoTo EH

        Dim lsCmd As String, i As Integer
        Dim lsLN As String = ""
        Dim dDate As Date
        Dim dNext	'下一期第一天
        Dim iM As Integer	'month
        Dim lsTerm As String
        Dim lsTermF As String
        Dim lsFN, lsNextTermFN As String
        Dim lsPath As String
        Dim lsMaxInvNo As String
        CheckInvE_Next = False

        lsPath = GetSetting("BK3", "IP", "InvE_Dir", "")
        lsMaxInvNo = GetSetting("BK3", "IP", "MaxInvNo", "")
        If lsPath = "" Then Exit Function
        If DirExists(lsPath) = False Then Exit Function

        lsTermF = ""
        lsTerm = ""
        If getInvYearTerm(bmBK3.gOPDate, lsTermF, lsTerm) = False Then
            lsLN = _T("getInvYearTerm錯誤:", "") & bmBK3.gOPDate
            bmBase.WriteLog(lsLN)
            Exit Function
        End If

        'invNoBENext.txt: 下一批的invNoBE.txt, 只含下期已保留的下一批, 不含目前期下一批
        'invNextTerm.txt: 下一期的invNoBE.txt 內容
        'invNoBE, invNoList, invList: 目前期的發票資料

        lsFN = lsPath & "\" & "InvNoBENext.txt"
        ' StartProg is not awaited, so the file may only appear later; a later call skips the
        ' launch once the file exists.
        If FileExists(lsFN) = False Then
            lsCmd = "GetNext " & lsTermF & "," & lsTerm
            StartProg("InvPost.exe", lsCmd, 0)
            lsLN = _T("下載下一批發票:", "") & lsCmd
            bmBase.WriteLog(lsLN)
            bmADODB.WriteAPLog(App.EXEName, "CheckinvE_Next", lsLN, Nothing)
        End If

        '檢查下一期的發票號碼是否已下載
        dDate = bmBase.CVDate(bmBK3.gOPDate)
        iM = DateAndTime.Month(dDate)

        ' Terms end in even months, so only then can a new term begin on the coming first of the
        ' month. On 28 April, dNext is 1 May and i = 3, so term "05-06" is checked. On 27 April, i
        ' = 4 and nothing happens.
        If (iM Mod 2) = 0 Then
            dNext = DateAdd(DateInterval.Month, 1, dDate)
            ' Adding one month and then forcing day 1 gives the first of the next month even from
            ' a 31st: 31 January becomes the end of February, then 1 February.
            dNext = DateSerial(Year(dNext), Month(dNext), 1)

            i = DateDiff(DateInterval.Day, dDate, dNext)
            If i <= 3 Then
                If getInvYearTerm(dNext, lsTermF, lsTerm) = False Then
                    lsLN = _T("getInvYearTerm錯誤,", "") & " Date:" & Format(dNext, gCalendar)
                    bmBase.WriteLog(lsLN)
                    Exit Function
                End If

                lsNextTermFN = lsPath & "\" & "InvNextTerm.txt"
                If FileExists(lsNextTermFN) = False Then
                    lsLN = _T("下載下期發票:", "") & lsTermF & "," & lsTerm
                    bmBase.WriteLog(lsLN)
                    lsCmd = "GetTerm " & lsTermF & "," & lsTerm
                    StartProg("InvPost.exe", lsCmd, 0)
                    lsLN = _T("invPost ", "") & lsCmd
                    bmBase.WriteLog(lsLN)

                    ' Waits 0.5 s, then polls up to ten more times at 0.5 s, about 5.5 s in total,
                    ' for InvPost to write InvNextTerm.txt. The warning below only informs the
                    ' user.
                    Pause(0.5)	'sec
                    For i = 1 To 10
                        If FileExists(lsNextTermFN) = False Then
                            Pause(0.5)	'sec
                        Else
                            Exit For
                        End If
                    Next
                    If FileExists(lsNextTermFN) = False Then
                        lsLN = _T("沒有下載下個月的發票:", "") & lsTermF & "," & lsTerm
                        lsLN = lsLN & vbCrLf & _T("請重新登入系統確認後, ", "")
                        lsLN = lsLN & vbCrLf & _T("聯絡會計檢查發票設定", "")
                        frmMsg.ShowMsg(lsLN, "", False)
                    End If

                End If

            End If
        End If
        'End 檢查下一期的發票號碼是否已下載

        CheckInvE_Next = True

        Exit Function

EH:
        ErrorProc("bmBK3_CheckInvE_Next")
        Resume Next
    End Function

    ''' <summary>
    ''' Returns True after the scan whenever the folder exists, whatever the count. Returns False
    ''' when pvDir is empty or missing.
    ''' </summary>
    Function CheckUnSendInv(ByVal pvDir As String)
        '檢查發票上傳出錯時之資料夾內，其檔案日期與現在時間相比，
        '超過1日未上傳者，提示檢查

        On Error GoTo EH

        Dim lsFN, lsMsg As String, olDateTime As Date
        Dim iDay, iCount As Integer

        CheckUnSendInv = False
        lsMsg = ""
        If pvDir = "" Then Exit Function
        If DirExists(pvDir) = False Then Exit Function

        ' Dir with a pattern starts the listing; each Dir() with no argument returns the next
        ' match until none remain.
        lsFN = Dir(pvDir & "\*.txt")
        iCount = 0
        While lsFN <> ""
            olDateTime = File.GetLastWriteTime(pvDir & "\" & lsFN)
            ' DateDiff with "d" counts calendar-day boundaries, not 24-hour spans. A file written
            ' at 23:50 and checked at 00:10 the next day gives 1 and is counted. One written at
            ' 00:10 and checked at 23:50 the same day gives 0.
            iDay = DateDiff("d", olDateTime, Date.Now)
            If iDay > 0 Then iCount += 1

            lsFN = Dir()
        End While
        If iCount > 0 Then
            lsMsg = _T("有", "") & iCount & _T("張發票超過1日未上傳", "")
            lsMsg = lsMsg & vbCrLf & _T("請檢查!", "")
            frmMsg.ShowMsg(lsMsg, "", False)
        End If

        CheckUnSendInv = True
        Exit Function

EH:
        ErrorProc("fdInvE_CheckUnSendInv")
        Resume Next
    End Function

    ''' <summary>
    ''' Counts every .txt file whatever its age, and the alert names the folder. Returns True when
    ''' the folder exists, False when pvDir is empty or missing.
    ''' </summary>
    Function CheckSendInvERR(ByVal pvDir As String)
        '偵測發票上傳失敗資料夾有檔案即跳出告警訊息

        On Error GoTo EH

        Dim lsFN, lsMsg As String
        Dim iCount As Integer

        CheckSendInvERR = False
        If pvDir = "" Then Exit Function
        If DirExists(pvDir) = False Then Exit Function

        lsFN = Dir(pvDir & "\*.txt")
        iCount = 0
        While lsFN <> ""
            iCount += 1
            lsFN = Dir()
        End While

        lsMsg = ""
        If iCount > 0 Then
            lsMsg = _T("有", "") & iCount & _T("張發票上傳錯誤", "")
            lsMsg = lsMsg & vbCrLf & _T("請檢查", "") & pvDir & _T("資料夾!", "")
            frmMsg.ShowMsg(lsMsg, "", False)
        End If

        CheckSendInvERR = True
        Exit Function

EH:
        ErrorProc("fdInvE_CheckSendInvERR")
        Resume Next
    End Function

    ''' <summary>
    ''' Converts the string with bmBase.CVDate and pairs months 1-2, 3-4 up to 11-12. A July date
    ''' yields term "07-08" and its year as text.
    ''' </summary>
    Function getInvYearTerm(ByVal psInvDate As String, ByRef psYear As String, ByRef psTerm As String) As Boolean
        On Error GoTo EH
        Dim dDate As DateTime
        getInvYearTerm = False

        dDate = bmBase.CVDate(psInvDate)
        psYear = Year(dDate)
        Select Case Month(dDate)
            Case 1, 2
                psTerm = "01-02"

            Case 3, 4
                psTerm = "03-04"

            Case 5, 6
                psTerm = "05-06"

            Case 7, 8
                psTerm = "07-08"

            Case 9, 10
                psTerm = "09-10"

            Case 11, 12
                psTerm = "11-12"

        End Select
        getInvYearTerm = True
        Exit Function

EH:
        ErrorProc("getInvYearTerm")
        Resume Next
    End Function

    ''' <summary>
    ''' Same mapping for a Date value; CheckInvE_Next uses it for the first day of the next term.
    ''' Month returns 1 to 12, so when no error occurs some Case always sets psTerm.
    ''' </summary>
    Function getInvYearTerm(ByVal pdInvDate As Date, ByRef psYear As String, ByRef psTerm As String) As Boolean
        On Error GoTo EH
        Dim dDate As DateTime
        getInvYearTerm = False

        dDate = pdInvDate
        psYear = Year(dDate)
        Select Case Month(dDate)
            Case 1, 2
                psTerm = "01-02"

            Case 3, 4
                psTerm = "03-04"

            Case 5, 6
                psTerm = "05-06"

            Case 7, 8
                psTerm = "07-08"

            Case 9, 10
                psTerm = "09-10"

            Case 11, 12
                psTerm = "11-12"

        End Select
        getInvYearTerm = True
        Exit Function

EH:
        ErrorProc("getInvYearTerm")
        Resume Next
    End Function

    ''' <summary>
    ''' Reads the first line of InvNoBENext.txt, which needs at least five comma fields: minimum
    ''' number, maximum number, apply number, year and term. It saves them to BK3/IP, replaces
    ''' InvNoBE.txt with that file and rewrites InvLast.txt.
    ''' </summary>
    Function SetInvNoBE(ByVal psInvE_Dir As String, ByVal psLastInvNo As String) As Boolean
        '只作 move invNoBENext.txt to InvNoBE.txt
        'InvNO 格式: "AB31259801"; celNo 格式為"ABC1234567"
        'psLastInvNo as string 系統設定檔結帳後的invNo
        'Return: InvLast.txt
        On Error GoTo EH

        Dim lsFN As String, lsLN As String
        Dim lsInvNoBE As String

        SetInvNoBE = False

        lsFN = psInvE_Dir & "\" & "InvNoBENext.txt"
        If FileExists(lsFN) = False Then Exit Function

        Dim lsLast As String = ""
        Dim moIn As New StreamReader(lsFN, System.Text.Encoding.Default)
        ' An empty file or an empty first line means there is no batch, so it returns False before
        ' any setting or file changes.
        If moIn.EndOfStream Then
            moIn.Close()
            Exit Function
        End If
        lsLast = moIn.ReadLine()

        moIn.Close()
        If lsLast = "" Then Exit Function

        Dim laAry() As String
        laAry = Split(lsLast, ",")

        If laAry.Length < 5 Then
            Exit Function
        End If
        Dim MinInvNo, enMaxInvNo, celNo, InvYear, invMonth As String

        MinInvNo = laAry(0) : enMaxInvNo = laAry(1) : celNo = laAry(2)
        InvYear = laAry(3) : invMonth = laAry(4)
        SaveSetting("BK3", "IP", "InvNoBE_Next", lsLast)
        SaveSetting("BK3", "IP", "MinInvNo", MinInvNo)
        SaveSetting("BK3", "IP", "MaxInvNo", enMaxInvNo)
        ' The next number to issue restarts at the batch minimum, and the whole line is kept as
        ' InvNoBE_Next.
        SaveSetting("BK3", "IP", "NextInvNo", MinInvNo)
        SaveSetting("BK3", "IP", "InvYear", InvYear)
        SaveSetting("BK3", "IP", "InvMonth", invMonth)
        SaveSetting("BK3", "IP", "ApplyNumber", celNo)

        '將InvNoBENext.txt改名為InvNoBE.txt
        Dim lsNewFN As String = psInvE_Dir & "\InvNoBE.txt"
        ' The old InvNoBE.txt is deleted first because RenameFile fails when the target name
        ' already exists.
        If FileExists(lsNewFN) Then
            File.Delete(lsNewFN)
            DoEvents()
        End If

        ' RenameFile takes only the new name, so the file stays in psInvE_Dir.
        My.Computer.FileSystem.RenameFile(lsFN, "InvNoBE.txt")

        '如果存在的話, 則先刪除檔案 
        lsFN = psInvE_Dir & "\" & "InvLast.txt"
        If FileExists(lsFN) = True Then
            File.Delete(lsFN)
        End If

        ' InvLast.txt gets the line "minimum,last,maximum"; an empty stored LastInvNo gives
        ' "minimum,,maximum".
        lsInvNoBE = MinInvNo & "," & psLastInvNo & "," & enMaxInvNo
        WriteText(lsInvNoBE, lsFN, Nothing)
        lsLN = "SetInvNoBE:" & _T("發票換批成功:" & lsInvNoBE, "")
        bmBase.WriteLog(lsLN)
        bmADODB.WriteAPLog(App.EXEName, "SetInvNoBE", lsLN, Nothing)

        SetInvNoBE = True
        Exit Function

EH:
        ErrorProc("SetInvNoBE")
        Resume Next

    End Function
End Module
