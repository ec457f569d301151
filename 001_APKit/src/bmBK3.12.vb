' Restores a voided check and saves or loads a check's ordered items through a per-terminal text
' file. The restore reads the pre-void values kept in the Remark column of OCHECK and writes them
' back. It then does the same for each ORDERH, ORDERI and VCardLog row linked to the check number.
' The save writes one tab-separated line per ORDERI item of a check. The load adds each line back
' to a grid as a row and then deletes the file. Option Compare Text makes the "作廢" prefix checks
' below case-insensitive.
Option Compare Text

Imports System.IO
Imports ADODB
Imports APKit.bmADODB
Imports C1.Win.C1FlexGrid.Classic

Partial Module bmBK3
    ''' <summary>
    ''' Returns True only when every stage finishes. A missing check, a bad backup format or a
    ''' runtime error returns False, and any updates already run stay applied.
    ''' </summary>
    Public Function CheckUnVoid(ByVal pvCheckNo As String) As Object
        '復原作廢帳單
        On Error GoTo ErrorHandler
        '
        Dim vCheckNo As String
        Dim vOK As Object = False
        Dim vCount As Integer
        Dim rsORDERI As FitsRS
        Dim rsORDERH As FitsRS
        '
        '取得OCHECK記錄

        Dim rsOCHECK As FitsRS
        Dim vRemark As String
        Dim vItemSpl As Object
        Dim vStoreID As String
        Dim vDiscount, vOrderAmt, vService, vTax, vCheckAmt, vCustTotal, vCashAmt, vPayAmt1, vPayAmt2, vPayAmt3, vPayAmt4 As String
        Dim vDeductAmt, vMiscAmt As String
        Dim vOrderPID As String                 '點單編號
        Dim vRNo, vAmt, vQty As Object
        Dim vTxnAmt, vTxnPoint As Object
        '
        vCheckNo = pvCheckNo
        '
        vSQL = "Select * From OCHECK "
        vSQL = vSQL & " WHERE CheckNo = " & QuotStr(vCheckNo)
        rsOCHECK = goFC.Execute(vSQL)
        ' An unknown check number stops before any update is issued.
        If rsOCHECK.EOF Then
            vMsg = _T("查詢交易帳單檔(OCHECK)錯誤.無法復原") & ":" & vbCrLf & vCheckNo
            frmMsg.ShowMsg(vMsg)
            GoTo ExitProc
        End If
        vStoreID = "" & rsOCHECK("StoreID")
        vRemark = "" & rsOCHECK("Remark")
        '
        If Not (Left(vRemark, 2) = _T("作廢") Or Left(vRemark, 2) = "作廢") Then
            vMsg = _T("備份欄位格式錯誤")
            frmMsg.ShowMsg(vMsg)
            WriteLog(vMsg)
            GoTo ExitProc
        End If
        ' Drops the two-character marker so that the rest splits on "|" into the saved amounts, in
        ' the fixed order read below.
        vRemark = Mid(vRemark, 3)
        vItemSpl = Split(vRemark, "|")
        ' At least 12 fields (indexes 0 to 11) are required. A 13th field, MiscAmt, is optional
        ' and defaults to "0", so older backups without it still restore.
        If UBound(vItemSpl) < 11 Then
            vMsg = _T("OCheck備份欄位數錯誤.無法復原") & vbCrLf & vRemark
            frmMsg.ShowMsg(vMsg)
            GoTo ExitProc
        End If
        vOrderAmt = ValFS(vItemSpl(0))
        vService = ValFS(vItemSpl(1))
        vDiscount = ValFS(vItemSpl(2))
        vTax = ValFS(vItemSpl(3))
        vCheckAmt = ValFS(vItemSpl(4))
        vCustTotal = ValFS(vItemSpl(5))
        vCashAmt = ValFS(vItemSpl(6))
        vPayAmt1 = ValFS(vItemSpl(7))
        vPayAmt2 = ValFS(vItemSpl(8))
        vPayAmt3 = ValFS(vItemSpl(9))
        vPayAmt4 = ValFS(vItemSpl(10))
        vDeductAmt = ValFS(vItemSpl(11))
        If UBound(vItemSpl) >= 12 Then vMiscAmt = ValFS(vItemSpl(12)) Else vMiscAmt = "0"
        '
        vStoreID = vStoreID
        '1.回復OCHECK
        vSQL = "UPDATE OCHECK SET DelMark = '' "
        vSQL = vSQL & " , OrderAmt = " & vOrderAmt
        vSQL = vSQL & " , Service = " & vService
        vSQL = vSQL & " , Discount = " & vDiscount
        vSQL = vSQL & " , Tax = " & vTax
        vSQL = vSQL & " , CheckAmt = " & vCheckAmt
        vSQL = vSQL & " , CustTotal = " & vCustTotal
        vSQL = vSQL & " , CashAmt = " & vCashAmt
        vSQL = vSQL & " , PayAmt1 = " & vPayAmt1
        vSQL = vSQL & " , PayAmt2 = " & vPayAmt2
        vSQL = vSQL & " , PayAmt3 = " & vPayAmt3
        vSQL = vSQL & " , PayAmt4 = " & vPayAmt4
        vSQL = vSQL & " , DeductAmt = " & vDeductAmt
        vSQL = vSQL & " , MiscAmt = " & vMiscAmt
        vSQL = vSQL & " , Remark = " & QuotStr(vStoreID)
        vSQL = vSQL & " , StoreID = " & QuotStr(gStoreID)
        vSQL = vSQL & " , UserID = " & QuotStr(gUserID)
        vSQL = vSQL & " , UpdDate = " & gGetDate
        vSQL = vSQL & " WHERE CheckNo = " & QuotStr(vCheckNo)
        goFC.Execute(vSQL, vCount)
        WriteAPLog(App.EXEName, _T("帳單復原"), _T("單號") & ":" & vCheckNo)
        '2.回復該單已點商品
        vSQL = "Select * From ORDERH "
        vSQL = vSQL & " WHERE CheckNo = " & QuotStr(vCheckNo)
        rsORDERH = goFC.Execute(vSQL)
        '
        Do While Not rsORDERH.EOF
            vRemark = "" & rsORDERH("Remark")
            vRNo = ValFS("" & rsORDERH("RNo"))
            vOrderPID = "" & rsORDERH("OrderPID")
            vItemSpl = Split(vRemark, "|")
            If UBound(vItemSpl) < 2 Then
                vMsg = _T("OrderH備份欄位錯誤.無法復原") & vbCrLf & vRemark
                frmMsg.ShowMsg(vMsg)
                GoTo ExitProc
            End If
            ' Mid starts after the marker's length plus one more character. With a two-character
            ' marker, Mid starts at position 4, so the first three characters are dropped and only
            ' the number remains.
            vOrderAmt = ValFS(Mid(vItemSpl(0), Len(_T("作廢")) + 2))
            vCustTotal = ValFS(vItemSpl(1))
            vRemark = vItemSpl(2)
            vSQL = "UPDATE ORDERH SET OrderAmt = " & vOrderAmt
            vSQL = vSQL & " , CustTotal = " & vCustTotal
            vSQL = vSQL & " , Remark = " & QuotStr(vRemark)
            vSQL = vSQL & " , UserID = " & QuotStr(gUserID)
            ' Rows are matched by RNo, which is inserted unquoted as a number.
            vSQL = vSQL & " WHERE RNo = " & vRNo
            goFC.Execute(vSQL, vCount)
            WriteAPLog(App.EXEName, _T("點單復原"), _T("單號") & ":" & vOrderPID)
            rsORDERH.MoveNext
        Loop
        '3.復原OrderI記錄
        vSQL = "Select * From ORDERI "
        vSQL = vSQL & " WHERE RefCheckNo = " & QuotStr(vCheckNo)
        rsORDERI = goFC.Execute(vSQL)
        ' Order items are linked by RefCheckNo rather than CheckNo. Their backup layout is
        ' marker-prefixed Qty|Amt|original remark.
        Do While Not rsORDERI.EOF
            vRemark = "" & rsORDERI("Remark")
            vRNo = ValFS("" & rsORDERI("RNo"))
            '
            vItemSpl = Split(vRemark, "|")
            If UBound(vItemSpl) < 2 Then
                vMsg = _T("OrderI備份欄位錯誤.無法復原") & vbCrLf & vRemark
                frmMsg.ShowMsg(vMsg)
                GoTo ExitProc
            End If
            vQty = ValFS(Mid(vItemSpl(0), Len(_T("作廢")) + 2))
            vAmt = ValFS(vItemSpl(1))
            vRemark = vItemSpl(2)
            vSQL = "UPDATE ORDERI SET  Amt = " & vAmt
            vSQL = vSQL & " , Qty = " & vQty
            vSQL = vSQL & " , Remark = " & QuotStr(vRemark)
            vSQL = vSQL & " WHERE RNo = " & vRNo
            goFC.Execute(vSQL, vCount)
            rsORDERI.MoveNext
        Loop
        '
        '復原VCardLog記錄
        vSQL = "Select * From VCardLog "
        vSQL = vSQL & " WHERE RefCheckNo = " & QuotStr(vCheckNo)
        ' The ORDERI recordset variable is reused for the VCardLog rows, whose backup layout is
        ' marker-prefixed TxnAmt|TxnPoint|original remark.
        rsORDERI = goFC.Execute(vSQL)
        Do While Not rsORDERI.EOF
            vRemark = "" & rsORDERI("Remark")
            vRNo = ValFS("" & rsORDERI("RNo"))
            '
            vItemSpl = Split(vRemark, "|")
            If UBound(vItemSpl) < 2 Then
                vMsg = _T("VCardLog備份欄位錯誤.無法復原") & vbCrLf & vRemark
                frmMsg.ShowMsg(vMsg)
                GoTo ExitProc
            End If
            vTxnAmt = ValFS(Mid(vItemSpl(0), Len(_T("作廢")) + 2))
            vTxnPoint = ValFS(vItemSpl(1))
            vRemark = vItemSpl(2)
            vSQL = "UPDATE VCardLog SET  TxnAmt = " & vTxnAmt
            vSQL = vSQL & " , TxnPoint = " & vTxnPoint
            vSQL = vSQL & " , Remark = " & QuotStr(vRemark)
            vSQL = vSQL & " WHERE RNo = " & vRNo
            goFC.Execute(vSQL, vCount)
            rsORDERI.MoveNext
        Loop


        WriteLog("CheckUnVoid:" & _T("資料復原") & _T("單號") & ":" & vCheckNo)
        '
        vOK = True
' Resume Next here keeps errors during the exit steps from re-entering ErrorHandler, which itself
' jumps back to ExitProc.
ExitProc: On Error Resume Next
        CheckUnVoid = vOK
        Exit Function
ErrorHandler:
        ErrorProc("fdBK3_CheckUnVoid")
        Resume ExitProc
        Resume Next
    End Function
    ''' <summary>
    ''' A missing file counts as success with nothing added. Each line is passed whole to AddItem,
    ''' so its tab-separated fields fill the grid columns in the order TxnTmpFileSave wrote them.
    ''' </summary>
    Public Function TxnTmpFileLoad(ByRef pFG As C1FlexGridClassic) As Boolean
        On Error GoTo ErrorHandler
        Dim vItem As String
        Dim sr As System.IO.StreamReader
        Dim vOK As Boolean = False
        Dim vFN As String
        ' The name includes gPOSID, so each terminal has its own file, and this path must match
        ' the one used in TxnTmpFileSave.
        vFN = App.Path & "\TxnTmp_" & gPOSID & ".txt"

        If Not FileExists(vFN) Then
            vOK = True
            Return vOK
        End If

        sr = New System.IO.StreamReader(vFN, System.Text.Encoding.Default)
        Do While Not sr.EndOfStream
            vItem = sr.ReadLine   '讀取檔案的下一行 
            pFG.AddItem(vItem)
        Loop
        vOK = True
' The reader is closed and the file deleted even after an error. A file is therefore loaded at
' most once, and a file that fails partway is still removed.
ExitProc: On Error Resume Next
        sr.Close()
        File.Delete(vFN)
        Return vOK
ErrorHandler:
        ErrorProc("bmBK3_TxnTmpFileLoad")
        Resume ExitProc
        Resume Next
    End Function
    ''' <summary>
    ''' Returns False when the check has no ORDERI rows on that date, and in that case leaves any
    ''' existing temp file untouched.
    ''' </summary>
    Public Function TxnTmpFileSave(ByVal pvOPDate As String, ByVal pvCheckNo As String)
        '檔案型式: Txt檔, 以 Tab 分成欄位

        On Error GoTo ErrorHandler
        Dim vResult As Object = False
        Dim rsORDERI, rsMenuItem As FitsRS
        Dim vItemName As Object
        Dim vTypeNo As Object
        Dim vRemark As String
        Dim vCtrlFlag As String
        Dim vAvailQty As String
        Dim vBuffer As Object
        Dim vFN As Object

        vSQL = "Select * FROM ORDERI "
        vSQL = vSQL & "  WHERE OrderDate  = " & goFC.QuotDate(pvOPDate) & " "
        vSQL = vSQL & "   AND RefCheckNo = " & QuotStr(pvCheckNo)
        ' Ordering by RNo keeps the lines in the sequence the items were entered, and vIdx numbers
        ' them from 1.
        vSQL = vSQL & " ORDER BY RNo "
        rsORDERI = goFC.Execute(vSQL)
        '
        If rsORDERI.EOF Then
            GoTo ExitProc
        End If
        '
        Dim vIdx As Integer
        vIdx = 0
        vFN = App.Path & "\TxnTmp_" & gPOSID & ".txt"
        ' Any file left from an earlier save is removed before writing starts. DoEvents lets
        ' pending UI messages run before the loop.
        File.Delete(vFN)
        DoEvents()
        Do While Not rsORDERI.EOF
            vIdx = vIdx + 1
            vItemName = "" & rsORDERI("ItemName")
            vTypeNo = "" & rsORDERI("TypeNo")
            ' TypeNo is concatenated unquoted, so it must hold a numeric value. An item with no
            ' MenuItem match gets empty remark, flag and available-quantity fields.
            vSQL = "Select * From MenuItem Where TypeNo = " & vTypeNo
            vSQL = vSQL & " And ItemName = " & QuotStr(vItemName)
            rsMenuItem = goFC.Execute(vSQL)
            '
            If rsMenuItem.EOF Then
                vRemark = ""
                vCtrlFlag = ""
                vAvailQty = ""
            Else
                vRemark = "" & rsMenuItem("Remark")
                vCtrlFlag = "" & rsMenuItem("CtrlFlag")
                vAvailQty = "" & rsMenuItem("AvailQty")
            End If
            ' Sixteen fields are written: index, the ORDERI columns, an empty card-input field,
            ' then the MenuItem remark, AvailQty, ItemCode and CtrlFlag. The order has to match
            ' the grid's columns for TxnTmpFileLoad.
            vBuffer = vIdx & vbTab
            '商品名稱
            vBuffer = vBuffer & rsORDERI("ItemName") & vbTab
            '單價
            vBuffer = vBuffer & rsORDERI("PriceCap") & vbTab
            '必點數量
            vBuffer = vBuffer & rsORDERI("Qty") & vbTab
            '必點金額
            vBuffer = vBuffer & rsORDERI("Amt") & vbTab
            '售價
            vBuffer = vBuffer & rsORDERI("Price") & vbTab
            '價格類別
            vBuffer = vBuffer & rsORDERI("PriceType") & vbTab
            '商品類別
            vBuffer = vBuffer & rsORDERI("ItemType") & vbTab
            '分類代碼
            vBuffer = vBuffer & rsORDERI("TypeNo") & vbTab
            'KPTYpe
            vBuffer = vBuffer & rsORDERI("RefKPType") & vbTab
            '製程註記  
            vBuffer = vBuffer & rsORDERI("Remark") & vbTab
            '卡卷輸入 InputNeed(非必要)
            vBuffer = vBuffer & "" & vbTab
            '單品註記
            vBuffer = vBuffer & vRemark & vbTab
            '可銷量
            vBuffer = vBuffer & vAvailQty & vbTab
            '商品代號
            vBuffer = vBuffer & rsORDERI("ItemCode") & vbTab
            'FLag
            vBuffer = vBuffer & vCtrlFlag
            '
            WriteText(vBuffer, vFN)
            '
            rsORDERI.MoveNext()
        Loop
        vResult = True
' The result stays False unless the loop finishes. Lines already written before an error remain in
' the file.
ExitProc: On Error Resume Next
        TxnTmpFileSave = vResult
        Exit Function
ErrorHandler:
        ErrorProc("bmBK3_TxnTmpFileSave")
        Resume ExitProc
        Resume Next
    End Function
End Module
