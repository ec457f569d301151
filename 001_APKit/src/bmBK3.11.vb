' Voids a bill by its number. It reads the OCHECK row and keeps its amounts as a pipe-separated
' note, then zeroes the amounts on OCHECK, on each ORDERH row linked by CheckNo, and on the ORDERI
' and VCARDLOG rows linked by RefCheckNo. For every table the backup text is written before the
' amounts are zeroed, because the zeroing would erase the values being kept. A bill whose Remark
' already starts with the void prefix is left unchanged and the function returns False. Option
' Compare Text makes that prefix check a text comparison.
Option Compare Text

Imports ADODB

Partial Module bmBK3


    Function CheckVoid(ByVal psCheckNo As String) As Boolean
        On Error GoTo ErrHandler
        Dim vlRows As Integer
        Dim rs As FitsRS
        Dim lvCheckNo As String, lvNote As String
        Dim lvAmt, lvTabNo
        Dim llTemp As Object
        Dim lvFlag As String = ""
        ' False stays the result on the early exit and on every error path; only the last step
        ' sets True.
        CheckVoid = False
        lvCheckNo = psCheckNo
        lvNote = _T("作廢", "")
        vSQL = "Select * From OCHECK "
        vSQL += " WHERE CheckNo = " & QuotStr(lvCheckNo, False)
        rs = goFC.Execute(vSQL, 0)
        If Not rs.EOF Then
            ' The note keeps a fixed position for each field. For example, OrderAmt 100, Tax 5,
            ' CheckAmt 105, CashAmt 105 and every other amount 0 gives the prefix followed by
            ' "100|||5|105||105|||||0".
            lvNote = lvNote _
                        & rs("OrderAmt") & "|"
            ' Val gives 0 for a null or non-numeric value, so such a field leaves an empty slot,
            ' the same as a zero.
            If Val(rs("Service") & "") = 0 Then
                lvNote += "|"
            Else
                lvNote = lvNote _
                            & rs("Service") & "|"
            End If
            If Val(rs("Discount") & "") = 0 Then
                lvNote += "|"
            Else
                lvNote = lvNote _
                            & rs("Discount") & "|"
            End If
            If Val(rs("Tax") & "") = 0 Then
                lvNote += "|"
            Else
                lvNote = lvNote _
                            & rs("Tax") & "|"
            End If
            lvNote = lvNote _
                        & rs("CheckAmt") & "|"
            If Val(rs("CustTotal") & "") = 0 Then
                lvNote += "|"
            Else
                lvNote = lvNote _
                            & rs("CustTotal") & "|"
            End If
            If Val(rs("CashAmt") & "") = 0 Then
                lvNote += "|"
            Else
                lvNote = lvNote _
                            & rs("CashAmt") & "|"
            End If
            If Val(rs("PayAmt1") & "") = 0 Then
                lvNote += "|"
            Else
                lvNote = lvNote _
                            & rs("PayAmt1") & "|"
            End If
            If Val(rs("PayAmt2") & "") = 0 Then
                lvNote += "|"
            Else
                lvNote = lvNote _
                            & rs("PayAmt2") & "|"
            End If
            If Val(rs("PayAmt3") & "") = 0 Then
                lvNote += "|"
            Else
                lvNote = lvNote _
                            & rs("PayAmt3") & "|"
            End If
            If Val(rs("PayAmt4") & "") = 0 Then
                lvNote += "|"
            Else
                lvNote = lvNote _
                            & rs("PayAmt4") & "|"
            End If
            If Val(rs("DeductAmt") & "") = 0 Then
                lvNote += "|"
            Else
                lvNote = lvNote _
                            & rs("DeductAmt") & "|"
            End If
            ' MiscAmt closes the note without a trailing separator and is written even when it is
            ' zero.
            lvNote = lvNote _
                        & rs("MiscAmt")

            ' The old Remark is held in lvFlag and later written to StoreID, so the prior remark
            ' survives while Remark receives the amount note.
            lvFlag = rs("Remark") & ""
            If Left(lvFlag, Len(_T("作廢", ""))) = _T("作廢", "") Then
                vMsg = _T("本筆帳單已作廢, 不需重覆作業", "")
                WriteAPLog(App.EXEName, _T("帳單作廢", ""), lvCheckNo & vMsg, Nothing)
                Exit Function
            End If


        End If

        ' Remark is cut to 40 characters and StoreID to 12 before writing. When no OCHECK row was
        ' found, lvNote is only the void prefix and lvFlag is empty.
        If Len(lvNote) > 40 Then
            vMsg = _T("備份欄位過長!!", "")
            lvNote = Left(lvNote, 40)
            WriteAPLog(App.EXEName, _T("帳單作廢", ""), _T("備份欄位過長", "") & "(" & lvNote & "), " & _T("已縮小為40碼", "") & lvCheckNo, Nothing)
        End If

        If Len(lvFlag) > 12 Then
            WriteAPLog(App.EXEName, _T("帳單作廢", ""), _T("備份欄位過長", "") & "(" & lvFlag & "), " & _T("已縮小為12碼", "") & lvCheckNo, Nothing)
            lvFlag = Left(lvFlag, 12)
        End If
        ' DelMark 'X' and the zeroed amounts mark the bill as void; after this the amounts exist
        ' only in the Remark note built above.
        vSQL = "UPDATE OCHECK SET DelMark = 'X' "
        vSQL += " , OrderAmt = 0, Service = 0, Discount = 0, Tax = 0  "
        vSQL += " , CheckAmt = 0, CustTotal = 0 , CashAmt = 0"
        vSQL += " , PayAmt1 = 0, PayAmt2 = 0, PayAmt3 = 0, PayAmt4 = 0 "
        vSQL += " , DeductAmt = 0 , MiscAmt = 0 "
        vSQL += " , StoreID = " & QuotStr(lvFlag, False)
        vSQL += " , Remark = " & QuotStr(lvNote, False)
        vSQL += " , UserID = " & QuotStr(gUserID, False)
        vSQL += " , UpdDate = " & goFC.GetDateString
        vSQL += " WHERE CheckNo = " & QuotStr(lvCheckNo, False)
        goFC.Execute(vSQL, vlRows)
        ' A row count below one is logged but does not stop the function, so the linked order,
        ' item and card rows are still processed.
        If vlRows < 1 Then
            vMsg = _T("修改帳單記錄錯誤", "") & ":" & lvCheckNo
            WriteAPLog(App.EXEName, _T("帳單作廢", ""), vMsg, Nothing)
        Else
            WriteAPLog(App.EXEName, _T("帳單作廢", ""), lvCheckNo, Nothing)
        End If

        '*****  記錄有關訂單序號的內容於主檔上
        lvNote = _T("作廢", "") & ":"
        vSQL = "Select * From ORDERH "
        vSQL += " WHERE CheckNo = " & QuotStr(lvCheckNo, False)
        rs = goFC.Execute(vSQL, 0)
        ' Each order header on this bill gets its own note of OrderAmt|CustTotal|old Remark, cut
        ' to 40 characters, before its amount and customer counts are zeroed. Rows are matched by
        ' RNo, which passes through Val and is placed unquoted.
        Do While Not rs.EOF
            llTemp = Val(rs("RNo") & "")
            lvTabNo = rs("OrderPID") & ""
            lvAmt = rs("OrderAmt") & ""
            lvNote = _T("作廢", "") & ":" _
                        & rs("OrderAmt") & "|" _
                        & rs("CustTotal") & "|" _
                        & rs("Remark")
            If Len(lvNote) > 40 Then
                vMsg = _T("備份欄位過長", "") & "!!"
                lvNote = Left(lvNote, 40)
                WriteAPLog(App.EXEName, _T("點單作廢", ""), _T("備份欄位過長", "") & "(" & lvNote & "), " & _T("已縮小為40碼", "") & lvCheckNo, Nothing)
            End If
            vSQL = "UPDATE ORDERH SET OrderAmt = 0, CustTotal = 0"
            vSQL += " , CustCount01 = 0, CustCount02 = 0, CustCount03 = 0, CustCount04 = 0 "
            vSQL += " , Remark = " & QuotStr(lvNote, False)
            vSQL += " , UserID = " & QuotStr(gUserID, False)
            vSQL += " , UpdDate = " & gGetDate
            vSQL += " WHERE RNo = " & llTemp
            goFC.Execute(vSQL, 0)

            WriteAPLog(App.EXEName, _T("點單作廢", ""), _T("點單桌次", "") & ":" & lvTabNo, Nothing)
            rs.MoveNext()
        Loop

        ' From here on, failed ORDERI or VCARDLOG updates also reach ErrHandler, and the
        ' function returns False.
        On Error GoTo ErrHandler
        '****  記錄有關此計價自計價的扣減部份
        Select Case gvCustApp
            ' For the DRADAVEX setting, item remarks are left as they are. Otherwise, remarks
            ' longer than 24 characters are emptied first, so the prefix added next starts from an
            ' empty remark.
            Case "DRADAVEX"
                ' 不改品名
            Case Else
                vSQL = "UPDATE ORDERI SET Remark = '' "
                vSQL += " , UpdDate = " & gGetDate
                vSQL += " WHERE RefCheckNo = " & QuotStr(lvCheckNo, False)
                vSQL += "   And Len(remark) > 24 "
                WriteLog(vSQL)
                goFC.Execute(vSQL, 0)
        End Select

        ' Access needs CStr to turn Qty and amt into text for concatenation; other databases use
        ' CAST to Varchar. The new remark is the void prefix, Qty, amt, then the old remark.
        If goFC.Dscp = DBType.Access Then
            vSQL = "UPDATE ORDERI SET Remark = " & QuotStr(_T("作廢", "") & ":", False) & " + CStr(Qty) + '|' + CStr(amt) + '|' + Remark "
            vSQL += " , UpdDate = " & gGetDate
            vSQL += " WHERE RefCheckNo = " & QuotStr(lvCheckNo, False)
        Else
            vSQL = "UPDATE ORDERI SET Remark = " & QuotStr(_T("作廢", "") & ":", False) & " + CAST(Qty as Varchar) + '|' + CAST(amt as varchar) + '|' + Remark "
            vSQL += " , UpdDate = " & gGetDate
            vSQL += " WHERE RefCheckNo = " & QuotStr(lvCheckNo, False)
        End If
        goFC.Execute(vSQL, 0)
        ' This must run after the remark update above, which has already copied Qty and amt into
        ' Remark.
        vSQL = "UPDATE ORDERI SET  Amt = 0 , Qty = 0 "
        vSQL += " WHERE RefCheckNo = " & QuotStr(lvCheckNo, False)
        goFC.Execute(vSQL, 0)


        ' Card transactions follow the same two steps: TxnAmt and TxnPoint are copied into Remark,
        ' then zeroed.
        If goFC.Dscp = DBType.Access Then
            vSQL = "UPDATE VCARDLOG SET Remark = '" & _T("作廢", "") & ":' + CStr(TxnAmt) + '|' + CStr(TxnPoint) + '|' + Remark "
            vSQL += " WHERE RefCheckNo = " & QuotStr(lvCheckNo, False)
        Else
            vSQL = "UPDATE VCARDLOG SET Remark = '" & _T("作廢", "") & ":' + CAST(TxnAmt as Varchar) + '|' + CAST(TxnPoint as varchar) + '|' + Remark "
            vSQL += " WHERE RefCheckNo = " & QuotStr(lvCheckNo, False)
        End If
        goFC.Execute(vSQL, 0)
        vSQL = "UPDATE VCARDLOG SET  TxnAmt = 0 , TxnPoint = 0 "
        vSQL += " WHERE RefCheckNo = " & QuotStr(lvCheckNo, False)
        goFC.Execute(vSQL, 0)

        WriteAPLog(App.EXEName, "VCardLog" & _T("作廢", ""), _T("帳單號碼", "") & ":" & lvCheckNo, Nothing)

        CheckVoid = True
' Both the success path and ErrHandler end here; On Error Resume Next keeps the exit from raising
' again.
ExitHere:
        On Error Resume Next
        Exit Function
ErrHandler:
        ' ErrorProc receives the routine label. The result stays False because CheckVoid was set
        ' to False at the start.
        ErrorProc("fdBK3_CheckVoid")
        Resume ExitHere
        Resume Next
    End Function


End Module
