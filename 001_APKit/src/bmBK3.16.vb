' Three database helpers for back-office reporting and order export share the global connection
' goFC and route every error to ErrorProc. CalcTblSales builds one WHERE clause for a date, table
' type and optional shift and POS, then runs several queries over checks, order headers and order
' items, returning the totals through ByRef arguments. getTypeName looks up one menu type name by
' number. GenPOFile writes an order's header and item rows to a text file, putting a table marker
' line before each CSV section. Option Compare Text makes the string comparisons here
' case-insensitive.
Option Compare Text

Imports ADODB
Imports APKit.bmADODB
Imports C1.Win.C1FlexGrid

Partial Module bmBK3

    ''' <summary>
    ''' Returns True only when at least one check matches. On that path every ByRef output is
    ''' filled. pvCustTotal, pvSeqCount and pvService are not reset below, so when no check matches
    ''' they keep the caller's values.
    ''' </summary>
    Public Function CalcTblSales(ByVal pvOPDate As Object _
                            , ByVal pvShiftID As Object _
                            , ByVal pvTblType As Object _
                            , ByRef pvCheckAmt As Object _
                            , ByRef pvTaxAmt As Object _
                            , ByRef pvNIamt As Object _
                            , ByRef pvCashOut As Object _
                            , ByRef pvPrePayAmt As Object _
                            , ByRef pvDeductAmt As Object _
                            , ByRef pvSalesAmt As Object _
                            , ByRef pvCustTotal As Object _
                            , ByRef pvSeqCount As Object _
                            , ByRef pvService As Object _
                            , ByVal pvPOSID As Object _
                            ) As Boolean

        On Error GoTo errHandle

        CalcTblSales = False

        '說明： 依據參數計算區域銷售額
        Dim oFS As FitsRS
        Dim vOPDate As Object
        Dim vLog As String

        Dim vCashOut As Object
        Dim vNIAmt As Object
        Dim ocCount As Object
        Dim ocSum As Object
        Dim CheckAmt As Object, ServiceAmt As Object
        Dim CustTotal As Object, DeductAmt As Object, TaxAmt As Object

        vOPDate = pvOPDate
        Dim vTblType As Object = pvTblType

        pvCheckAmt = 0
        pvTaxAmt = 0
        pvCashOut = 0
        pvPrePayAmt = 0
        pvNIamt = 0
        pvDeductAmt = 0
        pvSalesAmt = 0

        Dim vCriteria As String = ""
        ' For the current operating day gOPDate, checks with a NULL OPDate are also counted. For
        ' any other date, the match must be exact.
        If vOPDate = gOPDate Then
            vCriteria += " Where (c.OPDate = " & goFC.QuotDate(vOPDate)
            vCriteria += "        OR c.OPDate is NULL ) "
        Else
            vCriteria += " Where c.OPDate = " & goFC.QuotDate(vOPDate)
        End If
        vCriteria += " AND c.BillTIme <> ''  "
        vCriteria += " AND c.delmark <> 'X'  "

        ' An empty shift or an empty POSID adds no filter, so all shifts or all POS terminals are
        ' included.
        If pvShiftID <> "" Then vCriteria += " AND c.ShiftID = " & QuotStr(pvShiftID)

        vCriteria += " AND ti.TblType =  " & QuotStr(vTblType)

        If pvPOSID <> "" Then
            vCriteria += " AND c.POSID = " & QuotStr(pvPOSID)
        End If

        '先抓出區域客數和keyin人數
        vSQL = ""
        ' The join to Orderh gives one row per order header. DISTINCT c.* collapses those rows
        ' back to one row per check, so each check's amounts are summed only once.
        vSQL += "SELECT distinct c.* "
        vSQL += " From ( Orderh h inner Join Ocheck c on h.CheckNo = c.CheckNo )"
        vSQL += "       Left Join TblInfo ti "
        vSQL += "   ON h.TblName = ti.TblName "
        vSQL += vCriteria

        oFS = goFC.Execute(vSQL)

        If oFS.EOF Then
            vLog = "沒有當日交易資料"
        Else

            CheckAmt = 0
            CustTotal = 0
            DeductAmt = 0
            ServiceAmt = 0
            TaxAmt = 0

            ' ValFS on the string-concatenated field turns NULL columns into numbers before
            ' adding, so a NULL adds nothing to the totals.
            Do Until oFS.EOF
                CheckAmt += ValFS("" & oFS!CheckAmt)
                CustTotal += ValFS("" & oFS!CustTotal)
                DeductAmt += ValFS("" & oFS!DeductAmt)
                TaxAmt += ValFS("" & oFS!Tax)
                ServiceAmt += ValFS("" & oFS!Service)

                oFS.MoveNext()
            Loop

            pvCheckAmt = CheckAmt
            pvDeductAmt = DeductAmt
            pvTaxAmt = TaxAmt
            pvCustTotal = CustTotal

            ' The next three sums reuse vCriteria, so they cover the same checks as the loop
            ' above, but sum item-level amounts.
            vSQL = "SELECT Sum(i.Amt) as SumAmt "
            vSQL += "  FROM (ORDERI i inner JOIN OCHECK c ON i.RefCheckNo = c.CheckNo ) "
            vSQL += "       Left Join TblInfo ti "
            vSQL += "   ON i.TblName = ti.TblName "
            vSQL += vCriteria
            vSQL += "  AND i.ItemName like '支出%' "
            oFS = goFC.Execute(vSQL)
            vCashOut = 0
            ' Items named with the 支出 prefix are summed and the sign is flipped, so an item sum of
            ' -200 gives a cash-out of 200.
            If Not oFS.EOF Then vCashOut = ValFS("" & oFS!SumAmt) * (-1)
            pvCashOut = vCashOut

            ocSum = 0
            vSQL = "SELECT Sum(i.Amt) as SumAmt"
            vSQL += "  FROM (ORDERI i inner JOIN OCHECK c ON i.RefCheckNo = c.CheckNo ) "
            vSQL += "       Left Join TblInfo ti "
            vSQL += "   ON i.TblName = ti.TblName "
            vSQL += vCriteria
            ' Other negative-price items without a RefKPType are summed the same way with the sign
            ' flipped. They become the prepay amount.
            vSQL += "   AND i.Price < 0 "
            vSQL += "   AND (i.RefKPType is NULL or i.RefKPType = '' ) "
            vSQL += "   AND not ( i.ItemName like '支出%' ) "
            oFS = goFC.Execute(vSQL)
            If Not oFS.EOF Then ocSum = ValFS("" & oFS!SumAmt) * (-1)
            pvPrePayAmt = ocSum

            vNIAmt = 0
            vSQL = "SELECT Sum(i.Amt) as SumAmt"
            vSQL += "  FROM (ORDERI i inner JOIN OCHECK c ON i.RefCheckNo = c.CheckNo ) "
            vSQL += "       Left Join TblInfo ti "
            vSQL += "   ON i.TblName = ti.TblName "
            vSQL += vCriteria
            vSQL += "   AND i.Price > 0 "
            ' Only positive-price items marked NI are summed, with no sign change. The result is
            ' taken out of sales below.
            vSQL += "   AND i.RefKPType = 'NI' "
            oFS = goFC.Execute(vSQL)
            If Not oFS.EOF Then vNIAmt = ValFS("" & oFS!SumAmt)
            pvNIamt = vNIAmt

            ' Worked example: check 1000, tax 50, NI 100, cash-out 200, prepay 30, deduct 20 gives
            ' 1000-50-100+200+30+20 = 1100.
            pvSalesAmt = CheckAmt - TaxAmt - vNIAmt + vCashOut + ocSum + DeductAmt

            ocCount = 0
            vSQL = ""
            ' Counts order headers, not checks, so a check with three order headers adds 3 to
            ' pvSeqCount.
            vSQL += "SELECT count(h.orderpid) as CountH "
            vSQL += " From ( Orderh h inner Join Ocheck c on h.CheckNo = c.CheckNo )"
            vSQL += "       Left Join TblInfo ti "
            vSQL += "   ON h.TblName = ti.TblName "
            vSQL += vCriteria
            oFS = goFC.Execute(vSQL)

            If Not oFS.EOF Then ocCount = ValFS("" & oFS!CountH)

            pvSeqCount = ocCount
            pvService = ServiceAmt

            CalcTblSales = True
        End If

' Both normal exits and the error handler finish here. After an error the function returns False,
' and any outputs already assigned keep their values.
BreakHere:
        On Error Resume Next
        Exit Function

errHandle:
        Call ErrorProc("CalcTblSales")
        GoTo BreakHere
        Resume Next

    End Function

    ''' <summary>
    ''' Returns an empty string when no row matches or an error occurs. The type number goes through
    ''' ValFS, so it is placed into the SQL unquoted, as a number.
    ''' </summary>
    Public Function getTypeName(ByVal pvTypeNo As Object) As String
        On Error GoTo errHandle
        getTypeName = ""
        Dim RS As FitsRS
        Dim vSQL As Object
        vSQL = " Select TypeName From MenuType "
        vSQL += " Where  TypeNo = " & ValFS(pvTypeNo & "")
        RS = goFC.Execute(vSQL)
        If Not RS.EOF Then
            getTypeName = RS!TypeName & ""
        End If

BreakHere:
        On Error Resume Next
        Exit Function

errHandle:
        Call ErrorProc("bmBK3_getTypeName")
        GoTo BreakHere
        Resume Next
    End Function

    '//20140507訂單回傳檔
    '使用 在 frOrdReseive_BK3上傳訂單
    Public Function GenPOFile(ByVal pvPath As Object, ByVal pvOrderNo As Object) As Boolean
        On Error GoTo errHandle

        GenPOFile = False
        Dim vFileName As Object
        Dim vTableName As Object
        Dim oFS As FitsRS
        Dim vPath As Object
        Dim vfullFilepath As Object

        ' If the folder does not exist, the function returns False and writes nothing.
        If DirExists(pvPath) = False Then GoTo BreakHere

        vPath = pvPath
        ' For example, order A001 at store S1 gives the file name POA001_S1.txt.
        vFileName = "PO" & pvOrderNo & "_" & gStoreID & ".txt"

        vfullFilepath = AddBackslash(vPath) & vFileName

        If FileExists(vfullFilepath) Then
            Kill(vfullFilepath)
        End If

        vTableName = "TABLECSV_PO_H"

        vSQL = "Select SourceID , OrderType , OrderNo , OrderDate , AreaCode , "
        vSQL += "CustName , VIPNo , Addr , TEL1 , TEL2 , UBNo , INVCustName , INVType , "
        vSQL += "PayType  , ShipDate , ShipTime  , ShipCustName , ShipAddr , ShipTerm ,  ShipTEL1 ,"
        vSQL += "ShipTEL2 , Discount , MiscAmt , PayedAmt , Amt  ,INVMark , ClearMark , Status , Remark ,"
        vSQL += "POSID , UserID , UpdUserID ,StoreID , FileDate , UpdDate  From PO_H"
        vSQL += " WHERE OrderNo = " & QuotStr(pvOrderNo)

        oFS = goFC.Execute(vSQL)

        If Not oFS.EOF Then
            ' The marker line naming the table comes first, and the header rows are written as CSV
            ' after it, to the same path.
            Call WriteText(vTableName, vfullFilepath)
            Call oFS.WriteToCSV(vfullFilepath, "", True)
        Else
            ' When the order has no header, the file holds only the TABLECSV_DELETE marker. The
            ' function returns False, yet the file is left on disk.
            vTableName = "TABLECSV_DELETE"
            Call WriteText(vTableName, vfullFilepath)
            GoTo BreakHere
        End If
        ' The item section follows the header section in the same file, in Rno order. If there are
        ' no items, the file keeps only the header section and the result is still True.
        vTableName = "TABLECSV_PO_I"

        vSQL = "Select SourceID , OrderType , OrderNo ,"
        vSQL += "OrderDate , AreaCode , ShipDate , ShipTime , "
        vSQL += "PayType , ListNo , TypeNo , TypeName , ItemName ,"
        vSQL += "Price , PriceType , PriceCap , Qty , Amt , KPType ,"
        vSQL += "ItemType , ItemCode , DelMark , Remark , POSID ,"
        vSQL += "UserID , UpdUserID , StoreID , FileDate , UpdDate  From PO_I"
        vSQL += " Where OrderNo = " & QuotStr(pvOrderNo)
        vSQL += " Order by Rno  "

        oFS = goFC.Execute(vSQL)
        If Not oFS.EOF Then
            Call WriteText(vTableName, vfullFilepath)
            Call oFS.WriteToCSV(vfullFilepath, "", True)
        End If

        GenPOFile = True

BreakHere:
        On Error Resume Next
        Exit Function

errHandle:
        Call ErrorProc("bmBK3_GenPOFile")
        GoTo BreakHere
        Resume Next

    End Function

End Module
