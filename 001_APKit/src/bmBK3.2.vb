Option Compare Text

Imports System.Net.Mail

Partial Module bmBK3

    ''' <summary>
    ''' Totals the billed checks of one business day whose table has the given type, returns each
    ''' total through the ByRef parameters and lists the checks in pFG. The query joins each check
    ''' to its order headers, so a check with several headers comes back once per header. The grid
    ''' removes the repeats: the first row for a check adds a grid line with count 1 and its order
    ''' PID. Later rows raise that count, append their PID and skip the totals, so each check's
    ''' amounts are added once. Example: check C1 with orders P1 and P2 ends as the grid line "C1,
    ''' 2, P1,P2".
    ''' </summary>
    Public Sub CalcTblType(ByVal pvOPDate As String, ByVal pvTblType As String, ByVal pFG As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic _
                                 , ByRef pvSeqCount As Integer _
                                 , ByRef pvCustTotal As Decimal, ByRef pvSalesTotal As Decimal, ByRef pvFreeAmt As Decimal, ByRef pvService As Decimal, ByRef pvDOAmt As Decimal _
                                 , ByRef pvDiscount As Decimal, ByRef pvSalesNet As Decimal, ByRef pvTax As Decimal, ByRef pvPrePayAmt As Decimal _
                                 , ByRef pvNIamt As Decimal, ByRef pvCheckAmt As Decimal, ByRef pvCashamt As Decimal, ByRef pvPayAmt1 As Decimal, ByRef pvPayAmt2 As Decimal, ByRef pvPayAmt3 As Decimal, ByRef pvPayAmt4 As Decimal _
                                 , ByRef pvLiGuan As Decimal, ByRef pvMinAmtAdd As Decimal)

        Dim rs As FitsRS
        Dim rsSum As FitsRS
        Dim CheckNo As String
        Dim MItem, OrderPID, MLine As String

        ' Running totals start at zero and are copied to the ByRef outputs only after the loop, so
        ' if a query fails the caller's variables keep the values they had before the call.
        Dim SeqCount, CustTotal As Integer
        Dim SalesTotal, FreeAmt, Service, DOAmt, Discount, SalesNet, Tax, PrePayAmt, NIamt, CheckAmt, CashAmt, PayAmt1, PayAmt2, PayAmt3, PayAmt4, LiGuan, MinAmtAdd As Decimal
        Dim rAmt As Decimal
        Dim iRow As Integer

        On Error GoTo ErrorHandler

        vSQL = "SELECT h.OrderPID, h.TblName, c.* ,  ti.TblType"
        vSQL = vSQL & " From ( Ocheck c Left Join Orderh h on c.CheckNo = h.CheckNo )"
        vSQL = vSQL & "     Left Join TblInfo ti  ON h.TblName = ti.TblName"
        vSQL = vSQL & " Where c.OPDate = " & goFC.QuotDate(pvOPDate)
        ' Only checks not marked 'X' and with a non-empty BillTime are counted.
        vSQL = vSQL & "    AND c.DelMark <> 'X' "
        vSQL = vSQL & "    AND c.BillTIme <> '' "
        If pvTblType = "" Then
            ' An empty table type matches tables whose type is blank or NULL. It also matches
            ' checks with no order header or no TblInfo row, because the left joins leave
            ' ti.TblType NULL for them.
            vSQL = vSQL & "  AND (ti.TblType = '' or ti.TblType is NULL )"
        Else
            vSQL = vSQL & "  AND ti.TblType = " & QuotStr(pvTblType)
        End If
        vSQL = vSQL & "  order by c.CheckNo "
        rs = goFC.Execute(vSQL)
        Do While Not rs.EOF
            CheckNo = rs.Item("CheckNo") & ""
            OrderPID = rs.Item("OrderPID") & ""

            ' Looks up the check number in the grid; a negative result means this check has not
            ' been listed yet.
            iRow = pFG.FindRow(CheckNo, 0, 0, False)
            If iRow < 0 Then
                ' AddItem splits the tab-separated text into columns 0 to 2: check number, header
                ' count and the comma-joined order PIDs.
                MLine = CheckNo & vbTab & "1" & vbTab & OrderPID
                pFG.AddItem(MLine)
                pFG.AutoSize(0, pFG.Cols - 1)
            Else
                pFG(iRow, 1) = ValFS(pFG(iRow, 1)) + 1
                pFG(iRow, 2) = pFG(iRow, 2) & "," & OrderPID
                ' Repeat rows of a check jump straight to MoveNext, so none of the check-level
                ' sums below are added twice.
                GoTo NextRow
            End If

            ' These amounts come from the Ocheck columns (c.*) and are added once per check.
            CustTotal = CustTotal + ValFS(rs.Item("CustTotal") & "")
            Service = Service + ValFS(rs.Item("Service") & "")
            CashAmt = CashAmt + ValFS(rs.Item("CashAmt") & "")
            PayAmt1 = PayAmt1 + ValFS(rs.Item("PayAmt1") & "")
            PayAmt2 = PayAmt2 + ValFS(rs.Item("PayAmt2") & "")
            PayAmt3 = PayAmt3 + ValFS(rs.Item("PayAmt3") & "")
            PayAmt4 = PayAmt4 + ValFS(rs.Item("PayAmt4") & "")

            CheckAmt = CheckAmt + ValFS(rs.Item("CheckAmt") & "")
            Tax = Tax + ValFS(rs.Item("Tax") & "")
            Discount = Discount + ValFS(rs.Item("Discount") & "")
            '-------------------
            vSQL = "SELECT Sum(i.Amt) as SumAmt "
            ' SalesTotal adds Amt for this check's items on the day that have a non-negative price
            ' and are not NI by item type or by reference type. The NULL test keeps items that
            ' have no reference type, which the <> 'NI' comparison alone would drop.
            vSQL = vSQL & "  FROM ORDERI i "
            vSQL = vSQL & " Where i.OPDate = " & goFC.QuotDate(pvOPDate)
            vSQL = vSQL & "   AND i.RefCheckNo = " & QuotStr(CheckNo)
            vSQL = vSQL & "   AND ( i.RefKPType is NULL or i.RefKPType <> 'NI' )"
            vSQL = vSQL & "   AND i.ItemType <> 'NI' "
            vSQL = vSQL & "   AND i.Price >= 0 "
            rsSum = goFC.Execute(vSQL)
            If Not rsSum.EOF Then
                rAmt = ValFS(rsSum.Item("SumAmt") & "")
                SalesTotal = SalesTotal + rAmt
            End If
            '----------------------------
            vSQL = "SELECT Sum(Qty * Price) as SumAmt "
            ' FreeAmt values the items given at no charge at list price: positive Price with Amt
            ' 0. Example: Qty 2 at Price 50 with Amt 0 adds 100.
            vSQL = vSQL & "  FROM ORDERI i "
            vSQL = vSQL & " Where i.OPDate = " & goFC.QuotDate(pvOPDate)
            vSQL = vSQL & "   AND i.RefCheckNo = " & QuotStr(CheckNo)
            vSQL = vSQL & "   AND ( i.RefKPType is NULL or i.RefKPType <> 'NI' )"
            vSQL = vSQL & "   AND i.ItemType <> 'NI' "
            vSQL = vSQL & "   AND ( i.Price > 0 And i.Amt = 0 ) "
            rsSum = goFC.Execute(vSQL)
            If Not rsSum.EOF Then
                rAmt = ValFS(rsSum.Item("SumAmt") & "")
                FreeAmt = FreeAmt + rAmt
            End If
            '----------------------------
            vSQL = "Select Count(*) as SeqCount From OrderH "
            ' SeqCount adds the number of order headers this check has on the day. Example: two
            ' headers for C1 add 2.
            vSQL = vSQL & " Where CheckNo = " & QuotStr(CheckNo)
            vSQL = vSQL & "   And OPDate = " & goFC.QuotDate(pvOPDate)
            rsSum = goFC.Execute(vSQL)
            If Not rsSum.EOF Then
                SeqCount = SeqCount + ValFS(rsSum.Item("SeqCount") & "")
            End If

            '-------------------
            vSQL = "SELECT Sum(Amt) as SumAmt"
            ' DOAmt adds negative-price items that carry a reference type. Their Amt is negative,
            ' so it is negated. Example: Amt -30 adds 30. The <> '' test also leaves out rows
            ' whose RefKPType is NULL.
            vSQL = vSQL & " From ORDERI i "
            vSQL = vSQL & " Where i.OPDate = " & goFC.QuotDate(pvOPDate)
            vSQL = vSQL & "   AND i.RefCheckNo = " & QuotStr(CheckNo)
            vSQL = vSQL & "   AND Price < 0  "
            vSQL = vSQL & "   AND RefKPType <> '' "
            rsSum = goFC.Execute(vSQL)
            If Not rsSum.EOF Then
                rAmt = ValFS(rsSum.Item("SumAmt") & "")
                DOAmt = DOAmt + rAmt * -1
            End If
            '------------------------
            SalesNet = SalesTotal + Service - DOAmt - Discount
            '-------------------
            vSQL = "SELECT Sum(Amt) as SumAmt"
            ' PrePayAmt takes the other negative-price items, those with no reference type, except
            ' names that start with the localized prefix passed through _T. It is negated the same
            ' way as DOAmt.
            vSQL = vSQL & " From ORDERI i "
            vSQL = vSQL & " Where i.OPDate = " & goFC.QuotDate(pvOPDate)
            vSQL = vSQL & "   AND i.RefCheckNo = " & QuotStr(CheckNo)
            vSQL = vSQL & "   AND Price < 0  "
            vSQL = vSQL & "   AND (RefKPType is NULL or RefKPType = '' ) "
            vSQL = vSQL & "   AND not ( ItemName like " & QuotStr(_T("支出%")) & ") "
            rsSum = goFC.Execute(vSQL)
            If Not rsSum.EOF Then
                rAmt = ValFS(rsSum.Item("SumAmt") & "")
                PrePayAmt = PrePayAmt + rAmt * -1
            End If
            '-------------------
            vSQL = "SELECT Sum(i.Amt) as SumAmt"
            ' NIamt adds the non-negative-price items that the SalesTotal filter removed as NI, by
            ' either reference type or item type.
            vSQL = vSQL & " From ORDERI i "
            vSQL = vSQL & " Where i.OPDate = " & goFC.QuotDate(pvOPDate)
            vSQL = vSQL & "   AND i.RefCheckNo = " & QuotStr(CheckNo)
            vSQL = vSQL & "   AND ( i.RefKPType = 'NI' or i.ItemType = 'NI' ) "
            vSQL = vSQL & "   AND i.Price >= 0 "
            rsSum = goFC.Execute(vSQL)
            If Not rsSum.EOF Then
                rAmt = ValFS(rsSum.Item("SumAmt") & "")
                NIamt = NIamt + rAmt
            End If
            '-------------------
            vSQL = "SELECT Sum(i.Amt) as SumAmt"
            ' LiGuan adds positive-price items whose name starts with the localized prefix, or
            ' whose ItemType is DC.
            vSQL = vSQL & " From ORDERI i "
            vSQL = vSQL & " Where i.OPDate = " & goFC.QuotDate(pvOPDate)
            vSQL = vSQL & "   AND i.RefCheckNo = " & QuotStr(CheckNo)
            vSQL = vSQL & "   AND i.Price > 0"
            vSQL = vSQL & "   AND ( i.ItemName like " & QuotStr(_T("禮券%"))
            vSQL = vSQL & "        or i.ItemType = 'DC' )"
            rsSum = goFC.Execute(vSQL)
            If Not rsSum.EOF Then
                rAmt = ValFS(rsSum.Item("SumAmt") & "")
                LiGuan = LiGuan + rAmt
            End If
            'end of loop
NextRow:
            ' Both the first row of a check and its repeat rows arrive here to advance the
            ' recordset.
            rs.MoveNext()
        Loop
        pvSeqCount = SeqCount
        pvCustTotal = CustTotal
        pvSalesTotal = SalesTotal
        pvFreeAmt = FreeAmt
        pvService = Service
        pvDOAmt = DOAmt
        pvDiscount = Discount
        ' SalesNet is recomputed from the running totals after each counted check, so its last
        ' value covers all of them. Example: 1000 + 100 - 30 - 50 gives 1020.
        pvSalesNet = SalesNet
        pvTax = Tax
        pvPrePayAmt = PrePayAmt
        pvNIamt = NIamt
        pvCheckAmt = CheckAmt
        pvCashamt = CashAmt
        pvPayAmt1 = PayAmt1
        pvPayAmt2 = PayAmt2
        pvPayAmt3 = PayAmt3
        pvPayAmt4 = PayAmt4
        pvMinAmtAdd = MinAmtAdd
        pvLiGuan = LiGuan
ErrorExit:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ' Any failure is logged through ErrorProc, and the sub then exits without assigning the
        ' outputs.
        ErrorProc("bmBK3_CalcTblType")
        GoTo ErrorExit
        Resume Next
    End Sub

    ''' <summary>
    ''' Loads one or more table sections from a text file, replacing each table's contents. A line
    ''' starting with TABLECSV names the table and deletes all its rows. The next line is the column
    ''' list, and every line after that, up to the next TABLECSV line, becomes one INSERT. Returns
    ''' True when the whole file was read.
    ''' </summary>
    Public Function LoadDDMenu(ByVal pvFileName As String, Optional ByVal pbSilent As Boolean = False) As Boolean
        Dim ReturnCode As Boolean = False
        Dim oReader As System.IO.StreamReader
        On Error GoTo ErrorHandler
        ' Encoding.Default reads the file in the system's default code page.
        oReader = New System.IO.StreamReader(pvFileName, System.Text.Encoding.Default)
        Dim aItems() As String
        Dim sItem, sLine, sFields, sSQL, sValues As String
        Dim MItems, i, ii, NextLineNo, lineNo As Integer
        Dim vTblName As String = ""
        lineNo = 0
        MItems = 0
        sFields = ""
        sValues = ""
        sSQL = ""
        Do While Not oReader.EndOfStream
            sLine = oReader.ReadLine()
            lineNo = lineNo + 1
            If LeftFS(sLine, 8) = "TABLECSV" Then
                ' Mid is 1-based, so starting at 10 skips the 8-character marker and one
                ' separator. Example: "TABLECSV,Menu" gives "Menu".
                vTblName = Mid(sLine, 10)
                MItems = 0
                goFC.SQL = "Delete from " & vTblName
                goFC.ExecuteCMD()
                '-----------
                sLine = oReader.ReadLine
                lineNo = lineNo + 1
                ' An empty column line stops the whole load here, and the function still returns
                ' True.
                If Len(sLine) < 1 Then Exit Do
                aItems = Split(sLine, ",")
                For i = 0 To UBound(aItems)
                    If i = 0 Then
                        sFields = aItems(0)
                    Else
                        sFields = sFields & "," & aItems(i)
                    End If
                Next
                '------------
                sLine = oReader.ReadLine
                lineNo = lineNo + 1
            End If
            '-----------
            aItems = Split(sLine, ",")
            For i = 0 To UBound(aItems)
                If Len(aItems(i)) < 1 Then
                    aItems(i) = "NULL"
                End If
                If LeftFS(aItems(i), 1) = "#" Then
                    aItems(i) = Replace(aItems(i), "#", "'")
                End If
            Next
            For i = 0 To UBound(aItems)
                If i = 0 Then
                    sValues = aItems(i)
                Else
                    sValues = sValues & "," & aItems(i)
                End If
            Next
            ' MItems counts the rows inserted into the current table and is reset at each TABLECSV
            ' line.
            MItems = MItems + 1
            sSQL = "INSERT INTO " & vTblName
            sSQL = sSQL & " ( " & sFields & " ) "
            sSQL = sSQL & " Values ( " & sValues & " ) "
            goFC.ExecuteCMD(sSQL)
        Loop
        ReturnCode = True
ExitNow:
        On Error Resume Next
        oReader.Close()
        Return (ReturnCode)
        Exit Function
ErrorHandler:
        ' An error before any line was read, such as the file failing to open, is logged and the
        ' function returns False.
        If lineNo < 1 Then
            ErrorProc("LoadDDMenu")
            GoTo ExitNow
        End If
        ' Logs the line number and the last SQL that was built; if the failure happened before
        ' this line's INSERT was rebuilt, that SQL is the previous statement.
        WriteLog("lineNo=" & lineNo & ":" & sSQL)
        If pbSilent Then
            ErrorProc("LoadDDMenu")
            ' In silent mode, Resume Next goes on with the statement after the one that failed, so
            ' a bad row is skipped, loading continues and the function can still return True.
            Resume Next
        End If
        ErrorProc("LoadDDMenu")
        ' Outside silent mode the first failure ends the load and the function returns False.
        GoTo ExitNow
        Resume Next
        Return (ReturnCode)
    End Function

    Public Function CheckAP7Auth(ByVal psAP7CID As String, ByRef psErrMsg As String) As Boolean
        ' Checks the contract expiry date kept in the AP7/AP7CID settings. Returns True when more
        ' than 0 days are left, and warns when 30 or fewer remain.
        Dim ReturnCode As Boolean = False
        Dim sMCDateE As String
        Dim nDays As Integer
        Dim dMCDate As Date
        Dim sAP7CID As String
        Dim sMCDate As String
        Dim sMsg As String = ""
        Dim sReturnMsg As String = ""

        On Error GoTo ErrorHandler
        ReturnCode = False
        If psAP7CID = "" Then
            ' An empty ID uses the setting key NONO. When an ID is given, the value stored under
            ' NONO is reset to empty.
            sAP7CID = "NONO"
        Else
            sAP7CID = psAP7CID
            SaveSetting("AP7", "AP7CID", "NONO", "")
        End If

        sMCDate = GetSetting("AP7", "AP7CID", sAP7CID, "")
        If sMCDate = "" Then
            ' With no stored date, a 10-day trial starting today is saved in gCalendar format.
            ' nDays is then 10, so the online check below runs.
            sMsg = _T("本機還沒有取得線上授權, 自動啟用試用模式")
            WriteLog(sMsg)
            nDays = 10
            dMCDate = DateAdd(DateInterval.Day, nDays, Date.Today)
            sMCDate = FormatFS(dMCDate, gCalendar)
            SaveSetting("AP7", "AP7CID", sAP7CID, sMCDate)
        Else
            ' Days from today to the stored date; the result is negative once that date has
            ' passed.
            nDays = DateDiff(DateInterval.Day, Date.Today, CVDate(sMCDate))
        End If

        sMsg = _T("合約到期:") & sMCDate
        WriteLog(sMsg)
        ' More than 30 days left returns True without contacting the server. Example: a stored
        ' date 45 days ahead.
        If nDays > 30 Then
            Return True
        End If

        Dim sCIID As String
        sCIID = ""
        sMCDateE = ""
        ' The server is asked with the caller's ID as given. A different server date replaces the
        ' stored one and nDays is recalculated. If the lookup fails, the local value stands. sCIID
        ' receives the lookup's error text.
        If CheckCustMCDateE(psAP7CID, sMCDateE, sCIID) Then
            If sMCDateE <> sMCDate Then
                sMCDate = sMCDateE
                SaveSetting("AP7", "AP7CID", sAP7CID, sMCDate)
                nDays = DateDiff(DateInterval.Day, Date.Today, CVDate(sMCDate))
            End If
        End If

        If nDays <= 0 Then
            ' Expired: the message is shown and the code falls through to return False.
            sMsg = sAP7CID & vbCrLf & _T("授權使用期限結束") & ":" & sMCDate
            WriteLog(sMsg.Replace(vbCrLf, ""))
            frmMsg.ShowMsg(sMsg, "")
        Else
            ' Example: nDays = 12 shows the remaining-days warning and returns True.
            If nDays <= 30 Then
                sMsg = _T("授權使用期限還有:") & nDays & _T("天")
                WriteLog(sMsg)
                frmMsg.ShowMsg(sMsg, "")
            End If
            Return True
        End If

ErrorExit:
        On Error Resume Next
        Return (ReturnCode)
        Exit Function
ErrorHandler:
        ' A stored value that CVDate cannot convert also ends here, and the function returns
        ' False.
        ErrorProc("CheckAP7Auth")
        GoTo ErrorExit
        Resume Next

        Return (ReturnCode)
    End Function

    Public Function GetInvLast(ByVal psFileName As String) As String
        ' Returns the first comma-separated field of the file's first line, trimmed. The result is
        ' empty when the file is missing, empty or has only one field. Example: "X100,X199" gives
        ' "X100".
        Dim MTextBuff As String = ""
        Dim oReader As System.IO.StreamReader
        Dim aItems() As String
        Dim MData As String

        On Error GoTo ErrorHandler

        GetInvLast = ""
        If Not FileExists(psFileName) Then
            Exit Function
        End If
        oReader = New System.IO.StreamReader(psFileName, System.Text.Encoding.Default)
        MTextBuff = oReader.ReadLine()

        aItems = Split(MTextBuff, ",")
        MData = ""
        If UBound(aItems) >= 1 Then
            MData = Trim(aItems(0))
        End If
        GetInvLast = MData

ErrorExit:
        On Error Resume Next
        oReader.Close()
        Return (GetInvLast)
        Exit Function
ErrorHandler:
        ErrorProc("GetInvLast")
        GoTo ErrorExit
        Resume Next
        Return (GetInvLast)
    End Function

    ' ABCD1240,ABCD1257
    Public Function WriteInvLast(ByVal pvNextInvNo As String, ByVal pvLastInvNo As String, ByVal psFileName As String, Optional ByVal pvMaxInvNo As String = "") As Boolean
        ' Overwrites the file with one line: next number, last number and, when given, the
        ' maximum. GetInvLast reads back the first field, which is pvNextInvNo.
        Dim oWriter As System.IO.StreamWriter
        Dim sLine As String
        Dim ReturnCode As Boolean = False

        On Error GoTo ErrorHandler

        oWriter = New System.IO.StreamWriter(psFileName, False, System.Text.Encoding.Default)
        sLine = pvNextInvNo & "," & pvLastInvNo
        If pvMaxInvNo <> "" Then
            sLine = sLine & "," & pvMaxInvNo
        End If
        oWriter.WriteLine(sLine)
        ReturnCode = True
ErrorExit:
        On Error Resume Next
        oWriter.Close()
        Return (ReturnCode)
        Exit Function
ErrorHandler:
        ErrorProc("WriteInvLast")
        GoTo ErrorExit
        Resume Next
        Return (ReturnCode)
    End Function

    Public Function WriteInvE(ByVal psText As String, ByVal plsItems As List(Of String), ByVal psFileName As String) As Boolean
        ' Overwrites the file with psText as its first line. Only when gvInvE_D is "Y" does it add
        ' one cleaned line per item.
        Dim ReturnCode As Boolean = False
        Dim oWriter As System.IO.StreamWriter
        Dim sMsg As String

        On Error GoTo ErrorHandler

        oWriter = New System.IO.StreamWriter(psFileName, False, System.Text.Encoding.Default)
        oWriter.WriteLine(psText)
        If gvInvE_D = "Y" Then
            For Each STR As String In plsItems
                oWriter.WriteLine(trimInvEStr(STR))
            Next
        End If
        ReturnCode = True
ErrorExit:
        On Error Resume Next
        oWriter.Close()
        Return (ReturnCode)
        Exit Function
ErrorHandler:
        ErrorProc("WriteInvE")
        GoTo ErrorExit
        Resume Next
        Return (ReturnCode)
    End Function

    '--------------------------------------------
    Function trimInvEStr(str As String) As String
        ' Drops double and single quotes and replaces &, < and > with their full-width forms.
        ' Example: a"b&c becomes ab＆c. For an empty input, res is never assigned and Nothing is
        ' returned.
        On Error Resume Next
        Dim res As String
        For Each c As Char In str
            Select Case c
                Case """"c
                    Continue For
                Case "'"c
                    Continue For
                Case "&"c
                    res &= "＆"
                Case "<"c
                    res &= "＜"
                Case ">"c
                    res &= "＞"
                Case Else
                    res &= c
            End Select
        Next
        Return res
    End Function '--------------------------------------------

    Public Function CheckCustMCDateE(ByVal psAP7CID As String, ByRef psMCDateE As String, ByRef psErrMsg As String) As Boolean
        ' Asks the cloud service for the contract expiry date of psAP7CID. Returns True only when
        ' the reply status is "00", and fills psMCDateE with the date text. Failures put a message
        ' in psErrMsg and return False.
        Dim ReturnCode As Boolean = False
        Dim oStream As System.Net.Sockets.NetworkStream
        Dim sMsg As String
        Dim sSendCMD As String
        Dim sErrMsg As String = ""
        Dim sResponse As String = ""

        On Error GoTo ErrorHandler
        ReturnCode = False
        Dim objClient As New System.Net.Sockets.TcpClient
        ' The timeout argument here is 5, shorter than the 30 used in CheckCustReg.
        If Not SockConnect(objClient, gsAP7Host, gsAP7Port, sErrMsg, 5) Then
            WriteLog("SockConnect Error:" & sErrMsg)
            sErrMsg = _T("無法連線到雲服務") & ":" & gsAP7Host & "/" & gsAP7Port
            WriteLog(sErrMsg)
            psErrMsg = sErrMsg
            GoTo ErrorExit
        End If

        oStream = objClient.GetStream()
        sSendCMD = ""

        Dim sTECH00 As String
        Dim sIsDB As String
        sTECH00 = ""
        sIsDB = ""
        If LLID = "GB" Then
            ' The command carries a two-character code: LLID when it is "GB", otherwise "00".
            sTECH00 = LLID
        Else
            sTECH00 = "00"
        End If

        sSendCMD = "AP7SCUST_CHK" & sTECH00
        sSendCMD = sSendCMD & psAP7CID
        sErrMsg = ""

        WriteLog("SendCMD:" & sSendCMD)
        sIsDB = "Y"
        ' SockSendRecv returns the reply through sErrMsg, which the code below parses as the
        ' response.
        If Not SockSendRecv(oStream, sSendCMD, sErrMsg, sIsDB, 30) Then
            sErrMsg = _T("連線錯誤, 回應") & ":" & sErrMsg
            WriteLog(sErrMsg)
            psErrMsg = sErrMsg
            GoTo ErrorExit
        End If

        Dim sRes As String
        ' The command prefix is 12 characters long, so characters 13 and 14 of the reply hold the
        ' status; everything from character 15 on is taken as the date.
        sRes = Mid(sErrMsg, 13, 2)
        If sRes <> "00" Then
            sErrMsg = _T("主機回應錯誤:") & " " & sErrMsg
            WriteLog(sErrMsg)
            psErrMsg = sErrMsg
            GoTo ErrorExit
        End If
        psMCDateE = Mid(sErrMsg, 15)

        ReturnCode = True
ErrorExit:
        On Error Resume Next
        oStream.Close()
        objClient.Close()
        Return (ReturnCode)
        Exit Function
ErrorHandler:
        ErrorProc("CheckCustMCDateE")
        GoTo ErrorExit
        Resume Next
        Return (ReturnCode)
    End Function

    Public Function CheckCustReg(ByVal psAP7CID As String, ByRef psReturnMsg As String) As Boolean
        ' Sends the same query as CheckCustMCDateE. ReturnCode starts True and only a non-"00"
        ' status sets it False. After a failed connect or send it is returned unchanged, and
        ' psReturnMsg is not set when the connect fails.
        Dim ReturnCode As Boolean = True
        Dim oStream As System.Net.Sockets.NetworkStream
        Dim sMsg As String
        Dim sSendCMD As String
        Dim sErrMsg As String = ""
        Dim sResponse As String = ""
        Dim sRes As String

        On Error GoTo ErrorHandler
        Dim objClient As New System.Net.Sockets.TcpClient
        If Not SockConnect(objClient, gsAP7Host, gsAP7Port, sErrMsg, 30) Then
            WriteLog("SockConnect Error:" & sErrMsg)
            sErrMsg = _T("無法連線到雲服務") & ":" & gsAP7Host & "/" & gsAP7Port
            WriteLog(sErrMsg)
            GoTo ErrorExit
        End If

        oStream = objClient.GetStream()
        sSendCMD = ""
        Dim sTECH00 As String
        Dim sIsDB As String
        sTECH00 = ""
        sIsDB = ""
        If LLID = "GB" Then
            sTECH00 = LLID
        Else
            sTECH00 = "00"
        End If
        sSendCMD = "AP7SCUST_CHK" & sTECH00
        sSendCMD = sSendCMD & psAP7CID
        sErrMsg = ""
        WriteLog("SendCMD:" & sSendCMD)
        sIsDB = "Y"
        If Not SockSendRecv(oStream, sSendCMD, sErrMsg, sIsDB, 30) Then
            sErrMsg = _T("連線錯誤, 回應") & ":" & sErrMsg
            WriteLog(sErrMsg)
            psReturnMsg = sErrMsg
            GoTo ErrorExit
        End If

        sRes = Mid(sErrMsg, 13, 2)
        If sRes <> "00" Then
            ReturnCode = False
            ' On a non-"00" status, psReturnMsg holds the status code followed by the rest of the
            ' reply.
            psReturnMsg = Mid(sErrMsg, 13)
            GoTo ErrorExit
        End If

        ' On success, psReturnMsg holds the reply from character 15 on.
        psReturnMsg = Mid(sErrMsg, 15)

ErrorExit:
        On Error Resume Next
        oStream.Close()
        objClient.Close()
        Return (ReturnCode)
        Exit Function
ErrorHandler:
        ErrorProc("CheckCustReg")
        GoTo ErrorExit
        Resume Next
        Return (ReturnCode)
    End Function

    '-------------------------
    Public Function SendAP7Mail(ByVal psMailTo As String, ByVal psSubject As String, ByVal psMailText As String, ByVal psAttachFile As String, Optional ByVal pbSilentMode As Boolean = True) As Boolean
        ' Sends a plain-text mail through an SMTP account chosen by the AP7MailType parameter and
        ' returns True once Send completes.
        Dim eMail As System.Net.Mail.MailMessage
        Dim oSMTP As System.Net.Mail.SmtpClient
        Dim bEnableSsl As Boolean
        Dim iPort As Integer
        Dim MMailBox, sPass, sSMTPHost, sMsg, sMultiMail, sMailTo As String
        Dim ReturnCode As Boolean = False

        On Error GoTo ErrorHandler
        sSMTPHost = ""
        MMailBox = ""
        sPass = ""
        sMsg = ""
        sMultiMail = ""

        sMailTo = psMailTo
        ' With no recipient given, the AP7EMail and AP7EMail2 parameters are joined with a comma,
        ' leaving out whichever is empty.
        If sMailTo = "" Then
            sMailTo = goFC.Param("AP7EMail")
            sMultiMail = goFC.Param("AP7EMail2")
            If sMultiMail <> "" Then
                If sMailTo <> "" Then sMailTo = sMailTo & ","
                sMailTo = sMailTo & sMultiMail
            End If
        End If

        If InStr(sMailTo, "/") > 0 Then
            ' Slashes become commas because MailAddressCollection.Add takes a comma-separated
            ' list. Example: "A/B" becomes "A,B".
            sMailTo = sMailTo.Replace("/", ",")
        End If

        ' With no recipient at all, the function only logs and returns False.
        If sMailTo = "" Then
            sMsg = _T("未設定主管郵箱") & ":" & _T("AP7EMail參數")
            WriteLog(sMsg)
            Return (ReturnCode)
        End If
        '-----------------------
        Dim sAP7MailType As String
        ' An empty type or AP7 selects the default account. Any other unlisted value leaves the
        ' host empty and the port at 0. Setting the port below then throws, and the function
        ' returns False.
        sAP7MailType = goFC.Param("AP7MailType")
        Select Case sAP7MailType.ToUpper()
            Case "", "AP7"
                MMailBox = "notify@mailhost.example"
                sPass = "<AP7_SMTP_PASSWORD>"
                sSMTPHost = "mail.mailhost.example"
                iPort = 25
                bEnableSsl = False
            Case "HINET"
                MMailBox = "notify@isp-mail.example"
                sPass = "<HINET_SMTP_PASSWORD>"
                sSMTPHost = "msa.hinet.net"
                iPort = 25          ' 預設 Port
                bEnableSsl = False
            Case "GMAIL"
                MMailBox = "ap7.sender@mail.example"
                sPass = "<GMAIL_SMTP_PASSWORD>"
                sSMTPHost = "smtp.gmail.com"
                iPort = 587
                bEnableSsl = True
        End Select
        sMsg = "AP7EMailType: " & sAP7MailType & "=>" & sSMTPHost
        WriteLog(sMsg)
        '-----------------------
        oSMTP = New System.Net.Mail.SmtpClient()
        eMail = New System.Net.Mail.MailMessage()
        oSMTP.Host = sSMTPHost
        oSMTP.Port = iPort
        oSMTP.EnableSsl = bEnableSsl
        oSMTP.UseDefaultCredentials = False
        oSMTP.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network
        ' The login uses the sender account chosen above.
        oSMTP.Credentials = New System.Net.NetworkCredential(MMailBox, sPass)

        ' Subject and body are sent as UTF-8 so that localized text survives.
        eMail.SubjectEncoding = System.Text.Encoding.UTF8
        eMail.BodyEncoding = System.Text.Encoding.UTF8
        eMail.IsBodyHtml = False

        eMail.From = New System.Net.Mail.MailAddress(MMailBox, _T("葆光雲服務"))
        eMail.To.Add(sMailTo)
        eMail.Subject = psSubject
        eMail.Body = psMailText
        If psAttachFile <> "" Then
            ' A missing attachment is only logged and the mail is still sent without it.
            If Not FileExists(psAttachFile) Then
                WriteLog("SendAP7Mail: AttachFIle Not Found")
            Else
                eMail.Attachments.Add(New System.Net.Mail.Attachment(psAttachFile))
            End If
        End If
        ' Send is synchronous; any SMTP error jumps to ErrorHandler and the function returns
        ' False.
        oSMTP.Send(eMail)

        DoEvents()
        ReturnCode = True
ErrorExit:
        On Error Resume Next
        ' Disposing the message also disposes its attachments, which releases the attached file.
        eMail.Dispose()
        eMail = Nothing
        oSMTP = Nothing
        Return (ReturnCode)
        Exit Function
ErrorHandler:
        ErrorSave("SendAP7Mail")
        GoTo ErrorExit
        Resume Next
        Return (ReturnCode)
    End Function

End Module
