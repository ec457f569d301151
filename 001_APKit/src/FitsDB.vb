' Exports menu tables from the goFC connection to JSON files and turns recordsets into JSON text.
' It also converts characters through a code map loaded from a text file. JPCode_Init must run
' before the conversion functions change anything, because they return input unchanged while the
' map is empty. The JSON writers call JPConv_B2J on chosen fields when their flag is "Y".
' Menu2JSON drives three writers in turn, and each writer walks its recordset forward to EOF, so a
' recordset is used up once it is written. Option Compare Text makes the module's VB string
' comparisons, such as the "Y" flag check, case-insensitive.
Option Compare Text
Module FitsDB
    Public goFC As FitsConnection
    ''' <summary>
    ''' The key is the first five characters of HexDump for one character, and the value is its
    ''' replacement string. All three conversion functions read this map, and JPCode_Init rebuilds
    ''' it.
    ''' </summary>
    Private mUnicodeMap As New Dictionary(Of String, String)

    ''' <summary>
    ''' Writes MenuType.json, MenuItem.json and MenuNote.json into folder psFilePath, in that order.
    ''' An error raised here, such as a failed query, is logged by ErrorSave and skips the remaining
    ''' files. Errors inside a writer are handled by that writer, and its Boolean result is ignored.
    ''' </summary>
    Sub Menu2JSON(ByVal psFilePath As String, psJPConv As String)
        On Error GoTo L1
        Dim loRS As FitsRS
        Dim lsFileName As String = ""
        Dim lsItemCode As String = ""

        ' Leaves out types numbered 900 and above, types whose remark is 'IX', and the two types
        ' named by the translated labels. These SQL comparisons follow the database collation, not
        ' Option Compare Text.
        vSQL = "select TypeNo, TypeName, Price1Cap, Price2Cap, Price3Cap, Remark "
        vSQL += "from MenuType where TypeNo < 900 "
        vSQL += "  and not ( remark = 'IX' ) "
        vSQL += " and TypeName <> " + QuotStr(_T("非折扣類", ""), False) '  break line for translate
        vSQL += " and TypeName <> " + QuotStr(_T("券類", ""), False) '  break line for translate
        vSQL += "order by TypeNo "

        loRS = goFC.Execute(vSQL, 0)
        Menu2JSON_MenuType(loRS, (psFilePath + "\MenuType.json"), psJPConv)

        vSQL = "select TypeNo, ItemNo, ItemName, ItemType, Price1, Price2, Price3, "
        vSQL += "KPtype, CtrlFlag, ItemCode, ImgFile, Remark, AvailTime, OpenCode "
        vSQL += " FROM MENUITEM "
        vSQL += "where itemno < 900 "
        vSQL += "order by typeno, itemno "
        loRS = goFC.Execute(vSQL, 0)
        Menu2JSON_MenuItem(loRS, (psFilePath + "\MenuItem.json"), psJPConv)

        vSQL = "select Typeno, ListNo, ItemNote, Remark, "
        ' The constant empty column gives every note object a "value" key in the JSON.
        vSQL += " '' as value "
        vSQL += "from menunote "
        vSQL += "where itemnote <> '' "
        vSQL += "Order By  typeno, listno "
        loRS = goFC.Execute(vSQL, 0)
        Menu2JSON_MenuNote(loRS, (psFilePath + "\MenuNote.json"), psJPConv)
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorSave("Menu2JSON", "")
        Resume L0
    End Sub
    ''' <summary>
    ''' Streams the MenuType rows as a JSON array, one object per row, with every field written as a
    ''' trimmed, quoted string. An empty recordset gives "[]". The file is overwritten. On error the
    ''' partial file is closed and False is returned.
    ''' </summary>
    Function Menu2JSON_MenuType(ByRef pRST As FitsRS, psFileName As String, psJPConv As String) As Boolean
        On Error GoTo L1

        Dim i As Integer, iCount As Integer
        Dim bRet As Boolean = False
        Dim sData As String, sFD As String, sJson As String

        Dim sw As New IO.StreamWriter(psFileName, False, System.Text.Encoding.UTF8)

        iCount = 0
        sJson = ""
        '  0.  Open Json array
        sFD = "["
        sw.Write(sFD)

        '  1.  each row to json 
        iCount = 0
        Do While Not pRST.EOF
            '     2.    one row change to json style
            '           if more than one row, write "," to split in JSON format
            If iCount = 0 Then
                sFD = "{"
            Else
                sFD = ",{"
            End If

            Dim sKey As String = ""
            For i = 0 To pRST.FieldCount - 1
                If i = 0 Then
                    sFD += ""
                Else
                    sFD += ","
                End If

                sData = Trim(pRST(i))

                '  chk some field need to be convert language
                Select Case UCase(pRST.FieldName(i))
                    Case "TYPENAME"
                        ' TypeName and Remark go through JPConv_B2J only when psJPConv is "Y" or
                        ' "y". JSON keys keep the field names exactly as FieldName returns them.
                        If psJPConv = "Y" Then sData = JPConv_B2J(sData)
                    Case "TYPENO"
                        sKey = "TYPENO_" + sData
                    Case "REMARK"
                        If psJPConv = "Y" Then sData = JPConv_B2J(sData)
                End Select

                '  3.   every field covert to JSON format
                sFD += QuotJSON(pRST.FieldName(i)) & ":" & QuotJSON(sData)

            Next i

            iCount += 1

            '  4.    close "}"
            sFD += "}"

            sw.Write(sFD)

            pRST.MoveNext()
        Loop
        sFD = "]"
        sw.Write(sFD)

        bRet = True
L0:
        On Error Resume Next
        sw.Close()
        Return bRet
L1:
        ErrorProc("Menu2JSON_MenuType")
        Resume L0

        Return bRet
    End Function
    ''' <summary>
    ''' Uses the same array layout as Menu2JSON_MenuType, with ItemNote and Remark as the converted
    ''' fields. Errors are logged through ErrorSave rather than ErrorProc.
    ''' </summary>
    Function Menu2JSON_MenuNote(ByRef pRST As FitsRS, psFileName As String, psJPConv As String) As Boolean
        On Error GoTo L1

        Dim i As Integer, iCount As Integer
        Dim bRet As Boolean = False
        Dim sData As String, sFD As String, sJson As String

        Dim sw As New IO.StreamWriter(psFileName, False, System.Text.Encoding.UTF8)

        iCount = 0
        sJson = ""
        '  0.  Open Json array
        sFD = "["
        sw.Write(sFD)

        '  1.  each row to json 
        iCount = 0
        Do While Not pRST.EOF
            '     2.    one row change to json style
            '           if more than one row, write "," to split in JSON format
            If iCount = 0 Then
                sFD = "{"
            Else
                sFD = ",{"
            End If

            For i = 0 To pRST.FieldCount - 1
                If i = 0 Then
                    sFD += ""
                Else
                    sFD += ","
                End If

                sData = Trim(pRST(i))

                '  chk some field need to be convert language
                Select Case UCase(pRST.FieldName(i))
                    Case "ITEMNOTE"
                        If psJPConv = "Y" Then sData = JPConv_B2J(sData)
                    Case "REMARK"
                        If psJPConv = "Y" Then sData = JPConv_B2J(sData)

                End Select

                '  3.   every field covert to JSON format
                sFD += QuotJSON(pRST.FieldName(i)) & ":" & QuotJSON(sData)

            Next i

            iCount += 1

            '  4.    close "}"
            sFD += "}"

            sw.Write(sFD)

            pRST.MoveNext()
        Loop
        sFD = "]"
        sw.Write(sFD)

        bRet = True
L0:
        On Error Resume Next
        sw.Close()
        Return bRet
L1:
        ErrorSave("Menu2JSON_MenuNote", "")
        Resume L0

        Return bRet
    End Function
    ''' <summary>
    ''' Uses the same array layout as the other writers, but only ItemName is converted. Remark and
    ''' the other text fields are written as read, after trimming.
    ''' </summary>
    Function Menu2JSON_MenuItem(ByRef pRST As FitsRS, psFileName As String, psJPConv As String) As Boolean
        On Error GoTo L1

        Dim i As Integer, iCount As Integer
        Dim bRet As Boolean = False
        Dim sData As String, sFD As String, sJson As String, sKey As String

        Dim sw As New IO.StreamWriter(psFileName, False, System.Text.Encoding.UTF8)

        iCount = 0
        sJson = ""
        '  0.  Open Json array
        sFD = "["
        sw.Write(sFD)

        sKey = "" : sJson = ""
        '  1.  each row to json 
        iCount = 0
        Do While Not pRST.EOF
            '     2.    one row change to json style
            '           if more than one row, write "," to split in JSON format
            If iCount = 0 Then
                sFD = "{"
            Else
                sFD = ",{"
            End If

            For i = 0 To pRST.FieldCount - 1
                If i = 0 Then
                    sKey = ""
                    sFD += ""
                Else
                    sFD += ","
                End If

                sData = Trim(pRST(i))

                '  chk some field need to be convert language
                Select Case UCase(pRST.FieldName(i))
                    Case "ITEMCODE"
                        sKey = sData

                    Case "ITEMNAME"
                        If psJPConv = "Y" Then sData = JPConv_B2J(sData)
                End Select

                '  3.   every field covert to JSON format
                sFD += QuotJSON(pRST.FieldName(i)) & ":" & QuotJSON(sData)

            Next i

            iCount += 1

            '  4.    close "}"
            sFD += "}"

            sw.Write(sFD)

            pRST.MoveNext()
        Loop
        sFD = "]"
        sw.Write(sFD)

        bRet = True
L0:
        On Error Resume Next
        sw.Close()
        Return bRet
L1:
        ErrorSave("Menu2JSON_MenuItem", "")
        Resume L0

        Return bRet
    End Function

    ''' <summary>
    ''' Rebuilds mUnicodeMap from a comma-separated text file. Lines with fewer than three fields
    ''' are skipped; field 1 becomes the key and field 2 the encoded replacement. If the file is
    ''' missing, a message is shown and the map stays empty, so every conversion passes its input
    ''' through unchanged.
    ''' </summary>
    Sub JPCode_Init(ByVal psFile As String)
        On Error GoTo L1

        mUnicodeMap = New Dictionary(Of String, String)
        mUnicodeMap.Clear()

        If Not FileExists(psFile) Then
            frmMsg.ShowMsg(_T("請安裝日文轉換字碼表", "") & ":" & psFile, "", False)
            Exit Sub
        End If

        Dim sr As IO.StreamReader
        Dim sData As String
        Dim upData As System.Text.UnicodeEncoding

        sr = New IO.StreamReader(psFile)
        upData = New System.Text.UnicodeEncoding

        Do While Not sr.EndOfStream
            sData = sr.ReadLine()
            If sData = "" Then Continue Do
            Dim tData() As String
            tData = Split(sData, ",")
            If UBound(tData) >= 2 Then
                Dim bJPData(1) As Byte
                Dim sJPData As String
                ' Field 2 is read as four hex digits: the first two give byte 0 and the last two
                ' give byte 1. UnicodeEncoding reads the pair little-endian, so "1234" yields the
                ' single character U+3412.
                bJPData(0) = CByte(ValFS("&H" & LeftFS(tData(2), 2)))
                bJPData(1) = CByte(ValFS("&H" & RightFS(tData(2), 2)))
                sJPData = upData.GetString(bJPData)
                ' Add throws on a repeated key. The error path then logs it and stops loading,
                ' keeping the entries read so far.
                mUnicodeMap.Add(tData(1), sJPData)
            End If
        Loop
        sr.Close()
L0:
        On Error Resume Next
        If sr IsNot Nothing Then sr.Close()
        Exit Sub
L1:
        ErrorSave("JPCode_Init", "")
        Resume L0
    End Sub

    ''' <summary>
    ''' Checks each character's key, the first five characters of its HexDump, against mUnicodeMap.
    ''' Characters found are replaced by the mapped string; all others are copied as they are. An
    ''' empty map or an empty string returns the input.
    ''' </summary>
    Function JPConv_B2J(psUniStr As String) As String
        On Error GoTo L1

        Dim sRet As String, s As String, i As Integer, sTmp As String
        sRet = psUniStr

        If mUnicodeMap.Count = 0 Then Return sRet
        If psUniStr.Length = 0 Then Return sRet

        sTmp = ""
        For i = 1 To psUniStr.Length
            s = Mid(psUniStr, i, 1)
            sRet = HexDump(s, 10)
            sRet = Mid(sRet, 1, 5)
            If Not mUnicodeMap.ContainsKey(sRet) Then
                sTmp += s
            Else
                sTmp += mUnicodeMap.Item(sRet)
            End If
        Next i
        sRet = sTmp
L0:
        On Error Resume Next
        Return sRet
L1:
        ErrorSave("JPConv_B2J", "")
        Resume L0

        Return sRet
    End Function
    ''' <summary>
    ''' Performs the same per-character lookup in mUnicodeMap as JPConv_B2J, with the same early
    ''' return for an empty map or empty input. Errors are logged under its own name.
    ''' </summary>
    Function JPConv_J2B(psUniStr As String) As String
        On Error GoTo L1
        Dim sRet As String, s As String, i As Integer, sTmp As String
        sRet = psUniStr

        If mUnicodeMap.Count = 0 Then Return sRet
        If psUniStr.Length = 0 Then Return sRet

        sTmp = ""
        For i = 1 To psUniStr.Length
            s = Mid(psUniStr, i, 1)
            sRet = HexDump(s, 10)

            sRet = Mid(sRet, 1, 5)
            If Not mUnicodeMap.ContainsKey(sRet) Then
                sTmp += s
            Else
                sTmp += mUnicodeMap.Item(sRet)
            End If
        Next i

        sRet = sTmp
L0:
        On Error Resume Next
        Return sRet
L1:
        ErrorSave("JPConv_J2B", "")
        Resume L0

        Return sRet
    End Function
    ''' <summary>
    ''' Performs the same per-character lookup in mUnicodeMap as JPConv_B2J. An empty map or empty
    ''' input returns the input unchanged.
    ''' </summary>
    Function JPCode_ConvBIG5(psUniStr As String) As String
        On Error GoTo L1
        Dim sRet As String, s As String, i As Integer, sTmp As String
        sRet = psUniStr

        If mUnicodeMap.Count = 0 Then Return sRet
        If psUniStr.Length = 0 Then Return sRet

        sTmp = ""
        For i = 1 To psUniStr.Length
            s = Mid(psUniStr, i, 1)
            sRet = HexDump(s, 10)

            sRet = Mid(sRet, 1, 5)
            If Not mUnicodeMap.ContainsKey(sRet) Then
                sTmp += s
            Else
                sTmp += mUnicodeMap.Item(sRet)
            End If
        Next i
        sRet = sTmp
L0:
        On Error Resume Next
        Return sRet
L1:
        ErrorSave("JPCode_ConvBIG5", "")
        Resume L0

        Return sRet
    End Function
    Function getSQLVER(ByRef poFC As FitsConnection) As String
        On Error GoTo L1
        Dim sRet As String = ""

        Dim loRS As FitsRS
        Dim sConnDs As String = poFC.Dscp
        Dim sVer As String

        loRS = poFC.Execute("select @@version as ver", 0)
        If loRS.EOF Then GoTo L0
        sVer = loRS("ver")
        If InStr(sVer, " 2000 ", vbTextCompare) > 0 Then
            sVer = "2000"
        ElseIf InStr(sVer, " 2008 ", vbTextCompare) > 0 Then
            sVer = "2008"
        Else
            sVer = Trim(sVer)
        End If
        sRet = sVer
L0:
        On Error Resume Next
        Return sRet
L1:
        ErrorProc("getSQLVER")
        Resume L0

        Return sRet
    End Function
    ''' <summary>
    ''' Builds the JSON array in memory. Fields typed Numeric are written without quotes; all other
    ''' fields go through QuotDStr. Because sRet is assigned only at the end, an error returns "[]"
    ''' rather than partial text.
    ''' </summary>
    Function Rst2JsonStr(ByRef pRST As FitsRS) As String
        On Error GoTo L1
        Dim sRet As String = "[]"
        Dim i As Integer, iCount As Integer
        Dim sData As String

        Dim sJson As String
        sJson = ""

        sJson = "["
        iCount = 0

        Do While Not pRST.EOF
            iCount += 1
            If iCount <> 1 Then sJson += ","
            sJson += "{"
            For i = 0 To pRST.FieldCount - 1
                If i > 0 Then sJson = sJson & ","
                sData = ""
                sJson += QuotDStr(pRST.FieldName(i)) & ":"
                ' Appending "" turns a Nothing field into an empty string before the type check.
                sData = pRST(i) & ""

                Select Case pRST.DataType(i)
                    Case FitsDataType.Numeric
                        ' An empty Numeric value becomes null, so "12.5" is written as 12.5 and ""
                        ' as null.
                        sJson += If(sData = "", "null", sData)
                    Case Else
                        sJson += QuotDStr(sData)
                End Select

            Next i
            sJson = sJson & "}"
            pRST.MoveNext()
        Loop
        sJson = sJson & "]"

        sRet = sJson

L0:
        On Error Resume Next
        Return sRet
L1:
        ErrorProc("Rst2JsonStr")
        Resume L0

        Return sRet
    End Function
    ''' <summary>
    ''' Writes any recordset to a file as a JSON array, with every value quoted by QuotJSON. Unlike
    ''' Rst2JsonStr, numbers are quoted too. Returns True only when the whole recordset was written.
    ''' </summary>
    Function Rst2JSON(ByRef pRST As FitsRS, psFileName As String) As Boolean
        On Error GoTo L1
        Dim i As Integer, iCount As Integer
        Dim bRet As Boolean = False
        Dim sData As String

        ' The existing file is deleted first, and DoEvents lets pending UI messages run before the
        ' file is created again.
        If FileExists(psFileName) Then
            IO.File.Delete(psFileName)
            DoEvents()
        End If

        Dim sw As New IO.StreamWriter(psFileName, False, System.Text.Encoding.UTF8)

        iCount = 0
        sData = "["
        sw.Write(sData)
        Do While Not pRST.EOF
            iCount += 1
            If iCount = 1 Then
                sData = "{"
            Else
                sData = ",{"
            End If
            sw.Write(sData)

            ' Each row's fields are joined into one string and written with a single Write,
            ' between the "{" and "}" writes.
            For i = 0 To pRST.FieldCount - 1
                If i = 0 Then
                    sData = QuotJSON(pRST.FieldName(i)) & ":" &
                    QuotJSON(pRST(i))
                Else
                    sData = sData & "," & QuotJSON(pRST.FieldName(i)) & ":" &
                    QuotJSON(pRST(i))
                End If
            Next i
            sw.Write(sData)

            sData = "}"
            sw.Write(sData)

            pRST.MoveNext()
        Loop
        sData = "]"
        sw.Write(sData)

        bRet = True
L0:
        On Error Resume Next
        sw.Close()
        Return bRet
L1:
        ErrorProc("Rst2JSON")
        Resume L0

        Return bRet
    End Function
    ''' <summary>
    ''' Trims the value and wraps it in double quotes. Inner double quotes become single quotes
    ''' instead of being escaped, so 12"x becomes "12'x". Backslashes, line breaks and tabs are escaped;
    ''' other characters are written as they are.
    ''' </summary>
    Function QuotJSON(pvStr As String) As String
        ' Empty input returns a pair of quotes at once.
        If pvStr = "" Then
            QuotJSON = """" & """"
            Exit Function
        End If

        Dim s As String
        ' Trimming happens after the empty check, so a value of only spaces also ends up as "".
        s = Trim(pvStr)
        ' Backslashes are doubled before the other escapes, so the backslashes added for \r, \n
        ' and \t are not doubled again; a\b becomes a\\b.
        s = Replace(s, "\", "\\")
        s = Replace(s, vbCr, "\r")
        s = Replace(s, vbLf, "\n")
        s = Replace(s, vbTab, "\t")

        If InStr(1, s, """", vbTextCompare) > 0 Then
            QuotJSON = """" & Replace(s, """", "'",,, vbTextCompare) & """"
            Exit Function
        End If

        QuotJSON = """" & s & """"

    End Function
End Module
