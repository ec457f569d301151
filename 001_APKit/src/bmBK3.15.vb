' Totals completed checks for one operating date from the OCHECK check table and the ORDERI item
' table, and returns the figures through ByRef arguments with a Boolean success flag.
' CalcPayTypeAmt returns one payment-type amount. CalcDailySales and CalcPOSSales each run one
' grouped OCHECK query and then several ORDERI queries joined back to OCHECK. Every query keeps
' only checks with a non-empty BillTime. CalcDailySales narrows by shift and CalcPOSSales narrows
' by POS machine. Each function sends its SQL through goFC.Execute, and any runtime error is
' reported through ErrorProc.
Option Compare Text

Imports System.Math

Partial Module bmBK3
	'計算當班指定付款方式金額
	Public Function CalcPayTypeAmt(psOPDate As String, psShiftID As String, psPayType As String, _
										ByRef pdPayTypeAmt As Decimal) As Boolean
		' If goFC.Execute or a field read fails, ErrProc reports it and jumps to ExitProc. The
		' function then returns the False set below, and pdPayTypeAmt may be left unchanged.
		On Error GoTo ErrProc
		
		Dim rsA As FitsRS
		Dim lsSQL As String = ""
		
		CalcPayTypeAmt = False
		' Codes "", "1" to "4" map to fixed summed columns: "" gives CashAmt and "n" gives
		' PayAmtn. Any other code is treated as a PayType value stored on the check.
		Select Case psPayType
			Case "", "1", "2", "3", "4"
				lsSQL = "SELECT Sum(CashAmt) as CashAmt "
				lsSQL += " , Sum(PayAmt1) as PayAmt1 "
				lsSQL += " , Sum(PayAmt2) as PayAmt2 "
				lsSQL += " , Sum(PayAmt3) as PayAmt3 "
				lsSQL += " , Sum(PayAmt4) as PayAmt4 "
				lsSQL += " From OCHECK"
				lsSQL += " Where OPDate = " & goFC.QuotDate(psOPDate)
				' An empty shift ID adds no shift filter, so the total covers every shift of the
				' date.
				If psShiftID <> "" Then
					lsSQL += " And ShiftID = " & QuotStr(psShiftID)
				End If
				lsSQL += "   AND BillTime <> '' "		'只抓結帳完成者
				
				rsA = goFC.Execute(lsSQL)
				
				' All five sums come back in one row, and only the column matching the requested
				' code is copied out.
				Select Case psPayType
					Case ""
						pdPayTypeAmt = ValFS(rsA("CashAmt"))
					Case "1"
						pdPayTypeAmt = ValFS(rsA("PayAmt1"))
					Case "2"
						pdPayTypeAmt = ValFS(rsA("PayAmt2"))
					Case "3"
						pdPayTypeAmt = ValFS(rsA("PayAmt3"))
					Case "4"
						pdPayTypeAmt = ValFS(rsA("PayAmt4"))
					Case Else
				End Select
				
			Case Else
				' For other pay types the non-cash part of each check (CheckAmt minus CashAmt) is
				' summed over checks with that PayType. For example, a check of 1000 with 300 cash
				' adds 700.
				lsSQL = "SELECT Sum(CheckAmt - CashAmt) as PayAmt "
				lsSQL += " From OCHECK"
				lsSQL += " Where OPDate = " & goFC.QuotDate(psOPDate)
				If psShiftID <> "" Then
					lsSQL += " And ShiftID = " & QuotStr(psShiftID)
				End If
				lsSQL += "   AND BillTime <> '' "		'只抓結帳完成者
				lsSQL += "   and PayType = " & QuotStr(psPayType)
	
				rsA = goFC.Execute(lsSQL)
				pdPayTypeAmt = ValFS(rsA("PayAmt"))
				
		End Select
	
		CalcPayTypeAmt = True
	
ExitProc:
		On Error Resume Next
		Exit Function
ErrProc:
		ErrorProc("CalcPayTypeAmt")
		GoTo ExitProc
		Resume Next
	End Function

	'計算當日交易額
	Public Function CalcDailySales(ByVal pvOPDate, ByVal pvShiftID, ByRef pvCheckAmt, ByRef pvCashOut, _
					ByRef pvPrePayAmt, ByRef pvNIamt, ByRef pvDeductAmt, _
					ByRef pvSalesAmt, ByRef pvCustTotal, ByRef pvCustAvgAmt, _
					ByRef pvTaxAmt, Optional ByRef pdDiscount = 0, _
					Optional ByRef pdDOAmt = 0 _
					) As Boolean
		On Error GoTo ErrProc

		Dim rsA As FitsRS
		Dim lvCashOut As Object, ldDOCheckAmt As Decimal
		Dim lsMsg As String = ""
		Dim ldServiceAmt, ldDeductAmt, ldTaxAmt As Decimal, liCustTotal As Integer
		Dim ldPreAccAmt As Decimal
		Dim liCountCheck As Integer, ldOrderAmt As Decimal, ldCheckAmt As Decimal
		Dim ldNIamt As Decimal, ldDiscount As Decimal

		Dim ldOPDate = pvOPDate, lsShiftID As String = pvShiftID

		' Every output is zeroed before any query runs, so on the no-data path each one reads zero
		' and the function returns False.
		CalcDailySales = False
		pvCheckAmt = 0
		pvDeductAmt = 0
		pvCashOut = 0
		pvPrePayAmt = 0
		pvNIamt = 0
		pvTaxAmt = 0
		pvSalesAmt = 0
		pvCustTotal = 0
		pvCustAvgAmt = 0
		pdDiscount = 0
		pdDOAmt = 0

		vSQL = ""
		vSQL += "SELECT OPDate"
		vSQL += "   , Sum(OrderAmt) as OrderAmt"
		vSQL += "   , Sum(Service) as ServiceAmt"
		vSQL += "   , Sum(Discount) as DiscountAmt"
		vSQL += "   , Sum(DeductAmt) as DeductAmt"
		vSQL += "   , Sum(Tax) as TaxAmt"
		vSQL += "   , Sum(CheckAmt) as CheckAmt"
		vSQL += "   , Sum(CustTotal) as CustTotal "
		vSQL += "   , Count(CheckNo) as CountCheck "
		vSQL += " From OCHECK"
		vSQL += " Where OPDate = " & goFC.QuotDate(ldOPDate)
		vSQL += "   AND BillTime <> '' "		'只抓結帳完成者
		' This check-level query also drops rows with DelMark 'X'. The ORDERI queries below filter
		' only on date, BillTime and shift.
		vSQL += "   AND DelMark <> 'X' "
		If lsShiftID <> "" Then
			vSQL += "   AND ShiftID = " & QuotStr(lsShiftID)
		End If
		vSQL += " GROUP By OPDate"
		rsA = goFC.Execute(vSQL)
		' No grouped row means no completed checks for the date or shift. The function then
		' returns False with all outputs still zero.
		If rsA.EOF Then
			lsMsg = "沒有當日交易資料"
		Else
			ldOrderAmt = ValFS(rsA("OrderAmt") & "")
			ldServiceAmt = ValFS(rsA("ServiceAmt") & "")
			ldDiscount = ValFS(rsA("DiscountAmt") & "")
			ldTaxAmt = ValFS(rsA("TaxAmt") & "")
			liCustTotal = CInt(ValFS(rsA("CustTotal") & ""))
			liCountCheck = CInt(ValFS(rsA("CountCheck") & ""))
			ldCheckAmt = ValFS(rsA("CheckAmt") & "")
			ldDeductAmt = ValFS(rsA("DeductAmt") & "")
			pvDeductAmt = ldDeductAmt
			pvCheckAmt = ldCheckAmt
			' If the summed head count is zero or negative, the number of checks stands in for it.
			' For example, 8 checks with no head counts recorded give 8.
			If liCustTotal <= 0 Then
				liCustTotal = liCountCheck
			End If
			pvCustTotal = liCustTotal		'人數
			pvTaxAmt = ldTaxAmt				'稅額
			pdDiscount = ldDiscount		'折扣金額
	
			ldDOCheckAmt = 0
			' DO amount: negative-price items with a non-empty RefKPType, excluding items named
			' 支出. Negative sums are multiplied by -1 so the amount comes back positive.
			vSQL = "SELECT Sum(i.Amt) as SumAmt"
			vSQL += "  FROM ORDERI i LEFT JOIN OCHECK c "
			vSQL += "    ON i.RefCheckNo = c.CheckNo "
			vSQL += " Where c.OPDate = " & goFC.QuotDate(ldOPDate)
			vSQL += "   AND c.BillTime <> '' "		'只抓結帳完成者
			If lsShiftID <> "" Then vSQL += "   AND c.ShiftID = " & QuotStr(lsShiftID)
			vSQL += "   AND i.Price < 0 "
			vSQL += "   AND i.RefKPType <> ''  "
			vSQL += "   AND Not ( i.ItemName like '支出%' ) "
			rsA = goFC.Execute(vSQL)
			If Not rsA.EOF Then
				ldDOCheckAmt = ValFS(rsA("SumAmt") & "") * -1
			End If
			pdDOAmt = ldDOCheckAmt		'Do單金額
	
			' Cash paid out: negative-price items whose name begins with 支出, made positive.
			vSQL = "SELECT Sum(i.Amt) as SumAmt "
			vSQL += "  FROM ORDERI i LEFT JOIN OCHECK c "
			vSQL += "    ON i.RefCheckNo = c.CheckNo "
			vSQL += " Where c.OPDate = " & goFC.QuotDate(ldOPDate)
			vSQL += "   AND c.BillTime <> '' "		'只抓結帳完成者
			vSQL += "   AND i.Price < 0 "
			If lsShiftID <> "" Then vSQL += "   AND c.ShiftID = " & QuotStr(lsShiftID)
			vSQL += "  AND i.ItemName Like '支出%' "
	
			rsA = goFC.Execute(vSQL)
			lvCashOut = 0
			If Not rsA.EOF Then
				lvCashOut = ValFS(rsA("SumAmt") & "") * -1
			End If
			pvCashOut = lvCashOut		'支出金額
	
			' Prepaid amount: negative-price items with a null or empty RefKPType, excluding 支出
			' items, made positive.
			ldPreAccAmt = 0
			vSQL = "SELECT Sum(i.Amt) as SumAmt"
			vSQL += "  FROM ORDERI i LEFT JOIN OCHECK c "
			vSQL += "    ON i.RefCheckNo = c.CheckNo "
			vSQL += " Where c.OPDate = " & goFC.QuotDate(ldOPDate)
			vSQL += "   AND c.BillTime <> '' "		'只抓結帳完成者
			If lsShiftID <> "" Then vSQL += "   AND c.ShiftID = " & QuotStr(lsShiftID)
			vSQL += "   AND i.Price < 0 "
			vSQL += "   AND (i.RefKPType is NULL or i.RefKPType = '' ) "
			vSQL += "   AND Not ( i.ItemName like '支出%' ) "
			rsA = goFC.Execute(vSQL)
			If Not rsA.EOF Then
				ldPreAccAmt = ValFS(rsA("SumAmt") & "") * -1
			End If
			pvPrePayAmt = ldPreAccAmt		'預付金額
	
			' Non-sales items: positive-price lines marked NI on either RefKPType or ItemType. The
			' sum is kept positive.
			ldNIamt = 0
			vSQL = "SELECT Sum(i.Amt) as SumAmt"
			vSQL += "  FROM ORDERI i LEFT JOIN OCHECK c "
			vSQL += "    ON i.RefCheckNo = c.CheckNo "
			vSQL += " Where c.OPDate = " & goFC.QuotDate(ldOPDate)
			vSQL += "   AND c.BillTime <> '' "		'只抓結帳完成者
			If lsShiftID <> "" Then vSQL += "   AND c.ShiftID = " & QuotStr(lsShiftID)
			vSQL += "   AND i.Price > 0 "
			vSQL += "   AND (i.RefKPType = 'NI' or i.ItemType = 'NI' )"
			rsA = goFC.Execute(vSQL)
			If Not rsA.EOF Then
				ldNIamt = ValFS(rsA("SumAmt") & "")
			End If
			pvNIamt = ldNIamt		'非消費項目金額
	
			' Tax and NI items are taken out of the check total, and amounts that had lowered
			' checks are added back. For example, 10000 - 500 NI - 476 tax + 200 cash out + 300
			' prepaid + 100 deduct = 9624.
			pvSalesAmt = ldCheckAmt - ldNIamt - ldTaxAmt + lvCashOut + ldPreAccAmt + ldDeductAmt
			If pvCustTotal > 0 Then
				' Math.Round with no digits rounds to a whole number, with midpoints going to the
				' even value. For example, 9624 over 8 customers gives 1203.
				pvCustAvgAmt = Round(pvSalesAmt / pvCustTotal)		'客單價
			Else
				pvCustAvgAmt = 0
			End If
	
			CalcDailySales = True
		End If

ExitProc:
		On Error Resume Next
		Exit Function
ErrProc:
		Call ErrorProc("CalcDailySales")
		GoTo ExitProc
		Resume Next
	End Function

	'計算POS機金額
	Public Function CalcPOSSales(ByVal pvOPDate, ByVal pvPOSID, ByRef pvCheckAmt, ByRef pvTaxAmt, _
							ByRef pvNIamt, ByRef pvCashOut, ByRef pvPrePayAmt, _
							ByRef pvDeductAmt, ByRef pvSalesAmt, ByRef pvCustTotal) As Boolean
		On Error GoTo ErrProc

		Dim rsA As FitsRS
		Dim lsWhere As Object, lsMsg As String
		Dim lvCashOut, lvPreAccAmt, lvNIamt As Object, lvCheckAmt, lvCustTotal, lvDeductAmt, lvTaxAmt As Object

		Dim ldOPDate = pvOPDate, lsPOSID = pvPOSID

		' Outputs are reset before querying, so they read zero if no check row is found. No DO
		' amount or per-customer average is produced here.
		pvCheckAmt = 0
		pvDeductAmt = 0
		pvCashOut = 0
		pvPrePayAmt = 0
		pvNIamt = 0
		pvTaxAmt = 0
		pvSalesAmt = 0
		pvCustTotal = 0

		' One filter on date, completed bill and POS machine is shared by all four queries. The
		' OCHECK alias c is used both in the grouped query and in the ORDERI joins.
		lsWhere = " Where c.OPDate = " & goFC.QuotDate(pvOPDate)
		lsWhere &= " AND c.BillTIme <> ''  "
		lsWhere = lsWhere & " AND c.POSID =  " & QuotStr(lsPOSID)

		bmADODB.vSQL = ""
		bmADODB.vSQL += "SELECT Sum(OrderAmt) as OrderAmt"
		bmADODB.vSQL += "   , Sum(Service) as ServiceAmt"
		bmADODB.vSQL += "   , Sum(Discount) as DiscountAmt"
		bmADODB.vSQL += "   , Sum(Tax) as TaxAmt"
		bmADODB.vSQL += "   , Sum(DeductAmt) as DeductAmt"
		bmADODB.vSQL += "   , Sum(CheckAmt) as CheckAmt"
		bmADODB.vSQL += "   , Sum(CustTotal) as CustTotal"
		bmADODB.vSQL += " From OCHECK c"
		bmADODB.vSQL &= lsWhere
		bmADODB.vSQL += " GROUP By c.OPDate"
		rsA = goFC.Execute(vSQL)
		' With no grouped row the function returns without setting CalcPOSSales to True, and the
		' outputs stay at zero.
		If rsA.EOF Then
			lsMsg = "沒有當日交易資料"
		Else
			lvCheckAmt = ValFS(rsA("CheckAmt") & "")
			lvCustTotal = ValFS(rsA("CustTotal") & "")
			lvDeductAmt = ValFS(rsA("DeductAmt") & "")
			lvTaxAmt = ValFS(rsA("TaxAmt") & "")
			pvCheckAmt = lvCheckAmt
			pvDeductAmt = lvDeductAmt
			pvTaxAmt = lvTaxAmt
			pvCustTotal = lvCustTotal
	
			' The cash-out query here filters on the item name only, with no price condition. The
			' result is negated to give a positive amount.
			bmADODB.vSQL = "SELECT Sum(i.Amt) as SumAmt "
			bmADODB.vSQL += "  FROM ORDERI i LEFT JOIN OCHECK c "
			bmADODB.vSQL += "    ON i.RefCheckNo = c.CheckNo "
			bmADODB.vSQL &= lsWhere
			bmADODB.vSQL += "  AND i.ItemName like '支出%' "
			rsA = goFC.Execute(vSQL)
			lvCashOut = 0
			If Not rsA.EOF Then
				lvCashOut = ValFS(rsA("SumAmt") & "") * -1
			End If
			pvCashOut = lvCashOut		'支出金額
	
			' Prepaid items use the same rule as in CalcDailySales: negative price, no RefKPType,
			' not a 支出 item.
			lvPreAccAmt = 0
			bmADODB.vSQL = "SELECT Sum(i.Amt) as SumAmt"
			bmADODB.vSQL += "  FROM ORDERI i LEFT JOIN OCHECK c "
			bmADODB.vSQL += "    ON i.RefCheckNo = c.CheckNo "
			bmADODB.vSQL &= lsWhere
			bmADODB.vSQL += "   AND i.Price < 0 "
			bmADODB.vSQL += "   AND (i.RefKPType is NULL or i.RefKPType = '' ) "
			bmADODB.vSQL += "   AND not ( i.ItemName like  '支出%' ) "
			rsA = goFC.Execute(vSQL)
			If Not rsA.EOF Then
				lvPreAccAmt = ValFS(rsA("SumAmt") & "") * -1
			End If
			pvPrePayAmt = lvPreAccAmt		'預付金額
	
			lvNIamt = 0
			bmADODB.vSQL = "SELECT Sum(i.Amt) as SumAmt"
			bmADODB.vSQL += "  FROM ORDERI i LEFT JOIN OCHECK c "
			bmADODB.vSQL += "    ON i.RefCheckNo = c.CheckNo "
			bmADODB.vSQL &= lsWhere
			bmADODB.vSQL += "   AND i.Price > 0 "
			bmADODB.vSQL += "   AND (i.RefKPType = 'NI' or i.ItemType = 'NI' )"
			rsA = goFC.Execute(vSQL)
			If Not rsA.EOF Then
				lvNIamt = ValFS(rsA("SumAmt") & "")
			End If
			pvNIamt = lvNIamt		'非消費項目金額
	
			' Uses the same formula as CalcDailySales, here for one POS machine's checks instead
			' of a shift.
			pvSalesAmt = lvCheckAmt - lvTaxAmt - lvNIamt + lvCashOut + lvPreAccAmt _
								+ lvDeductAmt
			CalcPOSSales = True
		End If

ExitProc:
		On Error Resume Next
		Exit Function
ErrProc:
		Call ErrorProc("CalcPOSSales")
		GoTo ExitProc
		Resume Next
	End Function


End Module
