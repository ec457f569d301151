' Deletes all rows for one business date from a fixed set of transaction tables: orders, invoices,
' checks, slips, material records, card logs, VIP points, tickets and an application log. Each
' DELETE is built by string concatenation into vSQL and run through goFC.Execute, which returns
' the affected row count in vRecAffected. An error in the first group jumps to ErrorProc and
' leaves the result False. From the ticket tables onward, errors are skipped and the function
' still returns True.
Option Compare Text

Partial Module bmBK3

    ''' <summary>
    ''' pvTxnDate is untyped; if IsDate rejects it, the function returns False before any table is
    ''' touched.
    ''' </summary>
    Public Function ClearTxnData(pvTxnDate)

        On Error GoTo ClearTxnData_ERR

        ClearTxnData = False

        Dim OPDate, TableName

        If Not IsDate(pvTxnDate) Then
            Exit Function
        Else
            OPDate = pvTxnDate
        End If

        ' Each table is filtered on its own date column, so the WHERE column changes per block
        ' (OPDate, SlipDate, SCDate, OrderDate, TxnDate, TransDate), while the value is always
        ' OPDate quoted by goFC.QuotDate.
        TableName = "M_CHECK"
        vSQL = "DELETE FROM " & TableName
        vSQL = vSQL & " WHERE OPDate = " & goFC.QuotDate(OPDate)
        goFC.Execute(vSQL, vRecAffected)

        TableName = "ORDERI"
        vSQL = "DELETE FROM " & TableName
        vSQL = vSQL & " WHERE OPDate = " & goFC.QuotDate(OPDate)
        goFC.Execute(vSQL, vRecAffected)

        TableName = "ORDERH"
        vSQL = "DELETE FROM " & TableName
        vSQL = vSQL & " WHERE OPDate = " & goFC.QuotDate(OPDate)
        goFC.Execute(vSQL, vRecAffected)
        '   Invoice
        TableName = "INVOICE"
        vSQL = "DELETE FROM " & TableName
        vSQL = vSQL & " WHERE OPDate = " & goFC.QuotDate(OPDate)
        goFC.Execute(vSQL, vRecAffected)

        TableName = "OCHECK"
        vSQL = "DELETE FROM " & TableName
        vSQL = vSQL & " WHERE OPDate = " & goFC.QuotDate(OPDate)
        goFC.Execute(vSQL, vRecAffected)

        TableName = "M_SLIP"
        vSQL = "DELETE FROM " & TableName
        vSQL = vSQL & " WHERE SlipDate = " & goFC.QuotDate(OPDate)
        goFC.Execute(vSQL, vRecAffected)

        TableName = "MATRPT"
        vSQL = "DELETE FROM " & TableName
        vSQL = vSQL & " WHERE SCDate = " & goFC.QuotDate(OPDate)
        goFC.Execute(vSQL, vRecAffected)

        TableName = "MATORDER"
        vSQL = "DELETE FROM " & TableName
        vSQL = vSQL & " WHERE OrderDate = " & goFC.QuotDate(OPDate)
        goFC.Execute(vSQL, vRecAffected)

        TableName = "MATIO"
        vSQL = "DELETE FROM " & TableName
        vSQL = vSQL & " WHERE OPDate = " & goFC.QuotDate(OPDate)
        goFC.Execute(vSQL, vRecAffected)

        TableName = "VCardLog"
        vSQL = "DELETE FROM " & TableName
        vSQL = vSQL & " WHERE TxnDate = " & goFC.QuotDate(OPDate)

        goFC.Execute(vSQL, vRecAffected)

        TableName = "VIPPointI"
        vSQL = "DELETE FROM " & TableName
        vSQL = vSQL & " WHERE TransDate = " & goFC.QuotDate(OPDate)
        goFC.Execute(vSQL, vRecAffected)

        ' After this point a failing statement is skipped rather than handled, so later deletes
        ' still run and the function can return True even if one of them failed.
        On Error Resume Next

        ' Ticket headers are limited to the current store in gStoreID as well as the date.
        TableName = "TK_H"
        vSQL = "DELETE FROM " & TableName
        vSQL = vSQL & " WHERE TKDateS = " & goFC.QuotDate(OPDate)
        vSQL = vSQL & "   and StoreID = " & QuotStr(gStoreID, False)
        goFC.Execute(vSQL, vRecAffected)
        ' When nothing was deleted, the full SQL text is logged for checking; otherwise only the
        ' row count is logged.
        If vRecAffected <= 0 Then
            WriteLog("TK_H SQL:" & vSQL)
        Else
            WriteLog("TK_H del:" & vRecAffected)
        End If

        ' A TK_I row is deleted if either date/store pair matches: TKDateS with StoreID, or
        ' TKDateU with UStoreID.
        TableName = "TK_I"
        vSQL = "DELETE FROM " & TableName
        vSQL = vSQL & " WHERE ( TKDateS = " & goFC.QuotDate(OPDate)
        vSQL = vSQL & "   and StoreID = " & QuotStr(gStoreID, False) & ")"
        vSQL = vSQL & "  or ( TKDateU = " & goFC.QuotDate(OPDate)
        vSQL = vSQL & "   and UStoreID = " & QuotStr(gStoreID, False) & ")"
        goFC.Execute(vSQL, vRecAffected)
        If vRecAffected <= 0 Then
            WriteLog("TK_I SQL:" & vSQL)
        Else
            WriteLog("TK_I del:" & vRecAffected)
        End If

        TableName = "UCardLog"
        vSQL = "DELETE FROM " & TableName
        vSQL = vSQL & " WHERE OPDate = " & goFC.QuotDate(OPDate)
        goFC.Execute(vSQL, vRecAffected)

        ' UCardLog2 is cleared only when DBTableExists finds it.
        If DBTableExists(goFC, "UCardLog2") Then
            TableName = "UCardLog2"
            vSQL = "DELETE FROM " & TableName
            vSQL = vSQL & " WHERE OPDate = " & goFC.QuotDate(OPDate)
            goFC.Execute(vSQL, vRecAffected)
        End If

        TableName = "xxAPLog"
        Dim ActionID As String
        ' Log rows are keyed by an ActionID string, built from the date by FormatFS with this
        ' pattern, rather than by a date column.
        ActionID = FormatFS(OPDate, "yyyyMMDD")
        vSQL = "DELETE FROM " & TableName
        vSQL = vSQL & " WHERE ActionID = " & QuotStr(ActionID, False)

        goFC.Execute(vSQL, vRecAffected)

        ClearTxnData = True

ClearTxnData_EXIT:
        On Error Resume Next
        Exit Function

ClearTxnData_ERR:
        ' After the error is reported, Resume jumps to the exit label, so ClearTxnData keeps its
        ' initial False.
        ErrorProc("fdBK3_ClearTxnData")
        Resume ClearTxnData_EXIT
        Resume Next
    End Function


End Module
