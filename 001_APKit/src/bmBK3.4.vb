' Manages invoice-number batches and their support checks, maps program IDs between two naming
' schemes, and exports local setup tables to text files. ChangeNextInvNo and CheckInvNOBENext both
' read the BK3/IP registry section, derive the invoice year and term from the shared gOPDate, and
' rely on the external InvPost program writing InvNoBENext.txt into the InvE_Dir folder.
' ChangeNextInvNo waits for InvPost to finish, while CheckInvNOBENext only starts it and expects
' to be called again. SaveLocalData and xxCodeAddNew share the goFC connection, and SaveLocalData
' also shares the bmADODB.vSQL buffer. Option Compare Text makes the Select Case and equality
' string tests here case-insensitive.
Option Compare Text

Imports ADODB

Partial Module bmBK3

    ''' <summary>
    ''' Returns True only when InvNoBENext.txt exists after InvPost has run. Any failing step
    ''' returns False and jumps to LeaveFor, and runtime errors go through ErrorProc.
    ''' </summary>
    Public Function ChangeNextInvNo() As Boolean
        On Error GoTo ErrHand

        Dim sBEDir As String
        Dim sCurrInvNo As String
        Dim sHQCmd As String
        Dim sNextFil As String
        Dim sNextTermFile As String
        Dim lRC As Integer
        Dim sYear As String
        Dim sTerm As String

        ChangeNextInvNo = False

        ' The current invoice number defaults to an empty string when the registry value is
        ' missing. It is handed to SetInvNoBE together with the export directory.
        sCurrInvNo = GetSetting("BK3", "IP", "LastInvNo", "")

        sBEDir = GetSetting("BK3", "IP", "InvE_Dir", "")

        ' SetInvNoBE must succeed before InvPost is run, so a failed preparation never triggers a
        ' fetch of the next batch.
        If Not SetInvNoBE(sBEDir, sCurrInvNo) Then
            '  get data failed
            GoTo LeaveFor
        End If

        sYear = ""
        sTerm = ""
        ' getInvYearTerm fills sYear and sTerm through ByRef from the operating date. A False
        ' result stops the function before any command is built.
        If Not getInvYearTerm(gOPDate, sYear, sTerm) Then
            ' get sYear/sTerm error
            GoTo LeaveFor
        End If
        sNextTermFile = sBEDir & "\InvNoBENext.txt"

        ' The year and term are joined by a comma with no spaces, so sYear "A" and sTerm "B" give
        ' the command "InvPost GetNext A,B".
        sHQCmd = "InvPost GetNext " & sYear & "," & sTerm
        lRC = ShellAndWait(sHQCmd, 0, 15)

        ' The exit code in lRC is never checked. The existence of the file is the only success
        ' test, so a file already in the folder before the run also counts as success.
        If Not FileExists(sNextTermFile) Then
            Dim sMsg As String
            sMsg = _T("取下一批號碼錯誤, 檔案找不到:" & sNextTermFile, "")
            frmMsg.ShowMsg(sMsg, "", False)
            GoTo LeaveFor
        End If

        ChangeNextInvNo = True
LeaveFor:
        On Error Resume Next
        Exit Function

ErrHand:
        ErrorProc("ChangeNextInvNo")
        Resume LeaveFor
    End Function

    ''' <summary>
    ''' Returns True only when InvNoBENext.txt is already present. Otherwise it launches InvPost.exe
    ''' without waiting and returns False, so callers poll this function until the file appears.
    ''' </summary>
    Public Function CheckInvNOBENext() As Boolean
        On Error GoTo ErrHand

        Dim sBEDir As String
        Dim sNextTermFile As String
        Dim sHQCmd As String
        Dim sYear As String
        Dim sTerm As String

        CheckInvNOBENext = False

        sBEDir = GetSetting("BK3", "IP", "InvE_Dir", "")

        sYear = ""
        sTerm = ""
        ' The year and term are resolved before the file check. A date that cannot be converted
        ' returns False even if the file exists, and InvPost is not started.
        If Not getInvYearTerm(gOPDate, sYear, sTerm) Then
            'not getInvYearTerm
            GoTo LeaveFor
        End If
        sNextTermFile = sBEDir & "\InvNoBENext.txt"
        If FileExists(sNextTermFile) Then
            CheckInvNOBENext = True
            GoTo LeaveFor
        End If

        ' Unlike ChangeNextInvNo, the program name is passed to StartProg separately, so only the
        ' arguments go into this string.
        sHQCmd = "GetNext " & sYear & "," & sTerm
        StartProg("InvPost.exe", sHQCmd, 0)
LeaveFor:
        On Error Resume Next
        Exit Function

ErrHand:
        ErrorProc("CheckInvNOBENext")
        Resume LeaveFor
    End Function


    ''' <summary>
    ''' Always returns True. The authorization step is switched off, and the error handler can only
    ''' be reached by a runtime error.
    ''' </summary>
    Public Function ChkAuthKey() As Boolean
        On Error GoTo ErrHand

        ChkAuthKey = False

        ''暫關認證作業
        ChkAuthKey = True
        GoTo LeaveFor

LeaveFor:
        On Error Resume Next
        Exit Function

ErrHand:
        ErrorProc("ChkAuthKey")
        Resume LeaveFor
    End Function

    ''' <summary>
    ''' Converts an ID to the AP form through prefix rules, for example "VIP101" to "APV101",
    ''' "BHQ0601" to "AP601", "ID0101" to "APS01" and "BK0101" to "AP101". Replace changes every
    ''' occurrence of the prefix text, not only the leading one.
    ''' </summary>
    Public Function getAP7ProgID(ByVal psProgID As String) As String
        Dim sResult As String

        getAP7ProgID = ""
        sResult = ""

        On Error GoTo ErrHand

        ' The first three characters choose the rule. Because of Option Compare Text, "vip" also
        ' matches the "VIP" case.
        Select Case LeftFS(psProgID, 3)
            Case "VIP"
                sResult = Replace(psProgID, "VIP", "APV")
            Case "BHQ"
                sResult = Replace(psProgID, "BHQ0", "AP")
            Case "ID0"
                sResult = Replace(psProgID, "ID01", "APS")
            Case Else
                Select Case psProgID
                    Case "BKPO"
                        sResult = "AP402"
                    Case "BKSendBHQ"
                        sResult = "APSendHQ"
                    ' These IDs are exempt from the general BK0 rule below, which would otherwise
                    ' turn BK0216 into AP216.
                    Case "BK0216", "BK0003", "BK0214"
                        sResult = psProgID
                    Case "BKPunch"
                        sResult = psProgID
                    Case "BKSQLbackup"
                        sResult = psProgID
                    Case Else
                        ' Any other ID starting with BK0 has that text rewritten to AP. Anything
                        ' else is returned as given.
                        If LeftFS(psProgID, 3) = "BK0" Then
                            sResult = Replace(psProgID, "BK0", "AP")
                        Else
                            sResult = psProgID
                        End If
                End Select
        End Select

        getAP7ProgID = sResult

LeaveFor:
        On Error Resume Next
        Exit Function

ErrHand:
        ErrorProc("getAP7ProgID")
        Resume LeaveFor

    End Function

    ''' <summary>
    ''' Maps AP-style IDs back to BK-style ones. The input is upper-cased before matching, and
    ''' unmatched IDs come back unchanged in their original case. The match is a fixed list, not the
    ''' prefix rules of getAP7ProgID.
    ''' </summary>
    Public Function getBKProgID(ByVal psProgID As String) As String
        On Error GoTo ErrHand

        getBKProgID = ""

        Select Case UCase(psProgID)
            Case "AP101"
                getBKProgID = "BK0101"
            Case "AP102"
                getBKProgID = "BK0102"
            Case "AP103"
                getBKProgID = "BK0103"
            Case "AP104"
                getBKProgID = "BK0104"
            Case "AP105"
                getBKProgID = "BK0105"

            Case "AP201"
                getBKProgID = "BK0201"
            Case "AP208"
                getBKProgID = "BK0208"
            Case "AP209"
                getBKProgID = "BK0209"
            Case "AP220"
                getBKProgID = "BK0220"

            ' Select Case takes the first matching Case, so APSENDHQ yields "BKSendBHQ".
            Case "APSENDHQ"
                getBKProgID = "BKSendBHQ"
            Case "AP213"
                getBKProgID = "BK0213"

            Case "AP301"
                getBKProgID = "BK0301"
            Case "AP302"
                getBKProgID = "BK0302"
            Case "AP303"
                getBKProgID = "BK0303"
            Case "AP306"
                getBKProgID = "BK0306"
            Case "AP309"
                getBKProgID = "BK0309"

            Case "AP401"
                getBKProgID = "BK0401"
            Case "AP402"
                getBKProgID = "BKPO"
            Case "AP403"
                getBKProgID = "BK0403"

            Case "APS01"
                getBKProgID = "ID0101"
            Case "APS03"
                getBKProgID = "ID0103"
            Case "APS04"
                getBKProgID = "ID0104"

            Case "APSENDHQ"
                getBKProgID = "BKSQLBackup"

            Case "AP011"
                getBKProgID = "BK0011"
            Case "AP012"
                getBKProgID = "BK0012"
            Case "AP215"
                getBKProgID = "BK0215"
            Case "AP216"
                getBKProgID = "BK0216"
            Case "AP217"
                getBKProgID = "BK0217"
            Case "AP110"
                getBKProgID = "BK0110"
            Case "AP111"
                getBKProgID = "BK0111"
            Case "AP002"
                getBKProgID = "BK0002"

            Case "APV101"
                getBKProgID = "VIP101"
            Case "APV201"
                getBKProgID = "VIP201"

            Case "AP601"
                getBKProgID = "BHQ0601"
            Case "AP611"
                getBKProgID = "BHQ0611"


            Case Else
                getBKProgID = psProgID
        End Select

LeaveFor:
        On Error Resume Next
        Exit Function

ErrHand:
        ' Errors are recorded with ErrorSave rather than ErrorProc, and the function returns the
        ' empty string set above.
        ErrorSave("getBKProgID", "")
        Resume LeaveFor
    End Function


    ''' <summary>
    ''' Writes each setup table to "&lt;pvDir&gt;\&lt;TABLE&gt;.TXT" using FitsRS.WriteToCSV, then
    ''' copies IDPARAM.INI as BKINI.TXT. Failures for single tables are collected and do not stop
    ''' later tables. It returns True only when no table failed, and pvErrMsg is assigned only in
    ''' that failure case.
    ''' </summary>
    Public Function SaveLocalData(ByVal pvDir As String, ByRef pvErrMsg As String) As Boolean
        On Error GoTo ErrHand

        Dim lRC As Integer
        Dim sTmp As String
        Dim sOutFile As String

        Dim sSQL As String
        Dim oRst As FitsRS
        Dim dbFrom As FitsConnection
        Dim sDataDir As String
        Dim sTableName As String
        Dim sErrMsg As String

        SaveLocalData = False

        sDataDir = pvDir
        sErrMsg = ""

        ' The directory is created when it is missing. The second check stops the export if the
        ' folder still does not exist afterwards.
        If Not DirExists(sDataDir) Then
            MkDir(sDataDir)
        End If

        If Not DirExists(sDataDir) Then
            sErrMsg = _T("下載目錄不存在.." & sDataDir, "")
            GoTo LeaveFor
        End If

        'AREA
        sTableName = "TBLAREA"
        sOutFile = sDataDir & "\" & sTableName & ".TXT"
        ' Each table's query is built in the shared bmADODB.vSQL buffer and run on goFC. Every
        ' block overwrites the buffer from scratch.
        bmADODB.vSQL = "SELECT AreaNo, AreaName, Remark"
        bmADODB.vSQL = bmADODB.vSQL & " FROM TBLAREA ORDER BY AreaNo"

        oRst = goFC.Execute(bmADODB.vSQL, 0)
        ' An empty table writes no file and is not counted as an error. Any file already at that
        ' path is left as it is.
        If Not oRst.EOF Then
            If Not oRst.WriteToCSV(sOutFile, "", False) Then
                ' Each failure adds a line break before "TABLE-export error", so the collected
                ' message starts with a line break.
                sErrMsg = sErrMsg & vbCrLf & sTableName & _T("-轉出錯誤", "")
            End If
        End If

        'TBLINFO
        sTableName = "TBLINFO"
        sOutFile = sDataDir & "\" & sTableName & ".TXT"
        bmADODB.vSQL = "SELECT AreaNo, TblNo, TblName, TblType"
        ' SeqCount is exported as the constant 0, not as a stored column value.
        bmADODB.vSQL = bmADODB.vSQL & " , TblSeat, 0 as SeqCount, DispTop, DispLeft"
        bmADODB.vSQL = bmADODB.vSQL & " , DispWidth, DispHeight, Remark"
        bmADODB.vSQL = bmADODB.vSQL & " From TBLINFO "
        bmADODB.vSQL = bmADODB.vSQL & " ORDER BY AreaNo, TblNo"

        oRst = goFC.Execute(bmADODB.vSQL, 0)
        If Not oRst.EOF Then
            If Not oRst.WriteToCSV(sOutFile, "", False) Then
                sErrMsg = sErrMsg & vbCrLf & sTableName & _T("-轉出錯誤", "")
            End If
        End If

        'MENUTYPE
        sTableName = "MENUTYPE"
        sOutFile = sDataDir & "\" & sTableName & ".TXT"
        bmADODB.vSQL = "SELECT TypeNo, TypeName, Price1Cap, "
        bmADODB.vSQL = bmADODB.vSQL & " Price2Cap , Price3Cap, Discount, Remark"
        bmADODB.vSQL = bmADODB.vSQL & " FROM MENUTYPE ORDER BY TypeNo"

        oRst = goFC.Execute(bmADODB.vSQL, 0)
        If Not oRst.EOF Then
            If Not oRst.WriteToCSV(sOutFile, "", False) Then
                sErrMsg = sErrMsg & vbCrLf & sTableName & _T("-轉出錯誤", "")
            End If
        End If


        'MENUITEM
        sTableName = "MENUITEM"
        sOutFile = sDataDir & "\" & sTableName & ".TXT"
        bmADODB.vSQL = "SELECT TypeNo, ItemNo, ItemName, ItemCode, "
        bmADODB.vSQL = bmADODB.vSQL & " ItemType, Price1, Price2, Price3,"
        bmADODB.vSQL = bmADODB.vSQL & " KPtype , OpenCode, ImgFile, Remark, CtrlFlag, AvailTime "
        bmADODB.vSQL = bmADODB.vSQL & " FROM MENUITEM "
        bmADODB.vSQL = bmADODB.vSQL & " ORDER BY TypeNo, ItemNo "

        oRst = goFC.Execute(bmADODB.vSQL, 0)
        If Not oRst.EOF Then
            If Not oRst.WriteToCSV(sOutFile, "", False) Then
                sErrMsg = sErrMsg & vbCrLf & sTableName & _T("-轉出錯誤", "")
            End If
        End If


        'MENUNOTE
        sTableName = "MENUNOTE"
        sOutFile = sDataDir & "\" & sTableName & ".TXT"
        bmADODB.vSQL = "SELECT TypeNo, ListNo, ItemNote, Remark"
        bmADODB.vSQL = bmADODB.vSQL & " FROM MENUNOTE ORDER BY TypeNo, ListNo"

        oRst = goFC.Execute(bmADODB.vSQL, 0)
        If Not oRst.EOF Then
            If Not oRst.WriteToCSV(sOutFile, "", False) Then
                sErrMsg = sErrMsg & vbCrLf & sTableName & _T("-轉出錯誤", "")
            End If
        End If

        'KPORT
        sTableName = "KPORT"
        sOutFile = sDataDir & "\" & sTableName & ".TXT"
        bmADODB.vSQL = "SELECT KPort, KPortType, KPortName, PrintList, PrintItem, Remark"
        bmADODB.vSQL = bmADODB.vSQL & " FROM KPORT "
        bmADODB.vSQL = bmADODB.vSQL & " ORDER BY KPort"

        oRst = goFC.Execute(bmADODB.vSQL, 0)
        If Not oRst.EOF Then
            If Not oRst.WriteToCSV(sOutFile, "", False) Then
                sErrMsg = sErrMsg & vbCrLf & sTableName & _T("-轉出錯誤", "")
            End If
        End If

        'MATLIST
        sTableName = "MATLIST"
        sOutFile = sDataDir & "\" & sTableName & ".TXT"
        bmADODB.vSQL = "SELECT MatNo, MatType, MatName, "
        bmADODB.vSQL = bmADODB.vSQL & " MatUnit, MatPrice, Remark"
        bmADODB.vSQL = bmADODB.vSQL & " FROM MATLIST ORDER BY MatNo, MatName"

        oRst = goFC.Execute(bmADODB.vSQL, 0)
        If Not oRst.EOF Then
            If Not oRst.WriteToCSV(sOutFile, "", False) Then
                sErrMsg = sErrMsg & vbCrLf & sTableName & _T("-轉出錯誤", "")
            End If
        End If

        'MATUSAGE
        sTableName = "MATUSAGE"
        sOutFile = sDataDir & "\" & sTableName & ".TXT"
        bmADODB.vSQL = "SELECT MatName, ItemName, UQty1, "
        bmADODB.vSQL = bmADODB.vSQL & " UQty2, UQty3, Remark, StkNo, UUnit"
        bmADODB.vSQL = bmADODB.vSQL & " FROM MATUSAGE ORDER BY MatName, ItemName"

        oRst = goFC.Execute(bmADODB.vSQL, 0)
        If Not oRst.EOF Then
            If Not oRst.WriteToCSV(sOutFile, "", False) Then
                sErrMsg = sErrMsg & vbCrLf & sTableName & _T("-轉出錯誤", "")
            End If
        End If

        'SHIFT
        sTableName = "SHIFT"
        sOutFile = sDataDir & "\" & sTableName & ".TXT"
        bmADODB.vSQL = "SELECT ShiftID, ShiftName, TimeB, TimeE, Remark"
        bmADODB.vSQL = bmADODB.vSQL & " FROM SHIFT "
        bmADODB.vSQL = bmADODB.vSQL & " ORDER BY ShiftID "

        oRst = goFC.Execute(bmADODB.vSQL, 0)
        If Not oRst.EOF Then
            If Not oRst.WriteToCSV(sOutFile, "", False) Then
                sErrMsg = sErrMsg & vbCrLf & sTableName & _T("-轉出錯誤", "")
            End If
        End If

        'RPTTIMESET
        sTableName = "RPTTIMESET"
        sOutFile = sDataDir & "\" & sTableName & ".TXT"
        bmADODB.vSQL = "SELECT ListNo, RptTimeName, TimeB, TimeE, Remark"
        bmADODB.vSQL = bmADODB.vSQL & "  From RPTTIMESET"
        bmADODB.vSQL = bmADODB.vSQL & " ORDER BY ListNo"

        oRst = goFC.Execute(bmADODB.vSQL, 0)
        If Not oRst.EOF Then
            If Not oRst.WriteToCSV(sOutFile, "", False) Then
                sErrMsg = sErrMsg & vbCrLf & sTableName & _T("-轉出錯誤", "")
            End If
        End If

        'xxCODETYPE
        sTableName = "xxCODETYPE"
        sOutFile = sDataDir & "\" & sTableName & ".TXT"
        bmADODB.vSQL = "SELECT CodeType, CodeDscp, SysFlag, CodeLen"
        bmADODB.vSQL = bmADODB.vSQL & " FROM xxCODETYPE ORDER BY CodeType"

        oRst = goFC.Execute(bmADODB.vSQL, 0)
        If Not oRst.EOF Then
            If Not oRst.WriteToCSV(sOutFile, "", False) Then
                sErrMsg = sErrMsg & vbCrLf & sTableName & _T("-轉出錯誤", "")
            End If
        End If

        'xxCODE
        sTableName = "xxCODE"
        sOutFile = sDataDir & "\" & sTableName & ".TXT"
        bmADODB.vSQL = "SELECT CodeType, Code, Dscp, Remark, ProgCode"
        bmADODB.vSQL = bmADODB.vSQL & " FROM xxCODE "
        bmADODB.vSQL = bmADODB.vSQL & " ORDER BY CodeType, Code"

        oRst = goFC.Execute(bmADODB.vSQL, 0)
        If Not oRst.EOF Then
            If Not oRst.WriteToCSV(sOutFile, "", False) Then
                sErrMsg = sErrMsg & vbCrLf & sTableName & _T("-轉出錯誤", "")
            End If
        End If

        'xxPARAM
        sTableName = "xxPARAM"
        sOutFile = sDataDir & "\" & sTableName & ".TXT"
        bmADODB.vSQL = "SELECT ParamID, ParamName, ParamValue, Remark"
        bmADODB.vSQL = bmADODB.vSQL & " FROM xxPARAM "
        ' The rows are ordered by RNo even though RNo is not one of the exported columns.
        bmADODB.vSQL = bmADODB.vSQL & " ORDER BY RNo"

        oRst = goFC.Execute(bmADODB.vSQL, 0)
        If Not oRst.EOF Then
            If Not oRst.WriteToCSV(sOutFile, "", False) Then
                sErrMsg = sErrMsg & vbCrLf & sTableName & _T("-轉出錯誤", "")
            End If
        End If

        'BKINI
        sTableName = "BKINI"
        sOutFile = sDataDir & "\" & sTableName & ".TXT"
        ' The INI path is relative to the application folder. A missing INI is skipped silently
        ' and does not make the function fail.
        If FileExists(App.Path & "\..\DAT\IDPARAM.INI") Then
            FileCopy(App.Path & "\..\DAT\IDPARAM.INI", sOutFile)
        End If

        ' When any table failed, all the collected table names go back to the caller through
        ' pvErrMsg. The files for the other tables have still been written.
        If sErrMsg <> "" Then
            pvErrMsg = sErrMsg
            GoTo LeaveFor
        End If

        SaveLocalData = True
LeaveFor:
        On Error Resume Next
        Exit Function

ErrHand:
        ErrorSave("SaveLocalData", "")
        Resume LeaveFor

    End Function


    ''' <summary>
    ''' Inserts one xxCODE row with the four values quoted by QuotStr and FileDate taken from
    ''' goFC.GetDateString. It returns True when the insert reports at least one affected row.
    ''' </summary>
    Public Function xxCodeAddNew(ByVal psCodeType As String, _
                               ByVal psCode As String, _
                               ByVal psDscp As String, _
                               ByVal psRemark As String, _
                               Optional ByRef piRNo As Integer = 0) As Boolean

        On Error GoTo ErrHand

        Dim sSQL As String
        Dim sBookTable As String
        Dim iRownum As Integer
        Dim sMaxID As String
        Dim sCNo As String
        Dim oRD As FitsRS
        Dim sBookNo As String

        Dim lRC As Integer

        xxCodeAddNew = False
        sBookTable = "xxCODE"
        sCNo = ""
        Dim sKeys As String = ""

        sSQL = "INSERT INTO " & "xxCODE" & " (CodeType, Code, Dscp, Remark, FileDate) "
        sSQL = sSQL & " VALUES ( " & QuotStr(psCodeType, False)
        sSQL = sSQL & " , " & QuotStr(psCode, False)
        sSQL = sSQL & " , " & QuotStr(psDscp, False)
        sSQL = sSQL & " , " & QuotStr(psRemark, False)
        sSQL = sSQL & " , " & goFC.GetDateString & ")"

        goFC.Execute(sSQL, lRC)
        ' piRNo is filled from GetNewRNo whether or not the insert affected a row. CInt raises an
        ' overflow for values above 32767, which sends control to ErrHand and returns False even
        ' after a successful insert.
        piRNo = CInt(goFC.GetNewRNo())

        If lRC >= 1 Then
            xxCodeAddNew = True
        End If

LeaveFor:
        On Error Resume Next
        Exit Function
ErrHand:
        ErrorProc("xxCodeAddNew")
        Resume LeaveFor
    End Function

    ''' <summary>
    ''' Uses the last three characters of NextInvNo modulo 250 to judge whether the current roll is
    ''' used up. For example, "...123" leaves 127 and returns False, while "...250", "...500" and
    ''' "...000" each give 0 and return True with piCountLeft 0.
    ''' </summary>
    Public Function CheckINVRollEnd(ByRef piCountLeft As Integer) As Boolean
        On Error GoTo ErrHand

        Dim sInvNo, sBeginNo As String
        Dim iCurr As Integer

        CheckINVRollEnd = False

        sInvNo = GetSetting("BK3", "IP", "NextInvNo", "")
        iCurr = CInt(ValFS(RightFS(sInvNo, 3)))
        iCurr = iCurr Mod 250

        If iCurr = 0 Then
            piCountLeft = 0
            CheckINVRollEnd = True
        Else
            piCountLeft = 250 - iCurr
            CheckINVRollEnd = False
        End If


LeaveFor:
        On Error Resume Next
        Exit Function
ErrHand:
        ErrorProc("CheckINVRollEnd")
        Resume LeaveFor
    End Function

    ''' <summary>
    ''' Verifies that the invoice printer on a COM or LPT port answers and reports no fault. It
    ''' opens the port, sends the init string, reads up to 3 status bytes and tests bit 3 of the
    ''' first byte. The port is closed at LeaveFor on every exit path.
    ''' </summary>
    Public Function CheckINVPrint(ByVal pvInvPrintType As String, _
                                  ByVal pvInvPrintPort As String) As Boolean
        On Error GoTo ErrHand

        Dim lRC As Integer
        Dim sMsg As String
        Dim hPort As IntPtr
        Dim abData(3) As Byte
        Dim iReadCnt As Integer
        Dim sINVInit As String

        Dim sStatus As String
        Dim aiTemp As Integer
        Dim aiByte As Integer


        CheckINVPrint = False

        sMsg = ""

        ' Only a port name that begins with COM or LPT, in any letter case, gets past these two
        ' nested checks.
        If UCase(Mid(pvInvPrintPort, 1, 3)) <> "COM" Then
            If UCase(Mid(pvInvPrintPort, 1, 3)) <> "LPT" Then
                sMsg = _T("只支援 COM/LPT 連接埠:", "") & pvInvPrintPort
                WriteLog("CheckInvPrint:" & sMsg)
                GoTo LeaveFor
            End If
        End If

        WriteLog("CheckInvPrint: " & pvInvPrintPort)

        ' A port that cannot be opened returns False after logging. hPort is still passed to
        ' PortClose at LeaveFor, where On Error Resume Next absorbs any error.
        If Not PortOpen(pvInvPrintPort, hPort, 9600, 0, 1000, 8) Then
            sMsg = _T("無法開啟連接埠:", "") & pvInvPrintPort
            WriteLog("CheckInvPrint:" & sMsg)
            GoTo LeaveFor
        End If
        ' DoEvents lets pending window messages be processed between opening the port and the
        ' status probe.
        DoEvents()

        Select Case pvInvPrintType
            ' All five printer types share the same status probe. Any other type is rejected in
            ' Case Else.
            Case "RP420", "DAYEH", "FE", "CF", "T70E2"
                sINVInit = ""

                PortPut(hPort, sINVInit)
                Pause(0.1)
                ' A fresh buffer with indices 0 to 3 is allocated, and at most 3 bytes are
                ' requested into it.
                abData = New Byte(3) {}
                iReadCnt = 0
                If Not PortRead(hPort, abData, 3, iReadCnt) Then
                    sMsg = _T("連接埠無法讀取:", "") & pvInvPrintPort
                    WriteLog("CheckInvPrint:" & sMsg)
                    GoTo LeaveFor
                End If

                ' A successful read that returns zero bytes is treated as no answer from the
                ' device.
                If iReadCnt < 1 Then
                    sMsg = _T("連接埠無回應", "")
                    WriteLog("CheckInvPrint:" & sMsg)
                    GoTo LeaveFor
                End If

                aiTemp = abData(0)

                ' GetBit puts the value of bit 3 into aiByte. A False result from GetBit is
                ' reported as a status problem.
                If Not GetBit(aiTemp, 3, aiByte) Then
                    sMsg = _T("狀態有問題", "")
                    WriteLog("CheckInvPrint:" & sMsg)
                    GoTo LeaveFor
                End If

                ' A set bit 3 means a device fault, and the log message includes a hex dump of the
                ' status bytes.
                If aiByte = 1 Then
                    sMsg = _T("設備有問題:" & HexDumpA(abData, 10, " "), "")
                    WriteLog("CheckInvPrint:" & sMsg)
                    GoTo LeaveFor
                End If

            Case Else
                sMsg = _T("不支援此型別" & pvInvPrintType, "")
                WriteLog("CheckInvPrint:" & sMsg)
                GoTo LeaveFor
        End Select

        CheckINVPrint = True

LeaveFor:
        On Error Resume Next
        PortClose(hPort)
        Exit Function

ErrHand:
        ErrorSave("CheckINVPrint", "")
        Resume LeaveFor
    End Function

    ''' <summary>
    ''' Always returns True without checking any file, unless a runtime error occurs.
    ''' </summary>
    Private Function CheckNextTermFile() As Boolean
        On Error GoTo ErrHand

        Dim sBEDir As String
        Dim sPsvNextFile As String
        Dim sActNextFile As String

        CheckNextTermFile = False

        CheckNextTermFile = True

LeaveFor:
        On Error Resume Next
        Exit Function
ErrHand:
        ErrorProc("CheckNextTermFile")
        Resume LeaveFor
    End Function


    ''' <summary>
    ''' Returns True when an invoice year and term can be derived from gOPDate. On failure it writes
    ''' the date to the log. The derived values are discarded and are not passed back to the caller.
    ''' </summary>
    Public Function CheckChangeTerm() As Boolean
        On Error GoTo ErrHand

        Dim sYear As String
        Dim sTerm As String
        Dim sMsg As String = ""
        Dim sHQCmd As String = ""

        CheckChangeTerm = False

        sYear = ""
        sTerm = ""

        If Not getInvYearTerm(gOPDate, sYear, sTerm) Then
            sMsg = "CheckChangeTerm/getinvYearTerm Error:" & gOPDate
            WriteLog(sMsg)
        Else
            CheckChangeTerm = True
        End If

LeaveFor:
        On Error Resume Next
        Exit Function
ErrHand:
        ErrorProc("CheckChangeTerm")
        Resume LeaveFor
    End Function

End Module
