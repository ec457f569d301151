' Exports the menu, program, code, parameter, group, user and rights tables to one text file per
' table, and moves form control values between controls and either the registry or the parameter
' table accessed through goFC. Controls are matched by a three-letter name prefix, and the rest of
' the name is the key; containers named pnl, tab, pag or grp are searched recursively. UpdDB
' applies column changes to the database in goFC. InitAP7Prog reads registry and ini settings,
' checks run rights, and creates goFC, which the parameter and UpdDB routines need before they are
' called. Option Compare Text makes string comparisons with = and <> in this file, such as the
' "chk" and "Y" tests, ignore case.
Option Compare Text

Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.IO
Imports fxFox
Imports fxDB

Partial Module bmBK3

    ''' <summary>
    ''' Returns True only when every table export that was attempted succeeded, and False otherwise.
    ''' liRC starts False and is set only after the last export, so an early return or any runtime
    ''' error routed through ErrorProc returns False.
    ''' </summary>
    Public Function DailyIDMenuBackup(ByVal pvBakDir As String) As Object
        On Error GoTo ErrorHandler
        Dim pB As Connection, liRC As Object
        liRC = False
        Dim pFC As FitsConnection
        Dim lrs As FitsRS
        Dim ls As String, lsFILE As Object, lsSQL As String
        ls = ""
        lsFILE = pvBakDir
        ' Errors are ignored here so that a failed MkDir falls through to the second existence
        ' check, which returns False instead of raising an error.
        On Error Resume Next
        If Not DirExists(lsFILE) Then VB.MkDir(lsFILE)
        If Not DirExists(lsFILE) Then Return liRC

        On Error GoTo ErrorHandler
        pB = New Connection()
        ' On a failed connection, the failure is logged and False is returned without opening any
        ' table.
        If ConnectADO(gIDMENUCNTSTR, pB, 10) = False Then
            Call WriteAPLog(App.EXEName, "DailyIDMenuBackup", "Connect_IDMENU_Fail", Nothing)
            Return liRC
        End If
        ' Every query below runs through this wrapper around the separate IDMENU connection, not
        ' through goFC.
        pFC = New FitsConnection(pB, gIDMENUCNTSTR)

        Dim lsTable As Object = "ID_APSYS"
        Dim lsTxtFile As Object

        ' Each table is written to <pvBakDir>\<table>.TXT, for example D:\Bak\ID_APSYS.TXT for a
        ' pvBakDir of D:\Bak.
        lsTxtFile = lsFILE & "\" & lsTable & ".TXT"

        ' vSQL is not declared in this procedure, so each query overwrites a variable shared
        ' outside it.
        vSQL = "SELECT  APID, APName, ServerPath,"
        vSQL = vSQL & " ClientPath, ClientEXEPath,ADOCntStr, DBPWD, "
        vSQL = vSQL & " DBServer, DBName, Remark"
        vSQL = vSQL & " From ID_APSYS"
        vSQL = vSQL & " Order BY APID "
        lrs = pFC.Execute(vSQL, 0)
        ' An empty table produces no WriteToCSV call and is not counted as a failure. Only a False
        ' return from WriteToCSV adds the table name and message to ls.
        If lrs.EOF = False Then
            If lrs.WriteToCSV(lsTxtFile, "", False) = False Then
                ls = ls & vbCrLf & lsTable & _T("轉出錯誤", "")
            End If
        End If

        lsTable = "ID_MENU"
        lsTxtFile = lsFILE & "\" & lsTable & ".TXT"

        vSQL = "SELECT APID, MenuNo, Caption, Remark "
        vSQL = vSQL & " From ID_MENU"
        vSQL = vSQL & " Order By APID, MenuNo"
        lrs = pFC.Execute(vSQL, 0)
        If lrs.EOF = False Then
            If lrs.WriteToCSV(lsTxtFile, "", False) = False Then
                ls = ls & vbCrLf & lsTable & _T("轉出錯誤", "")
            End If
        End If

        lsTable = "ID_MENUITEM"
        lsTxtFile = lsFILE & "\" & lsTable & ".TXT"

        vSQL = "SELECT APID, MenuNo, ItemNo, ProgID, Remark "
        vSQL = vSQL & " From ID_MENUITEM"
        vSQL = vSQL & " Order By APID, MenuNo, ItemNo "
        lrs = pFC.Execute(vSQL, 0)
        If lrs.EOF = False Then
            If lrs.WriteToCSV(lsTxtFile, "", False) = False Then
                ls = ls & vbCrLf & lsTable & _T("轉出錯誤", "")
            End If
        End If

        lsTable = "ID_PROG"
        lsTxtFile = lsFILE & "\" & lsTable & ".TXT"

        vSQL = "SELECT APID, ProgID, ProgName, ProgType , Remark"
        vSQL = vSQL & " From ID_PROG"
        vSQL = vSQL & " Order By APID, ProgID "
        lrs = pFC.Execute(vSQL, 0)
        If lrs.EOF = False Then
            If lrs.WriteToCSV(lsTxtFile, "", False) = False Then
                ls = ls & vbCrLf & lsTable & _T("轉出錯誤", "")
            End If
        End If

        lsTable = "xxCODETYPE"
        lsTxtFile = lsFILE & "\" & lsTable & ".TXT"

        vSQL = "SELECT CodeType, CodeDscp, SysFlag, CodeLen"
        vSQL = vSQL & " FROM xxCODETYPE ORDER BY CodeType"
        lrs = pFC.Execute(vSQL, 0)
        If lrs.EOF = False Then
            If lrs.WriteToCSV(lsTxtFile, "", False) = False Then
                ls = ls & vbCrLf & lsTable & _T("轉出錯誤", "")
            End If
        End If

        lsTable = "xxCODE"
        lsTxtFile = lsFILE & "\" & lsTable & ".TXT"

        vSQL = "SELECT CodeType, Code, Dscp, Remark"
        vSQL = vSQL & " FROM xxCODE  ORDER BY CodeType, Code"
        lrs = pFC.Execute(vSQL, 0)
        If lrs.EOF = False Then
            If lrs.WriteToCSV(lsTxtFile, "", False) = False Then
                ls = ls & vbCrLf & lsTable & _T("轉出錯誤", "")
            End If
        End If

        lsTable = "xxPARAM"
        lsTxtFile = lsFILE & "\" & lsTable & ".TXT"

        vSQL = "SELECT ParamID, ParamName, ParamValue, Remark"
        vSQL = vSQL & " FROM xxPARAM  ORDER BY ParamID"
        lrs = pFC.Execute(vSQL, 0)
        If lrs.EOF = False Then
            If lrs.WriteToCSV(lsTxtFile, "", False) = False Then
                ls = ls & vbCrLf & lsTable & _T("轉出錯誤", "")
            End If
        End If

        lsTable = "ID_GRP"
        lsTxtFile = lsFILE & "\" & lsTable & ".TXT"

        vSQL = "SELECT GrpID, GrpName, Remark"
        vSQL = vSQL & " From ID_GRP"
        vSQL = vSQL & " ORDER BY GrpID"
        lrs = pFC.Execute(vSQL, 0)
        If lrs.EOF = False Then
            If lrs.WriteToCSV(lsTxtFile, "", False) = False Then
                ls = ls & vbCrLf & lsTable & _T("轉出錯誤", "")
            End If
        End If

        lsTable = "ID_USER"
        lsTxtFile = lsFILE & "\" & lsTable & ".TXT"

        ' The same pattern repeats for each table; the ORDER BY clauses fix the row order in every
        ' output file.
        vSQL = "SELECT GrpID, UserID, UserName, "
        vSQL = vSQL & "   UserPwd, LoginWS, PwdUpdDate, FreezeDate,"
        vSQL = vSQL & "   Remark"
        vSQL = vSQL & " From ID_USER"
        vSQL = vSQL & "   ORDER BY GrpID, UserID"
        lrs = pFC.Execute(vSQL, 0)
        If lrs.EOF = False Then
            If lrs.WriteToCSV(lsTxtFile, "", False) = False Then
                ls = ls & vbCrLf & lsTable & _T("轉出錯誤", "")
            End If
        End If

        lsTable = "ID_RIGHT"
        lsTxtFile = lsFILE & "\" & lsTable & ".TXT"

        vSQL = "SELECT GrpID, APID, ProgID, "
        vSQL = vSQL & " RFlag, AFlag, DFlag, UFlag,"
        vSQL = vSQL & " QFlag , PFlag, CFlag, Remark"
        vSQL = vSQL & " From ID_RIGHT"
        vSQL = vSQL & " ORDER BY GrpID, APID, ProgID"
        lrs = pFC.Execute(vSQL, 0)
        If lrs.EOF = False Then
            If lrs.WriteToCSV(lsTxtFile, "", False) = False Then
                ls = ls & vbCrLf & lsTable & _T("轉出錯誤", "")
            End If
        End If

        ' Set once every export has run; False if any WriteToCSV call failed, with the failed
        ' tables logged.
        If ls <> "" Then Call WriteAPLog(App.EXEName, "DailyIDMenuBackup", ls, Nothing)
        liRC = (ls = "")
ExitHandler:
        On Error Resume Next
        ' The connection is closed on both the normal path and the error path, because the handler
        ' resumes here.
        If pB IsNot Nothing Then pB.Close()
        Return liRC
ErrorHandler:
        Call ErrorProc("bmBK3_DailyIDMenuBackup")
        Resume ExitHandler
    End Function

    ''' <summary>
    ''' Fills check boxes and text boxes under pPanel from the parameter table through goFC. For
    ''' example, chkAutoPrint reads ParamID AutoPrint and txtBakDir reads BakDir.
    ''' </summary>
    Public Sub initParamPanel(ByVal pPanel As System.Windows.Forms.Control)
        On Error GoTo ErrorHandler
        Dim lsMsg As String = ""
        Dim lsParamID As String
        Dim lsPV As String = "", oCtrl As System.Windows.Forms.Control
        Dim oChk As System.Windows.Forms.CheckBox, oTxt As System.Windows.Forms.TextBox

        'grpID, pnlID, tabID, pagID

        For Each oCtrl In pPanel.Controls
            ' Controls whose names start with a container prefix are searched recursively and are
            ' never treated as inputs themselves.
            Select Case LCase(LeftFS(oCtrl.Name, 3))
                Case "pnl", "tab", "pag", "grp"
                    initParamPanel(oCtrl)
                Case Else
                    If TypeOf oCtrl Is CheckBox Then
                        oChk = oCtrl
                        If LeftFS(oChk.Name, 3) <> "chk" Then Continue For
                        lsParamID = VB.Mid(oChk.Name, 4)
                        lsMsg = "ParamID:" & lsParamID
                        ' When GetParamValue returns False, the control is left unchanged.
                        If goFC.GetParamValue(lsParamID, lsPV) = False Then Continue For
                        ' Only a value of Y checks the box; any other value leaves its current
                        ' state, so this routine never unchecks a box.
                        If UCase(lsPV) = "Y" Then
                            oChk.Checked = True
                        End If
                    ElseIf TypeOf oCtrl Is TextBox Then
                        oTxt = oCtrl
                        If LeftFS(oTxt.Name, 3) <> "txt" Then Continue For
                        lsParamID = VB.Mid(oTxt.Name, 4)
                        lsMsg = "ParamID:" & lsParamID
                        If goFC.GetParamValue(lsParamID, lsPV) = False Then Continue For
                        oTxt.Text = lsPV
                    End If
            End Select
        Next

ExitHandler:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Call ErrorProc("initParamPanel")
        Resume ExitHandler
    End Sub

    ''' <summary>
    ''' A Y under the AP7 registry section, keyed by the name without its prefix, checks the box.
    ''' Otherwise a second lookup is made under BK3 with the program id from getBKProgID and the
    ''' full control name, prefix included.
    ''' </summary>
    Public Sub LoadChkSetting(ByVal poCheckBox As System.Windows.Forms.CheckBox, Optional ByVal psEXEName As String = "")
        On Error GoTo ErrorHandler
        Dim lsPV As String, lsEXEName As String, lsPGID As String
        If psEXEName = "" Then
            lsEXEName = App.EXEName
        Else
            lsEXEName = psEXEName
        End If
        ' For a box named chkAutoRun and an EXE name of XYZ, this reads AP7\XYZ\AutoRun.
        lsPV = GetSetting("AP7", lsEXEName, VB.Mid(poCheckBox.Name, 4), "")
        If lsPV = "Y" Then
            poCheckBox.Checked = True
        Else
            lsPGID = getBKProgID(lsEXEName)
            lsPV = GetSetting("BK3", lsPGID, poCheckBox.Name, "")
            If lsPV = "Y" Then
                poCheckBox.Checked = True
            Else
                ' Only this fallback branch can uncheck the box, after neither lookup yields Y.
                poCheckBox.Checked = False
            End If
        End If

ExitHandler:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Call ErrorProc("LoadChkSetting")
        Resume ExitHandler
    End Sub

    ''' <summary>
    ''' Mirrors initParamPanel but reads from the registry under section AP7. The program id
    ''' defaults to the running EXE name when psRegProgID is empty.
    ''' </summary>
    Public Sub initRegistryPanel( _
            ByVal pPanel As System.Windows.Forms.Control, _
            Optional ByVal psRegProgID As String = "")
        On Error GoTo ErrorHandler
        Dim lsMsg As String = ""
        Dim lsName As String, lsRegProgID As String
        Dim lsPV As String = "", oCtrl As System.Windows.Forms.Control
        Dim oChk As System.Windows.Forms.CheckBox, oTxt As System.Windows.Forms.TextBox

        If psRegProgID = "" Then
            lsRegProgID = App.EXEName
        Else
            lsRegProgID = psRegProgID
        End If

        'grpID, pnlID, tabID, pagID
        For Each oCtrl In pPanel.Controls
            Select Case LCase(LeftFS(oCtrl.Name, 3))
                Case "pnl", "tab", "pag", "grp"
                    ' Nested containers are read under the same program id as pPanel.
                    initRegistryPanel(oCtrl, psRegProgID)
                Case Else
                    If TypeOf oCtrl Is CheckBox Then
                        oChk = oCtrl
                        If LeftFS(oChk.Name, 3) <> "chk" Then Continue For
                        lsName = VB.Mid(oChk.Name, 4)
                        lsPV = GetSetting("AP7", lsRegProgID, lsName, "")
                        If lsPV = "Y" Then
                            oChk.Checked = True
                        End If
                    ElseIf TypeOf oCtrl Is TextBox Then
                        oTxt = oCtrl
                        If LeftFS(oTxt.Name, 3) <> "txt" Then Continue For
                        lsName = VB.Mid(oTxt.Name, 4)
                        ' Unlike check boxes, a text box is always overwritten, and a missing
                        ' setting empties it.
                        oTxt.Text = GetSetting("AP7", lsRegProgID, lsName, "")
                    End If
            End Select
        Next

ExitHandler:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Call ErrorProc("initRegistryPanel")
        Resume ExitHandler
    End Sub

    ''' <summary>
    ''' Saves a check box as Y or an empty string under AP7, the values that initRegistryPanel and
    ''' the first lookup in LoadChkSetting read back. The key drops the first three characters
    ''' whatever they are, so chkAutoRun is saved as AutoRun.
    ''' </summary>
    Public Sub SetChkSetting(ByVal objChk As CheckBox, Optional ByVal psRegProgID As String = "")
        On Error GoTo ErrorHandler
        Dim lsMsg As String = ""
        Dim lsKey As String, lsRegProgID As String
        Dim lsPV As String = ""

        If psRegProgID = "" Then
            lsRegProgID = App.EXEName
        Else
            lsRegProgID = psRegProgID
        End If

        lsKey = VB.Mid(objChk.Name, 4)
        If objChk.Checked Then
            lsPV = "Y"
        Else
            lsPV = ""
        End If
        Call SaveSetting("AP7", lsRegProgID, lsKey, lsPV)
ExitHandler:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Call ErrorProc("SetChkSetting")
        Resume ExitHandler
    End Sub

    ''' <summary>
    ''' The parameter-table counterpart of SetChkSetting: it stores Y or an empty string through
    ''' goFC under the name minus its first three characters, which initParamPanel reads back.
    ''' </summary>
    Public Sub SetChkParam(ByVal objChk As CheckBox)
        On Error GoTo ErrorHandler
        Dim lsMsg As String = ""
        Dim lsKey As String
        Dim lsPV As String = ""

        lsKey = VB.Mid(objChk.Name, 4)
        If objChk.Checked Then
            lsPV = "Y"
        Else
            lsPV = ""
        End If
        goFC.SetParamValue(lsKey, lsPV)
ExitHandler:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Call ErrorProc("SetChkParam")
        Resume ExitHandler
    End Sub

    ''' <summary>
    ''' Every statement runs even when an earlier one fails, because errors are ignored throughout.
    ''' goFC must already exist, as InitAP7Prog creates it.
    ''' </summary>
    Public Sub UpdDB()
        On Error Resume Next
        ' SQLite databases are logged and skipped, so none of the changes below apply to them.
        If (goFC.Dscp = DBType.SQLite) Then
            Call goFC.WriteAPLog(App.EXEName, "UpdDB更新", "SQLite DB")
            Exit Sub
        End If
        Dim lrs As FitsRS
        Dim lsSQL As String, li As Integer
        ' Postgres uses the ALTER COLUMN ... TYPE form; every other database type gets the
        ' nvarchar form.
        If (goFC.Dscp = DBType.Postgres) Then
            vSQL = "Alter Table vcardlog Alter Column cardno TYPE varchar(30) "
        Else
            vSQL = "Alter Table vcardlog Alter Column cardno nvarchar(30) NULL"
        End If
        goFC.Execute(vSQL, 0)

        If (goFC.Dscp = DBType.Postgres) Then
            vSQL = "Alter Table vcardlog Alter Column remark TYPE varchar(120) "
        Else
            vSQL = "Alter Table vcardlog Alter Column remark nvarchar(120) "
        End If
        goFC.Execute(vSQL, 0)

        ' The condition 1 <> 1 returns no rows, so the query only checks whether MatRpt has both
        ' SCTime and price. An error means that at least one of them is missing.
        lsSQL = "Select SCTime ,price from MatRpt "
        lsSQL = lsSQL & " Where 1 <> 1 "
        lrs = goFC.Execute(lsSQL, 0)
        If VB.Err.Number Then
            If (goFC.Dscp = DBType.Postgres) Then
                lsSQL = "ALTER TABLE matrpt ADD COLUMN price numeric(15,4) null"
            Else
                lsSQL = "ALTER TABLE MatRpt ADD [Price] Money NULL "
            End If
            ' The error is cleared before each ALTER so that the following Err.Number check
            ' reflects only that statement. Success is logged as a new column, and any failure is
            ' logged as the column already existing.
            Call VB.Err.Clear()
            goFC.Execute(lsSQL, 0)
            If VB.Err.Number = 0 Then
                Call goFC.WriteAPLog(App.EXEName, "更新MatRpt", "新增欄位:(Price)")
            Else
                Call goFC.WriteAPLog(App.EXEName, "更新MatRpt", "欄位(Price)已存在")
            End If

            If (goFC.Dscp = DBType.Postgres) Then
                lsSQL = "ALTER TABLE matrpt ADD COLUMN SCTime varchar(5) NULL"
            Else
                lsSQL = "ALTER TABLE MatRpt ADD [SCTime] Varchar(5) NULL "
            End If
            Call VB.Err.Clear()
            goFC.Execute(lsSQL, 0)
            If VB.Err.Number = 0 Then
                Call goFC.WriteAPLog(App.EXEName, "更新MatRpt", "新增欄位:(SCTime)")
            Else
                Call goFC.WriteAPLog(App.EXEName, "更新MatRpt", "欄位(SCTime)已存在")
            End If
        End If

        ' This change runs for every non-SQLite database type and uses the same syntax for all of
        ' them.
        Call VB.Err.Clear()
        lsSQL = "Alter Table MATLIST Alter Column MatNo Varchar(24) NULL "
        goFC.Execute(lsSQL, 0)
ExitHandler:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Call ErrorSave("bmBK3_UpdDB", "")
        Resume ExitHandler
    End Sub

    ''' <summary>
    ''' The order of steps matters: registry values, then ini and globals, then the rights check,
    ''' then the connection string, and only then goFC and initBK3.
    ''' </summary>
    Public Sub InitAP7Prog(Optional ByVal pbChkRight As Boolean = True)
        On Error GoTo ErrorHandler
        Dim lsMsg As String = "", lsIniFile As String
        Dim ls1 As String = ""
        gsServerID = GetSetting("SYS", "AP7", "ServerID", "")
        gIDMENUTitle = GetSetting("SYS", "AP7", "IDMENUTITLE", "")
        gWorkDir = GetSetting("SYS", "AP7", "WorkDir", "")
        ' An empty WorkDir setting falls back to C:\APClient, and the folder is created if it is
        ' missing.
        If (gWorkDir = "") Then
            gWorkDir = "C:\APClient"

        End If
        If (DirExists(gWorkDir) = False) Then
            Directory.CreateDirectory(gWorkDir)
        End If

        lsIniFile = "AP7.ini"
        ' A missing ini file only raises a message; InitGlobal still runs with that file name.
        If (FileExists(App.Path & "\..\DAT\" & lsIniFile) = False) Then
            MsgBox("ini Error:" & App.Path & "\..\DAT\" & lsIniFile)
        End If
        InitGlobal(lsIniFile, "")
        If (InitMsgDB() = False) Then
            WriteLog("InitMsgDB Fail.")
        End If
        WriteLog("................")
        WriteLog("EXE=" & App.EXEName)
        WriteLog("INI=" & lsIniFile)
        WriteLog("LLID=" & LLID)
        WriteLog("AmtFmt=" & gAmtFmt)
        WriteLog("Calendar=" & gCalendar)
        WriteLog("DateSep=" & gDateSep)

        ' When the rights check is requested and fails, the reason is shown and logged, and End
        ' stops the whole process.
        If (pbChkRight) Then
            If (SetRight(App.EXEName, ls1, Nothing) = False) Then
                ls1 = _T("程式執行權限檢查錯誤", "") & ":" & ls1
                MsgBox(ls1)
                WriteLog(ls1)
                End
            End If
        End If
        InitGCNT("")

        ' For connection strings naming SQLite or BK3.MDB, the registry title and server id are
        ' replaced, and the EXE path is set relative to the program folder.
        If (InStr(gCntStr, "SQLite") > 0) Then
            gIDMENUTitle = "AP"
            gBK35EXEPATH = App.Path & "\..\EXE"
            gsServerID = ""
        ElseIf (InStr(gCntStr, "BK3.MDB") > 0) Then
            gIDMENUTitle = "AP"
            gBK35EXEPATH = App.Path & "\..\EXE"
            gsServerID = ""
        End If

        WriteLog("IDMENUTITLE=" & gIDMENUTitle)
        WriteLog("ServerID=" & gsServerID)
        WriteLog("WorkDir=" & gWorkDir)

        ' goFC is built from the connection prepared by InitGCNT, so it must be created after that
        ' call and before initBK3 and the routines in this module that use it.
        goFC = New FitsConnection(gCnt, gCntStr)
        initBK3()
        WriteLog("AP7CID=" & gsAP7CID)
        WriteLog("AP7UpDir=" & gsAP7UpDir)
        WriteLog("Init OK. ")
ExitHandler:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Call ErrorProc("InitAP7Prog")
        Resume ExitHandler
    End Sub

End Module
