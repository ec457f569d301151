' Holds program-wide settings as public fields, plus routines that load a store settings file into
' the xxPARAM and xxCODE tables, read a card transaction log entry and look up menu item details.
' LoadStoreXXFile reads a comma-separated file line by line and hands PARAM lines to SetXXParam
' and CODE lines to SetXXCode, and both run their SQL through goFC. GetTxnLog_VCard filters on
' gOPDate, and GetTxnLog_VCard and getItemInfo put gPOSID in their error labels, so both fields
' should be set before these are called. Each routine traps errors with On Error GoTo, reports
' them, and exits through its LExit label with the failure result it set at the start.
Option Compare Text
Option Explicit On

Partial Module bmBK3

    Public gsKPDelay As String

    Public gbUseCaptionFile As Boolean

    '----7-11購物
    Public gsAP7CID As String
    Public gsAP7Host As String
    Public gsAP7UpDir As String '上傳忠誠卡檔案所在之資料夾
    Public gsAP7Port As String

    ''' <summary>
    ''' GetTxnLog_VCard uses this as the transaction date filter, so its result depends on this
    ''' being set first.
    ''' </summary>
    Public gOPDate As String = ""
    Public gStoreID As String = ""
    Public gvNoByDate As String = ""
    ''' <summary>
    ''' GetTxnLog_VCard and getItemInfo put this in front of their error labels.
    ''' </summary>
    Public gPOSID As String = ""

    Public gsUseBKPOS01 As String
    Public gsStartPOS As String

    Public gsTableService As String
    Public gsSingleSEQ As String

    Public gsServerID As String

    Public goFC_IDMENU As FitsConnection

    Public gvCustApp As String = ""
    Public gvConvUTF8 As String

    Public gBK35EXEPATH As String
    Public gAP7Path As String

    Public gvBakPath As String


    Public gvUseInvE As String

    Public gvInvE_D As String

    Public gvInputCustCheck As String

    Public gsLoginCheck As String
    Public gsCasherNeedCard As String
    Public gsServiceNoCheck As String
    Public gsServiceNoReturn As String
    Public gvReturnPassword As String
    Public gvCashDrawerPassword As String
    Public gvInvE As String

    Public gvICType As String

    Public gvPrintPackALL As String

    Public gvFreeDrinkSet As String
    Public gvCalAmtMode As String
    Public gvInvELog As String
    Public gvHideCheckNo As String

    Public gdVIPPointRate As Decimal

    Public gvICPointRate As String

    Public gvCalcCashDrawerAmt As String
    Public gvTblStatusCheck As String

    Public gvUCardPayType As String = ""

    Public gOPShift As String
    Public gCashRegWav As String
    Public gsInputCustCount As String


    Public gvLastCheckInfo

    Public gvCDType As String = ""
    Public gvCDPort As String = ""

    Public gImgFilePath
    Public gvPrintRptSum

    '開機時載入參數
    Public gsMatAPP '入庫單
    Public gsPOAPP '採購單
    Public gsVIPAPP


    Public gvKPSplitS1item

    Public gvKPSplitS2item

    Public gsBatchKey As String

    Public gvS2ItemDeductAmt

    Public gvInputServID

    Public gvKPPrintItemCode

    Public Const C_ITEMPRICEOFF = 0.01
    Public Const C_PREPAYCODE As String = "NI"

    Public gvInputSignID

    Public gvKPFontSize As Integer

    Public gvUseXPay
    Public gvCheckSetS2
    Public gvCheckLastOrderTime
    Public gvUseItemReturn
    Public gvSetOrderItemCode
    Public gvCheckLOITEM

    Public Const gCOLOR_ALERT = &HC000C0

    Public gvKPPrintPrice

    Public gvInvPrintTime

    Public gvDeductAmtCap
    Public gvCalcWeekDayNS
    Public gvHideTimeMark
    Public gvOpenTableFirst
    Public Function LoadStoreXXFile(pvFileName As String) As Boolean
        ' Any runtime error goes to Err, which reports tmp (the line count reached) and resumes at
        ' LExit, so the function returns False.
        On Error GoTo Err

        LoadStoreXXFile = False
        ' A missing file returns False without logging. The reader is never opened, and the Close
        ' at LExit runs under Resume Next.
        If FileExists(pvFileName) = False Then GoTo LExit

        Dim oReader As System.IO.StreamReader = New IO.StreamReader(pvFileName, System.Text.Encoding.Default)
        Dim tmp
        Dim arr
        Dim sMsg As String
        Dim s1, s2, s3, s4
        Dim sKey, sValue, sCmd
        Dim i
        Dim nCount
        tmp = ""
        nCount = 0
        While oReader.EndOfStream = False
            i = oReader.ReadLine
            nCount = nCount + 1
            ' Keeps the current line number in tmp so an error report shows how far the file was
            ' read.
            tmp = _T("資料行數:") & nCount
            ' A line with no comma gives UBound 0. It is skipped, and its message is built but not
            ' written to the log.
            arr = Split(i, ",")
            If UBound(arr) < 1 Then
                sMsg = _T("無效行號") & nCount & ", Skip:" & i
            Else
                ' Upper-casing makes "param" and "Param" match. Commands other than PARAM and CODE
                ' fall through the Select with no effect.
                sCmd = UCase(arr(0))
                Select Case sCmd
                    Case "PARAM"
                        ' PARAM needs at least three fields. Fields past the third are dropped, so
                        ' a value cannot contain a comma: "PARAM,K,a,b" stores "a" for K.
                        If UBound(arr) < 2 Then
                            sMsg = _T("行號") & nCount & _T("格式錯誤:") & i
                            WriteLog(sMsg)
                            Continue While
                        End If
                        sKey = arr(1)
                        sValue = arr(2)
                        ' Every PARAM row is saved with remark "BHQ". A failure is logged and the
                        ' loop goes on, so one bad row does not stop the file.
                        If SetXXParam(sKey, sValue, "BHQ") = False Then
                            sMsg = _T("設定參數失敗!") & sKey & "=" & sValue
                            WriteLog(sMsg)
                        Else
                            sMsg = _T("設定參數") & sKey & "=" & sValue
                            WriteLog(sMsg)
                        End If
                    Case "CODE"
                        ' CODE needs five fields: type, code, description and remark. The remark
                        ' decides in SetXXCode whether the row is deleted, added or upserted.
                        If UBound(arr) < 4 Then
                            sMsg = _T("行號") & nCount & _T("格式錯誤:") & i
                            WriteLog(sMsg)
                            Continue While
                        End If
                        s1 = arr(1)
                        s2 = arr(2)
                        s3 = arr(3)
                        s4 = arr(4)
                        If SetXXCode(s1, s2, s3, s4) = False Then
                            sMsg = _T("設定代碼檔失敗!") & s1 & "/" & s2 & "/" & s3
                            WriteLog(sMsg)
                        Else
                            sMsg = _T("設定代碼:") & s1 & "/" & s2 & "/" & s3
                            WriteLog(sMsg)
                        End If
                End Select
            End If
        End While

        WriteLog("StoreXXFile" + _T("載入分店XX設定檔OK"))
        '-----Log
        WriteAPLog(App.EXEName, "StoreXXFile", _T("載入分店XX設定檔OK"))

        ' True is set only after the whole file has been read with no runtime error, even if some
        ' rows failed to save.
        LoadStoreXXFile = True
LExit:
        On Error Resume Next

        ' Both the success path and the error path reach this Close, because Err resumes at LExit.
        oReader.Close()

        Exit Function
Err:
        ErrorSave("LoadStoreXXFile:" & tmp)
        Resume LExit
    End Function


    ''' <summary>
    ''' Upserts one parameter. It updates by ParamID first and inserts only when the update affects
    ''' no rows, so a repeated key rewrites the value instead of adding a row.
    ''' </summary>
    Public Function SetXXParam(pvParamID As String, pvParamValue As String, pvRemark As String) As Boolean
        Dim nRC As Integer
        On Error GoTo Err
        SetXXParam = False

        vSQL = "Update xxPARAM "
        vSQL = vSQL & " Set ParamValue = " & QuotStr(pvParamValue)
        vSQL = vSQL & " , Remark = " & QuotStr(pvRemark)
        ' gGetDate is appended without QuotStr, unlike the string values.
        vSQL = vSQL & " , UpdDate = " & gGetDate
        vSQL = vSQL & " WHERE ParamID = " & QuotStr(pvParamID)
        goFC.Execute(vSQL, nRC)
        ' nRC is the number of rows the update affected. Zero means no row has this ParamID yet.
        If nRC < 1 Then
            vSQL = "INSERT INTO xxPARAM (ParamID, ParamValue, Remark, FileDate) "
            vSQL = vSQL & " VALUES ( " & QuotStr(pvParamID)
            vSQL = vSQL & " , " & QuotStr(pvParamValue)
            vSQL = vSQL & " , " & QuotStr(pvRemark)
            vSQL = vSQL & " , " & gGetDate & ")"
            goFC.Execute(vSQL, nRC)
            If nRC < 1 Then GoTo LExit
        End If

        SetXXParam = True
LExit:
        Exit Function
Err:
        ErrorSave("SetXXParam")
        Resume LExit
    End Function

    ''' <summary>
    ''' The remark picks the action. "XXX" deletes, "ADD" always inserts with an empty remark, and
    ''' any other value updates by CodeType and Code or inserts when no row is there. Option Compare
    ''' Text makes the checks case-insensitive.
    ''' </summary>
    Public Function SetXXCode(pvCodeType As String, pvCode As String, pvDscp As String, pvRemark As String) As Boolean
        Dim nRC As Integer
        On Error GoTo Err
        SetXXCode = False

        If pvRemark = "XXX" Then
            vSQL = "Delete From  xxCODE "
            vSQL = vSQL & " WHERE CodeType = " & QuotStr(pvCodeType)
            vSQL = vSQL & "   And Code = " & QuotStr(pvCode)
            vSQL = vSQL & "   And Dscp = " & QuotStr(pvDscp)
            ' The affected-row count is not checked here, so deleting a row that does not exist
            ' still returns True. The delete also matches on Dscp, not only on type and code.
            goFC.Execute(vSQL, nRC)
        ElseIf pvRemark = "ADD" Then
            vSQL = "INSERT INTO xxCODE (CodeType, Code, Dscp, Remark , FileDate) "
            vSQL = vSQL & " VALUES ( " & QuotStr(pvCodeType)
            vSQL = vSQL & " , " & QuotStr(pvCode)
            vSQL = vSQL & " , " & QuotStr(pvDscp)
            vSQL = vSQL & " , " & QuotStr("")
            vSQL = vSQL & " , " & gGetDate & ")"
            goFC.Execute(vSQL, nRC)
            If nRC < 1 Then GoTo LExit
        Else
            vSQL = "Update xxCode "
            vSQL = vSQL & " Set Dscp = " & QuotStr(pvDscp)
            vSQL = vSQL & " , Remark = " & QuotStr(pvRemark)
            vSQL = vSQL & " , UpdDate = " & gGetDate
            vSQL = vSQL & " WHERE CodeType = " & QuotStr(pvCodeType)
            vSQL = vSQL & "   And Code = " & QuotStr(pvCode)
            goFC.Execute(vSQL, nRC)
            ' No row matched this CodeType and Code, so the insert keeps the given remark.
            If nRC < 1 Then
                vSQL = "INSERT INTO xxCODE (CodeType, Code, Dscp, Remark , FileDate) "
                vSQL = vSQL & " VALUES ( " & QuotStr(pvCodeType)
                vSQL = vSQL & " , " & QuotStr(pvCode)
                vSQL = vSQL & " , " & QuotStr(pvDscp)
                vSQL = vSQL & " , " & QuotStr(pvRemark)
                vSQL = vSQL & " , " & gGetDate & ")"
                goFC.Execute(vSQL, nRC)
                If nRC < 1 Then GoTo LExit
            End If
        End If

        SetXXCode = True
LExit:
        Exit Function
Err:
        ErrorSave("SetXXCode")
        Resume LExit
    End Function

    ''' <summary>
    ''' Returns the newest vcardlog entry for this card and check on the operating date, and works
    ''' out the balance after the entry and the balance before it.
    ''' </summary>
    Public Function GetTxnLog_VCard(pvCardNo As String, pvCheckNo As String, ByRef pvTxnType As String, ByRef pvPrevBalAmt As Decimal, ByRef pvBalAmt As Decimal, ByRef pvRemark As String, ByRef pvRemark2 As String) As Boolean
        Dim oRS As FitsRS
        Dim sTemp
        Dim sBalAmt As String
        Dim dTxnAmt As Decimal
        On Error GoTo Err

        ' pvRemark and pvRemark2 are not cleared here, so when no row matches they keep the
        ' caller's values.
        GetTxnLog_VCard = False
        pvTxnType = ""
        pvPrevBalAmt = 0
        pvBalAmt = 0
        vSQL = "Select * from vcardlog "
        vSQL = vSQL & " Where CardNo = " & QuotStr(pvCardNo)
        vSQL = vSQL & "   and refcheckno = " & QuotStr(pvCheckNo)
        vSQL = vSQL & "   and txndate = " & goFC.QuotDate(gOPDate)
        ' Sorting newest first means only the latest matching row is read.
        vSQL = vSQL + " Order by filedate desc "
        oRS = goFC.Execute(vSQL, 0)
        If oRS.EOF Then GoTo LExit

        pvTxnType = oRS("TxnType") & ""
        pvRemark = oRS("Remark") & ""

        ' The remark's first comma field holds the balance text, and its second field, if there is
        ' one, becomes pvRemark2.
        If pvRemark <> "" Then
            sTemp = Split(pvRemark, ",")
            sBalAmt = sTemp(0)
            If UBound(sTemp) > 0 Then
                pvRemark2 = sTemp(1)
            Else
                pvRemark2 = ""
            End If
        Else
            sBalAmt = ""
            pvRemark2 = ""
        End If

        Select Case pvTxnType
            Case _T("抵扣"), _T("加值"), _T("抵扣沖正"), _T("加值沖正")
                ' The balance is read from the first field after its first four characters. If
                ' ValFS reads 500 there and TxnAmt is 100, the previous balance is 400. A TxnAmt
                ' of -100 would give 600.
                pvBalAmt = ValFS(Mid(sBalAmt, 5))
                dTxnAmt = ValFS(oRS("TxnAmt") & "")
                pvPrevBalAmt = pvBalAmt - dTxnAmt
            Case _T("加點"), _T("扣點"), _T("加點沖正"), _T("扣點沖正")
                pvBalAmt = ValFS(Mid(sBalAmt, 5))
                ' Point types use TxnPoint instead of TxnAmt in the same subtraction.
                dTxnAmt = ValFS(oRS("TxnPoint") & "")
                pvPrevBalAmt = pvBalAmt - dTxnAmt
            ' Other transaction types zero both balances, but the function still returns True.
            Case Else
                pvBalAmt = 0
                pvPrevBalAmt = 0
        End Select

        GetTxnLog_VCard = True
LExit:
        On Error Resume Next
        Exit Function
Err:
        ErrorProc(gPOSID & "_GetTxnLog_VCard")
        Resume LExit
    End Function

    ''' <summary>
    ''' Returns CtrlFlag and Remark from the first MenuItem row that matches the type number and
    ''' item name. Both outputs are cleared first, so no match or an early error gives empty
    ''' strings.
    ''' </summary>
    Public Sub getItemInfo(psTypeNo As String, psItemName As String, ByRef psCtrlFlag As String, ByRef psMenuRemark As String)
        Dim oRS As FitsRS
        On Error GoTo Err
        psCtrlFlag = ""
        psMenuRemark = ""
        Dim vSQL As String
        vSQL = "Select * From MenuItem Where TypeNO = " & QuotStr(psTypeNo)
        vSQL = vSQL & " and Itemname = " & QuotStr(psItemName)
        oRS = goFC.Execute(vSQL)
        If oRS.EOF Then GoTo LExit
        psCtrlFlag = oRS("CtrlFlag") & ""
        psMenuRemark = oRS("Remark") & ""
LExit:
        On Error Resume Next
        Exit Sub
Err:
        ErrorProc(gPOSID & "_getItemInfo")
        Resume LExit
    End Sub

End Module
