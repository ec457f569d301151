' Computes the sales figures for one business date and time window from the OCHECK check table and
' the ORDERI item lines, sends the open command to a cash drawer, and reads payment-type and
' price-level captions for display. Every query is built into the shared vSQL string and run
' through goFC.Execute, so these routines share that variable and need goFC already connected.
' Each routine returns its results through its ByRef arguments or its return value, calls
' ErrorProc on a runtime error, and then leaves through EndFunction. Option Compare Text makes
' every string comparison here case-insensitive, including the drawer-type and code checks.
Option Compare Text

Partial Module bmBK3

    ''' <summary>
    ''' Fills the ByRef totals for checks on pvOPDate billed between pvTimeB and pvTimeE, and
    ''' returns True only when the check query yields a row and all four queries finish without
    ''' error.
    ''' </summary>
    Public Function CalcTimeSales( _
        ByVal pvOPDate As Object, _
        ByVal pvTimeB As Object, _
        ByVal pvTimeE As Object, _
        ByRef pvCheckAmt As Object, _
        ByRef pvTaxAmt As Object, _
        ByRef pvNIamt As Object, _
        ByRef pvCashOut As Object, _
        ByRef pvPrePayAmt As Object, _
        ByRef pvDeductAmt As Object, _
        ByRef pvSalesAmt As Object, _
        ByRef pvCustTotal As Object, _
        ByRef pvCheckCount As Object _
    ) As Boolean

        On Error GoTo ErrorHandler
        CalcTimeSales = False

        Dim rs As FitsRS
        Dim vErrMsg As String = ""
        Dim vCashOut As Object
        Dim vCheckAmt As Object
        Dim vCheckCount As Object
        Dim vCustTotal As Object
        Dim vDeductAmt As Object
        Dim vNIamt As Object

        Dim vOPDate As Object

        vOPDate = pvOPDate
        ' The outputs are set to zero first, so an early exit or an error leaves zeros rather than
        ' stale values in them.
        pvCheckAmt = 0
        pvDeductAmt = 0
        pvCashOut = 0
        pvPrePayAmt = 0
        pvNIamt = 0
        pvDeductAmt = 0
        pvSalesAmt = 0

        Dim vPrePayAmt As Object
        Dim vTaxAmt As Object
        Dim vWhere As Object

        ' A begin time later than the end time means the window runs past midnight, so the two
        ' bounds are joined with OR. For example, 22:00 to 02:00 matches bills at or after 22:00
        ' or at or before 02:00 on the same CheckDate.
        If pvTimeB > pvTimeE Then
            vWhere = " Where c.CheckDate = " & goFC.QuotDate(pvOPDate)
            vWhere = vWhere & " AND  c.DelMark <> 'X'  "
            vWhere = vWhere & " AND ( c.BillTIme >= " & QuotStr(pvTimeB)
            vWhere = vWhere & "  OR c.BillTime <= " & QuotStr(pvTimeE) & ")"
        Else
            vWhere = " Where c.CheckDate = " & goFC.QuotDate(pvOPDate)
            vWhere = vWhere & " AND c.DelMark <> 'X' "
            vWhere = vWhere & " AND c.BillTIme >= " & QuotStr(pvTimeB)
            vWhere = vWhere & " AND c.BillTime <= " & QuotStr(pvTimeE)
        End If
        '訂單發票資料
        vSQL = ""
        vSQL = vSQL & "SELECT Sum(OrderAmt) as OrderAmt"
        vSQL = vSQL & "   , Sum(Service) as ServiceAmt"        '服務費總額
        vSQL = vSQL & "   , Sum(Discount) as DiscountAmt"      '折扣總額
        vSQL = vSQL & "   , Sum(Tax) as TaxAmt"                 '稅額總計
        vSQL = vSQL & "   , Sum(DeductAmt) as DeductAmt"       '扣除額總計
        vSQL = vSQL & "   , Sum(CheckAmt) as CheckAmt"
        vSQL = vSQL & "   , Sum(CustTotal) as CustTotal"       '結帳人數
        vSQL = vSQL & "   , Count(CheckNo) as CountCheck "     '發票數量
        vSQL = vSQL & " From OCHECK c"
        ' The same date and time filter is reused by the three ORDERI queries below, so all four
        ' totals cover the same checks.
        vSQL = vSQL & vWhere
        rs = goFC.Execute(vSQL)
        If rs.EOF = True Then
            vErrMsg = "沒有當日交易資料"
        Else
            ' Appending "" turns a NULL sum into an empty string before it is passed to ValFS.
            vCheckAmt = ValFS(rs("CheckAmt") & "")
            '結帳人數
            vCustTotal = ValFS(rs("CustTotal") & "")
            '扣除額
            vDeductAmt = ValFS(rs("DeductAmt") & "")
            '稅額總計
            vTaxAmt = ValFS(rs("TaxAmt") & "")
            pvDeductAmt = vDeductAmt
            vCheckCount = ValFS(rs("CountCheck") & "")
            pvTaxAmt = vTaxAmt
            pvCheckAmt = vCheckAmt
            ' When no customer counts were recorded, the check count stands in, which gives one
            ' customer per check.
            If vCustTotal = 0 Then
                pvCustTotal = vCheckCount
            Else
                pvCustTotal = vCustTotal
            End If
            pvCheckCount = vCheckCount

            '支出
            vSQL = "SELECT Sum(i.Amt) as SumAmt "
            vSQL = vSQL & "  FROM ORDERI i LEFT JOIN OCHECK c "
            vSQL = vSQL & "    ON i.RefCheckNo = c.CheckNo "
            vSQL = vSQL & vWhere
            ' Expense lines are picked out by an item name prefix and stored with negative
            ' amounts, so the sum is negated to give a positive cash-out.
            vSQL = vSQL & "  AND i.ItemName Like '支出%' "
            rs = goFC.Execute(vSQL)
            vCashOut = 0

            If rs.EOF = False Then
                vCashOut = ValFS(rs("SumAmt") & "") * -1
            End If
            pvCashOut = vCashOut

            '預付
            vPrePayAmt = 0
            vSQL = "SELECT Sum(i.Amt) as SumAmt"
            vSQL = vSQL & "  FROM ORDERI i LEFT JOIN OCHECK c "
            vSQL = vSQL & "    ON i.RefCheckNo = c.CheckNo "
            vSQL = vSQL & vWhere
            ' Negative-priced lines with no RefKPType, other than expense lines, are counted as
            ' prepayments, and their sum is negated as well.
            vSQL = vSQL & "   AND i.Price < 0 "
            vSQL = vSQL & "   AND (i.RefKPType is NULL or i.RefKPType = '' ) "
            vSQL = vSQL & "   AND Not ( i.ItemName Like '支出%' ) "
            rs = goFC.Execute(vSQL)
            If rs.EOF = False Then
                vPrePayAmt = ValFS(rs("SumAmt") & "") * -1
            End If
            pvPrePayAmt = vPrePayAmt


            'NI
            vNIamt = 0
            vSQL = "SELECT Sum(i.Amt) as SumAmt"
            vSQL = vSQL & "  FROM ORDERI i LEFT JOIN OCHECK c "
            vSQL = vSQL & "    ON i.RefCheckNo = c.CheckNo "
            vSQL = vSQL & vWhere
            vSQL = vSQL & "   AND i.Price > 0 "
            ' A line counts as NI when either RefKPType or ItemType is 'NI', and only
            ' positive-priced lines are included.
            vSQL = vSQL & "   AND ( i.RefKPType = 'NI' or i.ItemType = 'NI' ) "
            rs = goFC.Execute(vSQL)
            If rs.EOF = False Then
                vNIamt = ValFS(rs("SumAmt") & "")
            End If
            pvNIamt = vNIamt

            '銷售金額
            pvSalesAmt = vCheckAmt - vNIamt - vTaxAmt + vCashOut + vPrePayAmt + vDeductAmt

            CalcTimeSales = True

        End If

EndFunction:
        On Error Resume Next
        Exit Function
ErrorHandler:
        ' After logging, control jumps to EndFunction, so the function returns False with whatever
        ' outputs were filled before the error.
        ErrorProc("CalcTimeSales")
        GoTo EndFunction
        Resume Next
    End Function

    ''' <summary>
    ''' WINDRV goes through the printer driver, and every other type writes a one-shot command to
    ''' the port named by pvCashDrawerPort.
    ''' </summary>
    Public Sub OPENCASHDRAWER(ByVal pvCashDrawerType As Object, ByVal pvCashDrawerPort As Object)
        Dim vbPort As IntPtr
        On Error GoTo ErrorHandler

        If pvCashDrawerType = "WINDRV" Then
            OPENCASHDRAWER_WINDRV(pvCashDrawerPort)
        Else
            If PortOpen(pvCashDrawerPort, vbPort, 9600, 0, 1000, 8) = False Then
                GoTo EndFunction
            End If
            Dim vbOut As Object
            Select Case pvCashDrawerType
                Case "STAR"
                    vbOut = Chr(7)
                    PortPut(vbPort, vbOut)
                Case "CDPORT"
                    vbOut = Chr(23)
                    PortPut(vbPort, vbOut)
                Case Else
                    ' ESC "p" is the ESC/POS drawer-pulse command. It is the same sequence the
                    ' WINDRV path sends.
                    vbOut = Chr(27) & "p02" & Chr(250)
                    PortPut(vbPort, vbOut)
            End Select
        End If

EndFunction:
        On Error Resume Next
        ' PortClose runs on every exit path, including a failed open and the WINDRV branch, and On
        ' Error Resume Next hides any error it raises there.
        PortClose(vbPort)
        Exit Sub

ErrorHandler:
        ErrorProc("OpenCashDrawer")
        ' Resume Next continues with the statement after the one that failed, so the remaining
        ' steps and the port close still run.
        Resume Next

    End Sub

    ''' <summary>
    ''' pvPrinter is both the EscP_Open target and the name written to the log when the connection
    ''' fails.
    ''' </summary>
    Public Sub OPENCASHDRAWER_WINDRV(ByVal pvPrinter As Object)
        Dim vbPort As IntPtr
        On Error GoTo ErrorHandler
        Dim vLog As String
        Dim vOut As String = ""

        vLog = ""
        If EscP_Open(pvPrinter, vbPort) = False Then
            vLog = _T("出單機連線錯誤") & ":" & pvPrinter
            WriteLog(vLog)
            GoTo EndFunction
        End If

        vOut = Chr(27) & "p02" & Chr(250)
        Call EscP_Text(vbPort, vOut)

EndFunction:
        On Error Resume Next
        ' The handle is closed only if EscP_Open set it. After a failed open the handle may still
        ' be zero, and then the close is skipped.
        If vbPort <> IntPtr.Zero Then EscP_Close(vbPort)
        Exit Sub
ErrorHandler:
        ErrorProc("bmBK3_OPENCASHDRAWER_WINDRV")
        GoTo EndFunction
        Resume Next
    End Sub

    ''' <summary>
    ''' Clears the four captions and then fills each one from the XXCODE PayType row whose Code is 1
    ''' to 4. It returns False only if an error is raised.
    ''' </summary>
    Public Function getMainPayType(ByRef psPay1Cap As String, ByRef psPay2Cap As String, _
                            ByRef psPay3Cap As String, ByRef psPay4Cap As String) As Object
        On Error GoTo ErrorHandler
        getMainPayType = False

        psPay1Cap = ""
        psPay2Cap = ""
        psPay3Cap = ""
        psPay4Cap = ""
        vSQL = "SELECT Code, Dscp"
        vSQL = vSQL & " From XXCODE"
        ' On Postgres the CodeType column is upper-cased and compared with an upper-case literal,
        ' so the stored case does not matter there. Other databases compare with the mixed-case
        ' value.
        If goFC.Dscp = DBType.Postgres Then
            vSQL = vSQL & " WHERE upper(CodeType) = 'PAYTYPE' "
        Else
            vSQL = vSQL & " WHERE CodeType = 'PayType' "
        End If
        vSQL = vSQL & "   AND Code in ('1', '2', '3', '4')"
        vSQL = vSQL & " ORDER BY Code"

        Dim rs As FitsRS
        Dim vCode As Object
        rs = goFC.Execute(vSQL)

        Do While rs.EOF = False
            vCode = rs.Item("Code")
            ' A code with no row leaves its caption empty. If a code appears twice, the row read
            ' last wins.
            Select Case vCode
                Case "1"
                    psPay1Cap = rs.Item("Dscp") & ""
                Case "2"
                    psPay2Cap = rs.Item("Dscp") & ""
                Case "3"
                    psPay3Cap = rs.Item("Dscp") & ""
                Case "4"
                    psPay4Cap = rs.Item("Dscp") & ""
            End Select
            rs.MoveNext()
        Loop

        getMainPayType = True

EndFunction:
        On Error Resume Next
        Exit Function
ErrorHandler:
        ErrorProc("bmBK3_getMainPayType")
        GoTo EndFunction
        Resume Next

    End Function

    ''' <summary>
    ''' Returns the caption for price level 1, 2 or 3 from the MENUTYPE row of pvTypeNo. It returns
    ''' an empty string for an unknown type or level.
    ''' </summary>
    Public Function getPriceCap(ByVal pvTypeNo As Object, ByVal pvPriceType As Object) As String
        On Error GoTo ErrorHandler
        getPriceCap = ""
        vSQL = "Select * FROM MENUTYPE"
        ' Val makes the key numeric, so a non-numeric pvTypeNo becomes 0 instead of injecting text
        ' into the query.
        vSQL = vSQL & " WHERE TypeNo = " & Val(pvTypeNo)
        Dim vErrMsg As String
        Dim rs As FitsRS
        rs = goFC.Execute(vSQL)
        If rs.EOF = True Then
            GoTo EndFunction
        End If
        vErrMsg = ""

        ' Only the first row returned is read, and any price type other than "1" to "3" leaves the
        ' result empty.
        Select Case pvPriceType
            Case "1"
                vErrMsg = rs("Price1Cap") & ""
            Case "2"
                vErrMsg = rs("Price2Cap") & ""
            Case "3"
                vErrMsg = rs("Price3Cap") & ""
        End Select

        getPriceCap = vErrMsg

EndFunction:
        On Error Resume Next
        Exit Function
ErrorHandler:
        ErrorProc("getPriceCap")
        GoTo EndFunction
        Resume Next

    End Function

End Module
