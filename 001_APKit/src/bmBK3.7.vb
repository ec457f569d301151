Option Compare Text

Imports ADODB


Partial Module bmBK3

    ''' <summary>
    ''' Returns True only after the whole file is inserted or a DELETE table marker is reached.
    ''' Every other exit leaves the default False.
    ''' </summary>
    Function LoadPOFile(pvDir As String, pvFileName As String, ByRef pvStoreID As String, ByRef pvOrderNo As String, Optional pbOverWrite As Boolean = False) As Boolean
        'v1.0 Load PO file

        On Error GoTo Err_Renamed

        Dim lrs As FitsRS

        Dim vFileName As String = ""
        Dim vOrderNo As String = ""
        Dim vErrInfo As String = ""
        Dim vTableName
        Dim vExeStr As String
        Dim vFields As String

        Dim vShiftVisitID

        Dim bExist As Boolean
        Dim bFirstLine As Boolean
        Dim v_sr As System.IO.StreamReader
        Dim vSR2 As String
        Dim vArr As Object
        Dim iL As Object
        Dim iCol As Object
        Dim stemp1
        Dim iRNo
        Dim lCmd As ADODB.Command

        If pvDir = "" Then Exit Function
        If Not DirExists(pvDir) Then Exit Function
        If pvFileName = "" Then Exit Function

        vFileName = AddBackslash(pvDir, "\") & pvFileName
        If Not FileExists(vFileName) Then Exit Function

        ' The name loses its first two characters and is split at the first underscore:
        ' "PO12345_S01" gives order 12345 and store S01. With no underscore, or one at the very
        ' start, the whole rest becomes the order number and the store is empty.
        vOrderNo = GetFileNameNoExt(pvFileName)
        stemp1 = Mid(vOrderNo, 1, 2)
        vOrderNo = Mid(vOrderNo, 3)
        Dim iT As Integer, iInStr, vStoreID2, vOrderNo2
        iInStr = InStr(1, vOrderNo, "_", vbTextCompare)
        If iInStr > 1 Then
            vStoreID2 = Mid(vOrderNo, iInStr + 1)
            vOrderNo2 = Mid(vOrderNo, 1, iInStr - 1)
        Else
            vOrderNo2 = vOrderNo
            vStoreID2 = ""
        End If
        pvOrderNo = vOrderNo2 : pvStoreID = vStoreID2

        ' The outputs are set before this prefix test, so a non-PO file returns False with
        ' pvOrderNo and pvStoreID already filled.
        If UCase(Mid(pvFileName, 1, 2)) <> "PO" Then Exit Function

        vSQL = "Select * from PO_H "
        vSQL = vSQL & " Where OrderNO = " & QuotStr(vOrderNo2, False)
        lrs = goFC.Execute(vSQL)
        bExist = Not lrs.EOF
        lrs.Close()
        ' An existing order is replaced only when pbOverWrite is set: its PO_I items are deleted
        ' before its PO_H header. Otherwise control jumps to Exit_Function and the function
        ' returns False; closing the unopened reader there is ignored under On Error Resume Next.
        If bExist Then
            If pbOverWrite Then
                vSQL = "Delete from PO_I "
                vSQL = vSQL & " Where OrderNO = " & QuotStr(vOrderNo2, False)
                goFC.Execute(vSQL)
                vSQL = "Delete from PO_H "
                vSQL = vSQL & " Where OrderNO = " & QuotStr(vOrderNo2, False)
                goFC.Execute(vSQL)
            Else
                GoTo Exit_Function
            End If
        End If

        ' The file is decoded with the system default encoding, so non-ASCII text must be saved in
        ' that encoding.
        v_sr = New System.IO.StreamReader(vFileName, System.Text.Encoding.Default)
        vFields = ""
        vExeStr = ""
        vSR2 = ""
        iT = 0
        bFirstLine = False
        vTableName = ""
        vShiftVisitID = ""
        iL = 0
        ' The file is read as sections: a line starting TABLECSV names the table from its tenth
        ' character on, the next line lists the columns, and the following lines are rows until
        ' the next marker.
        Do While Not v_sr.EndOfStream
            vSR2 = v_sr.ReadLine
            iL = iL + 1

            If LeftFS(vSR2, 8) = "TABLECSV" Then
                vTableName = Mid$(vSR2, 10)
                Select Case UCase(vTableName)

                    ' A DELETE marker stops the load at once and counts as success; rows already
                    ' inserted stay in the tables.
                    Case "DELETE"
                        LoadPOFile = True
                        GoTo Exit_Function

                End Select
                ' Under Option Compare Text this Like pattern ignores case, so the name may hold
                ' only letters, digits and underscores, and the table must exist. The name and
                ' field list are concatenated into the INSERT text rather than bound.
                bExist = Not (vTableName Like "*[!0-9A-Z_]*") AndAlso goFC.TableExists(vTableName)
                If Not bExist Then
                    vErrInfo = "Table" & _T("不存在", "") & ",TableName = " & vTableName
                    GoTo Exit_Function
                Else
                    iT = 0
                    ' get field name
                    vSR2 = v_sr.ReadLine
                    iL = iL + 1
                    If Len(vSR2) < 1 Or vSR2 Like "*[!0-9A-Z_,]*" Then
                        vErrInfo = _T("欄位定義行的格式錯誤", "") & ",TableName = " & vTableName
                        GoTo Exit_Function
                    End If
                    ' An RNO column is left out of the field list, and its index is kept so the
                    ' matching value in each row is skipped too. iRNo stays -1 when there is none,
                    ' and no column index matches -1.
                    iRNo = -1
                    vFields = ""
                    vArr = Split(vSR2, ",", -1, vbTextCompare)
                    For iCol = 0 To UBound(vArr)
                        Select Case UCase(vArr(iCol))
                            Case "RNO"
                                iRNo = iCol
                            Case Else
                                If vFields = "" Then
                                    vFields = vArr(iCol)
                                Else
                                    vFields = vFields & "," & vArr(iCol)
                                End If
                        End Select
                    Next

                    ' The first data row is read here and falls through to the insert below
                    ' without being tested for another TABLECSV marker.
                    vSR2 = v_sr.ReadLine
                    iL = iL + 1
                End If
            End If

            ' Lines before the first marker, and blank lines, are skipped.
            If vTableName = "" Then Continue Do
            If Len(vSR2) < 1 Then Continue Do
            vExeStr = ""
            lCmd = New ADODB.Command
            lCmd.ActiveConnection = goFC.Connection

            vArr = Split(vSR2, ",", -1, vbTextCompare)
            For iCol = 0 To UBound(vArr)
                ' Empty values become the text NULL, which is later bound as DBNull. In a value
                ' starting with #, every # is turned into a single quote before UnQuot is applied.
                If Len(vArr(iCol)) < 1 Then vArr(iCol) = "NULL"
                If LeftFS(vArr(iCol), 1) = "#" Then
                    vArr(iCol) = Replace(vArr(iCol), "#", "'", 1, -1, vbTextCompare)
                End If
                Select Case Len(vArr(iCol))
                    Case 12
                        If IsDate(UnQuot(vArr(iCol))) Then
                        End If
                    ' A 21-character value fits a quote, a 10-character date, a space, an
                    ' 8-character time and a closing quote (1+10+1+8+1). When it parses as a date
                    ' and contains " 00:00:00", that time is dropped so only the date is passed.
                    Case 21
                        If IsDate(UnQuot(vArr(iCol))) Then
                            If InStr(vArr(iCol), " 00:00:00", vbTextCompare) > 1 Then
                                vArr(iCol) = Replace(vArr(iCol), " 00:00:00", "", 1, -1, vbTextCompare)
                            End If
                        End If
                End Select
                ' Placeholders are built only for non-RNO columns, so their count matches vFields
                ' as long as each row has as many values as the header line.
                If iCol = iRNo Then
                ElseIf vExeStr = "" Then
                    vExeStr = "?"
                Else
                    vExeStr = vExeStr & ",?"
                End If
                ' Every value is bound as a Unicode string sized to its own length (4 for NULL),
                ' leaving conversion to the column type to the database.
                If iCol <> iRNo Then lCmd.Parameters.Append(lCmd.CreateParameter(, DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Len(vArr(iCol)), IIf(vArr(iCol) = "NULL", DBNull.Value, UnQuot(vArr(iCol)))))
            Next

            iT = iT + 1
            vSQL = "INSERT INTO " & vTableName
            vSQL = vSQL & " ( " & vFields & " ) "
            vSQL = vSQL & " Values ( " & vExeStr & " ) "
            lCmd.CommandText = vSQL
            ' Each row runs as its own INSERT. DoEvents lets the UI process messages between rows
            ' of a long file. iT counts rows per table but does not affect the result.
            lCmd.Execute()
            DoEvents()
        Loop
        bFirstLine = True
        LoadPOFile = True

Exit_Function:
        On Error Resume Next
        v_sr.Close()
        Exit Function

Err_Renamed:
        ' vSQL holds the last statement built, so the log shows which query or insert was running.
        ' The function then closes the reader and returns False.
        ErrorProc("LoadPOFile:" & vSQL)
        GoTo Exit_Function
        Resume Next
    End Function

    ''' <summary>
    ''' Loads a TABLECSV-sectioned file the same way as LoadPOFile, but without a table existence
    ''' check, an RNO column or a DELETE marker. piRecCount receives the row count of the last
    ''' section only, because viRecCount is reset at each marker.
    ''' </summary>
    Function LoadBK3DDfile(psFileName As String, ByRef piRecCount As Integer) As Boolean
        'v1.0 Load file

        On Error GoTo Err_Renamed

        Dim viFileDateIndex As Integer
        Dim viUpdDateIndex As Integer
        Dim viRecCount As Integer
        Dim viStartField As Integer

        Dim sSQL As String
        Dim v_sr As System.IO.StreamReader
        Dim vArr As Object
        Dim ii As Integer
        Dim vDateStr
        Dim vFields As String
        Dim sLine
        Dim iL As Integer
        Dim vFmtDate
        Dim stemp1
        Dim vTableName As String
        Dim vDateP2
        Dim vExeStr As String
        Dim lCmd As ADODB.Command

        ' Parts of the file name are split off here; only vDateStr is used later, in the error
        ' message.
        vDateStr = GetFileName(psFileName)
        vDateP2 = Mid(vDateStr, 3, 8)
        vDateP2 = DateAddSep(vDateP2)
        stemp1 = Mid(vDateStr, 12)
        vFmtDate = InStr(1, stemp1, ".txt", vbTextCompare)
        If vFmtDate > 1 Then
            stemp1 = Mid(stemp1, 1, vFmtDate - 1)
        End If
        v_sr = New System.IO.StreamReader(psFileName, System.Text.Encoding.Default)
        vTableName = ""
        vFields = ""
        vExeStr = ""
        iL = 0
        Do While Not v_sr.EndOfStream
            sLine = v_sr.ReadLine
            iL = iL + 1

            If LeftFS(sLine, 8) = "TABLECSV" Then
                vTableName = Mid$(sLine, 10)
                viRecCount = 0
                viStartField = 0
                viFileDateIndex = -1
                viUpdDateIndex = -1
                ' For M_SLIP and MATORDER the first column is dropped from both the field list and
                ' every row. Select Case also follows Option Compare Text, so the case of the
                ' table name does not matter.
                Select Case vTableName
                    Case "M_SLIP", "MATORDER"
                        viStartField = 1
                End Select
                ' get field name
                sLine = v_sr.ReadLine
                iL = iL + 1
                ' An empty field line ends the read loop, which still reaches the success path
                ' with the count so far.
                If Len(sLine) < 1 Then Exit Do
                ' A table name or field line holding anything other than letters, digits,
                ' underscores (and commas) stops the load with False, because both are
                ' concatenated into the SQL.
                If vTableName Like "*[!0-9A-Z_]*" Or sLine Like "*[!0-9A-Z_,]*" Then GoTo Exit_Function
                vArr = Split(sLine, ",", -1, vbTextCompare)
                For ii = viStartField To UBound(vArr)
                    If ii = viStartField Then
                        vFields = vArr(viStartField)
                    Else
                        vFields = vFields & "," & vArr(ii)
                    End If
                    ' The FILEDATE and UPDDATE positions are recorded so their values keep the
                    ' time part below.
                    Select Case UCase(vArr(ii))
                        Case "FILEDATE"
                            viFileDateIndex = ii
                        Case "UPDDATE"
                            viUpdDateIndex = ii
                    End Select
                Next
                sLine = v_sr.ReadLine
                iL = iL + 1
            End If

            If Len(sLine) < 1 Then Continue Do
            lCmd = New ADODB.Command
            lCmd.ActiveConnection = goFC.Connection
            vArr = Split(sLine, ",", -1, vbTextCompare)
            For ii = viStartField To UBound(vArr)
                If Len(vArr(ii)) < 1 Then vArr(ii) = "NULL"
                If LeftFS(vArr(ii), 1) = "#" Then
                    vArr(ii) = Replace(vArr(ii), "#", "'", 1, -1, vbTextCompare)
                End If
                Select Case Len(vArr(ii))
                    Case 12
                        If IsDate(UnQuot(vArr(ii))) Then
                        End If
                    Case 21
                        ' Other 21-character date values lose a midnight or noon time part,
                        ' leaving only the quoted date; FILEDATE and UPDDATE keep theirs.
                        If IsDate(UnQuot(vArr(ii))) Then
                            Select Case ii
                                Case viFileDateIndex, viUpdDateIndex
                                Case Else
                                    vArr(ii) = Replace(vArr(ii), " 00:00:00", "", 1, -1, vbTextCompare)
                                    vArr(ii) = Replace(vArr(ii), " 12:00:00", "", 1, -1, vbTextCompare)
                            End Select
                        End If
                End Select
                ' vExeStr restarts at viStartField for each row, so a skipped first column gets no
                ' placeholder.
                If ii = viStartField Then
                    vExeStr = "?"
                Else
                    vExeStr = vExeStr & ",?"
                End If
                lCmd.Parameters.Append(lCmd.CreateParameter(, DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Len(vArr(ii)), IIf(vArr(ii) = "NULL", DBNull.Value, UnQuot(vArr(ii)))))
            Next

            viRecCount = viRecCount + 1
            vSQL = "INSERT INTO " & vTableName
            vSQL = vSQL & " ( " & vFields & " ) "
            vSQL = vSQL & " Values ( " & vExeStr & " ) "
            lCmd.CommandText = vSQL
            lCmd.Execute()
        Loop

        piRecCount = viRecCount
        LoadBK3DDfile = True
Exit_Function:
        On Error Resume Next
        v_sr.Close()
        Exit Function

Err_Renamed:
        ' The log entry carries the file name, the line reached and the rows inserted in the
        ' current section.
        sSQL = "LoadDDfile_" & vDateStr & "_ERR> Line: " & iL & ", Rec: " & viRecCount
        ErrorProc(sSQL)
        GoTo Exit_Function
        Resume Next
    End Function

    ''' <summary>
    ''' Returns True and sets pvShiftName only when a SHIFT row with that ID exists. A missing ID
    ''' leaves pvShiftName unchanged and returns False.
    ''' </summary>
    Function getShiftName(pvShiftID As String, ByRef pvShiftName As String) As Boolean
        'v1.0 Get ShiftName
        On Error GoTo Err_Renamed

        Dim rs2 As FitsRS

        vSQL = "Select * "
        vSQL = vSQL & " from SHIFT "
        vSQL = vSQL & " WHERE ShiftID = " & QuotStr(pvShiftID, False)
        rs2 = goFC.Execute(vSQL)
        If rs2.EOF Then
            GoTo Exit_Function
        Else
            ' Appending "" turns a database Null into an empty string.
            pvShiftName = rs2("ShiftName") & ""
            getShiftName = True
        End If

Exit_Function:
        On Error Resume Next
        ' Runs under On Error Resume Next, so a failure to close is ignored, including when the
        ' query itself failed and rs2 was never set.
        rs2.Close()
        Exit Function
Err_Renamed:
        ErrorProc("getShiftName")
        GoTo Exit_Function
        Resume Next
    End Function

End Module
