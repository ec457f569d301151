' Helper routines for the point-of-sale module. One routine checks invoice backup text files
' against local registry settings and the operating date, and one looks up invoice numbers already
' used. Others create the InvE table on first use, round amounts, and export one purchase order to
' a transfer file with a backup copy. The last two draw a non-colliding table sequence number and
' map a table name or area number to a table group. Option Compare Text makes the `=`, `<>` and
' `Select Case` string comparisons here case-insensitive.
Option Compare Text

Imports ADODB
Imports System.IO

Partial Module bmBK3

    ''' <summary>
    ''' Returns True only if three files in pvPath all pass their checks: invdata.txt, invNOBE.txt
    ''' and invLast.txt, read in that order. Only the first line of each file is read and split on
    ''' commas. Any failed check shows a message and returns False. With `Resume Next`, a runtime
    ''' error is logged and execution continues at the following statement.
    ''' </summary>
    Public Function CheckInvBackupData(ByVal pvPath As Object) As Boolean
        On Error GoTo err_handle

        Dim lvArrData() As String

        Dim 統一編號 As String   'A1
        Dim 收銀機編號 As String  'A2
        Dim 適用期別 As String      'A5（103/08/07遞補）
        Dim 已開期別 As String
        Dim 現在期別 As String
        Dim 現在月份 As Object
        Dim objReader As System.IO.StreamReader
        Dim lvFileName As String

        Dim lvBakFile As String
        Dim lvErrmsg As String
        CheckInvBackupData = False
        Dim strReadLine As String, lvCurrentIP As String

        lvFileName = "invdata.txt"
        ' The path is joined with a literal backslash here. pvPath is normalised with AddBackslash
        ' only later, before the other two files are built.
        lvBakFile = pvPath & "\" & lvFileName
        If Not FileExists(lvBakFile) Then
            lvErrmsg = _T("在備份路徑找不到發票基本設定檔") & lvBakFile
            frmMsg.ShowMsg(lvErrmsg)
            Exit Function
        End If
        strReadLine = ""
        ' Encoding.Default reads the file in the machine's ANSI code page, so a file written under
        ' another code page can fail the comparisons below.
        objReader = New StreamReader(lvBakFile, System.Text.Encoding.Default)
        strReadLine = objReader.ReadLine()
        objReader.Close()
        strReadLine = Trim(strReadLine)
        If strReadLine = "" Then
            lvErrmsg = _T("發票基本設定檔內無設定資料")
            frmMsg.ShowMsg(lvErrmsg)
            Exit Function
        End If
        lvArrData = Split(strReadLine, ",")
        統一編號 = lvArrData(0)
        收銀機編號 = lvArrData(1)

        ' Field 0 must equal the registry value BNO under BK3/IP, and field 1 must equal gPOSID.
        ' Otherwise the backup belongs to another store or register.
        lvCurrentIP = GetSetting("BK3", "IP", "BNO", "")
        If lvCurrentIP <> 統一編號 Then
            lvErrmsg = _T("本機設定與備份資料不符:商家統編")
            frmMsg.ShowMsg(lvErrmsg)
            Exit Function
        End If
        If gPOSID <> 收銀機編號 Then
            lvErrmsg = _T("本機設定與備份資料不符:收銀機編號")
            frmMsg.ShowMsg(lvErrmsg)
            Exit Function
        End If
        ' pvPath is passed ByVal, so this reassignment only affects the local copy.
        pvPath = AddBackslash(pvPath)
        lvFileName = "invNOBE.txt"
        lvBakFile = pvPath & lvFileName  ' "c:\BK35_SD"
        If Not FileExists(lvBakFile) Then
            lvErrmsg = _T("在備份路徑找不到本批發票設定資料,請重新取號") & lvBakFile
            frmMsg.ShowMsg(lvErrmsg)
            Exit Function
        End If
        strReadLine = ""
        objReader = New StreamReader(lvBakFile, System.Text.Encoding.Default)
        strReadLine = objReader.ReadLine()
        objReader.Close()
        strReadLine = Trim(strReadLine)
        If strReadLine = "" Then
            lvErrmsg = _T("本批發票設定資料檔無資料,請重新取號")
            frmMsg.ShowMsg(lvErrmsg)
            Exit Function
        End If
        lvArrData = Split(strReadLine, ",")
        適用期別 = lvArrData(2)
        現在期別 = lvArrData(4)

        ' Fields 0 and 1 of invNOBE.txt must match the MinInvNo and MaxInvNo registry settings
        ' exactly. Field 4 is compared with the period computed below.
        lvCurrentIP = GetSetting("BK3", "IP", "MinInvNo", "")
        If lvCurrentIP <> lvArrData(0) Then
            lvErrmsg = _T("發票起號:本機設定與備份資料不符,請重新取號")
            frmMsg.ShowMsg(lvErrmsg)
            Exit Function
        End If
        lvCurrentIP = GetSetting("BK3", "IP", "MaxInvNo", "")
        If lvCurrentIP <> lvArrData(1) Then
            lvErrmsg = _T("發票迄號:本機設定與備份資料不符,請重新取號")
            frmMsg.ShowMsg(lvErrmsg)
            Exit Function
        End If

        已開期別 = ""
        現在月份 = Month(CDate(gOPDate))
        Select Case 現在月份
            Case 1, 3, 5, 7, 9, 11
                已開期別 = FormatFS(現在月份, "00") & "-" & FormatFS(現在月份 + 1, "00")
            Case 2, 4, 6, 8, 10, 12
                已開期別 = FormatFS(現在月份 - 1, "00") & "-" & FormatFS(現在月份, "00")
        End Select
        ' On mismatch, the value "InvNextTerm" is stored under BK3/IP/POS before the message is
        ' shown.
        If 已開期別 <> 現在期別 Then
            SaveSetting("BK3", "IP", "POS", "InvNextTerm")
            lvErrmsg = _T("發票期別檢查不符, 請檢查電子發票設定或系統營業日, 重新進入收銀作業")
            frmMsg.ShowMsg(lvErrmsg)
            Exit Function
        End If

        lvFileName = "invLast.txt"
        lvBakFile = pvPath & lvFileName  ' "c:\BK35_SD"
        If Not FileExists(lvBakFile) Then
            lvErrmsg = _T("在備份路徑找不到下一張發票號碼,請重新取號") & lvBakFile
            frmMsg.ShowMsg(lvErrmsg)
            Exit Function
        End If
        strReadLine = ""
        objReader = New StreamReader(lvBakFile, System.Text.Encoding.Default)
        strReadLine = objReader.ReadLine()
        objReader.Close()
        strReadLine = Trim(strReadLine)
        If strReadLine = "" Then
            lvErrmsg = _T("下一張發票號碼無效,請重新取號")
            frmMsg.ShowMsg(lvErrmsg)
            Exit Function
        End If
        lvArrData = Split(strReadLine, ",")
        ' Both sides are trimmed and upper-cased before comparison, unlike the earlier checks,
        ' which compare values as read.
        lvCurrentIP = UCase(Trim(GetSetting("BK3", "IP", "NextInvNo", "")))
        If lvCurrentIP <> UCase(Trim(lvArrData(0))) Then
            lvErrmsg = _T("下一張發票號碼與本機設定不符,請重新取號")
            frmMsg.ShowMsg(lvErrmsg)
            Exit Function
        End If

        CheckInvBackupData = True
        Exit Function
err_handle:
        ErrorProc("bmBK3_CheckInvBackupData")
        Resume Next
    End Function
    ''' <summary>
    ''' Returns True, and sets pvDupInvDate to that row's InvDate, when an Invoice row already has
    ''' pvNextInvNo. Otherwise it returns False and leaves pvDupInvDate unchanged. The return type
    ''' is Object, but it only ever holds a Boolean.
    ''' </summary>
    Public Function CheckNextNoDup(ByVal pvNextInvNo As String, ByRef pvDupInvDate As String) As Object
        On Error GoTo Err_Handle

        Dim rs As FitsRS

        CheckNextNoDup = False

        ' vSQL is not declared in this function, so it uses a module-level variable.
        vSQL = "Select * From Invoice"
        vSQL &= " Where InvNo = " & QuotStr(pvNextInvNo)
        rs = goFC.Execute(vSQL)
        If Not rs.EOF Then
            pvDupInvDate = rs!InvDate & ""
            CheckNextNoDup = True
        End If
        Exit Function
Err_Handle:
        ErrorProc("CheckNextNoDup")
        Resume Next
    End Function

    ''' <summary>
    ''' Ensures the InvE table exists and returns True if it is present or was created. Because `On
    ''' Error Resume Next` is active, every failure is detected by checking Err.Number after the
    ''' statement rather than by jumping to a handler.
    ''' </summary>
    Public Function Create_InvE() As Boolean
        On Error Resume Next
        Dim rs As FitsRS
        Dim lvErrmsg As String = ""
        Dim vSQL As String

        Create_InvE = False
        '== 檢查發票日結資料之資料檔 ==
        vSQL = "Select * from InvE "
        ' `1 <> 1` returns no rows. The query only tests whether the table can be queried: no
        ' error means the table exists and the function exits at once.
        vSQL &= " where 1 <> 1 "
        Err.Number = 0
        rs = goFC.Execute(vSQL)
        If Err.Number = 0 Then
            Create_InvE = True
            Exit Function
        End If

        ' Column definitions are the same for both engines except for types. Postgres uses serial
        ' and timestamp. The other branch uses IDENTITY, datetime, nvarchar and a named
        ' primary-key constraint.
        If goFC.Dscp = DBType.Postgres Then
            vSQL = "CREATE TABLE InvE ("
            vSQL &= " RNo serial PRIMARY KEY  ,"
            vSQL &= " OPDate date NULL   ,"
            vSQL &= " InvNo varchar (10) NULL  ,"
            vSQL &= " ListNo integer NULL ,"
            vSQL &= " LineType varchar (15) NULL  ,"
            '  改成 varchar(125)   103/6/6
            vSQL &= " LineText varchar (125)  NULL ,"
            vSQL &= " Remark varchar (40)  NULL ,"
            vSQL &= " POSID varchar (20)  NULL ,"
            vSQL &= " StoreID varchar (24)  NULL ,"
            vSQL &= " FileDate timestamp NULL )"
        Else
            vSQL = "CREATE TABLE dbo.InvE ("
            vSQL &= " RNo int IDENTITY (1, 1) NOT NULL ,"
            vSQL &= " OPDate datetime NULL  ,"
            vSQL &= " InvNo nvarchar (10)  NULL ,"
            vSQL &= " ListNo int NULL ,"
            vSQL &= " LineType nvarchar (15)  NULL ,"
            '  改成 varchar(125)   103/6/6
            vSQL &= " LineText nvarchar (125)  NULL ,"
            vSQL &= " POSID nvarchar (20)  NULL ,"
            vSQL &= " Remark nvarchar (40)  NULL ,"
            vSQL &= " StoreID nvarchar (24)  NULL ,"
            vSQL &= " FileDate datetime NULL ,"
            vSQL &= " CONSTRAINT [PKey_InvE] PRIMARY KEY ([RNo]))"
        End If

        Err.Number = 0
        goFC.Execute(vSQL)
        ' Only a failed CREATE TABLE returns False, after writing an application-log entry.
        If Err.Number <> 0 Then
            lvErrmsg = _T("無法建立InvE,電子發票開立作業有問題")

            WriteAPLog("InvE", _T("建立Table"), lvErrmsg)
            Exit Function
        End If
        ' Errors from the six index statements are not checked. The function returns True even if
        ' an index already exists or fails to build.
        vSQL = " CREATE INDEX idx_InvE_01 ON InvE (InvNo) "
        goFC.Execute(vSQL)
        vSQL = " CREATE INDEX idx_InvE_02 ON InvE (InvNo , ListNo) "
        goFC.Execute(vSQL)
        vSQL = " CREATE INDEX idx_InvE_03 ON InvE (InvNo , LineType) "
        goFC.Execute(vSQL)
        vSQL = " CREATE INDEX idx_InvE_04 ON InvE (OPDate) "
        goFC.Execute(vSQL)
        vSQL = " CREATE INDEX idx_InvE_05 ON InvE (OPDate,StoreID) "
        goFC.Execute(vSQL)
        vSQL = " CREATE INDEX idx_InvE_06 ON InvE (LineType) "
        goFC.Execute(vSQL)
        Create_InvE = True
        Exit Function
Err_Handle:
        ErrorSave("Create_InvE")
        Resume Next
    End Function

    ''' <summary>
    ''' Rounds pdAmt according to the gAmtFmt display format. Whole numbers are returned unchanged.
    ''' </summary>
    Public Function TrimAmtFS(ByVal pdAmt As Decimal) As Decimal
        On Error GoTo Err_Handle

        TrimAmtFS = pdAmt
        If pdAmt = Int(pdAmt) Then
            Exit Function
        End If
        If gAmtFmt = "#,##0" Then
            ' Mode "2" rounds half up by adding 0.5 and flooring: 12.5 becomes 13 and 12.4 becomes
            ' 12. Other modes floor directly, so 12.9 becomes 12 and -1.5 becomes -2.
            If gvCalAmtMode = "2" Then
                Dim dAmt As Double = CDbl(pdAmt)
                dAmt = dAmt + 0.5
                TrimAmtFS = Int(dAmt)
            Else
                TrimAmtFS = Int(pdAmt)
            End If
        ElseIf gAmtFmt = "General Number" Then
            ' Math.Round with no mode rounds to even at the midpoint, so 12.25 becomes 12.2 and
            ' 12.35 becomes 12.4.
            TrimAmtFS = Math.Round(pdAmt, 1)
        Else
            ' Any other format goes through FormatFS. Its result is converted back to Decimal by
            ' the implicit return conversion.
            TrimAmtFS = FormatFS(pdAmt, gAmtFmt)
        End If
        Exit Function
Err_Handle:
        ErrorSave("TrimAmtFS")
        Resume Next
    End Function
    ''' <summary>
    ''' Writes order psOrderNo from PO_H and PO_I into PO&lt;order&gt;_&lt;store&gt;.txt under
    ''' psPath, then copies that file to a PO subfolder of the backup path. It returns True only
    ''' after the copy and the log entry. Errors return False through Exit_Block.
    ''' </summary>
    Public Function GenPOFile(ByVal psPath As String, ByVal psOrderNo As String) As Boolean 'KP
        '  功能:由 PO_H, PO_I ==> PO<訂單編號>_<門市>.txt
        '  參數:
        '       psOrderNo:訂單編號
        '       psPath:存放本傳檔案TRANS路徑:使用end user自行選取的路徑
        On Error GoTo Err_Handle
        Dim rs As FitsRS
        Dim psMsg As String
        Dim psFileName As String
        Dim psTransFile As String

        Dim psBakPath As String  'C:\BK35_SD
        Dim psPOBakFile As String

        Dim lvArrType As Object
        GenPOFile = False
        psFileName = "PO" & psOrderNo & "_" & gStoreID & ".txt"
        psTransFile = AddBackslash(psPath) & psFileName

        ' Any earlier transfer file for the same order and store is deleted first, so the content
        ' written below starts from a fresh file.
        If FileExists(psTransFile) Then
            File.Delete(psTransFile)
        End If

        psBakPath = "" : psPOBakFile = ""

        ' If the BakPath parameter cannot be read, the default folder is used, and both it and its
        ' PO subfolder are created when missing.
        If Not goFC.GetParamValue("BakPath", psBakPath) Then
            '預設值
            psBakPath = "C:\BK35_SD"
        End If
        If Not DirExists(psBakPath) Then
            MkDir(psBakPath)
        End If
        If psBakPath <> "" Then
            psBakPath = AddBackslash(psBakPath) & "PO"
            If Not DirExists(psBakPath) Then
                MkDir(psBakPath)
            End If
        End If
        psPOBakFile = AddBackslash(psBakPath) & psFileName

        lvArrType = "TABLECSV_PO_H"       'PO_HH.csv  No Header
        vSQL = "Select SourceID , OrderType , OrderNo , OrderDate , AreaCode , "
        vSQL &= "CustName , VIPNo , Addr , TEL1 , TEL2 , UBNo , INVCustName , INVType , "
        vSQL &= "PayType  , ShipDate , ShipTime  , ShipCustName , ShipAddr , ShipTerm ,  ShipTEL1 ,"
        vSQL &= "ShipTEL2 , Discount , MiscAmt , PayedAmt , Amt  ,INVMark , ClearMark , Status , Remark ,"
        vSQL &= "POSID , UserID , UpdUserID ,StoreID , FileDate , UpdDate  From PO_H"
        vSQL &= " WHERE OrderNo = " & QuotStr(psOrderNo)
        rs = goFC.Execute(vSQL)
        ' The marker string is written to the file ahead of each table's rows. If no PO_H row
        ' exists, only the delete marker is written, and the function leaves with False without
        ' making a backup copy.
        If Not rs.EOF Then
            WriteText(lvArrType, psTransFile)
            rs.WriteToCSV(psTransFile)
        Else
            lvArrType = "TABLECSV_DELETE"
            WriteText(lvArrType, psTransFile)
            GoTo Exit_Block
        End If

        lvArrType = "TABLECSV_PO_I"       'PO_II.csv  'No Header
        vSQL = "Select RNo, SourceID , OrderType , OrderNo ,"
        vSQL &= "OrderDate , AreaCode , ShipDate , ShipTime , "
        vSQL &= "PayType , ListNo , TypeNo , TypeName , ItemName ,"
        vSQL &= "Price , PriceType , PriceCap , Qty , Amt , KPType ,"
        vSQL &= "ItemType , ItemCode , DelMark , Remark , POSID ,"
        vSQL &= "UserID , UpdUserID , StoreID , FileDate , UpdDate  From PO_I"
        vSQL &= " Where OrderNo = " & QuotStr(psOrderNo)
        ' Item rows are exported in RNo order. An order with a header but no items still gets a
        ' file containing only the header section.
        vSQL &= " Order by Rno  "
        rs = goFC.Execute(vSQL)
        If Not rs.EOF Then
            WriteText(lvArrType, psTransFile)
            rs.WriteToCSV(psTransFile)
        End If
        If psBakPath <> "" Then
            If FileExists(psPOBakFile) Then
                File.Delete(psPOBakFile)
            End If
            ' File.Copy does not overwrite, so the existing backup file is deleted just before the
            ' copy.
            File.Copy(psTransFile, psPOBakFile)
        End If

        psMsg = psTransFile & "轉檔完成" & "[" & My.Computer.Name & "/" & gPOSID & "]"
        WriteLog("GenPOFile:" & psMsg)
        GenPOFile = True
Exit_Block:
        Exit Function
Err_Handle:
        ErrorSave("GenPOFile")
        GenPOFile = False
        Resume Exit_Block
    End Function

    ''' <summary>
    ''' Draws the next sequence number for a table and returns it through piTblSeq. Numbers whose
    ''' OrderPID "&lt;name&gt;-&lt;seq&gt;" already belongs to an open OrderH row (OPDate null) are
    ''' skipped, so table "A1" with seq 7 is checked as "A1-7".
    ''' </summary>
    Public Function GetTblSeq(ByVal psNoByDate As String, ByVal psAreaNo As String, _
                              ByVal psTblNo As String, ByVal psTblName As String, _
                              ByRef piTblSeq As Integer) As Boolean
        On Error GoTo Err_Handle

        Dim lvErrmsg As String = "", rs As FitsRS, vSQL As String
        Dim lvNoByDate As String, lvTblXXNo As String, lvTBNo As String = ""
        Dim lvTblSeq As Integer, lvTblText As String = ""
        Dim lvOrderPID As String


        GetTblSeq = False
        lvTblText = ""
        lvTblSeq = 0
        ' The sequence key depends on the case. The special name prefix uses key "9999" with fixed
        ' date "20000101". Single-sequence mode "Y" shares key "OH". Otherwise the area and table
        ' form the key: area 3, table 5 gives "0305", while areas of 90 and up ignore the table,
        ' so area 92 gives "9200".
        If Left(psTblName, 2) = _T("補帳") Then
            lvTblXXNo = "9999"
            lvNoByDate = "20000101"
        Else
            lvNoByDate = psNoByDate
            If gsSingleSEQ = "Y" Then
                lvTblXXNo = "OH"
            Else
                '2012/9/16外送區及外帶區則只由區號組合非區號+桌號
                If Val(psAreaNo) >= 90 Then
                    lvTblXXNo = FormatFS(psAreaNo, "00") & "00"
                Else
                    lvTblXXNo = FormatFS(psAreaNo, "00") & FormatFS(psTblNo, "00")
                End If
            End If
        End If
        ' Each pass draws a fresh number. A collision is only logged and the loop retries, so it
        ' ends only when a free number is found or GetNextXXNo fails, which returns False.
        Do While True
            If Not FitsDB.GoFC.GetNextXXNo(lvTblXXNo, lvNoByDate, lvTblSeq, lvTBNo) Then
                lvErrmsg = _T("取號錯誤") & ":" & lvTblText & psAreaNo & "/" & psTblNo & "/" & psTblName
                WriteLog(lvErrmsg)
                Exit Function
            End If
            lvOrderPID = psTblName & "-" & lvTblSeq
            vSQL = "Select * From OrderH Where OPDate is null"
            vSQL &= " And OrderPID  = " & QuotStr(lvOrderPID)
            rs = goFC.Execute(vSQL)
            If Not rs.EOF Then
                lvErrmsg = _T("有重覆編號") & ":" & psAreaNo & "/" & psTblNo & "/" & psTblName & "/" & lvTblSeq
                WriteLog(lvErrmsg)
            Else
                Exit Do
            End If
        Loop
        piTblSeq = lvTblSeq
        GetTblSeq = True
Exit_Block:
        Exit Function
Err_Handle:
        ErrorProc("GetTblSeq")
        Resume Next
    End Function
    ''' <summary>
    ''' The first two characters of the table name choose the group. Several prefixes map to the
    ''' same result, and the three income/expense prefixes share one group.
    ''' </summary>
    Function SetTblGroup(ByVal psTblName As String, ByVal psAreaNo As String) As String
        On Error GoTo Err_Handle

        Select Case LeftFS(psTblName, 2)
            Case _T("外賣")
                SetTblGroup = _T("外帶")
                Exit Function
            Case _T("外帶")
                SetTblGroup = _T("外帶")
                Exit Function
            Case _T("外送")
                SetTblGroup = _T("外送")
                Exit Function
            Case _T("補帳")
                SetTblGroup = _T("補帳")
                Exit Function
            Case _T("收訂"), _T("收支"), _T("支出")
                SetTblGroup = _T("收支")
                Exit Function
            Case Else
                ' Names without a listed prefix are grouped by area number. The order of tests
                ' matters: 150 and up, then exactly 90, then 91 to 149, then everything else. For
                ' example, 160 falls into the first group, 95 into the third and 12 into the last.
                ' Val returns 0 for an empty or non-numeric area, which lands in the last group.
                If Val(psAreaNo) >= 150 Then
                    SetTblGroup = _T("平台")
                ElseIf Val(psAreaNo) = 90 Then
                    SetTblGroup = _T("外帶")
                ElseIf Val(psAreaNo) >= 91 Then
                    SetTblGroup = _T("外送")
                Else
                    SetTblGroup = _T("內用")
                End If

        End Select

        Exit Function
Err_Handle:
        ErrorProc("SetTblGroup")
        Resume Next
    End Function

End Module
