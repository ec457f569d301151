' Exports one business day's records from many tables into a single text backup file.
' DailyTXNbackup opens one StreamWriter on the target file and builds one SELECT per table,
' filtered by the given date and sometimes by store. It passes each recordset that has rows to
' SaveDDTable, which appends a section to the shared writer: a tag line, a comma-separated line of
' field names, then one line per row with values quoted or formatted by data type. Sections follow
' the fixed order of the queries, and every query reuses the shared vSQL string. DBTableExists is
' separate: it checks whether a table can be queried on a given connection.
Option Compare Text
Option Explicit On

Imports ADODB

Partial Module bmBK3

    Public Function DailyTXNbackup(ByVal pvOPDate As String, ByVal pvTxnFile As String) As Boolean
        On Error GoTo ErrHandle

        Dim bContinue As Boolean
        Dim rs As FitsRS
        Dim xStr As String
        Dim xDate As String

        ' Append is False, so an existing file at pvTxnFile is overwritten, and Encoding.Default
        ' writes with the system's ANSI code page. The writer is created after On Error GoTo, so a
        ' failure to open the file goes to ErrHandle and the function returns False.
        Dim srw As New System.IO.StreamWriter(pvTxnFile, False, System.Text.Encoding.Default)


        bContinue = False

        ' xStr holds the tag line that SaveDDTable writes at the top of each section. The store ID
        ' and the requested date go into the SELECT as literal columns, so every exported row
        ' carries them even when the table has no such columns.
        xStr = "TABLECSV_M_CHECK"
        vSQL = "SELECT "
        vSQL = vSQL & QuotStr(gStoreID) & " as StoreID, "
        vSQL = vSQL & QuotStr(pvOPDate) & " as OPDate, "
        vSQL = vSQL & " UserID, CustTotal, "
        vSQL = vSQL & " OrderAmt, Service, Tax, Discount, "
        vSQL = vSQL & " CheckAmt, CashAmt, CardAmt, SignAmt, "
        vSQL = vSQL & " PPayAmt, OtherAmt, POSID, Remark,"
        vSQL = vSQL & " FileDate, UpdDate "
        vSQL = vSQL & " From M_CHECK"
        vSQL = vSQL & " WHERE OPDate = " & goFC.QuotDate(pvOPDate)
        rs = goFC.Execute(vSQL)

        ' Tables with no rows for the day get no section at all, not even a tag line.
        If rs.EOF = False Then
            SaveDDTable(xStr, rs, srw)
        End If

        xStr = "TABLECSV_OCHECK"
        vSQL = "SELECT "
        vSQL = vSQL & QuotStr(gStoreID) & " as StoreID, "
        vSQL = vSQL & QuotStr(pvOPDate) & " as OPDate, "
        vSQL = vSQL & " CheckDate, ShiftID,"
        vSQL = vSQL & " ShiftName, CheckNo, BillTime, OrderAmt,"
        vSQL = vSQL & " Service, Discount, Tax, CheckAmt,"
        vSQL = vSQL & " CashAmt, PayType, PayAmt1, PayAmt2, PayAmt3, PayAmt4, "
        vSQL = vSQL & " CustNo, VIPNo, CustTotal, "
        vSQL = vSQL & " CustCount01, CustCount02, CustCount03, CustCount04, "
        vSQL = vSQL & " ServID, UserID, POSID, DeductAmt, "
        vSQL = vSQL & " DelMark , Remark, FileDate, UpdDate "
        vSQL = vSQL & " From OCHECK"
        vSQL = vSQL & " WHERE OPDate = " & goFC.QuotDate(pvOPDate)
        vSQL = vSQL & " ORDER BY CheckNo"
        rs = goFC.Execute(vSQL)

        If rs.EOF = False Then
            SaveDDTable(xStr, rs, srw)
        End If

        xStr = "TABLECSV_ORDERH"
        vSQL = "SELECT "
        vSQL = vSQL & QuotStr(gStoreID) & " as StoreID, "
        vSQL = vSQL & QuotStr(pvOPDate) & " as OPDate, "
        vSQL = vSQL & " OrderPID, OrderDate, AreaNo, TblNo,"
        vSQL = vSQL & " TblName, TblSeq, OrderAmt, CheckNo,"
        vSQL = vSQL & " BillTime, CustTotal,"
        vSQL = vSQL & " CustCount01, CustCount02, CustCount03, CustCount04,"
        vSQL = vSQL & " ServID, UserID, Remark, POSID, "
        vSQL = vSQL & " FileDate, UpdDate "
        vSQL = vSQL & " From ORDERH"
        vSQL = vSQL & " WHERE OPDate = " & goFC.QuotDate(pvOPDate)
        vSQL = vSQL & " ORDER BY RNo"
        rs = goFC.Execute(vSQL)

        If rs.EOF = False Then
            SaveDDTable(xStr, rs, srw)
        End If

        xStr = "TABLECSV_ORDERI"
        vSQL = "SELECT "
        vSQL = vSQL & QuotStr(gStoreID) & " as StoreID, "
        vSQL = vSQL & QuotStr(pvOPDate) & " as OPDate, "
        vSQL = vSQL & " OrderDate, OrderPID, OrderTime,"
        vSQL = vSQL & " TblName, TblSeq, TypeNo,"
        vSQL = vSQL & " ListNo, ItemName, ItemType, Price,"
        vSQL = vSQL & " Qty, Amt, PriceType, PriceCap,"
        vSQL = vSQL & " KPort, POSID, DelMark, KPMark,"
        vSQL = vSQL & " Remark, RefCheckNo, OrderUserID, ItemCode, "
        vSQL = vSQL & " KSMark, ServType, RefKPType, "
        vSQL = vSQL & " FileDate, UpdDate"
        vSQL = vSQL & " From ORDERI"
        vSQL = vSQL & " WHERE OPDate = " & goFC.QuotDate(pvOPDate)
        vSQL = vSQL & " ORDER BY RNo"
        rs = goFC.Execute(vSQL)

        If rs.EOF = False Then
            SaveDDTable(xStr, rs, srw)
        End If

        xStr = "TABLECSV_INVOICE"
        vSQL = "SELECT "
        vSQL = vSQL & QuotStr(gStoreID) & " as StoreID, "
        vSQL = vSQL & QuotStr(pvOPDate) & " as OPDate, "
        vSQL = vSQL & " CheckNo, InvMonth, InvDate, InvType, "
        vSQL = vSQL & " InvNo, BNo, SCharge, "
        vSQL = vSQL & " InvAmt, DelMark, UserID, POSID,"
        vSQL = vSQL & " Remark, CardType, FileDate, UpdDate"
        vSQL = vSQL & " From INVOICE"
        vSQL = vSQL & " WHERE OPDate = " & goFC.QuotDate(pvOPDate)
        vSQL = vSQL & " ORDER BY RNo"
        rs = goFC.Execute(vSQL)

        If rs.EOF = False Then
            SaveDDTable(xStr, rs, srw)
        End If

        ' MATRPT, MATORDER, M_SLIP and PRODRPT have their own date columns (SCDate, OrderDate,
        ' SlipDate, ProdDate), so each filters on that column, and none adds a literal OPDate
        ' column.
        xStr = "TABLECSV_MATRPT"
        vSQL = "SELECT "
        vSQL = vSQL & QuotStr(gStoreID) & " as StoreID, "
        vSQL = vSQL & " SCDate, SCFlag, MatName, "
        vSQL = vSQL & " BBDate, BBQty, InQty, SInQty, SOutQty, ScrapQty,"
        vSQL = vSQL & " SaleQty, SCQty, Remark, AdjustQty, SOQty, "
        vSQL = vSQL & " FileDate, UpdDate"
        vSQL = vSQL & " FROM MATRPT"
        vSQL = vSQL & " WHERE SCDate = " & goFC.QuotDate(pvOPDate)
        vSQL = vSQL & " ORDER BY RNo"
        rs = goFC.Execute(vSQL)

        If rs.EOF = False Then
            SaveDDTable(xStr, rs, srw)
        End If

        xStr = "TABLECSV_MATORDER"
        vSQL = "SELECT "
        vSQL = vSQL & QuotStr(gStoreID) & " as StoreID, "
        vSQL = vSQL & " OrderDate, OrderNo, MatName, "
        vSQL = vSQL & " Qty, Remark, FileDate,"
        vSQL = vSQL & " UpdDate"
        vSQL = vSQL & " FROM MATORDER"
        vSQL = vSQL & " WHERE OrderDate = " & goFC.QuotDate(pvOPDate)
        vSQL = vSQL & " ORDER BY RNo"
        rs = goFC.Execute(vSQL)

        If rs.EOF = False Then
            SaveDDTable(xStr, rs, srw)
        End If

        xStr = "TABLECSV_M_SLIP"
        vSQL = "SELECT "
        vSQL = vSQL & QuotStr(gStoreID) & " as StoreID, "
        vSQL = vSQL & " SlipDate, SlipType, SlipNo, "
        vSQL = vSQL & " SlipItem, SlipCode, Amt, UserID, "
        vSQL = vSQL & " UPdUserID, Remark, FileDate, UpdDate "
        vSQL = vSQL & " From M_SLIP "
        vSQL = vSQL & " WHERE SlipDate = " & goFC.QuotDate(pvOPDate)
        vSQL = vSQL & " ORDER BY RNo "
        rs = goFC.Execute(vSQL)

        If rs.EOF = False Then
            SaveDDTable(xStr, rs, srw)
        End If

        xStr = "TABLECSV_PRODRPT"
        vSQL = "SELECT "
        vSQL = vSQL & QuotStr(gStoreID) & " as StoreID, "
        vSQL = vSQL & " ProdDate, ItemName, BBQty, Qty, "
        vSQL = vSQL & " InQty, OutQty, TQty, ODQty, "
        vSQL = vSQL & " GQty, SaleQty, PCQty, PCAmt, Remark, AdjustQty,"
        vSQL = vSQL & " Price, SaleAmt, FileDate, UpdDate"
        vSQL = vSQL & " FROM PRODRPT "
        vSQL = vSQL & " WHERE PRODDate = " & goFC.QuotDate(pvOPDate)
        vSQL = vSQL & " ORDER BY RNo"
        rs = goFC.Execute(vSQL)

        If rs.EOF = False Then
            SaveDDTable(xStr, rs, srw)
        End If

        xStr = "TABLECSV_MATIO"
        vSQL = "SELECT "
        vSQL = vSQL & QuotStr(gStoreID) & " as StoreID, "
        vSQL = vSQL & " OPDate, MatIONo, MatNo, "
        vSQL = vSQL & " MatType,MatUnit,MatPrice, MatName, InQty, SInQty, SOutQty, "
        vSQL = vSQL & " ScrapQty, Remark, FileDate, UpdDate "
        vSQL = vSQL & " FROM MATIO "
        vSQL = vSQL & " WHERE OPDate = " & goFC.QuotDate(pvOPDate)
        vSQL = vSQL & " ORDER BY RNo"
        rs = goFC.Execute(vSQL)

        If rs.EOF = False Then
            SaveDDTable(xStr, rs, srw)
        End If

        xStr = "TABLECSV_PRODI"
        vSQL = "SELECT "
        vSQL = vSQL & QuotStr(gStoreID) & " as StoreID, "
        vSQL = vSQL & " OPDate, ProdID, ProdTime, "
        vSQL = vSQL & "   ListNo, ItemName, TypeNo, ItemCode,"
        vSQL = vSQL & "   ItemType, Price, Qty, Amt, "
        vSQL = vSQL & "   PriceType, PriceCap, Remark, POSID,"
        vSQL = vSQL & "   FileDate, UpdDate "
        vSQL = vSQL & " FROM PRODI "
        vSQL = vSQL & " WHERE OPDate = " & goFC.QuotDate(pvOPDate)
        vSQL = vSQL & " ORDER BY RNo"
        rs = goFC.Execute(vSQL)

        If rs.EOF = False Then
            SaveDDTable(xStr, rs, srw)
        End If

        ' Unlike the other queries, this one selects RNo as its first column. SaveDDTable drops a
        ' leading RNo, so the VCardLog section starts at TxnDept. It has no ORDER BY, so its row
        ' order is whatever the database returns.
        xStr = "TABLECSV_VCardLog"
        vSQL = "Select RNo , TxnDept , TxnType , CardNo , "
        vSQL = vSQL & "TxnDate , TxnAmt , TxnPoint , RefCheckNo , "
        vSQL = vSQL & "POSID , UserID , Remark , FileDate "
        vSQL = vSQL & "From VCardLog "
        vSQL = vSQL & " WHERE TxnDate = " & goFC.QuotDate(pvOPDate)
        rs = goFC.Execute(vSQL)

        If rs.EOF = False Then
            SaveDDTable(xStr, rs, srw)
        End If

        ' From here on a failing statement is skipped instead of ending the backup, and the
        ' function still reaches bContinue = True. Any error before this point would already have
        ' gone to ErrHandle, so none is pending for the first Err.Number check below.
        On Error Resume Next

        ' This section picks up tickets of this store whose valid date is the business day and
        ' whose Remark is 'X'. The next section picks up tickets issued on that day.
        xStr = "TABLECSV_TK_H_X"
        vSQL = "Select CSNO ,TKBatch, TKType, StoreID , "
        vSQL = vSQL & "TKDateS, TKValidDate, FileDate, UpdDate "
        vSQL = vSQL & "From TK_H "
        vSQL = vSQL & " WHERE TKValidDate = " & goFC.QuotDate(pvOPDate)
        vSQL = vSQL & "   and StoreID = " & QuotStr(gStoreID)
        vSQL = vSQL & "   and Remark = 'X' "
        rs = goFC.Execute(vSQL)

        ' A section is written only when the query returned rows and raised no error. Err.Clear
        ' before each later Execute makes Err.Number reflect only that query.
        If Not rs.EOF And Err.Number = 0 Then
            SaveDDTable(xStr, rs, srw)
        End If

        xStr = "TABLECSV_TK_H"
        vSQL = "Select CSNO ,TKBatch, TKType, TKDscp, TKNoB, TKNoE, TKDateS, StoreID , "
        vSQL = vSQL & "TKValidDate,TKCount, TKPrice, TKAmt, TKCust, "
        vSQL = vSQL & "TEL1 ,TEL2, Mobile, Zip, ADDR1,ADDR2 , Remark,"
        vSQL = vSQL & "FileDate, UpdDate "
        vSQL = vSQL & "From TK_H "
        vSQL = vSQL & " WHERE TKDateS = " & goFC.QuotDate(pvOPDate)
        vSQL = vSQL & "   and StoreID = " & QuotStr(gStoreID)
        Err.Clear()
        rs = goFC.Execute(vSQL)

        If Not rs.EOF And Err.Number = 0 Then
            SaveDDTable(xStr, rs, srw)
        End If

        xStr = "TABLECSV_TK_I"
        vSQL = "Select TKNo ,CSNO ,TKBatch, TKType,TKDateS, StoreID, "
        vSQL = vSQL & "TKDateU,UStoreID, TKPrice,CheckNo, DelMark,"
        vSQL = vSQL & "TKDateE, EStoreID,TKRemark "
        vSQL = vSQL & "From TK_I "
        ' TK_I rows qualify either when issued at this store on the day (TKDateS, StoreID) or when
        ' used at this store on the day (TKDateU, UStoreID). The parentheses keep the two pairs
        ' separate around the OR.
        vSQL = vSQL & " WHERE ( TKDateS = " & goFC.QuotDate(pvOPDate)
        vSQL = vSQL & "   and StoreID = " & QuotStr(gStoreID) & ")"
        vSQL = vSQL & "  or ( TKDateU = " & goFC.QuotDate(pvOPDate)
        vSQL = vSQL & "   and UStoreID = " & QuotStr(gStoreID) & ")"
        Err.Clear()
        rs = goFC.Execute(vSQL)

        If Not rs.EOF And Err.Number = 0 Then
            SaveDDTable(xStr, rs, srw)
        End If

        ' These optional tables are exported only where they exist. If both card-log tables are
        ' present, both get their own sections.
        If goFC.TableExists("UCardLog2") = True Then
            xStr = "TABLECSV_UCardLog2"
            vSQL = " SELECT StoreID, OPDate, TxnType,"
            vSQL = vSQL & " CardID, DeviceID, TxnSeq, TxnAmt,"
            vSQL = vSQL & " BalanceAmt, TxnDateTime, RefNo, LogData,"
            vSQL = vSQL & " POSID, UserID, Remark, FileDate, AddAmtLog"
            vSQL = vSQL & " From UCardLog2"
            vSQL = vSQL & " WHERE OPDate = " & goFC.QuotDate(pvOPDate)
            vSQL = vSQL & " ORDER BY RNo"
            Err.Clear()
            rs = goFC.Execute(vSQL)

            If Not rs.EOF And Err.Number = 0 Then
                SaveDDTable(xStr, rs, srw)
            End If
        End If

        If goFC.TableExists("UCardLog") Then
            xStr = "TABLECSV_UCardLog"
            vSQL = " SELECT StoreID, OPDate, TxnType,"
            vSQL = vSQL & " CardID, DeviceID, TxnSeq, TxnAmt,"
            vSQL = vSQL & " BalanceAmt, TxnDateTime, RefNo, LogData,"
            vSQL = vSQL & " POSID, UserID, Remark, FileDate, AddAmtLog"
            vSQL = vSQL & " From UCardLog"
            vSQL = vSQL & " WHERE OPDate = " & goFC.QuotDate(pvOPDate)
            vSQL = vSQL & " ORDER BY RNo"
            Err.Clear()
            rs = goFC.Execute(vSQL)

            If Not rs.EOF And Err.Number = 0 Then
                SaveDDTable(xStr, rs, srw)
            End If
        End If

        If goFC.TableExists("VIPPointI") Then
            xStr = "TABLECSV_VIPPointI"
            vSQL = "SELECT "
            vSQL = vSQL & " vipno, vipname, itemtype, "
            vSQL = vSQL & "   transdate, point, "
            ' The store ID is written into the Remark column of the export in place of the table's
            ' own Remark.
            vSQL = vSQL & QuotStr(gStoreID) & " as Remark, "
            vSQL = vSQL & "   FileDate, UpdDate "
            vSQL = vSQL & " FROM VIPPointI "
            vSQL = vSQL & " WHERE TransDate = " & goFC.QuotDate(pvOPDate)
            vSQL = vSQL & " ORDER BY RNo"
            rs = goFC.Execute(vSQL)

            If rs.EOF = False Then
                SaveDDTable(xStr, rs, srw)
            End If
        End If

        If goFC.TableExists("OSHIFT") Then
            xStr = "TABLECSV_OSHIFT"
            vSQL = "SELECT "
            vSQL = vSQL & " StoreID, OPDate, ShiftID, ShiftName, "
            vSQL = vSQL & "   UserID, TimeB, TimeE, InvNoB,"
            vSQL = vSQL & "   InvNoE, U_CashAmt, U_CardAmt, U_CardTxnCount,"
            vSQL = vSQL & "   U_T100, U_T200, U_T210, U_S01,"
            vSQL = vSQL & "   U_S02, U_S03, U_F100, U_F50,"
            vSQL = vSQL & "   U_AddCashAmt, U_AddCardAmt, U_AddCount, U_TxnAmt,"
            vSQL = vSQL & "   U_TxnCount, InvAmt, InvCount, InvDelCount,"
            vSQL = vSQL & "   UCardAmt, CheckAmt, CashAmt, PayAmt1,"
            vSQL = vSQL & "   PayAmt2, PayAmt3, PayAmt4, T100,"
            vSQL = vSQL & "   T200, T210, S01, S02,"
            vSQL = vSQL & "   S03, F100, F50, ShiftCash,"
            vSQL = vSQL & "   ExpCash, SendCash, Reward, InvItemQty,"
            vSQL = vSQL & "   InvDelItemQty, CustTotal, CustPrice, PayType2Count,"
            vSQL = vSQL & "   ServiceCount, ServiceAmt, Discount, DiscountAmt,"
            vSQL = vSQL & "   SaveAnt, PayType1Count, TAX, InvDelAmt,"
            vSQL = vSQL & "   POSID, Remark, "
            vSQL = vSQL & "   FileDate, UpdDate"
            vSQL = vSQL & " From OSHIFT"
            vSQL = vSQL & " WHERE OPDate = " & goFC.QuotDate(pvOPDate)
            vSQL = vSQL & " ORDER BY RNo"
            rs = goFC.Execute(vSQL)

            If rs.EOF = False Then
                SaveDDTable(xStr, rs, srw)
            End If
        End If

        ' The InvE2DD parameter chooses the InvE export. "S" exports only lines with ListNo below
        ' 1. "Y" exports every line. Any other value, or a parameter that cannot be read, exports
        ' nothing. xDate is borrowed here and reused below.
        xDate = "" : If goFC.GetParamValue("InvE2DD", xDate) = False Then xDate = ""
        If xDate = "S" Then

            xStr = "TABLECSV_InvE"
            vSQL = "SELECT "
            vSQL = vSQL & " OPDate, InvNo, ListNo,"
            vSQL = vSQL & "   LineType, LineText, Remark,"
            vSQL = vSQL & "   POSID , StoreID, FileDate"
            vSQL = vSQL & " From InvE"
            ' OPDate is compared with QuotStr here, not goFC.QuotDate as in the other tables, so
            ' the match depends on how pvOPDate's text compares with the stored value.
            vSQL = vSQL & " WHERE OPDate = " & QuotStr(pvOPDate)
            vSQL = vSQL & "   And ListNo < 1 "
            vSQL = vSQL & "   ORDER BY RNo"
            rs = goFC.Execute(vSQL)
            If rs.EOF = False Then
                SaveDDTable(xStr, rs, srw)
            End If
        ElseIf xDate = "Y" Then
            xStr = "TABLECSV_InvE"
            vSQL = "SELECT "
            vSQL = vSQL & " OPDate, InvNo, ListNo,"
            vSQL = vSQL & "   LineType, LineText, Remark,"
            vSQL = vSQL & "   POSID , StoreID, FileDate"
            vSQL = vSQL & " From InvE"
            vSQL = vSQL & " WHERE OPDate = " & QuotStr(pvOPDate)
            vSQL = vSQL & "   ORDER BY RNo"
            rs = goFC.Execute(vSQL)
            If rs.EOF = False Then
                SaveDDTable(xStr, rs, srw)
            End If
        End If

        ' The log table is matched by ActionID, not by a date column: the business day is
        ' formatted as yyyyMMdd and compared as a string.
        xDate = FormatFS(pvOPDate, "yyyyMMdd")

        xStr = "TABLECSV_xxAPLog"
        vSQL = "SELECT "
        vSQL = vSQL & "  UserID, LoginWS, ProgID, "
        vSQL = vSQL & "  ActionID, LogMsg, Remark, "
        vSQL = vSQL & "   FileDate "
        vSQL = vSQL & " FROM xxAPLog "
        vSQL = vSQL & " WHERE ActionID = " & QuotStr(xDate)
        vSQL = vSQL & " ORDER BY RNo"
        rs = goFC.Execute(vSQL)
        If rs.EOF = False Then
            SaveDDTable(xStr, rs, srw)
        End If

        ' This is reached whenever the code above finished without sending an error to ErrHandle.
        ' Failures after the switch to Resume Next do not change it.
        bContinue = True

EXITSUB:
        On Error Resume Next
        ' Closing flushes the buffered text to disk. Resume Next keeps a writer that was never
        ' created from raising again here.
        srw.Close()

        Return bContinue

ErrHandle:
        ' After logging, control returns to EXITSUB so the file is still closed. The Resume Next
        ' and Return after the GoTo never run.
        ErrorProc("bmBK3_DailyTXNbackup")
        GoTo EXITSUB
        Resume Next
        Return bContinue
    End Function

    ''' <summary>
    ''' This returns True only when a query against the table succeeds on the given connection. A
    ''' missing or closed connection, a null result, or a failing query all give False. The table
    ''' name is placed into the SQL text unchanged.
    ''' </summary>
    Public Function DBTableExists(ByVal pCnt As FitsConnection, _
                                  ByVal pvTableName As String) As Boolean
        On Error GoTo ErrHandle
        Dim bContinue As Boolean
        Dim rs As FitsRS

        bContinue = False

        If pCnt Is Nothing Then Exit Function
        If pCnt.IsOpen = False Then Exit Function

        ' The condition 1 <> 1 is never true, so the table is probed without counting any rows. A
        ' table that does not exist makes Execute fail, and the error path returns False.
        vSQL = "Select count(*) from " & pvTableName
        vSQL = vSQL & " Where 1 <> 1 "

        rs = pCnt.Execute(vSQL)
        If rs Is Nothing Then Exit Function

        bContinue = True

EXITSUB:
        On Error Resume Next

        Return bContinue

ErrHandle:
        ' This logs through ErrorSave rather than ErrorProc and then returns bContinue, which is
        ' still False.
        ErrorSave("fdBK3_DBTableExists", "")
        GoTo EXITSUB
        Resume Next
        Return bContinue
    End Function

    ''' <summary>
    ''' This appends one section to psw and leaves pRST positioned at EOF, so a caller cannot reread
    ''' the recordset without moving it back. It returns False without writing anything when pRST is
    ''' Nothing. Errors are handled here and do not reach DailyTXNbackup's handler, and
    ''' DailyTXNbackup does not check this result.
    ''' </summary>
    Public Function SaveDDTable(ByVal psFileHeader As String, ByVal pRST As FitsRS, ByVal psw As System.IO.StreamWriter) As Boolean
        On Error GoTo ErrHandle
        Dim bContinue As Boolean
        Dim xStr As String
        Dim iCT As Integer
        Dim iBeginIdx As Integer
        Dim sv As String
        Dim iType As FitsDataType
        Dim iRow As Integer
        Dim xRow As String

        bContinue = False

        If pRST Is Nothing Then
            Exit Function
        End If

        ' The tag line is written even for an empty recordset. In that case the section has no
        ' field-name line, because control jumps straight to LastLine.
        psw.WriteLine(psFileHeader)

        If pRST.EOF = True Then
            GoTo LastLine
        End If

        ' Assigning Nothing to an Integer gives 0.
        iCT = Nothing
        iRow = Nothing
        xRow = ""
        ' A leading RNo column is left out of both the name line and the data lines. For example,
        ' the VCardLog query returns RNo, TxnDept, TxnType, …, so iBeginIdx is 1 and the name line
        ' begins "TxnDept,TxnType". An RNo column in any other position is kept.
        If UCase(pRST.FieldName(0)) = "RNO" Then
            iBeginIdx = 1
        Else
            iBeginIdx = 0
        End If
        ' Names are joined with commas and no trailing comma. The loop starts at iBeginIdx so the
        ' first field written has no leading comma.
        For iCT = iBeginIdx To pRST.FieldCount - 1
            If iCT = iBeginIdx Then
                xRow = pRST.FieldName(iCT) & ""
            Else
                xRow = xRow & "," & pRST.FieldName(iCT) & ""
            End If
        Next

        psw.WriteLine(xRow)

        Do While pRST.EOF = False
            iRow = iRow + 1

            For iCT = iBeginIdx To pRST.FieldCount - 1
                ' Appending "" turns a null field into an empty string before it is formatted by
                ' type.
                xStr = pRST(iCT) & ""
                iType = pRST.DataType(iCT)
                sv = pRST.FieldName(iCT)

                Select Case iType
                    Case FitsDataType.Text

                        xStr = QuotStr(xStr)
                    ' Numeric values are written without quotes, as the text ValFS returns.
                    Case FitsDataType.Numeric

                        xStr = ValFS(xStr)
                    Case FitsDataType.DateTime
                        ' An empty date is written as the bare word NULL without quotes. A text
                        ' field that is empty is still written as QuotStr of an empty string.
                        If xStr = "" Then
                            xStr = "NULL"
                        Else
                            Select Case UCase(sv)
                                ' FileDate and UpdDate keep the time of day, using the gCalendar
                                ' date pattern followed by HH:mm:ss. Every other date column is
                                ' written with the gCalendar pattern alone.
                                Case "FILEDATE", "UPDDATE"
                                    xStr = QuotStr(FormatFS(xStr, gCalendar & " HH:mm:ss"))
                                Case Else
                                    xStr = QuotStr(FormatFS(xStr, gCalendar))
                            End Select
                        End If

                    ' Any type other than numeric or date/time is quoted the same way as text.
                    Case Else
                        xStr = QuotStr(xStr)

                End Select
                ' Row values are joined the same way as the names, so each data line has as many
                ' comma-separated values as the name line has names.
                If iCT = iBeginIdx Then
                    xRow = xStr & ""
                Else
                    xRow = xRow & "," & xStr & ""
                End If
            Next
            psw.WriteLine(xRow)
            ' Moving to the next row after writing the line is what ends the loop at EOF. Without
            ' it the same row would be written forever.
            pRST.MoveNext()
        Loop

LastLine:
        ' Both an empty recordset and a full pass through all rows reach this point and return
        ' True.
        bContinue = True

EXITSUB:
        On Error Resume Next

        Return bContinue

ErrHandle:
        ' Lines already written before the error stay in the file, so a section can end partway
        ' through its rows while the function returns False.
        ErrorProc("bmBK3_SaveDDTable")
        GoTo EXITSUB
        Resume Next
        Return bContinue
    End Function

End Module
