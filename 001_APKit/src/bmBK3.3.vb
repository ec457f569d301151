' Sends notification mail over SMTP, builds a daily comparison of sales against stocktake counts,
' moves the stored business date forward, and purges records older than a retention window. The
' two mail senders resolve the recipients and check the customer registration with CheckCustReg,
' then send one UTF-8 plain-text message with an optional attachment. CalcProdDiffAmt walks
' grouped order lines for one date, calls CalcItem for each item to read sold and counted figures,
' adds grid rows and returns totals through ByRef arguments. The database routines build SQL text
' and run it through goFC.Execute, reading row counts from the shared vRecAffected. Text compare
' mode makes every string equality and InStr test here case-insensitive.
Option Compare Text
Imports ADODB
Imports C1.Win.C1FlexGrid
Partial Module bmBK3

    ''' <summary>
    ''' Returns True only after Send completes; an empty recipient, a failed registration check or
    ''' any raised error returns False. pbSilentMode only decides whether a registration failure is
    ''' also shown in a message box, while the other failures are just logged or passed to
    ''' ErrorSave.
    ''' </summary>
    Public Function SendByHinet(psMailTo As String, psSubject As String, psMailText As String, psAttachFile As String, Optional pbSilentMode As Boolean = True) As Boolean
        On Error GoTo L1
        Dim bResult As Boolean = False
        Dim MailServer As String = ""
        Dim MailServerPort As Integer
        Dim Acct As String = ""
        Dim PWD As String = ""
        Dim MsgStr, ErrMsg As String
        Dim bEnableSSL As Boolean
        Dim sMailTo As String
        ErrMsg = ""

        sMailTo = psMailTo
        ' An empty psMailTo falls back to the AP7EMail parameter.
        If sMailTo = "" Then
            sMailTo = goFC.Param("AP7EMail", "")
        End If
        ' Slashes become commas so one string can carry several recipients, e.g. "a@x/b@y" becomes
        ' "a@x,b@y", which To.Add accepts as two addresses.
        If InStr(sMailTo, "/") > 0 Then
            sMailTo = sMailTo.Replace("/", ",")
        End If
        ' Checked after the fallback, so an unset parameter also stops here without raising an
        ' error.
        If sMailTo = "" Then
            MsgStr = _T("未設定主管郵箱", "") + ":" + _T("AP7EMail參數", "")
            WriteLog(MsgStr)
            Return bResult
        End If
        '
        MailServer = "smtp.gmail.com"
        Acct = "mailer.service@mail.example"
        PWD = "<SMTP_PASSWORD>"
        MailServerPort = 587
        bEnableSSL = True
        '檢查主機
        If CheckCustReg(gsAP7CID, ErrMsg) = False Then
            MsgStr = _T("授權檢查失敗", "") + ":" + ErrMsg
            WriteLog(MsgStr)
            If pbSilentMode = False Then
                frmMsg.ShowMsg(MsgStr, "", False)
            End If
            Return bResult
        End If
        '
        Dim SmtpMail As System.Net.Mail.SmtpClient = New System.Net.Mail.SmtpClient
        Dim Msg As System.Net.Mail.MailMessage = New System.Net.Mail.MailMessage
        SmtpMail.Host = MailServer
        SmtpMail.Port = MailServerPort
        SmtpMail.Credentials = New System.Net.NetworkCredential(Acct, PWD)
        SmtpMail.EnableSsl = bEnableSSL
        Msg.SubjectEncoding = System.Text.Encoding.UTF8
        Msg.BodyEncoding = System.Text.Encoding.UTF8
        Msg.IsBodyHtml = False
        Msg.From = New Net.Mail.MailAddress(Acct, _T("葆光雲服務", ""))   '系統要寄件的郵箱及名稱，系統名稱可隨意更改
        Msg.To.Add(sMailTo)
        Msg.Subject = psSubject
        Msg.Body = psMailText
        '
        If psAttachFile <> "" Then
            ' A missing attachment is only logged; the message is still sent without it.
            If Not FileExists(psAttachFile) Then
                WriteLog("SendAP7Mail: AttachFIle Not Found")
            Else
                Msg.Attachments.Add(New System.Net.Mail.Attachment(psAttachFile)) '附件所在路徑
            End If
        End If
        ' Send blocks until the server accepts or rejects the message, and a rejection raises an
        ' error that jumps to L1 with bResult still False.
        SmtpMail.Send(Msg)
        DoEvents()
        bResult = True
' Both the success path and the error path (through Resume L0) end here; Resume Next keeps
' disposal going even when an error came before Msg or SmtpMail was created and they are still
' Nothing.
L0:
        On Error Resume Next
        Msg.Dispose()
        Msg = Nothing
        SmtpMail.Dispose()
        SmtpMail = Nothing
        Return (bResult)
L1:
        Call ErrorSave("SendByHinet", "")
        Resume L0
        Resume Next
    End Function

    ''' <summary>
    ''' Follows the same steps and returns the same results as SendByHinet, with errors recorded
    ''' under its own name.
    ''' </summary>
    Public Function SendByGMail(psMailTo As String, psSubject As String, psMailText As String, psAttachFile As String, Optional pbSilentMode As Boolean = True) As Boolean
        On Error GoTo L1
        Dim bResult As Boolean = False
        Dim MailServer As String = ""
        Dim MailServerPort As Integer
        Dim Acct As String = ""
        Dim PWD As String = ""
        Dim MsgStr, ErrMsg As String
        Dim bEnableSSL As Boolean
        Dim sMailTo As String
        ErrMsg = ""

        sMailTo = psMailTo
        If sMailTo = "" Then
            sMailTo = goFC.Param("AP7EMail", "")
        End If
        If InStr(sMailTo, "/") > 0 Then
            sMailTo = sMailTo.Replace("/", ",")
        End If
        If sMailTo = "" Then
            MsgStr = _T("未設定主管郵箱", "") + ":" + _T("AP7EMail參數", "")
            WriteLog(MsgStr)
            Return bResult
        End If
        '
        MailServer = "smtp.gmail.com"
        Acct = "mailer.service@mail.example"
        PWD = "<SMTP_PASSWORD>"
        MailServerPort = 587
        bEnableSSL = True
        '檢查主機
        If CheckCustReg(gsAP7CID, ErrMsg) = False Then
            MsgStr = _T("授權檢查失敗", "") + ":" + ErrMsg
            WriteLog(MsgStr)
            If pbSilentMode = False Then
                frmMsg.ShowMsg(MsgStr, "", False)
            End If
            Return bResult
        End If
        '
        Dim SmtpMail As System.Net.Mail.SmtpClient = New System.Net.Mail.SmtpClient
        Dim Msg As System.Net.Mail.MailMessage = New System.Net.Mail.MailMessage
        SmtpMail.Host = MailServer
        SmtpMail.Port = MailServerPort
        SmtpMail.Credentials = New System.Net.NetworkCredential(Acct, PWD)
        SmtpMail.EnableSsl = bEnableSSL
        Msg.SubjectEncoding = System.Text.Encoding.UTF8
        Msg.BodyEncoding = System.Text.Encoding.UTF8
        Msg.IsBodyHtml = False
        Msg.From = New Net.Mail.MailAddress(Acct, _T("葆光雲服務", ""))   '系統要寄件的郵箱及名稱，系統名稱可隨意更改
        Msg.To.Add(sMailTo)
        Msg.Subject = psSubject
        Msg.Body = psMailText
        '
        If psAttachFile <> "" Then
            If Not FileExists(psAttachFile) Then
                WriteLog("SendAP7Mail: AttachFIle Not Found")
            Else
                Msg.Attachments.Add(New System.Net.Mail.Attachment(psAttachFile)) '附件所在路徑
            End If
        End If
        SmtpMail.Send(Msg)
        DoEvents()
        bResult = True
L0:
        On Error Resume Next
        Msg.Dispose()
        Msg = Nothing
        SmtpMail = Nothing
        Return (bResult)
L1:
        Call ErrorSave("SendByGMail", "")
        Resume L0
        Resume Next
    End Function

    ''' <summary>
    ''' Fills pFG with one row per counted item for psProdDate plus a total row and returns five
    ''' amounts by reference; the result is True only if no error was raised. pdSalesAmt sums every
    ''' grouped order amount, pdNonProdAmt the part whose item has no ProdRpt row, pdProdSales the
    ''' counted value, and pdPriceDiffAmt the counted value minus the sold amount.
    ''' </summary>
    Public Function CalcProdDiffAmt(psProdDate As String,
                                    pFG As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic,
                                    ByRef pdSalesAmt As Decimal,
                                    ByRef pdProdSales As Decimal,
                                    ByRef pdPriceDiffAmt As Decimal,
                                    ByRef pdNonProdAmt As Decimal,
                                    ByRef pdErrDeptAmt As Decimal) As Boolean
        On Error GoTo L1
        Dim bResult As Boolean = False
        Dim RS, RS2 As FitsRS
        Dim Header As String
        Dim cTurnover As Decimal
        Dim nSalesAmt, nSalesQty, nFindQty, nProdQty, nProdAmt, nProdPrice, nDiffAmt As Decimal
        Dim sItem, sIt2, sOP, sRec, sFGitem, sPriceType As String
        Dim nNonProdAmt, nProdSalesAmt, nPriceDiffAmt, nErrDeptAmt As Decimal
        nNonProdAmt = 0
        nSalesAmt = 0
        nProdSalesAmt = 0
        nPriceDiffAmt = 0
        nErrDeptAmt = 0
        ' Dropping to the header row clears rows from an earlier call, so the totals start at row
        ' 1.
        pFG.Rows = 1
        Header = _T("品名|OP|>銷售量|>盤銷量|>銷售額|>盤銷額|>差量|>差價", "")
        Call GridFunc.FGSetHeader(pFG, Header)
        pFG.ColWidth(0) = 250
        pFG.ColWidth(1) = 50
        '
        vSQL = ""
        vSQL += "SELECT i.ItemName, i.PriceType, i.Price, Sum(i.Qty) as SumQty, Sum(i.Amt) as SumAmt "
        vSQL += "  FROM ORDERI i Left Join Ocheck c "
        vSQL += "    on i.RefCheckNo = c.CheckNo"
        vSQL += " Where c.OPDate = " + goFC.QuotDate(psProdDate)
        vSQL += "   AND c.BillTime <> '' "
        vSQL += "   AND i.RefCheckNo <> '' "
        vSQL += "   AND ( i.RefKPType is NULL or i.RefKPType <> 'NI' )"
        vSQL += "   AND i.Price >= 0 "
        vSQL += " GROUP BY i.ItemName, i.PriceType, i.Price"
        vSQL += " Order BY i.ItemName, i.PriceType, i.Price"
        RS = goFC.Execute(vSQL, 0)
        sItem = ""
        Do While Not RS.EOF
            sIt2 = RS("ItemName")
            sPriceType = RS("PriceType")
            nFindQty = ValFS(RS("SumQty")) '銷量
            cTurnover = ValFS(RS("SumAmt")) '銷售額
            nProdPrice = ValFS(RS("Price"))
            nSalesAmt += cTurnover '計算銷售額
            '自動加ItemName(Price)去找出盤查品名
            If sPriceType = "N" Then
                sFGitem = sIt2 + "(" + CStr(nProdPrice) + ")"
                sOP = "Y"
            Else
                sFGitem = sIt2
                sOP = ""
            End If
            '計算非盤銷售額 *************
            '從ProdRpt計算該品名的盤點量, 若盤點的品名無銷售則需補該品名的銷售額
            vSQL = "Select * From ProdRpt"
            vSQL += " Where ProdDate = " + goFC.QuotDate(psProdDate)
            vSQL += "   And ItemName = " + QuotStr(sFGitem, False)
            RS2 = goFC.Execute(vSQL, 0)
            ' No stocktake row for this name means the whole group amount counts as non-stocktake
            ' sales and no grid row is added.
            If RS2.EOF Then
                '沒有該品名的明細
                If cTurnover <> 0 Then
                    nNonProdAmt += cTurnover
                    sRec = sIt2 + "=>" + CStr(cTurnover)
                End If
            Else
                ' The last grid row starts as the header. For non-N items, later groups of the
                ' same name with another price are skipped, because CalcItem already sums every
                ' price of that name when OP is empty.
                If sIt2 <> pFG.Item(pFG.Rows - 1, 0) Or sOP = "Y" Then
                    '計算盤查銷售額及差價
                    Call CalcItem(psProdDate, sIt2, sOP, nProdPrice, nFindQty, nProdQty, cTurnover, nProdAmt)
                    nProdSalesAmt += nProdAmt
                    sRec = sFGitem
                    sRec += vbTab + sOP
                    sRec += vbTab + CStr(nFindQty)
                    sRec += vbTab + CStr(nProdQty)
                    sRec += vbTab + CStr(cTurnover)
                    sRec += vbTab + CStr(nProdAmt)
                    sRec += vbTab + CStr(nFindQty - nProdQty)
                    ' Counted value minus sold amount, e.g. 5 counted at 30 gives 150; against 120
                    ' sold that is 30, written to column 7 and added to the total. A zero
                    ' difference leaves the column blank.
                    nDiffAmt = nProdAmt - cTurnover
                    If nDiffAmt <> 0 Then
                        sRec += vbTab + CStr(nDiffAmt)
                        nPriceDiffAmt += nDiffAmt
                    End If
                    pFG.AddItem(sRec)
                End If
            End If
            RS.MoveNext()
        Loop
        sRec = "合計"
        pFG.AddItem(sRec)
        pdSalesAmt = nSalesAmt
        pdNonProdAmt = nNonProdAmt
        pdProdSales = nProdSalesAmt
        pdPriceDiffAmt = nPriceDiffAmt
        ' Sums sales amount, counted amount and difference over the data rows, from row 1 up to
        ' the row before the total.
        pFG.Item(pFG.Rows - 1, 4) = pFG.Aggregate(AggregateEnum.Sum, 1, 4, pFG.Rows - 2, 4)
        pFG.Item(pFG.Rows - 1, 5) = pFG.Aggregate(AggregateEnum.Sum, 1, 5, pFG.Rows - 2, 5)
        pFG.Item(pFG.Rows - 1, 7) = pFG.Aggregate(AggregateEnum.Sum, 1, 7, pFG.Rows - 2, 7)
        '
        vSQL = " Select sum( i.Amt ) as sumAmt "
        vSQL += "   From orderi i "
        vSQL += " WHERE i.OPDate = " + goFC.QuotDate(psProdDate)
        vSQL += "   and i.Price >= 0 "
        vSQL += "   and ( i.refkptype = '' "
        vSQL += "   or i.refkptype = 'DO' "
        vSQL += "   or i.refkptype like 'K%' "
        vSQL += "   or i.refkptype like 'R%'  ) "
        RS = goFC.Execute(vSQL, 0)
        ' Appending an empty string means a Null sum, when no line matches, reaches ValFS as text.
        nSalesAmt = ValFS(RS("SumAmt") & "")
        ' pdErrDeptAmt is that day sum minus the non-stocktake amount found in the loop.
        pdErrDeptAmt = nSalesAmt - nNonProdAmt
        bResult = True
L0:
        On Error Resume Next
        Return (bResult)
L1:
        Call ErrorProc("CalcProdDiffAmt")
        Resume L0
        Resume Next
    End Function

    ''' <summary>
    ''' Reads the sold quantity and amount from OrderI and the counted quantity and value from
    ''' ProdRPT for one item and date, writing all four through ByRef arguments.
    ''' </summary>
    Private Function CalcItem(psOPDate As String, psItemName As String, psOP As String, pdPrice As Decimal, ByRef pdQty As Decimal, ByRef pdProdQty As Decimal, ByRef pdAmt As Decimal, ByRef pdProdAmt As Decimal) As Boolean
        On Error GoTo L1
        Dim bResult As Boolean = False
        Dim RS As FitsRS
        Dim sIt As String
        If psOP = "Y" Then
            sIt = psItemName + "(" + CStr(pdPrice) + ")"
        Else
            sIt = psItemName
        End If
        vSQL = "Select Sum(Qty) as SumQty, Sum(Amt) as SumAmt"
        vSQL += " From OrderI "
        vSQL += " Where OPDate = " + goFC.QuotDate(psOPDate)
        ' OrderI is matched on the plain name, narrowed by price when OP is Y, while ProdRPT is
        ' matched on sIt, which carries the price suffix.
        vSQL += "   And ItemName = " + QuotStr(psItemName, False)
        ' Lines with a positive quantity and zero amount are left out, so free items do not raise
        ' the sold figures.
        vSQL += "   And not ( Qty > 0 and Amt = 0 ) "
        If psOP = "Y" Then
            vSQL += "  And Price = " + CStr(pdPrice)
        End If
        RS = goFC.Execute(vSQL, 0)
        pdQty = ValFS(RS("SumQty"))
        pdAmt = ValFS(RS("SumAmt"))
        '從ProdRPT計算販賣量
        vSQL = "Select (SaleQty * Price ) as SumAmt, SaleQty as SumQty  "
        vSQL += " From ProdRPT "
        vSQL += " Where ProdDate = " + goFC.QuotDate(psOPDate)
        vSQL += "   And ItemName = " + QuotStr(sIt, False)
        RS = goFC.Execute(vSQL, 0)
        ' No stocktake row gives zero counted quantity and value.
        If RS.EOF Then
            pdProdQty = 0
            pdProdAmt = 0
        Else
            pdProdQty = ValFS(RS("SumQty"))
            pdProdAmt = ValFS(RS("SumAmt"))
        End If
        bResult = True
L0:
        On Error Resume Next
        Return (bResult)
L1:
        Call ErrorProc("CalcItem")
        Resume L0
        Resume Next
    End Function

    ''' <summary>
    ''' Sets the OPDATE parameter to pvSysDate unless it is blocked. Returns True only when the
    ''' update touched at least one row; otherwise pvErrMsg holds the reason, except when an error
    ''' is raised, which goes to ErrorProc.
    ''' </summary>
    Public Function AutoUpdOPDate(pvOPDate As String, pvSysDate As String, ByRef pvErrMsg As String) As Boolean
        On Error GoTo L1
        Dim bResult As Boolean = False
        Dim RS As FitsRS
        Dim sMsgStr As String = ""
        Dim sNoUpdOpDate As String = ""
        '
        If GetParamValue("NoUpdOPDate", sNoUpdOpDate, Nothing) = False Then
            sNoUpdOpDate = ""
        Else
            sNoUpdOpDate = UCase(sNoUpdOpDate)
        End If
        If sNoUpdOpDate = "Y" Then
            pvErrMsg = _T("參數NoUpdOPDate設Y, 不調整營業日:", "") + pvOPDate
            GoTo L0
        End If
        '檢查ORDERH有未結算點單
        vSQL = "SELECT OrderPID FROM ORDERH"
        vSQL += " WHERE OPDate is NULL "
        RS = goFC.Execute(vSQL, 0)
        If Not RS.EOF Then
            pvErrMsg = _T("營業日有問題, 還有資料未結算, 無法自動更新營業日期", "")
            GoTo L0
        End If
        '檢查ORDERH查詢是否有明天的營業日
        vSQL = "SELECT OrderPID FROM ORDERH"
        vSQL += " WHERE OPDate = " + goFC.QuotDate(pvOPDate)
        RS = goFC.Execute(vSQL, 0)
        If Not RS.EOF Then
            sMsgStr = _T("電腦日期為:", "") + pvSysDate
            sMsgStr += vbCrLf + _T("系統營業日:", "") + pvOPDate
            sMsgStr += vbCrLf + _T("營業日期有資料, 無法自動更新營業日期", "")
            pvErrMsg = sMsgStr
            GoTo L0
        End If
        '更新系統營業日期
        vSQL = "UPDATE xxPARAM "
        vSQL += " SET ParamValue = " + QuotStr(pvSysDate, False)
        vSQL += " , Remark = " + QuotStr(gUserID, False)
        vSQL += " , UpdDate = " + gGetDate
        vSQL += " WHERE ParamID = 'OPDATE' "
        goFC.Execute(vSQL, vRecAffected)
        ' Zero affected rows means no OPDATE parameter row exists.
        If vRecAffected < 1 Then
            pvErrMsg = _T("寫入系統參數失敗, 無法自動更新營業日期", "")
            GoTo L0
        End If
        bResult = True
L0:
        On Error Resume Next
        Return (bResult)
L1:
        Call ErrorProc("bmBK3_AutoUpdOPDate")
        Resume L0
        Resume Next
    End Function

    ''' <summary>
    ''' Deletes rows dated before today minus piKeeyDays from order, check, invoice, monthly, slip,
    ''' material, stocktake, purchase and log tables, logging most counts. Each delete runs on its
    ''' own, so an error stops the rest while earlier deletes stay done.
    ''' </summary>
    Public Sub ClearOrderByDays(piKeeyDays As Integer)
        On Error GoTo L1
        Dim sStr, sMsg, sDate As String
        Dim dtDate As DateTime
        Dim iKeepDays As Integer = piKeeyDays
        ' With 30 days kept on the 31st, the cutoff is the 1st: rows dated earlier are removed and
        ' rows on the cutoff stay. Zero keeps only today onward, and a negative value moves the
        ' cutoff into the future.
        dtDate = DateAdd("d", (iKeepDays * -1), Date.Today)
        ' Formatted with gCalendar before QuotDate quotes it for each WHERE clause.
        sDate = FormatFS(dtDate, gCalendar)
        sStr = "Delete FROM ORDERH"
        sStr += " WHERE OPDate < " + goFC.QuotDate(sDate)
        goFC.Execute(sStr, vRecAffected)
        sMsg = _T("點單記錄檔清除資料筆數:", "") + CStr(vRecAffected)
        WriteLog(sMsg)
        sStr = "Delete FROM ORDERI"
        sStr += " WHERE OPDate < " + goFC.QuotDate(sDate)
        goFC.Execute(sStr, vRecAffected)
        sMsg = _T("點單明細檔清除資料筆數:", "") + CStr(vRecAffected)
        WriteLog(sMsg)
        sStr = "Delete FROM OCHECK"
        sStr += " WHERE OPDate < " + goFC.QuotDate(sDate)
        goFC.Execute(sStr, vRecAffected)
        sMsg = _T("帳單檔清除資料筆數:", "") + CStr(vRecAffected)
        WriteLog(sMsg)
        ' The INVOICE and INVE deletions are not written to the log.
        sStr = "Delete FROM INVOICE  "
        sStr += " WHERE OPDate < " + goFC.QuotDate(sDate)
        goFC.Execute(sStr, vRecAffected)
        ' InvE is optional and is filtered on FileDate rather than OPDate.
        If goFC.TableExists("InvE") Then
            sStr = "DELETE FROM INVE "
            sStr += " WHERE FileDate  < " + goFC.QuotDate(sDate)
            goFC.Execute(sStr, vRecAffected)
        End If
        ' M_CHECK also uses OPDate, but M_SLIP, MATRPT, MATORDER, PRODRPT and the PO tables below
        ' each use their own date column.
        sStr = "Delete FROM M_CHECK"
        sStr += " WHERE OPDate < " + goFC.QuotDate(sDate)
        goFC.Execute(sStr, vRecAffected)
        sMsg = _T("月結檔清除資料筆數:", "") + CStr(vRecAffected)
        WriteLog(sMsg)
        sStr = "Delete FROM M_SLIP"
        sStr += " WHERE SlipDate < " + goFC.QuotDate(sDate)
        goFC.Execute(sStr, vRecAffected)
        sMsg = _T("收支檔清除資料筆數:", "") + CStr(vRecAffected)
        WriteLog(sMsg)
        sStr = "Delete FROM MATRPT "
        sStr += " WHERE SCDate < " + goFC.QuotDate(sDate)
        goFC.Execute(sStr, vRecAffected)
        sMsg = _T("MATRPT檔清除資料筆數:", "") + CStr(vRecAffected)
        WriteLog(sMsg)
        sStr = "Delete FROM MATORDER "
        sStr += " WHERE OrderDate < " + goFC.QuotDate(sDate)
        goFC.Execute(sStr, vRecAffected)
        sMsg = _T("MATIO檔清除資料筆數:", "") + CStr(vRecAffected)
        WriteLog(sMsg)
        sStr = "Delete FROM MATIO "
        sStr += " WHERE OPDate < " + goFC.QuotDate(sDate)
        goFC.Execute(sStr, vRecAffected)
        sMsg = _T("MATIO檔清除資料筆數:", "") + CStr(vRecAffected)
        WriteLog(sMsg)
        '
        sStr = "Delete FROM PRODRPT "
        sStr += " WHERE ProdDate < " + goFC.QuotDate(sDate)
        goFC.Execute(sStr, vRecAffected)
        sMsg = _T("PRODRPT檔清除資料筆數:", "") + CStr(vRecAffected)
        WriteLog(sMsg)
        sStr = "Delete FROM PRODH "
        sStr += " WHERE OPDate < " + goFC.QuotDate(sDate)
        goFC.Execute(sStr, vRecAffected)
        sMsg = _T("PRODH檔清除資料筆數:", "") + CStr(vRecAffected)
        WriteLog(sMsg)
        sStr = "Delete FROM PRODI "
        sStr += " WHERE OPDate < " + goFC.QuotDate(sDate)
        goFC.Execute(sStr, vRecAffected)
        sMsg = _T("PRODI檔清除資料筆數:", "") + CStr(vRecAffected)
        WriteLog(sMsg)
        '
        sStr = "Delete FROM PO_H "
        sStr += " WHERE ShipDate < " + goFC.QuotDate(sDate)
        goFC.Execute(sStr, vRecAffected)
        sMsg = _T("PO_H檔清除資料筆數:", "") + CStr(vRecAffected)
        WriteLog(sMsg)
        sStr = "Delete FROM PO_I "
        sStr += " WHERE ShipDate < " + goFC.QuotDate(sDate)
        goFC.Execute(sStr, vRecAffected)
        sMsg = _T("PO_I檔清除資料筆數:", "") + CStr(vRecAffected)
        WriteLog(sMsg)
        '
        sStr = "DELETE FROM xxAPLog"
        sStr += " WHERE FileDate < " + goFC.QuotDate(sDate)
        goFC.Execute(sStr, vRecAffected)
        sMsg = _T("作業記錄檔清除資料筆數:", "") + CStr(vRecAffected)
        WriteLog(sMsg)

        ' The summary names the cutoff date used for every table.
        sMsg = _T("作業完成, 清除資料日期:", "") + sDate
        Call WriteAPLog(App.EXEName, "清檔作業", sMsg, Nothing)
L0:
        On Error Resume Next
        Exit Sub
' Errors are handed to ErrorProc and the routine exits without running the remaining deletes.
L1:
        Call ErrorProc("ClearOrderByDays")
        Resume L0
        Resume Next
    End Sub
End Module
