Option Compare Text
Imports System.IO

Partial Module bmBase

#Region "/*========= Format Date =============*/"

    ''' <summary>
    ''' Builds fixed-position date text for the layout in psDispFmt, or in gCalendar when none is
    ''' given. Option Compare Text makes these Case matches case-insensitive. Layouts starting with
    ''' C count years as Year - 1911, so 2024-03-05 in "CCCMMDD" gives "113" &amp; "03" &amp; "05" =
    ''' "1130305". Any layout not listed is passed straight to Format.
    ''' </summary>
    Public Function DateDisp(ByVal pDate As Date, Optional ByVal psDispFmt As String = "") As String
        Dim sMM, sDD, sYY As String
        If psDispFmt = "" Then psDispFmt = gCalendar
        sMM = Format(pDate.Month, "00")
        sDD = Format(pDate.Day, "00")
        Select Case psDispFmt
            Case "CCCMMDD"
                sYY = Format(pDate.Year - 1911, "000")
                Return sYY & sMM & sDD
            Case "CCMMDD"
                ' Format gives at least two digits and Right keeps the last two, so 2024 gives
                ' 113, then "113", then "13".
                sYY = Microsoft.VisualBasic.Right(Format(pDate.Year - 1911, "00"), 2)
                Return sYY & sMM & sDD
            Case "YYYY/MM"
                sYY = Format(pDate.Year, "0000")
                Return sYY & gDateSep & sMM
            Case "YYMMDD"
                sYY = Microsoft.VisualBasic.Right(Format(pDate.Year, "0000"), 2)
                Return sYY & sMM & sDD
            Case "CCC/MM/DD"
                sYY = Format(pDate.Year - 1911, "000")
                Return sYY & gDateSep & sMM & gDateSep & sDD
            Case "CC/MM/DD"
                sYY = Microsoft.VisualBasic.Right(Format(pDate.Year - 1911, "00"), 2)
                Return sYY & gDateSep & sMM & gDateSep & sDD
            Case "YYYY/MM/DD"
                sYY = Format(pDate.Year, "0000")
                Return sYY & gDateSep & sMM & gDateSep & sDD
            Case "YY/MM/DD"
                sYY = Microsoft.VisualBasic.Right(Format(pDate.Year, "0000"), 2)
                Return sYY & gDateSep & sMM & gDateSep & sDD
            Case Else
                ' Unlisted layouts take the date apart through Format's own pattern letters rather
                ' than the fixed pieces above.
                Return Format(pDate, psDispFmt)
        End Select
    End Function
    ''' <summary>
    ''' Reverses DateDisp for the current gCalendar by reading fixed character positions, so the
    ''' separator actually typed is never checked, only its position. The result is always
    ''' "YYYY/MM/DD" with "/", whatever gDateSep is, and "YYYY/MM" input gets day "01". For example
    ''' "113/03/05" under "CCC/MM/DD" gives 113 + 1911 = 2024 and returns "2024/03/05".
    ''' </summary>
    Public Function DateSave(ByVal psDate As String) As String
        Dim sYY, sMM, sDD As String
        Select Case gCalendar
            Case "CCCMMDD"
                ' Val ignores trailing non-digits and the numeric sum is stored as text, so "113"
                ' becomes "2024".
                sYY = Val(Mid(psDate, 1, 3)) + 1911
                sMM = Mid(psDate, 4, 2)
                sDD = Mid(psDate, 6, 2)
            Case "CCMMDD"
                sYY = Val(Mid(psDate, 1, 2)) + 2011
                sMM = Mid(psDate, 3, 2)
                sDD = Mid(psDate, 5, 2)
            Case "YYYY/MM"
                sYY = Mid(psDate, 1, 4)
                sMM = Mid(psDate, 6, 2)
                sDD = "01"
            Case "YYMMDD"
                sYY = "20" & Mid(psDate, 1, 2)
                sMM = Mid(psDate, 3, 2)
                sDD = Mid(psDate, 5, 2)
            Case "CCC/MM/DD"
                sYY = Val(Mid(psDate, 1, 3)) + 1911
                sMM = Mid(psDate, 5, 2)
                sDD = Mid(psDate, 8, 2)
            Case "CC/MM/DD"
                sYY = Val(Mid(psDate, 1, 2)) + 2011
                sMM = Mid(psDate, 4, 2)
                sDD = Mid(psDate, 7, 2)
            Case "YYYY/MM/DD"
                sYY = Mid(psDate, 1, 4)
                sMM = Mid(psDate, 6, 2)
                sDD = Mid(psDate, 9, 2)
            Case "YY/MM/DD"
                sYY = "20" & Mid(psDate, 1, 2)
                sMM = Mid(psDate, 4, 2)
                sDD = Mid(psDate, 7, 2)
            Case Else
                ' An unknown gCalendar gives an empty string instead of a partial date.
                DateSave = ""
                Exit Function
        End Select
        Return sYY & "/" & sMM & "/" & sDD
    End Function
#End Region

#Region "/*========= Hex Dump =============*/"

    ''' <summary>
    ''' Dumps the UTF-16 little-endian bytes of the text, two per character, so "A" gives "41 00 ".
    ''' </summary>
    Public Function HexDump(ByVal psText As String, Optional ByVal piLineLen As Integer = 10) As String
        Dim aBytes() As Byte
        If psText = "" Then Return ""
        aBytes = System.Text.Encoding.Unicode.GetBytes(psText)
        Return HexDumpA(aBytes, piLineLen)
    End Function

    Public Function HexOut(ByVal psText As String) As String
        Dim aBytes() As Byte
        If psText = "" Then Return ""
        aBytes = System.Text.Encoding.Unicode.GetBytes(psText)
        ' A line length of -1 turns off line breaks and the empty separator packs the bytes
        ' together, so "AB" gives "41004200".
        Return HexDumpA(aBytes, -1, "")
    End Function

    Public Function HexDumpA(ByVal pByteArray() As Byte, Optional ByVal piLineLen As Integer = 10, Optional ByVal psSep As String = " ") As String
        Dim sOutput As String
        Dim sBuf As String
        If pByteArray.Length = 0 Then Return ""
        sOutput = ""
        For ii = 0 To pByteArray.Length - 1
            ' A break goes before every piLineLen-th byte except the first; with 10, bytes 10, 20
            ' and so on start new lines. Zero or negative lengths keep everything on one line.
            If piLineLen > 0 AndAlso ii > 0 AndAlso ii Mod piLineLen = 0 Then sOutput &= vbCrLf
            sBuf = Conversion.Hex(pByteArray(ii))
            ' Conversion.Hex gives uppercase text with no leading zero, so 10 becomes "A" and is
            ' padded to "0A".
            If sBuf.Length = 1 Then sBuf = "0" & sBuf
            ' The separator also follows the last byte, so a spaced dump ends with a trailing
            ' space.
            sOutput &= sBuf & psSep
        Next
        Return sOutput
    End Function

#End Region

    ''' <summary>
    ''' XORs each character code with the key's characters in turn, wrapping back to the first key
    ''' character. XOR undoes itself, so calling this again with the same key returns the original
    ''' text. The key must not be empty, because its length is the modulus.
    ''' </summary>
    Public Function Encrypt(ByVal strInput As String, Optional ByVal strKey As String = "CRYPT_KEY") As String
        Dim lngStrInputLen, lngStrKeyLen As Long
        Dim lngBytes, lngKeyPos As Long

        lngStrInputLen = Len(strInput)

        lngStrKeyLen = Len(strKey)

        lngKeyPos = 0

        For lngBytes = 1 To lngStrInputLen

            ' The Mid statement overwrites one character in place; strInput is ByVal, so only the
            ' local copy changes.
            Mid(strInput, lngBytes, 1) = Chr(Asc(Mid(strInput, lngBytes, 1)) Xor Asc(Mid(strKey, lngKeyPos + 1, 1)))

            lngKeyPos = (lngKeyPos + 1) Mod lngStrKeyLen

        Next lngBytes

        Return strInput

    End Function

    ''' <summary>
    ''' Enter, Return and Down all move focus forward with Tab, Up moves back with Shift+Tab ("+" in
    ''' SendKeys), and other keys do nothing.
    ''' </summary>
    Public Sub KeyMove(ByVal KeyCode As Keys)
        Select Case KeyCode
            Case Keys.Enter, Keys.Return
                SendKeys.Send("{TAB}")
            Case Keys.Down
                SendKeys.Send("{TAB}")
            Case Keys.Up
                SendKeys.Send("+{TAB}")
        End Select
    End Sub

    Public Sub CCenterForm(ByVal frm As Form)
        On Error Resume Next
        If frm Is Nothing Then Exit Sub
        Dim lScreenHeight, lScreenWidth, Top, Left As Integer
        lScreenWidth = Screen.PrimaryScreen.WorkingArea.Width
        lScreenHeight = Screen.PrimaryScreen.WorkingArea.Height
        ' Int truncates the halved gap, so a 1920-wide area with an 801-wide form gives (1119)/2 =
        ' 559.5 and then 559. Only Width and Height are used, so the offsets count from the screen
        ' origin, not from the working area's own corner.
        Top = Int((lScreenHeight - frm.Size.Height) / 2)
        Left = Int((lScreenWidth - frm.Size.Width) / 2)
        frm.Top = Top
        frm.Left = Left
    End Sub

    Public Sub RBottomForm(ByVal frm As Form)
        On Error Resume Next
        If frm Is Nothing Then Exit Sub
        Dim lScreenHeight, lScreenWidth, Top, Left As Integer
        lScreenWidth = Screen.PrimaryScreen.WorkingArea.Width
        lScreenHeight = Screen.PrimaryScreen.WorkingArea.Height
        ' Places the form flush against the bottom-right corner of the primary screen's working
        ' area.
        Top = lScreenHeight - frm.Size.Height
        Left = lScreenWidth - frm.Size.Width
        frm.Top = Top
        frm.Left = Left
    End Sub

    ''' <summary>
    ''' Reads the global Err object, so it must be called while Err still holds the error, from
    ''' inside an On Error handler. It shows a message box first and then appends a timestamped line
    ''' to gERRFile in the system default encoding. A failure to open the file is not caught here
    ''' and goes back to the caller.
    ''' </summary>
    Public Sub ErrorProc(ByVal psProcedureName As String)
        Dim sMsg, sModule As String

        sMsg = "Err(" & Err.Number & ") => " & Err.Description
        MsgBox(sMsg, vbCritical, psProcedureName)

        ' write log
        Dim fs As StreamWriter = New StreamWriter(gERRFile, True, System.Text.Encoding.Default)
        sModule = Format(Now, "yyyy-MM-dd HH:mm:ss") & " " & "[" & psProcedureName & "]: "
        sMsg = sModule & sMsg
        fs.WriteLine(sMsg)
        fs.Close()

    End Sub

    Public Sub ErrorSave(ByVal psProcedureName As String, Optional ByVal psFile As String = "")
        Dim sErrMSg, sErrFile As String
        Dim fs As StreamWriter

        ' The message is built before On Error Resume Next runs, so it captures the Err values the
        ' caller left behind.
        sErrMSg = Format(Now, "yyyy-MM-dd HH:mm:ss") & " " & "[" & psProcedureName & "]: " & "Err(" & Err.Number & ") => " & Err.Description
        If psFile = "" Then
            sErrFile = gERRFile
        Else
            sErrFile = psFile
        End If
        ' From here any failure writing the log is ignored, so error logging itself never raises.
        On Error Resume Next
        fs = New StreamWriter(sErrFile, True, System.Text.Encoding.Default)
        fs.WriteLine(sErrMSg)
        fs.Close()
    End Sub

    ''' <summary>
    ''' Logs to the default gLOGFile.
    ''' </summary>
    Public Sub WriteLog(ByVal psLogMsg As String)
        WriteLog(psLogMsg, gLOGFile)
    End Sub

    Public Sub WriteLog(ByVal psLogMsg As String, ByVal psFileName As String)
        Dim sLogMsg As String
        Dim fs As StreamWriter
        Dim iRetry As Integer
        ' An empty file name or an empty message writes nothing.
        If psFileName = "" Then Exit Sub
        If psLogMsg = "" Then Exit Sub
        iRetry = 0
1:
        Try
            iRetry = iRetry + 1
            ' The timestamp is rebuilt on each attempt, so it matches the attempt that succeeded.
            sLogMsg = Format(Now, "yyyy-MM-dd HH:mm:ss")
            sLogMsg = sLogMsg & " => " & psLogMsg
            fs = New StreamWriter(psFileName, True, System.Text.Encoding.Default)
            fs.WriteLine(sLogMsg)
            fs.Close()
        Catch ex As Exception
            ' Attempts 1 to 3 pause and jump back to label 1, so there are four attempts in all.
            ' After the fourth failure the exception, which the Catch has placed in Err, is
            ' recorded through ErrorSave.
            If iRetry <= 3 Then
                Pause(0.1)
                GoTo 1
            End If
            ErrorSave("WriteLog:" & psFileName)
        End Try
    End Sub

    ''' <summary>
    ''' Appends the text plus a line break. A Nothing encoding means the system default, and any
    ''' write failure is silently dropped.
    ''' </summary>
    Public Sub WriteText(ByVal psText As String, ByVal psFileName As String, Optional ByVal pEncoding As System.Text.Encoding = Nothing)

        If psFileName = "" Then Exit Sub
        Dim fs As StreamWriter
        Try
            If pEncoding Is Nothing Then pEncoding = System.Text.Encoding.Default
            fs = New StreamWriter(psFileName, True, pEncoding)
            fs.WriteLine(psText)
            fs.Close()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Appends the text with no line break, unlike WriteText, and reports a failure in a message
    ''' box instead of hiding it.
    ''' </summary>
    Public Sub WriteStr(ByVal psText As String, ByVal psFileName As String, Optional ByVal pEncoding As System.Text.Encoding = Nothing)

        If psFileName = "" Then Exit Sub
        Dim fs As StreamWriter
        Try
            If pEncoding Is Nothing Then pEncoding = System.Text.Encoding.Default
            fs = New StreamWriter(psFileName, True, pEncoding)
            fs.Write(psText)
            fs.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Every public overload forwards the exception's message and source with an empty extra
    ''' message; without a file name the log goes to gERRFile.
    ''' </summary>
    Public Sub WriteErr(ByVal ex As System.Exception)
        WriteErr("", ex.Message, ex.Source, "", gERRFile)
    End Sub

    Public Sub WriteErr(ByVal ex As System.Exception, ByVal psTag As String)
        WriteErr(psTag, ex.Message, ex.Source, "", gERRFile)
    End Sub

    Public Sub WriteErr(ByVal ex As System.Exception, ByVal psTag As String, ByVal psFileName As String)
        WriteErr(psTag, ex.Message, ex.Source, "", psFileName)
    End Sub

    Private Sub WriteErr(ByVal psTag As String, ByVal psErrMsg As String, ByVal psSource As String, ByVal psExtraMsg As String, ByVal psFileName As String)
        Dim sLog As String

        On Error Resume Next
        ' ex.Message => Err.Description
        ' ex.Source  => Err.Source

        sLog = Format(Now, "yyyy-MM-dd HH:mm:ss") & " [" & psTag & "] " & psErrMsg
        If psExtraMsg <> "" Then
            ' Extra text goes on a second line indented by 16 spaces under the timestamped entry.
            sLog = sLog & vbCrLf _
                & Space(16) & "Log => " & psExtraMsg
        End If
        ' WriteText swallows failures, so logging an error never raises another one.
        WriteText(sLog, psFileName)

    End Sub

    ''' <summary>
    ''' Strips at most one quote character from each end, and ' and " are handled independently, so
    ''' 'abc" becomes abc and 'a becomes a.
    ''' </summary>
    Public Function UnQuot(ByVal psString As String) As String
        On Error Resume Next
        Dim iFrom As Integer = 1
        Dim iLen As Integer = psString.Length
        If iLen < 2 Then Return psString
        ' These are caught early because trimming both ends would leave a length of 0, and the
        ' check below would then return the quotes unchanged.
        If psString = "''" Then Return ""
        If psString = """""" Then Return ""
        If Left(psString, 1) = "'" Or Left(psString, 1) = """" Then
            iFrom = 2
            iLen = iLen - 1
        End If
        If Right(psString, 1) = "'" Or Right(psString, 1) = """" Then
            iLen = iLen - 1
        End If
        ' Two mismatched quotes such as '" reach a length of 0 here and are returned as they are.
        If iLen < 1 Then Return psString
        Return Mid(psString, iFrom, iLen)
    End Function

    ''' <summary>
    ''' Accepts only "&amp;H..." text; Nothing, short strings or any other prefix give pDefColor.
    ''' With pbVB6 the six digits are read as blue-green-red and reordered with full alpha, so
    ''' "&amp;HFF" pads to "0000FF" and becomes "&amp;HFFFF0000". Any failure, including more than
    ''' six digits, which makes the padding length negative, goes to L1, is logged and returns
    ''' pDefColor.
    ''' </summary>
    Public Function TranlateColor(ByVal psColorString As String, ByVal pDefColor As Drawing.Color, Optional ByVal pbVB6 As Boolean = False) As Drawing.Color
        Dim tmp As String
        Dim sRet As Drawing.Color = pDefColor

        On Error GoTo L1
        If psColorString Is Nothing Then
        Else
            If psColorString.Length <= 2 Then
                Return pDefColor
            End If
            If psColorString.Substring(0, 2) <> "&H" Then
                Return pDefColor
            End If
            tmp = psColorString
            If pbVB6 Then
                tmp = psColorString.Substring(2)
                tmp = New String("0"c, 6 - tmp.Length) + tmp
                tmp = "&HFF" & tmp.Substring(4, 2) & tmp.Substring(2, 2) & tmp.Substring(0, 2)
            End If
            Return Drawing.ColorTranslator.FromHtml(tmp)
        End If

L0:
        On Error Resume Next
        Return sRet
        Exit Function
L1:
        ErrorSave("TranlateColor")
        GoTo L0
        Resume Next
    End Function

    ''' <summary>
    ''' Hands "#" strings straight to FromHtml. "&amp;H" strings are read as blue-green-red, so
    ''' "&amp;H8000" pads to "008000" and becomes "#FF008000". No error handling here: bad hex text
    ''' or more than six digits raise to the caller.
    ''' </summary>
    Public Function TransLateColor(ByVal psColorString As String, ByVal pDefColor As Drawing.Color) As Drawing.Color
        Dim tmp As String
        If psColorString.Length <= 2 Then Return pDefColor
        If Left(psColorString, 1) = "#" Then
            Return System.Drawing.ColorTranslator.FromHtml(psColorString)
        ElseIf Left(psColorString, 2) <> "&H" Then
            Return pDefColor
        End If
        tmp = psColorString
        tmp = Mid(psColorString, 3)
        tmp = New String("0"c, 6 - tmp.Length) + tmp
        tmp = "#FF" & tmp.Substring(4, 2) & tmp.Substring(2, 2) & tmp.Substring(0, 2)
        Return Drawing.ColorTranslator.FromHtml(tmp)
    End Function

    ''' <summary>
    ''' ToArgb as hex is AARRGGBB, and the pieces are taken in reverse order to give "&amp;H" plus
    ''' blue, green and red, so Color.Red ("FFFF0000") gives "&amp;H0000FF". On error a message is
    ''' shown and Nothing is returned.
    ''' </summary>
    Public Function Color2VB6Str(ByVal pColor As Drawing.Color) As String
        Dim sClrBuf, sRet As String

        On Error GoTo L1
        sClrBuf = ""
        sRet = ""
        Dim iType = pColor.ToArgb
        sRet = iType.ToString("X")
        sRet = "&H" & Mid(sRet, 7) & Mid(sRet, 5, 2) & Mid(sRet, 3, 2)
        Return sRet

L0:
        On Error Resume Next
        Exit Function
L1:
        ErrorProc("Color2VB6Str")
        GoTo L0
        Resume Next
    End Function

    ''' <summary>
    ''' Works like TransLateColor but falls back to White.
    ''' </summary>
    Public Function ColorFromVB6(ByVal psVB6ColorStr As String) As Drawing.Color
        Dim tmp As String
        If psVB6ColorStr.Length <= 2 Then Return Drawing.Color.White
        If Left(psVB6ColorStr, 1) = "#" Then
            Return System.Drawing.ColorTranslator.FromHtml(psVB6ColorStr)
        ElseIf Left(psVB6ColorStr, 2) <> "&H" Then
            Return Drawing.Color.White
        End If
        tmp = psVB6ColorStr
        ' A trailing & suffix is dropped, and only the rightmost six digits are kept, so
        ' "&H80000005&" keeps "000005".
        tmp = Mid(psVB6ColorStr, 3).TrimEnd("&"c)
        If tmp.Length > 6 Then tmp = tmp.Substring(tmp.Length - 6)
        tmp = New String("0"c, 6 - tmp.Length) + tmp
        tmp = "#FF" & tmp.Substring(4, 2) & tmp.Substring(2, 2) & tmp.Substring(0, 2)
        Return Drawing.ColorTranslator.FromHtml(tmp)
    End Function

    ''' <summary>
    ''' Reads the input as groups of four hex digits, each becoming one character, ignores any
    ''' remainder shorter than four, and XORs the result through Encrypt with the built-in key.
    ''' Input under four characters gives "".
    ''' </summary>
    Public Function DecryptPWD(ByVal psPWD As String) As String
        Const cKey = "CRYPT_KEY"

        Dim TempStr, HexStr As Object
        Dim OutputStr As String

        If Not Len(psPWD) >= 4 Then Return ""

        Dim OutputERR As Object = Len(psPWD) Mod 4

        OutputStr = ""
        TempStr = psPWD

        Do While Len(TempStr) >= 4
            HexStr = Left(TempStr, 4)
            TempStr = Mid(TempStr, 5)
            ' The string "&H" plus four digits converts implicitly to its numeric value before
            ' Chr, so "0041" becomes character 65.
            OutputStr = OutputStr & Chr("&H" + HexStr)
        Loop

        Return Encrypt(OutputStr, cKey)

    End Function

    ''' <summary>
    ''' Applies the same rotating XOR as Encrypt with the built-in key, then hex-encodes each
    ''' character as two UTF-16 bytes, low byte first, so the output is four times the input length.
    ''' </summary>
    Public Function IDCryptB(ByVal pInStr As String) As String
        Dim longStr_, LongStrKey_ As String
        Dim LongStrLen_, LongStrKeyLen_ As Long
        Dim longLoop_, longPos_ As Long

        longStr_ = pInStr

        LongStrKey_ = "CRYPT_KEY"

        LongStrLen_ = Len(longStr_)
        LongStrKeyLen_ = Len(LongStrKey_)
        longPos_ = 0
        For longLoop_ = 1 To LongStrLen_

            Mid(longStr_, longLoop_, 1) = Chr(Asc(Mid(longStr_, longLoop_, 1)) Xor _
                                              Asc(Mid(LongStrKey_, longPos_ + 1, 1)))
            longPos_ = (longPos_ + 1) Mod LongStrKeyLen_
        Next

        IDCryptB = HexOut(longStr_)

    End Function

    ''' <summary>
    ''' Needs exactly eight characters that IsNumeric accepts. Each digit is weighted
    ''' 1,2,1,2,1,2,4,1, each product is replaced by its digit sum, and the total must be divisible
    ''' by 10. The largest product, 9 x 4 = 36, stays under 100, so two digits always suffice.
    ''' </summary>
    Public Function CheckBNo(ByVal psBNo As String) As Boolean

        Dim myDigit(0) As Integer
        Dim i, sum, mul As Integer

        CheckBNo = False

        If Len(psBNo) <> 8 Then
            Exit Function
        End If

        If IsNumeric(psBNo) = False Then
            Exit Function
        End If

        ReDim myDigit(7)
        For i = 0 To 7
            myDigit(i) = Val(Mid(psBNo, i + 1, 1))
        Next i

        myDigit(0) *= 1
        myDigit(1) *= 2
        myDigit(2) *= 1
        myDigit(3) *= 2
        myDigit(4) *= 1
        myDigit(5) *= 2
        myDigit(6) *= 4
        myDigit(7) *= 1

        ' replace each product by the sum of its tens and units digits
        For i = 0 To 7
            myDigit(i) = Int(myDigit(i) / 10) + myDigit(i) Mod 10
        Next i

        sum = 0
        For mul = 0 To 7
            ' When the seventh digit is 7 its value (7 x 4 = 28, then 10) is left out. For
            ' "12345675" the other values 1,4,3,8,5,3,5 sum to 29, and 29 + 1 = 30 passes the
            ' check below.
            If mul = 6 And (Mid(psBNo, mul + 1, 1)) = "7" Then
            Else
                sum = sum + myDigit(mul)
            End If
        Next mul

        ' if the seventh digit is 7, the sum plus 1 is also accepted
        If (Mid(psBNo, 7, 1)) = "7" Then
            If (sum Mod 10 <> 0 And (sum + 1) Mod 10 <> 0) Then
                Exit Function
            End If
        Else
            If sum Mod 10 <> 0 Then
                Exit Function
            End If
        End If

        CheckBNo = True

    End Function

    ''' <summary>
    ''' Processes pending window messages so the UI stays responsive; event handlers can run again
    ''' before this returns.
    ''' </summary>
    Public Sub DoEvents()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Returns the containing directory. Blank or whitespace-only input gives "", and relative
    ''' names are resolved against the current directory by FileInfo.
    ''' </summary>
    Public Function GetPath(ByVal psFileName As String) As String
        Dim sFile As String
        Dim fi As FileInfo

        sFile = psFileName.Trim
        If sFile = "" Then Return ""

        fi = New FileInfo(psFileName)
        Return fi.DirectoryName
    End Function

    ''' <summary>
    ''' Reads the whole file with the system default encoding, though a byte order mark, if present,
    ''' takes precedence in StreamReader. On failure it shows the error through ErrorProc and
    ''' returns "".
    ''' </summary>
    Public Function GetFileText(ByVal psFileName As String) As String
        Dim sFileBuf As String
        Dim sr1 As StreamReader

        On Error GoTo L1
        Dim sRet As String = ""
        sr1 = New StreamReader(psFileName, System.Text.Encoding.Default)
        sFileBuf = sr1.ReadToEnd()
        sr1.Close()
        sRet = sFileBuf

L0:
        On Error Resume Next
        Return sRet
        Exit Function
L1:
        ErrorProc("GetFileText")
        GoTo L0
        Resume Next
    End Function

    Public Function GetFileName(ByVal psFileName As String) As String
        Dim sFile As String
        Dim fi As FileInfo

        sFile = psFileName.Trim
        If sFile = "" Then Return ""

        fi = New FileInfo(psFileName)
        Return fi.Name
    End Function

    ''' <summary>
    ''' Returns the extension without its dot, so "a.tar.gz" gives "gz", and a name without one
    ''' gives "".
    ''' </summary>
    Public Function GetFileExt(ByVal psFileName As String) As String
        Dim sFile As String
        Dim fi As FileInfo
        Dim sExt As String

        sFile = psFileName.Trim
        If sFile = "" Then Return ""

        fi = New FileInfo(psFileName)
        sExt = fi.Extension
        If sExt = "" Then Return ""
        Return Mid(sExt, 2)
    End Function

    Public Function GetUserName() As String
        Return My.User.Name
    End Function


    Public Function GetComputerName() As String
        Return My.Computer.Name
    End Function

    ''' <summary>
    ''' An existing directory counts as success. Create also builds any missing parent folders, and
    ''' a failure is logged to gERRFile and returns False.
    ''' </summary>
    Public Function MakeDirPath(ByVal psDir As String) As Boolean
        Dim di As DirectoryInfo = New DirectoryInfo(psDir)

        If di.Exists Then
            Return True
        End If

        Try
            di.Create()
            Return True
        Catch ex As Exception
            WriteErr(ex, "bmBase.MakeDirPath")
            Return False
        End Try

    End Function

End Module
