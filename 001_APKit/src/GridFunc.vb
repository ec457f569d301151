' Fills and formats C1FlexGridClassic grids: log rows, local directory listings, header captions
' and alignment, and rows loaded from SQL through FitsDB.goFC. Rows loaded by query carry
' FGROWQUERY in RowData, and the other FGROW constants mark rows added, updated or deleted. The
' loaders turn off redraw while rows are added and turn it back on afterwards. Errors go to
' ErrorProc or ErrorSave and processing continues.
Option Compare Text

Module GridFunc
    ''' <summary>
    ''' RowData markers that callers use to tell where a grid row came from; FGAddRow and FGLoadRow
    ''' always stamp FGROWQUERY.
    ''' </summary>
    Public Const FGROWQUERY As Integer = 9
    Public Const FGROWADDNEW As Integer = 1
    Public Const FGROWUPDATE As Integer = 2
    Public Const FGROWDELETE As Integer = -1

    Public Sub writeFGLog(ByRef pFG As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal psType As String, ByVal psMessage As String)
        On Error GoTo ErrorEnd
        Dim lsItem As String
        ' An empty type and an empty message together act as a reset that keeps only the header
        ' row.
        If psType = "" And psMessage = "" Then
            pFG.Rows = 1
            Exit Sub
        End If
        ' Each entry becomes three tab-separated columns (timestamp, type, message). The new last
        ' row is selected so the newest entry is current.
        lsItem = Format([Now], "yyyy-MM-dd HH:mm:ss") & vbTab & psType & vbTab & psMessage

        pFG.AddItem(lsItem)
        pFG.Row = pFG.Rows - 1
        WriteLog(psType & ":" & psMessage)

        Exit Sub
ErrorEnd:
        ErrorSave("writeFGLog")
        Resume Next
    End Sub

    '******************************************************************************
    ' 展列出目錄中之檔案
    '******************************************************************************
    Public Sub FGListDirFiles(ByVal pvDir As String, ByVal pFG As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal psFileType As String)
        On Error GoTo ErrorEnd
        Dim lsItem As String
        Dim DirInfo As IO.DirectoryInfo
        Dim FileList As IO.FileInfo()
        Dim fi As IO.FileInfo

        ' The grid is reset to its header row before the directory check, so a missing directory
        ' leaves an empty list.
        pFG.Rows = 1
        If Not DirExists(pvDir) Then Exit Sub

        'Initialize class
        DirInfo = New IO.DirectoryInfo(pvDir)

        'Retrieve list of files.
        FileList = DirInfo.GetFiles(psFileType)

        For Each fi In FileList
            lsItem = ""
            ' Column 0 shows the bare name, and RowData keeps the full path for callers.
            ' psFileType is the GetFiles search pattern, such as "*.txt".
            lsItem = lsItem & fi.Name & vbTab
            lsItem = lsItem & ""
            pFG.AddItem(lsItem)
            pFG.RowData(pFG.Rows - 1) = fi.FullName
        Next

        Exit Sub
ErrorEnd:
        ErrorProc("FGListDirFiles")
        Resume Next
    End Sub


    ''' <summary>
    ''' Builds columns from a "|"-separated format where a leading &lt;, &gt; or ^ sets left, right
    ''' or center alignment. For example, "&lt;Name|&gt;Qty|Note" gives 3 columns: Name left, Qty
    ''' right, and Note left by default.
    ''' </summary>
    Public Sub FGSetHeader(ByRef pFG As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal psFormatString As String)
        On Error GoTo ErrorEnd

        Dim lsTemp() As String, i As Integer
        Dim lsAlign As String

        ' Guarantees at least one row so that FixedRows = 1 has a header row to use.
        If pFG.Rows = 0 Then pFG.Rows = 1
        pFG.FixedRows = 1

        If psFormatString = "" Then Exit Sub

        lsTemp = psFormatString.Split("|")
        pFG.Cols = lsTemp.Count

        For i = 0 To lsTemp.Count - 1
            ' Header cells are always centered, whatever the data alignment is.
            pFG.ColumnCollection.Item(i).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter 'FlexAlignCenterCenter
            lsAlign = Mid(lsTemp(i), 1, 1)
            Select Case lsAlign
                Case "<"
                    lsTemp(i) = Mid(lsTemp(i), 2)
                    pFG.ColumnCollection.Item(i).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter 'FlexAlignLeftCenter
                Case ">"
                    lsTemp(i) = Mid(lsTemp(i), 2)
                    pFG.ColumnCollection.Item(i).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter 'FlexAlignRightCenter
                Case "^"
                    lsTemp(i) = Mid(lsTemp(i), 2)
                    pFG.ColumnCollection.Item(i).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter 'FlexAlignCenterCenter
                Case Else
                    pFG.ColumnCollection.Item(i).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter 'FlexAlignLeftCenter
            End Select
            pFG.ColumnCollection.Item(i).Caption = lsTemp(i)
        Next

        Exit Sub
ErrorEnd:
        ErrorProc("FGSetHeader")
        Resume Next
    End Sub

    ''' <summary>
    ''' Inserts the query results below the current row, keeping their order. Each row ends with a
    ''' trailing tab, and piRecCount stays 0 when nothing is returned.
    ''' </summary>
    Public Sub FGAddRow(ByVal pFG As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal psSQL As String, Optional ByRef piRecCount As Integer = 0)
        On Error GoTo ErrorEnd
        Dim lsItem As String = ""
        Dim lsTemp As String = ""

        Dim lrs As FitsRS = Nothing
        Dim liInsertStart As Integer
        Dim liCount As Integer

        piRecCount = 0

        ' Row is negative when no row is selected; the query is not run in that case.
        If pFG.Row < 0 Then Exit Sub
        lrs = FitsDB.goFC.Execute(psSQL)
        pFG.Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDNone 'FALSE
        If lrs.EOF Then
            GoTo ErrorEnd2
        End If

        '開始新增
        liInsertStart = pFG.Row
        liCount = 0
        While Not lrs.EOF
            lsItem = ""
            For i = 0 To lrs.FieldCount - 1
                lsItem = lsItem & lrs(i) & vbTab
            Next

            ' With Rows = 5 and Row = 2, two records go in at rows 3 and 4 and Row ends at 4. If
            ' the current row is the last one, rows are appended instead.
            If liInsertStart = pFG.Rows - 1 Then
                pFG.AddItem(lsItem)
                pFG.Row = pFG.Rows - 1  '加到最後一筆
            Else
                pFG.AddItem(lsItem, liInsertStart + 1)
                pFG.Row = liInsertStart + 1
            End If
            pFG.RowData(pFG.Row) = GridFunc.FGROWQUERY  '設為查詢的資料

            liCount = liCount + 1
            liInsertStart = liInsertStart + 1

            lrs.MoveNext()
        End While

        piRecCount = liCount

' Both the normal path and the error path (through Resume ErrorEnd2) close the recordset and turn
' redraw back on.
ErrorEnd2:
        If lrs IsNot Nothing Then lrs.Close()
        pFG.Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDDirect 'TRUE
        Exit Sub
ErrorEnd:
        ErrorProc("FGAddRow")
        Resume ErrorEnd2
    End Sub

    ''' <summary>
    ''' Replaces the current row with the query results. With Row = 3 and three records, they fill
    ''' rows 3, 4 and 5, and Row ends at 5.
    ''' </summary>
    Public Sub FGLoadRow(ByVal pFG As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal psSQL As String, Optional ByRef piRecCount As Integer = 0)
        On Error GoTo ErrorEnd
        Dim lsItem As String = ""
        Dim lsTemp As String = ""

        Dim lrs As FitsRS = Nothing
        Dim liInsertStart, icount As Integer

        piRecCount = 0

        If pFG.Row < 0 Then Exit Sub
        lrs = FitsDB.goFC.Execute(psSQL)
        pFG.Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDNone 'FALSE
        ' An empty result exits before RemoveItem, so the current row is kept.
        If lrs.EOF Then
            GoTo ErrorEnd2
        End If

        '開始新增
        liInsertStart = pFG.Row
        icount = 0
        pFG.RemoveItem(liInsertStart)
        While Not lrs.EOF
            lsItem = ""
            For i = 0 To lrs.FieldCount - 1
                lsItem = lsItem & lrs(i) & vbTab
            Next

            pFG.AddItem(lsItem, liInsertStart)
            pFG.RowData(liInsertStart) = FGROWQUERY  '設為查詢的資料

            icount = icount + 1
            liInsertStart = liInsertStart + 1

            lrs.MoveNext()
        End While

        piRecCount = icount
        pFG.Row = liInsertStart - 1

ErrorEnd2:
        If lrs IsNot Nothing Then lrs.Close()
        pFG.Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDDirect 'TRUE
        Exit Sub
ErrorEnd:
        ErrorProc("FGLoadRow")
        Resume ErrorEnd2
    End Sub

    ''' <summary>
    ''' Runs the SQL, fills the grid through the recordset overload while redraw is off, then closes
    ''' the recordset and resumes buffered redraw.
    ''' </summary>
    Public Sub FGLoad(ByRef pFG As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal psSQL As String)
        On Error GoTo ErrorEnd
        Dim lrs As FitsRS

        lrs = FitsDB.goFC.Execute(psSQL)

        pFG.Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDNone 'FALSE
        FGLoad(pFG, lrs)
        lrs.Close()
        pFG.Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDBuffered 'TRUE

        Exit Sub
ErrorEnd:
        ErrorProc("FGLoad(SQL)")
        Resume Next
    End Sub

    ''' <summary>
    ''' Clears all rows below the fixed rows. Only when data exists does it set Cols to the field
    ''' count, and fields are joined with tabs and no trailing tab.
    ''' </summary>
    Public Sub FGLoad(ByRef pFG As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal pRS As IRecordSetBase)
        On Error GoTo ErrorEnd
        Dim lsItem As String

        pFG.Rows = pFG.FixedRows
        If pRS.EOF Then Exit Sub

        pFG.Cols = pRS.FieldCount
        While Not pRS.EOF
            lsItem = ""
            For i = 0 To pRS.FieldCount - 1
                If i = 0 Then
                    lsItem = pRS.Item(i)
                Else
                    lsItem = lsItem & vbTab & pRS.Item(i)
                End If
            Next
            pFG.AddItem(lsItem)
            pRS.MoveNext()
        End While

        Exit Sub
ErrorEnd:
        ErrorProc("FGLoad(RS)")
        Resume Next
    End Sub
End Module
