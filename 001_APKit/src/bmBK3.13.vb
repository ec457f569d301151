' Exports the configuration tables to one transaction file, in this fixed order: seating areas,
' tables, menu types, menu items, menu notes, materials, material usage, ports, shifts, report
' time slots, code types, codes and parameters. Each table is queried through goFC. When rows come
' back, WriteText first writes a TABLECSV_ marker naming the table, and WriteToCSV then writes the
' rows, so each block in the file starts with its table name. The function returns True only when
' every step finishes; early exits and errors return False.
Partial Module bmBK3


    ''' <summary>
    ''' 菜単資料のバックアップ
    ''' </summary>
    Public Function DailyMenuBackup(ByVal pvStoreID As String,
                                    ByVal pvTxnFile As String) As Object
        ' Any runtime error from here on jumps to PROC_ERR, which leaves the result False.
        On Error GoTo PROC_ERR

        Dim mvParam
        Dim rsB As FitsRS

        ' The result stays False unless execution reaches the end, so every Exit Function before
        ' that reports failure.
        DailyMenuBackup = False

        mvParam = "TABLECSV_TBLAREA"
        '席域ファイル
        vSQL = "SELECT AreaNo, AreaName, Remark"
        vSQL &= " FROM TBLAREA ORDER BY AreaNo"

        rsB = goFC.Execute(vSQL, 0)

        ' The area table is required. If it has no rows, or its CSV write returns False, the
        ' function stops and writes none of the later tables. The other tables are only skipped
        ' when empty, and the results of their writes are not checked.
        If Not rsB.EOF Then
            WriteText(mvParam, pvTxnFile)
            If rsB.WriteToCSV(pvTxnFile, , True) = False Then Exit Function
        Else
            Exit Function
        End If

        mvParam = "TABLECSV_TBLINFO"
        '卓情報ファイル
        vSQL = "SELECT AreaNo, TblNo, TblName, TblType"
        ' SeqCount is written as a constant 0, not as a stored column value.
        vSQL &= " , TblSeat, 0 as SeqCount, DispTop, DispLeft"
        vSQL &= " , DispWidth, DispHeight, Remark"
        vSQL &= " From TBLINFO  ORDER BY AreaNo, TblNo"

        rsB = goFC.Execute(vSQL, 0)
        If Not rsB.EOF Then
            WriteText(mvParam, pvTxnFile)
            rsB.WriteToCSV(pvTxnFile, , True)
        End If


        mvParam = "TABLECSV_MENUTYPE"
        '類別ファイル
        vSQL = "SELECT TypeNo, TypeName, Price1Cap, "
        vSQL &= " Price2Cap , Price3Cap, Discount, Remark"
        vSQL &= " FROM MENUTYPE ORDER BY TypeNo"

        rsB = goFC.Execute(vSQL, 0)

        If Not rsB.EOF Then
            WriteText(mvParam, pvTxnFile)
            rsB.WriteToCSV(pvTxnFile, , True)
        End If

        ' Resume Next keeps a failing item query from reaching PROC_ERR. Err.Clear makes sure the
        ' check below sees only that query's error.
        On Error Resume Next
        Err.Clear()
        mvParam = "TABLECSV_MENUITEM"
        '項目14項目ファイル
        vSQL = "SELECT TypeNo, ItemNo, ItemName, ItemCode, "
        vSQL &= " ItemType, Price1, Price2, Price3,"
        vSQL &= " KPtype , OpenCode, ImgFile, Remark "
        vSQL &= " , CtrlFlag, AvailTime "
        vSQL &= " FROM MENUITEM  ORDER BY TypeNo, ItemNo "
        rsB = goFC.Execute(vSQL, 0)
        ' If the 14-column query raises an error, for example when CtrlFlag or AvailTime is not
        ' present, the query is retried without them. The item block in the file then has 12
        ' columns.
        If Not Err.Number = 0 Then
            vSQL = "SELECT TypeNo, ItemNo, ItemName, ItemCode, "
            vSQL &= " ItemType, Price1, Price2, Price3,"
            vSQL &= " KPtype , OpenCode, ImgFile, Remark"
            vSQL &= " FROM MENUITEM  ORDER BY TypeNo, ItemNo "
            rsB = goFC.Execute(vSQL, 0)

        End If
        If rsB.EOF = False Then '20081202
            WriteText(mvParam, pvTxnFile)
            rsB.WriteToCSV(pvTxnFile, , True)
        End If

        ' Normal error handling is restored for the remaining tables.
        On Error GoTo PROC_ERR
        mvParam = "TABLECSV_MENUNOTE"
        'メニュー備考ファイル
        vSQL = "SELECT TypeNo, ListNo, ItemNote, Remark"
        vSQL &= " FROM MENUNOTE ORDER BY TypeNo, ListNo"

        rsB = goFC.Execute(vSQL, 0)
        If rsB.EOF = False Then '20081202
            WriteText(mvParam, pvTxnFile)
            rsB.WriteToCSV(pvTxnFile, , True)
        End If

        mvParam = "TABLECSV_MATLIST"
        '材料ファイル
        vSQL = "SELECT MatNo, MatType, MatName, "
        vSQL &= " MatUnit, MatPrice, Remark"
        ' Materials are sorted by MatNo, and MatName breaks ties between equal numbers.
        vSQL &= " FROM MATLIST ORDER BY MatNo, MatName"

        rsB = goFC.Execute(vSQL, 0)

        If Not rsB.EOF Then
            WriteText(mvParam, pvTxnFile)
            rsB.WriteToCSV(pvTxnFile, , True)
        End If


        mvParam = "TABLECSV_MATUSAGE"
        '材料使用数量ファイル
        vSQL = "SELECT MatName, ItemName, UQty1, "
        vSQL &= " UQty2, UQty3, Remark, StkNo, UUnit "
        vSQL &= " FROM MATUSAGE ORDER BY MatName, ItemName"

        rsB = goFC.Execute(vSQL, 0)

        If Not rsB.EOF Then
            WriteText(mvParam, pvTxnFile)
            rsB.WriteToCSV(pvTxnFile, , True)
        End If

        mvParam = "TABLECSV_KPORT"
        'KPortタイプのプリンター対応ファイル
        vSQL = "SELECT KPort, KPortType, KPortName, PrintList, PrintItem, Remark"
        vSQL &= " FROM KPORT  ORDER BY KPort"

        rsB = goFC.Execute(vSQL, 0)

        If Not rsB.EOF Then
            WriteText(mvParam, pvTxnFile)
            rsB.WriteToCSV(pvTxnFile, , True)
        End If

        mvParam = "TABLECSV_SHIFT"
        '種類ファイル
        vSQL = "SELECT ShiftID, ShiftName, TimeB, TimeE, Remark"
        vSQL &= " FROM SHIFT  ORDER BY ShiftID "

        rsB = goFC.Execute(vSQL, 0)

        If Not rsB.EOF Then
            WriteText(mvParam, pvTxnFile)
            rsB.WriteToCSV(pvTxnFile, , True)
        End If

        mvParam = "TABLECSV_RPTTIMESET"
        '種類ファイル
        vSQL = "SELECT ListNo, RptTimeName, TimeB, TimeE, Remark"
        vSQL &= "  From RPTTIMESET"
        vSQL &= " ORDER BY ListNo"

        rsB = goFC.Execute(vSQL, 0)

        If Not rsB.EOF Then
            WriteText(mvParam, pvTxnFile)
            rsB.WriteToCSV(pvTxnFile, , True)
        End If

        mvParam = "TABLECSV_xxCODETYPE"
        '仕様IDファイル
        vSQL = "SELECT CodeType, CodeDscp, SysFlag, CodeLen"
        vSQL &= " FROM xxCODETYPE ORDER BY CodeType"

        rsB = goFC.Execute(vSQL, 0)

        If Not rsB.EOF Then
            WriteText(mvParam, pvTxnFile)
            rsB.WriteToCSV(pvTxnFile, , True)
        End If

        mvParam = "TABLECSV_xxCODE"
        '仕様ファイル
        vSQL = "SELECT CodeType, Code, Dscp, Remark, ProgCode "
        vSQL &= " FROM xxCODE  ORDER BY CodeType, Code"
        rsB = goFC.Execute(vSQL, 0)

        If Not rsB.EOF Then
            WriteText(mvParam, pvTxnFile)
            rsB.WriteToCSV(pvTxnFile, , True)
        End If

        mvParam = "TABLECSV_xxPARAM"
        'パラメータファイル
        '2023/10/3 LreturnToEodとかを追加するために、パラメータを読み込むようにしました。
        vSQL = "SELECT ParamID, ParamName, ParamValue, Remark"
        ' Parameters are sorted by RNo, although RNo itself is not among the exported columns.
        vSQL &= " FROM xxPARAM  ORDER BY RNo"

        rsB = goFC.Execute(vSQL, 0)

        If Not rsB.EOF Then
            WriteText(mvParam, pvTxnFile)
            rsB.WriteToCSV(pvTxnFile, , True)
        End If

        ' This is reached only after all thirteen tables have been handled without an error.
        DailyMenuBackup = True
PROC_EXIT:
        ' Errors raised during exit are ignored, so cleanup never goes back to PROC_ERR.
        On Error Resume Next
        Exit Function

PROC_ERR:
        ' ErrorProc receives the module and function name. Resume PROC_EXIT then leaves with the
        ' result still False.
        ErrorProc("bmBK3_DailyMenuBackup")
        Resume PROC_EXIT
        Resume Next
    End Function

End Module
