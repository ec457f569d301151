' Prepares and launches the BK back-office program, and loads BK3 settings into shared globals at
' startup. StartBKProg writes the current session's connection and user values to the registry
' before starting the executable, so the launched program can read them. For BKPOS01.EXE it also
' copies AP7 printer names into BK3 keys. initBK3 reads each parameter through goFC.GetParamValue,
' uses a default when a parameter is missing, and uppercases many values. It then calls UpdDB.
' Because of Option Compare Text, every string comparison in this module ignores case.
Option Compare Text

Imports QREncrypter
Imports System.IO
Imports System.Data.SqlClient

Partial Module bmBK3


    ''' <summary>
    ''' Filled by initBK3. Most hold an uppercased parameter or "" when the parameter is absent.
    ''' gvProdAPP is only assigned when ProdApp exists, so otherwise it keeps its earlier value.
    ''' </summary>
    Public gvProdAPP, gvCheckTblTime, gvInputCardNo, gvInputCardType, gvCustCheckType As Object
    Public gvInvNoPrintS2 As Object

    Public gvPrintCheckSort As Object

    ''' <summary>
    ''' Registry writes come first because the launched executable reads these keys. With Resume
    ''' Next, a failed write does not stop the launch.
    ''' </summary>
    Public Sub StartBKProg(ByVal psBKEXE As String, ByVal psExePath As String)
        On Error GoTo ErrorHandler

        SaveSetting("SYS", "ID", "IDMENUCNTSTR", gIDMENUCNTSTR)
        SaveSetting("SYS", "ID", "APID", "BK")
        SaveSetting("ID_KIT", "ADOCntStr", "BK", gCntStr)
        SaveSetting("ID_KIT", "DBPWD", "BK", gDBPwd)
        SaveSetting("SYS", "ID", "GrpID", gGrpID)
        SaveSetting("SYS", "ID", "UserID", gUserID)

        ' BK3 use AP7 keypart priner
        If UCase(psBKEXE) = "BKPOS01.EXE" Then
            ' Only BKPOS01.EXE, matched after UCase, gets the AP7 printers. The printer name is
            ' overwritten on every launch. The PrintOrder and PrintCheck model keys are seeded
            ' with "TM-88S1" only when they are empty, so an existing choice is kept.
            Dim lsw As String

            lsw = GetSetting("AP7", "KP", "OrderPrinter", "")
            If lsw <> "" Then
                If GetSetting("BK3", "KP", "PrintOrder", "") = "" Then ' 2014/8/12 ©µŽx„ü®æÁ«¬-AP7
                    SaveSetting("BK3", "KP", "PrintOrder", "TM-88S1")
                End If
                SaveSetting("BK3", "KP", "OPrinter", lsw)
            End If

            lsw = GetSetting("AP7", "KP", "BillPrinter", "")
            If lsw <> "" Then
                If GetSetting("BK3", "KP", "PrintCheck", "") = "" Then ' 2014/8/12 ©µŽx„ü®æË°®-AP7
                    SaveSetting("BK3", "KP", "PrintCheck", "TM-88S1")
                End If
                SaveSetting("BK3", "KP", "CPrinter", lsw)
            End If

            lsw = GetSetting("AP7", "KP", "OK_Printer", "")
            If lsw <> "" Then
                ' Unlike OPrinter and CPrinter, OPrinter2 is written only when it is empty, so a
                ' value already set for BK3 wins over AP7's OK_Printer.
                If GetSetting("BK3", "KP", "OPrinter2", "") = "" Then ' 2015/06/19 ©µŽx±a®’Ą¨ČŪ OPrinter2-AP7
                    SaveSetting("BK3", "KP", "OPrinter2", lsw)
                End If
            End If
        End If

        ' The program path is the folder and executable name joined by a backslash.
        StartDoc(psExePath & "\" & psBKEXE, 1)

        Exit Sub

ErrorHandler:
        ' Resume Next returns to the statement after the one that failed, so the remaining steps
        ' still run after ErrorProc reports the error.
        ErrorProc("StartBKProg")
        Resume Next
    End Sub

    Public Sub initBK3()
        On Error GoTo ErrorHandler

        Dim lsMsg As String
        Dim lsVIPPointRate As String = ""

        ' A missing VIPPointRate parameter gives a rate of 0. Otherwise the text is converted with
        ' ValFS.
        If Not goFC.GetParamValue("VIPPointRate", lsVIPPointRate) Then
            gdVIPPointRate = 0
        Else
            gdVIPPointRate = ValFS(lsVIPPointRate)
        End If

        If Not goFC.GetParamValue("AP7CID", gsAP7CID) Then
            gsAP7CID = ""
        End If

        If Not goFC.GetParamValue("AP7Host", gsAP7Host) Then
            gsAP7Host = "203.0.113.10"
        End If

        ' This step must follow the AP7CID read, because the upload directory is derived from
        ' gsAP7CID. It is built as "/" & LeftFS(gsAP7CID, 2) & "/" & gsAP7CID, and is "" when
        ' there is no CID.
        If Not goFC.GetParamValue("AP7UpDir", gsAP7UpDir) Then
            If gsAP7CID = "" Then
                gsAP7UpDir = ""
            Else
                gsAP7UpDir = "/" & LeftFS(gsAP7CID, 2) & "/" & gsAP7CID
            End If
        End If

        ' The local upload folder under the application path is created if it is missing.
        If Not DirExists(App.Path & "\upload") Then Directory.CreateDirectory(App.Path & "\upload")

        If Not goFC.GetParamValue("AP7Port", gsAP7Port) Then
            gsAP7Port = "3456"
        End If

        If goFC.GetParamValue("TableService", gsTableService) Then
            gsTableService = UCase(gsTableService)
        End If

        If Not goFC.GetParamValue("CheckTblTime", gvCheckTblTime) Then
            gvCheckTblTime = ""
        Else
            gvCheckTblTime = UCase(gvCheckTblTime)
        End If

        If Not goFC.GetParamValue("OPDate", gOPDate) Then
            gOPDate = ""
        End If

        ' A missing or invalid operating date is replaced by today, formatted with gCalendar. The
        ' new date is saved back as OPDate and the user is told of the reset.
        If Not IsDate(gOPDate) Then
            gOPDate = FormatFS(Now(), gCalendar)
            lsMsg = _T("營業日重設為: ", "") & gOPDate
            goFC.SetParamValue("OPDate", gOPDate)
            frmMsg.ShowMsg(lsMsg, "", False)
        End If

        ' Characters 1-4, 6-7 and 9-10 are taken, which assumes a layout like yyyy/mm/dd. A date
        ' in that form becomes the eight-digit yyyymmdd string.
        gvNoByDate = Mid(gOPDate, 1, 4) & Mid(gOPDate, 6, 2) & Mid(gOPDate, 9, 2)

        If goFC.GetParamValue("SingleSEQ", gsSingleSEQ) Then
            gsSingleSEQ = UCase(gsSingleSEQ)
        End If

        If Not goFC.GetParamValue("PrintCheckSort", gvPrintCheckSort) Then
            gvPrintCheckSort = ""
        Else
            gvPrintCheckSort = UCase(gvPrintCheckSort)
        End If

        If Not goFC.GetParamValue("InvNoPrintS2", gvInvNoPrintS2) Then
            gvInvNoPrintS2 = ""
        Else
            gvInvNoPrintS2 = UCase(gvInvNoPrintS2)
        End If

        ' lsVIPPointRate is reused here as scratch text for KPFontSize. Any result outside 5 to 30
        ' falls back to 14; for example, "40" gives 14.
        If Not goFC.GetParamValue("KPFontSize", lsVIPPointRate) Then
            gvKPFontSize = 14
        Else
            gvKPFontSize = ValFS(lsVIPPointRate)
        End If

        If Not (gvKPFontSize >= 5 And gvKPFontSize <= 30) Then
            gvKPFontSize = 14
        End If

        If Not goFC.GetParamValue("InputCardNo", gvInputCardNo) Then
            gvInputCardNo = ""
        Else
            gvInputCardNo = UCase(gvInputCardNo)
        End If

        If Not goFC.GetParamValue("InputCardType", gvInputCardType) Then
            gvInputCardType = ""
        Else
            gvInputCardType = UCase(gvInputCardType)
        End If

        If Not goFC.GetParamValue("CustCheckType", gvCustCheckType) Then
            gvCustCheckType = ""
        Else
            gvCustCheckType = UCase(gvCustCheckType)
        End If

        If goFC.GetParamValue("CustApp", gvCustApp) Then
            gvCustApp = UCase(gvCustApp)
        End If

        If goFC.GetParamValue("ProdApp", gvProdAPP) Then
            gvProdAPP = UCase(gvProdAPP)
        End If

        If Not goFC.GetParamValue("StoreID", gStoreID) Then
            gStoreID = ""
        End If

        If Not goFC.GetParamValue("LoginCheck", gsLoginCheck) Then
            gsLoginCheck = ""
        Else
            gsLoginCheck = UCase(gsLoginCheck)
        End If

        If Not goFC.GetParamValue("CasherNeedCard", gsCasherNeedCard) Then
            gsCasherNeedCard = ""
        Else
            gsCasherNeedCard = UCase(gsCasherNeedCard)
        End If

        If Not goFC.GetParamValue("ServiceNoCheck", gsServiceNoCheck) Then
            gsServiceNoCheck = ""
        Else
            gsServiceNoCheck = UCase(gsServiceNoCheck)
        End If

        If Not goFC.GetParamValue("ServiceNoReturn", gsServiceNoReturn) Then
            gsServiceNoReturn = ""
        Else
            gsServiceNoReturn = UCase(gsServiceNoReturn)
        End If

        If Not goFC.GetParamValue("ReturnPassword", gvReturnPassword) Then
            gvReturnPassword = ""
        End If

        If Not goFC.GetParamValue("CashDrawerPassword", gvCashDrawerPassword) Then
            gvCashDrawerPassword = ""
        End If

        If Not goFC.GetParamValue("CalcCashDrawerAmt", gvCalcCashDrawerAmt) Then
            gvCalcCashDrawerAmt = ""
        Else
            gvCalcCashDrawerAmt = UCase(gvCalcCashDrawerAmt)
        End If

        ' CalAmtMode is not uppercased and defaults to "1" when absent.
        If Not goFC.GetParamValue("CalAmtMode", gvCalAmtMode) Then
            gvCalAmtMode = "1"
        End If

        ' Values are normalized as follows: "N" and "1" become "", and "Y" becomes "2". Under
        ' Option Compare Text, "n" and "y" also match. Any other value is kept unchanged.
        If Not goFC.GetParamValue("InputCustCount", gsInputCustCount) Then
            gsInputCustCount = ""
        Else
            If gsInputCustCount = "N" Then gsInputCustCount = ""
            If gsInputCustCount = "1" Then gsInputCustCount = ""
            If gsInputCustCount = "Y" Then gsInputCustCount = "2"
        End If

        ' POSID is taken from BK3 first, then from AP7, and otherwise defaults to "WS01".
        ' Whichever value is chosen is written so both BK3 and AP7 end up holding the same ID.
        gPOSID = GetSetting("BK3", "SYS", "POSID", "")
        If gPOSID = "" Then
            gPOSID = GetSetting("AP7", "SYS", "POSID", "")
            If gPOSID = "" Then
                gPOSID = "WS01"
                SaveSetting("AP7", "SYS", "POSID", gPOSID)
                SaveSetting("BK3", "SYS", "POSID", gPOSID)
            Else
                SaveSetting("BK3", "SYS", "POSID", gPOSID)
            End If
        Else
            SaveSetting("AP7", "SYS", "POSID", gPOSID)
        End If

        ' The customer display type and port come from AP7. SCREEN types force the port to the
        ' type name. If either value is empty, both are cleared, so they are always set together
        ' or not at all.
        gvCDType = Trim(GetSetting("AP7", "CD", "CDtype", ""))
        gvCDPort = Trim(GetSetting("AP7", "CD", "CDport", ""))

        If gvCDType = "SCREEN" Then gvCDPort = "SCREEN"
        If gvCDType = "SCREENFS" Then gvCDPort = "SCREENFS"

        If gvCDPort = "" Then
            gvCDType = ""
        End If

        If gvCDType = "" Then
            gvCDPort = ""
        End If

        ' An InvE setting of Y or ML triggers Create_InvE. Any non-empty InvE also forces the
        ' UseInvE parameter to "Y" and persists that value, overriding what was stored.
        gvInvE = UCase(GetSetting("BK3", "SYS", "InvE", ""))
        If gvInvE = "Y" Or gvInvE = "ML" Then
            Create_InvE()
        End If

        If Not goFC.GetParamValue("UseInvE", gvUseInvE) Then
            gvUseInvE = ""
        Else
            gvUseInvE = UCase(gvUseInvE)
        End If

        If gvInvE <> "" Then
            If gvUseInvE <> "Y" Then
                goFC.SetParamValue("UseInvE", "Y")
                gvUseInvE = "Y"
            End If
        End If

        If goFC.GetParamValue("InvE_D", gvInvE_D) Then
            gvInvE_D = UCase(gvInvE_D)
        End If

        If Not goFC.GetParamValue("ConvUTF8", gvConvUTF8) Then
            gvConvUTF8 = "N"
        Else
            gvConvUTF8 = UCase(gvConvUTF8)
        End If

        If Not goFC.GetParamValue("BatchKey", gsBatchKey) Then
            gsBatchKey = ""
        End If

        If Not goFC.GetParamValue("ICType", gvICType) Then
            gvICType = ""
        Else
            gvICType = UCase(gvICType)
        End If

        If Not goFC.GetParamValue("UseBKPOS01", gsUseBKPOS01) Then
            gsUseBKPOS01 = ""
        Else
            gsUseBKPOS01 = UCase(gsUseBKPOS01)
        End If

        If Not goFC.GetParamValue("KPDelay", gsKPDelay) Then
            gsKPDelay = ""
        Else
            gsKPDelay = UCase(gsKPDelay)
        End If

        ' gsStartPOS is only ever set to "Y" here, never cleared, so a different setting leaves
        ' any previous value in place.
        If GetSetting("AP7", "AP03", "StartPOS", "") = "Y" Then
            gsStartPOS = "Y"
        End If


        ' UpdDB runs after every parameter above has been loaded.
        UpdDB()

        ' gbUseCaptionFile records whether Caption.txt is present in the application folder.
        If FileExists(App.Path & "\Caption.txt") Then
            gbUseCaptionFile = True
        Else
            gbUseCaptionFile = False
        End If

        Exit Sub

ErrorHandler:
        ' Because execution resumes at the next statement, a failing step can leave its global at
        ' an earlier value while initialization continues.
        ErrorProc("initBK3")
        Resume Next
    End Sub

End Module
