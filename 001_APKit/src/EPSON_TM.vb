' Builds Epson ESC/POS command byte sequences for receipt printers: reset, alignment, character
' size and spacing, absolute positioning, page mode, Code 39, Code 128 and general barcodes, QR
' codes, NV logo printing and deletion, paper cutting, the drawer, and status or ID requests. Each
' function only assembles and returns a new Byte array (ESC_CancelPage_CMD returns one Byte), and
' the caller concatenates the results and writes them to the printer. Composite builders such as
' Set_Top_Logo, Stamp, Print_NV_Data and Locate chain the smaller builders through Add_Array. The
' module holds no mutable state, only Const control and letter codes. Integer arguments reach the
' array through implicit narrowing, so a value outside 0 to 255 throws OverflowException unless
' the function traps errors with On Error.
Option Compare Text

Imports System.Text

Module EPSON_TM

    '控制字元
    Const ESC As Integer = &H1B
    Const FS As Integer = &H1C
    Const GS As Integer = &H1D
    Const Open_Parenthesis As Integer = &H28 '(
    Const Dollar_Sign As Integer = &H24 '$
    ''' <summary>
    ''' Each letter constant holds its ASCII code. VB names ignore case, so c and i are the same
    ''' names as C and I. Any parameter or local with one of these names (X, Y, M, N, L, i) hides
    ''' the constant inside that function.
    ''' </summary>
    Const A As Integer = &H41
    Const B As Integer = &H42
    Const c As Integer = &H43
    Const D As Integer = &H44
    Const E As Integer = &H45
    Const F As Integer = &H46
    Const G As Integer = &H47
    Const H As Integer = &H48
    Const i As Integer = &H49
    Const J As Integer = &H4A
    Const K As Integer = &H4B
    Const L As Integer = &H4C
    Const M As Integer = &H4D
    Const N As Integer = &H4E
    Const O As Integer = &H4F
    Const P As Integer = &H50
    Const Q As Integer = &H51
    Const R As Integer = &H52
    Const S As Integer = &H53
    Const T As Integer = &H54
    Const U As Integer = &H55
    Const V As Integer = &H56
    Const W As Integer = &H57
    Const X As Integer = &H58
    Const Y As Integer = &H59
    Const Z As Integer = &H5A
    Private Declare Sub Sleep Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Long)


    ''' <summary>
    ''' ESC @ resets the printer. ESC_Init_CMD returns the same two bytes, and BCMD_T70PageMode and
    ''' ESC_PageSet_CMD start with them.
    ''' </summary>
    Public Function BCMD_Reset() As Byte()
        Return {ESC, &H40}
    End Function

    Public Function BCMD_OpenDrawer() As Byte()
        Return {&H1B, &H70, &H0, &H19, &HFA, &H0}
    End Function

    ''' <summary>
    ''' Alighment becomes the third byte, so only 0 to 255 is accepted; any other value throws
    ''' OverflowException when the array literal is built.
    ''' </summary>
    Public Function BCMD_SetAlign(ByVal Alighment As Integer) As Byte()
        Return {&H1B, &H61, Alighment}
    End Function

    ''' <summary>
    ''' FS ! takes the mode byte for multi-byte characters, and ESC ! in BCMD_SetENDHDW takes it for
    ''' single-byte characters.
    ''' </summary>
    Public Function BCMD_SetCNDHDW(Optional ByVal DoubleHW As Integer = &HC) As Byte()
        Return {&H1C, &H21, DoubleHW}
    End Function

    Public Function BCMD_SetENDHDW(Optional ByVal DoubleHW As Integer = &H30) As Byte()
        Return {&H1B, &H21, DoubleHW}
    End Function

    ''' <summary>
    ''' Sends ESC ! &amp;H30 and FS ! &amp;HC together, which are the defaults of BCMD_SetENDHDW and
    ''' BCMD_SetCNDHDW.
    ''' </summary>
    Public Function BCMD_SetDHDW() As Byte()
        Return {&H1B, &H21, &H30, &H1C, &H21, &HC}
    End Function

    ''' <summary>
    ''' SH goes to ESC ! and SW goes to FS !, so each value is a whole mode byte for one character
    ''' set, not a height and width pair. The defaults of 0 clear both.
    ''' </summary>
    Public Function BCMD_SetSHSW(Optional ByVal SH As Integer = 0, Optional ByVal SW As Integer = 0) As Byte()
        Return {&H1B, &H21, SH, &H1C, &H21, SW}
    End Function

    ''' <summary>
    ''' FS S takes a left and a right spacing; the left is fixed at 0 and the value becomes the
    ''' right spacing.
    ''' </summary>
    Public Function BCMD_SetCNCharSpace(ByVal CNCharSpace As Integer) As Byte()
        Return {&H1C, &H53, &H0, CNCharSpace}
    End Function

    Public Function BCMD_SetENCharSpace(ByVal ENCharSpace As Integer) As Byte()
        Return {&H1B, &H20, ENCharSpace}
    End Function

    ''' <summary>
    ''' Writes the same value through FS S and ESC SP, so both character sets get one spacing.
    ''' </summary>
    Public Function BCMD_SetCharSpace(Optional ByVal CharSpace As Integer = 1) As Byte()
        Return {&H1C, &H53, &H0, CharSpace, &H1B, &H20, CharSpace}
    End Function

    Public Function BCMD_SetLineSpace(Optional ByVal LineSpace As Integer = 70) As Byte()
        Return {&H1B, &H33, LineSpace}
    End Function

    ''' <summary>
    ''' GS V with mode &amp;H41 and a zero parameter. BCMD_CutV differs only in the mode byte
    ''' &amp;H42. Neither mode is in the three-byte set of GS_V_CMD, so the fourth byte is needed.
    ''' </summary>
    Public Function BCMD_CutALL() As Byte()
        Return {&H1D, &H56, &H41, &H0}
    End Function

    Public Function BCMD_PrintBMP(ByVal KeyCode1 As Integer, ByVal KeyCode2 As Integer) As Byte()
        ' An error jumps to ErrHandler, which logs through ErrorSave, and Resume Next then
        ' continues at the statement after the failing one. A key code above 255 therefore leaves
        ' its byte 0, and the 11-byte array is still returned.
        On Error GoTo ErrHandler
        Dim CheckInstDelPic As String = ""
        Dim CheckInstDelPicDelBmp As String = ""
        Dim BMP(0 To 10) As Byte
        ' Same GS ( L layout as GS_Open_Parenthesis_L_Fn69_CMD, with the last two bytes fixed at 1
        ' instead of Width and Height.
        BMP(0) = &H1D
        BMP(1) = &H28
        BMP(2) = &H4C
        BMP(3) = &H6
        BMP(4) = &H0
        BMP(5) = &H30
        BMP(6) = &H45
        BMP(7) = KeyCode1
        BMP(8) = KeyCode2
        BMP(9) = &H1
        BMP(10) = &H1

        Return BMP
ErrHandler:
        ErrorSave("BCMD_PrintBMP", "")
        Resume Next
        Return BMP
    End Function

    Public Function BCMD_Barcode_39(ByVal sCode As String, Optional ByVal Width As Integer = 2, Optional ByVal Height As Integer = &H50, Optional ByVal CodePostion As Integer = 2) As Byte()
        On Error GoTo ErrHandler
        Dim AA(), BB() As Byte
        Dim i, Length As Integer
        Dim RetCode As String = ""
        Dim CheckBarcodeDoc As String = ""
        ' The text is decoded with Encoding.Default and re-encoded to ASCII, so a character with
        ' no ASCII form arrives as '?'.
        BB = Encoding.Convert(Encoding.Default, Encoding.ASCII, Encoding.Default.GetBytes(sCode))
        Length = BB.Length
        ' Sixteen header bytes plus Length data bytes: "AB12" gives Length 4, a 20-element AA, and
        ' AA(15) = 4. More than 255 characters overflows AA(15); the handler leaves that byte 0
        ' and the copy loop still runs.
        ReDim AA(0 To Length + 15)
        AA(0) = &H1D
        AA(1) = &H48
        AA(2) = &H2
        AA(3) = &H1D
        AA(4) = &H66
        AA(5) = &H1
        AA(6) = &H1D
        AA(7) = &H68
        AA(8) = Height
        AA(9) = &H1D
        AA(10) = &H77
        AA(11) = Width
        AA(12) = &H1D
        AA(13) = &H6B
        AA(14) = &H45
        AA(15) = Length
        For i = 0 To Length - 1
            AA(16 + i) = BB(i)
        Next

        Return AA
ErrHandler:
        ErrorSave("BCMD_Barcode_39", "")
        Resume Next
        Return AA
    End Function

    Public Function BCMD_Barcode_128(ByVal sCode As String, Optional ByVal Width As Integer = 2, Optional ByVal Height As Integer = &H50, Optional ByVal CodePostion As Integer = 2) As Byte()
        On Error GoTo ErrHandler
        Dim AA(), BB() As Byte
        Dim i, Length As Integer
        Dim RetCode As String = ""
        Dim CheckBarcodeDoc As String = ""
        BB = Encoding.Convert(Encoding.Default, Encoding.ASCII, Encoding.Default.GetBytes(sCode))
        Length = BB.Length
        ' Two fixed bytes &H7B &H41 come before the data and are counted, so AA(15) is Length + 2
        ' and the data starts at 18. "1234" gives a 22-byte array with AA(15) = 6. AA(5) is 0
        ' here, where the Code 39 builder writes 1.
        ReDim AA(0 To Length + 17)
        AA(0) = &H1D
        AA(1) = &H48
        AA(2) = &H2
        AA(3) = &H1D
        AA(4) = &H66
        AA(5) = &H0
        AA(6) = &H1D
        AA(7) = &H68
        AA(8) = Height
        AA(9) = &H1D
        AA(10) = &H77
        AA(11) = Width
        AA(12) = &H1D
        AA(13) = &H6B
        AA(14) = &H49
        AA(15) = Length + 2
        AA(16) = &H7B
        AA(17) = &H41
        For i = 0 To Length - 1
            AA(18 + i) = BB(i)
        Next

        Return AA
ErrHandler:
        ErrorSave("BCMD_Barcode_128", "")
        Resume Next
        Return AA
    End Function

    ''' <summary>
    ''' X and Y are the Decimal parameters, not the letter constants. Each is multiplied by 8 and
    ''' split into a low and a high byte: X = 40 gives 320, so XL = 64 and XH = 1. A fractional
    ''' product is rounded when stored in Integer. ESC $ (horizontal) comes before GS $ (vertical).
    ''' </summary>
    Public Function BCMD_SetPosition(ByVal X As Decimal, ByVal Y As Decimal) As Byte()
        On Error GoTo ErrHandler
        Dim RetCode As Byte()
        Dim CheckPosition As String = ""
        Dim CheckPositionDocPos As String = ""
        Dim XL, XH, YL, YH As Integer
        ReDim RetCode(0 To 7)
        XL = X * 8 Mod 256
        XH = Int(X * 8 / 256)
        YL = Y * 8 Mod 256
        YH = Int(Y * 8 / 256)
        RetCode = {&H1B, &H24, XL, XH, &H1D, &H24, YL, YH}
        Return RetCode
ErrHandler:
        ErrorSave("BCMD_SetPosition", "")
        Resume Next
        Return RetCode
    End Function

    Public Function BCMD_T70PageMode(ByVal Width As Decimal, ByVal Length As Decimal, ByVal Direction As Integer) As Byte()
        ' On Error Resume Next skips any assignment that overflows and leaves that byte 0, with no
        ' logging.
        On Error Resume Next
        Dim RetCode As Byte() = New Byte(0 To 20) {}
        Dim WL, WH, LL, LH As Integer
        WL = Width * 8 Mod 256
        WH = Int(Width * 8 / 256)
        LL = Length * 8 Mod 256
        LH = Int(Length * 8 / 256)
        ' The sequence is ESC @, ESC L, GS P with both values 0, ESC W with origin 0,0 and the
        ' scaled width and length, then ESC T with Direction. The scaling matches
        ' BCMD_SetPosition: a Length of 100 gives 800, so LL = 32 and LH = 3.
        RetCode(0) = &H1B
        RetCode(1) = &H40
        RetCode(2) = &H1B
        RetCode(3) = &H4C
        RetCode(4) = &H1D
        RetCode(5) = &H50
        RetCode(6) = &H0
        RetCode(7) = &H0
        RetCode(8) = &H1B
        RetCode(9) = &H57
        RetCode(10) = &H0
        RetCode(11) = &H0
        RetCode(12) = &H0
        RetCode(13) = &H0
        RetCode(14) = WL
        RetCode(15) = WH
        RetCode(16) = LL
        RetCode(17) = LH
        RetCode(18) = &H1B
        RetCode(19) = &H54
        RetCode(20) = Direction
        Return RetCode
    End Function

    Public Function BCMD_EndPageMode() As Byte()
        Return {&HC}
    End Function

    ''' <summary>
    ''' ESC d feeds iLine lines (5 by default) before ESC i, so the cut falls below the last printed
    ''' line.
    ''' </summary>
    Public Function BCMD_CutPaper(Optional ByVal iLine As Integer = 5) As Byte()
        Return {&H1B, &H64, iLine, &H1B, &H69}
    End Function

    Public Function BCMD_CutV() As Byte()
        Return {&H1D, &H56, &H42, &H0}
    End Function

    ''' <summary>
    ''' The model byte is fixed at &amp;H32 and the error level at &amp;H31, while ESC_QRCode_CMD
    ''' and ESC_QRCode_UTF8 take both from the caller. The text is encoded with Encoding.Default and
    ''' then converted to UTF-8.
    ''' </summary>
    Public Function BCMD_QRCode(ByVal PrintData As String, Optional ByVal QRSize As Integer = 6) As Byte()
        On Error GoTo ErrHandler
        Dim tCode(), ReturnCode() As Byte
        Dim i, PL, PH, CN, QRmode As Integer
        tCode = Encoding.Convert(Encoding.Default, Encoding.UTF8, Encoding.Default.GetBytes(PrintData))
        CN = tCode.Length
        QRmode = &H32
        ' The store-data length counts the three bytes &H31 &H50 &H30 ahead of the data, hence CN
        ' + 3 split into low and high: "ABC" gives PL 6 and PH 0, and 300 bytes give 303, so PL 47
        ' and PH 1. Above 65532 bytes PH overflows, and the handler leaves its byte 0.
        PL = (CN + 3) Mod 256
        PH = Int((CN + 3) / 256)
        ' The buffer holds 33 header bytes (0 to 32), CN data bytes and an 8-byte trailer, so its
        ' top index is CN + 40; "ABC" gives 44 bytes.
        ReDim ReturnCode(0 To CN + 40)
        ReturnCode(0) = &H1D
        ReturnCode(1) = &H28
        ReturnCode(2) = &H6B
        ReturnCode(3) = &H4
        ReturnCode(4) = &H0
        ReturnCode(5) = &H31
        ReturnCode(6) = &H41
        ReturnCode(7) = QRmode
        ReturnCode(8) = &H0
        ReturnCode(9) = &H1D
        ReturnCode(10) = &H28
        ReturnCode(11) = &H6B
        ReturnCode(12) = &H3
        ReturnCode(13) = &H0
        ReturnCode(14) = &H31
        ReturnCode(15) = &H43
        ReturnCode(16) = QRSize
        ReturnCode(17) = &H1D
        ReturnCode(18) = &H28
        ReturnCode(19) = &H6B
        ReturnCode(20) = &H3
        ReturnCode(21) = &H0
        ReturnCode(22) = &H31
        ReturnCode(23) = &H45
        ReturnCode(24) = &H31
        PL = (CN + 3) Mod 256
        PH = Int((CN + 3) / 256)
        ReturnCode(25) = &H1D
        ReturnCode(26) = &H28
        ' &H1B, &H1C and &H1D are used as indexes 27, 28 and 29, so the header stays contiguous
        ' from 25 to 32. The same holds for &H24 (36) and &H28 (40) in the trailer.
        ReturnCode(&H1B) = &H6B
        ReturnCode(&H1C) = PL
        ReturnCode(&H1D) = PH
        ReturnCode(30) = &H31
        ReturnCode(31) = &H50
        ReturnCode(32) = &H30

        For i = 1 To CN
            ReturnCode(32 + i) = tCode(i - 1)
        Next

        ' The closing GS ( k command with function &H51 starts right after the last data byte at
        ' 32 + CN.
        ReturnCode(33 + CN) = &H1D
        ReturnCode(34 + CN) = &H28
        ReturnCode(35 + CN) = &H6B
        ReturnCode(&H24 + CN) = &H3
        ReturnCode(37 + CN) = &H0
        ReturnCode(38 + CN) = &H31
        ReturnCode(39 + CN) = &H51
        ReturnCode(&H28 + CN) = &H30

        Return ReturnCode

ErrHandler:
        ErrorSave("BCMD_QRCode", "")
        Resume Next
        Return ReturnCode
    End Function

#Region "EPSON TM-T88"

    '//TM-T88-V-aP
    Public Function Set_Top_Logo(ByVal KeyCode1 As Integer, ByVal KeyCode2 As Integer, ByVal Position As Byte, ByVal RemovedLine As Byte) As Byte()
        ' Fn62 carries the key codes, position and removed-line byte. Fn64 follows with all five
        ' enable bytes set to &H31, and Fn65 with &H30, &H30 comes last. Each part is appended
        ' through Add_Array.
        Dim CMD1 As Byte() = FS_Open_Parenthesis_E_Fn62_CMD(KeyCode1, KeyCode2, Position, RemovedLine)
        Dim R1 As Byte() = FS_Open_Parenthesis_E_Fn64_CMD(&H31, &H31, &H31, &H31, &H31)
        Dim CMD2 As Byte() = Add_Array(CMD1, R1)
        R1 = FS_Open_Parenthesis_E_Fn65_CMD(&H30, &H30)
        CMD2 = Add_Array(CMD2, R1)
        Return CMD2
    End Function

    ''' <summary>
    ''' Fn60 with mode &amp;H30, then the same Fn65 &amp;H30, &amp;H30 tail used by Set_Top_Logo.
    ''' </summary>
    Public Function Disable_Set_Top_Logo() As Byte()
        Dim R1 As Byte() = FS_Open_Parenthesis_E_Fn60_CMD(&H30)
        Dim R2 As Byte() = FS_Open_Parenthesis_E_Fn65_CMD(&H30, &H30)
        Return Add_Array(R1, R2)
    End Function

    Public Function FS_Open_Parenthesis_E_Fn60_CMD(ByVal Cancel_Mode As Byte) As Byte()
        ' In every FS ( and GS ( builder here, the fourth and fifth bytes are a little-endian
        ' count of the bytes after them. Here the 6 covers &H3C, &H2, Cancel_Mode, C, L and R.
        ' Adding or removing a byte requires changing this count.
        Return {FS, Open_Parenthesis, E, &H6, &H0, &H3C, &H2, Cancel_Mode, c, L, R}
    End Function

    Public Function FS_Open_Parenthesis_E_Fn62_CMD(ByVal KeyCode1 As Integer, ByVal KeyCode2 As Integer, ByVal Position As Byte, ByVal RemovedLine As Byte) As Byte()
        Return {FS, Open_Parenthesis, E, &H6, &H0, &H3E, &H2, KeyCode1, KeyCode2, Position, RemovedLine}
    End Function

    Public Function FS_Open_Parenthesis_E_Fn64_CMD(ByVal Fn1_Enable As Byte, ByVal Fn2_Enable As Byte, ByVal Fn3_Enable As Byte, ByVal Fn4_Enable As Byte, ByVal Fn5_Enable As Byte) As Byte()
        ' The count &HC (12) covers &H40, &H2 and ten more bytes, in which each of the five enable
        ' values follows its own selector (&H30, &H40, A, B, C).
        Dim CMD As Byte() = {FS, Open_Parenthesis, E, &HC, &H0, &H40, &H2, &H30, Fn1_Enable, &H40, Fn2_Enable, A, Fn3_Enable, B, Fn4_Enable, c, Fn5_Enable}
        Return CMD
    End Function

    Public Function FS_Open_Parenthesis_E_Fn65_CMD(ByVal Top_Bottom As Byte, ByVal Enable_Flag As Byte) As Byte()
        Return {FS, Open_Parenthesis, E, &H4, &H0, &H41, &H2, Top_Bottom, Enable_Flag}
    End Function

    Public Function GS_aa_CMD(ByVal Mode As Integer) As Byte()
        Return {&H1D, &H61, Mode}
    End Function

    Public Function GS_V_CMD(ByVal Mode As Integer, ByVal Motion_Unit As Integer) As Byte()
        ' Modes 0, 1, &H30 and &H31 give three bytes and drop Motion_Unit. Any other mode, such as
        ' &H41 with 5, gets Motion_Unit as a fourth byte.
        If Mode = &H31 Or Mode = &H30 Or Mode = &H1 Or Mode = &H0 Then
            Return {GS, V, Mode}
        Else
            Return {GS, V, Mode, Motion_Unit}
        End If
    End Function

    Public Function ESC_cc_Five_CMD(ByVal Panel_Button As Integer) As Byte()
        Return {ESC, &H63, &H35, Panel_Button}
    End Function

#End Region

#Region "EPSON TM-T88-IV"

    Public Function Stamp(ByVal KeyCode1 As Integer, ByVal KeyCode2 As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal LineSpace As Integer, ByVal CharSpace As Integer, ByVal OffSet As Integer) As Byte()
        ' Always positions at row 0 and column 0 through Print_NV_Data, then appends
        ' GS_V_CMD(&H31, 0), which gives three bytes because &H31 is in the short-mode set.
        Dim CMD1 As Byte() = Print_NV_Data(0, 0, KeyCode1, KeyCode2, Width, Height, LineSpace, CharSpace, OffSet)
        Dim R1 As Byte() = GS_V_CMD(&H31, &H0)
        Dim CMD = Add_Array(CMD1, R1)
        Return CMD
    End Function

    ''' <summary>
    ''' No return type is declared, so the result is an Object holding the Byte array, and Stamp
    ''' relies on implicit conversion back to Byte(). The bytes from Locate come before the GS ( L
    ''' command.
    ''' </summary>
    Public Function Print_NV_Data(ByVal Row As Decimal, ByVal Col As Integer, ByVal KeyCode1 As Integer, ByVal KeyCode2 As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal LineSpace As Integer, ByVal CharSpace As Integer, ByVal OffSet As Integer)
        Dim CMD1 As Byte() = Locate(Row, Col, LineSpace, CharSpace, OffSet)
        Dim R1 As Byte() = GS_Open_Parenthesis_L_Fn69_CMD(KeyCode1, KeyCode2, Width, Height)
        Dim CMD = Add_Array(CMD1, R1)
        Return CMD
    End Function

    ''' <summary>
    ''' Copies Source1 and then Source2 into a new array of the combined length, and neither input
    ''' is changed despite ByRef. {1, 2} and {3} give {1, 2, 3}, two empty arrays give an empty
    ''' array, and Nothing for either throws NullReferenceException.
    ''' </summary>
    Public Function Add_Array(ByRef Source1 As Byte(), ByRef Source2 As Byte()) As Byte()
        Dim Length1 As Long = Source1.Length
        Dim Length2 As Long = Source2.Length
        Dim ReturnArray(0 To Length1 + Length2 - 1) As Byte
        Dim Index As Long
        For Index = 0 To Length1 - 1
            ReturnArray(Index) = Source1(Index)
        Next
        For Index = 0 To Length2 - 1
            ReturnArray(Index + Length1) = Source2(Index)
        Next
        Return ReturnArray
    End Function

    ''' <summary>
    ''' LineSpace is clamped to 0..24. The horizontal value is Col * (12 + CharSpace) and the
    ''' vertical value is (Row + 1) * (24 + LineSpace) + OffSet. Row 0, Col 3, LineSpace 6,
    ''' CharSpace 0 and OffSet 0 give 36 and 30.
    ''' </summary>
    Private Function Locate(ByVal Row As Decimal, ByVal Col As Integer, ByVal LineSpace As Integer, ByVal CharSpace As Integer, ByVal OffSet As Integer) As Byte()
        If LineSpace > 24 Then LineSpace = 24
        If LineSpace < 0 Then LineSpace = 0
        Dim GS_PH, GS_PL, ESC_PH As Integer
        Dim ESC_PL As Integer = (Col * (12 + CharSpace)) Mod 256
        ESC_PH = Int(Col * (12 + CharSpace) / 256)
        ' A vertical value of 0 or less is replaced by the value for Row 4. With LineSpace 6 and
        ' OffSet -40, row 0 gives -10, so 5 * 30 - 40 = 110 is used. OffSet must stay above -5 *
        ' (24 + LineSpace), or this value is also negative and GS_Dollar_Sign_CMD throws
        ' OverflowException.
        If (Row + 1) * (24 + LineSpace) + OffSet > 0 Then
            GS_PL = ((Row + 1) * (24 + LineSpace) + OffSet) Mod 256
            GS_PH = Int(((Row + 1) * (24 + LineSpace) + OffSet) / 256)
        Else
            Row = 4
            GS_PL = ((Row + 1) * (24 + LineSpace) + OffSet) Mod 256
            GS_PH = Int(((Row + 1) * (24 + LineSpace) + OffSet) / 256)
        End If
        ' GS $ (vertical) comes before ESC $ (horizontal).
        Dim CMD1 As Byte() = GS_Dollar_Sign_CMD(GS_PL, GS_PH)
        Dim R1 As Byte() = ESC_Dollar_Sign_CMD(ESC_PL, ESC_PH)
        Dim CMD As Byte() = Add_Array(CMD1, R1)
        Return CMD
    End Function

    Public Function Del_Logo(ByVal KeyCode1 As Integer, ByVal KeyCode2 As Integer) As Byte()
        ' Key codes are clamped to &H20..&H7E, so 10 becomes &H20 and 200 becomes &H7E.
        If KeyCode1 < &H20 Then KeyCode1 = &H20
        If KeyCode2 < &H20 Then KeyCode2 = &H20
        If KeyCode1 > &H7E Then KeyCode1 = &H7E
        If KeyCode2 > &H7E Then KeyCode2 = &H7E
        Dim CMD As Byte() = GS_Open_Parenthesis_L_Fn66_CMD(KeyCode1, KeyCode2)
        Return CMD
    End Function

    Public Function GS_I_CMD(ByVal ID As Byte) As Byte()
        Return {GS, i, ID}
    End Function

    Public Function GS_Open_Parenthesis_L_Fn66_CMD(ByVal KeyCode1 As Integer, ByVal KeyCode2 As Integer) As Byte()
        Return {GS, Open_Parenthesis, L, &H4, &H0, &H30, B, KeyCode1, KeyCode2}
    End Function

    Public Function GS_Open_Parenthesis_L_Fn69_CMD(ByVal KeyCode1 As Integer, ByVal KeyCode2 As Integer, ByVal Width As Integer, ByVal Height As Integer) As Byte()
        Return {GS, Open_Parenthesis, L, &H6, &H0, &H30, E, KeyCode1, KeyCode2, Width, Height}
    End Function

    Public Function GS_Dollar_Sign_CMD(ByVal L_Position As Integer, ByVal H_Position As Integer) As Byte()
        Return {GS, Dollar_Sign, L_Position, H_Position}
    End Function

    Public Function ESC_Dollar_Sign_CMD(ByVal L_Position As Integer, ByVal H_Position As Integer) As Byte()
        Return {ESC, Dollar_Sign, L_Position, H_Position}
    End Function

    Public Function ESC_ASB_CMD(ByVal SetOn_Off As Integer) As Byte()
        ' The flag is multiplied by &HF, so 1 gives &HF and 0 gives 0. 17 is the largest value
        ' that fits a byte, and 18 (270) throws OverflowException.
        Return {GS, &H61, SetOn_Off * &HF}
    End Function

    Public Function ESC_Barcode_CMD(ByVal HRI As Integer, ByVal FontType As Integer, ByVal Height As Integer, ByVal Width As Integer, ByVal BarcodeType As Integer, ByVal PrintData As String) As Byte()
        ' Works like BCMD_Barcode_39, but every setting comes from the caller and nothing traps
        ' errors, so data over 255 bytes throws at ReturnCode(15). The local L hides the letter
        ' constant L.
        Dim CB As Byte() = Encoding.Convert(Encoding.Default, Encoding.ASCII, Encoding.Default.GetBytes(PrintData))
        Dim L As Integer = CB.Length
        Dim ReturnCode(0 To L + &HF) As Byte
        ReturnCode(0) = &H1D
        ReturnCode(1) = &H48
        ReturnCode(2) = HRI
        ReturnCode(3) = &H1D
        ReturnCode(4) = &H66
        ReturnCode(5) = FontType
        ReturnCode(6) = &H1D
        ReturnCode(7) = &H68
        ReturnCode(8) = Height
        ReturnCode(9) = &H1D
        ReturnCode(10) = &H77
        ReturnCode(11) = Width
        ReturnCode(12) = &H1D
        ReturnCode(13) = &H6B
        ReturnCode(14) = BarcodeType
        ReturnCode(15) = L
        For i As Integer = 0 To L - 1
            ReturnCode(16 + i) = CB(i)
        Next
        Return ReturnCode
    End Function

    ''' <summary>
    ''' Returns a single Byte rather than an array, so a caller must wrap it before passing it to
    ''' Add_Array.
    ''' </summary>
    Public Function ESC_CancelPage_CMD() As Byte
        Return &H18
    End Function

    Public Function ESC_ClearBuffer_CMD() As Byte()
        ' A fixed ten-byte sequence that starts with &H10, the same lead byte as ESC_DLE_ENQ_CMD
        ' and ESC_DLE_EOT_CMD.
        Return {&H10, &H14, &H8, &H1, &H3, &H14, &H1, &H6, &H2, &H8}
    End Function

    ''' <summary>
    ''' Follows the same rule as GS_V_CMD; here M and N are the parameters and hide the letter
    ''' constants.
    ''' </summary>
    Public Function ESC_CutPaper_CMD(ByVal M As Integer, ByVal N As Integer) As Byte()
        If M = &H31 Or M = &H30 Or M = &H1 Or M = &H0 Then
            Return {GS, V, M}
        Else
            Return {GS, V, M, N}
        End If
    End Function

    Public Function ESC_DLE_ENQ_CMD(ByVal Fn As Integer) As Byte()
        Return {&H10, &H5, Fn}
    End Function

    Public Function ESC_DLE_EOT_CMD(ByVal Fn As Integer) As Byte()
        Return {&H10, &H4, Fn}
    End Function

    Public Function ESC_Init_CMD() As Byte()
        Return {ESC, &H40}
    End Function

    ''' <summary>
    ''' Col is 1-based through (Col - 1) * 12, so Col 1 gives 0 and Col 0 gives -12, which throws
    ''' OverflowException. Row maps to Row * 30 + 34, so Row 2 gives 94 and Row 1.5 gives 79. Unlike
    ''' Locate, ESC $ comes first.
    ''' </summary>
    Public Function ESC_Locate_Bar_CMD(ByVal Row As Decimal, ByVal Col As Integer) As Byte()
        Dim ReturnCode(0 To 7) As Byte
        Dim ESC_PL As Integer = ((Col - 1) * 12) Mod 256
        Dim ESC_PH As Integer = Int(((Col - 1) * 12) / 256)
        Dim GS_PL As Integer = (Row * 30 + 34) Mod 256
        Dim GS_PH As Integer = Int((Row * 30 + 34) / 256)
        ReturnCode(0) = ESC
        ReturnCode(1) = &H24
        ReturnCode(2) = ESC_PL
        ReturnCode(3) = ESC_PH
        ReturnCode(4) = GS
        ReturnCode(5) = &H24
        ReturnCode(6) = GS_PL
        ReturnCode(7) = GS_PH
        Return ReturnCode
    End Function

    ''' <summary>
    ''' The vertical value is Row * 26, so Row 10 gives 260: GS_PL 4 and GS_PH 1.
    ''' </summary>
    Public Function ESC_Locate_CMD(ByVal Row As Integer, ByVal Col As Integer) As Byte()
        Dim ReturnCode(0 To 7) As Byte
        Dim ESC_PL As Integer = ((Col - 1) * 12) Mod 256
        Dim ESC_PH As Integer = Int(((Col - 1) * 12) / 256)
        Dim GS_PL As Integer = (Row * 26) Mod 256
        Dim GS_PH As Integer = Int((Row * 26) / 256)
        ReturnCode(0) = ESC
        ReturnCode(1) = &H24
        ReturnCode(2) = ESC_PL
        ReturnCode(3) = ESC_PH
        ReturnCode(4) = GS
        ReturnCode(5) = &H24
        ReturnCode(6) = GS_PL
        ReturnCode(7) = GS_PH
        Return ReturnCode
    End Function

    ''' <summary>
    ''' The vertical value is Row * 30 - 14, so Row must be at least 1. Row 1 gives 16, and Row 0
    ''' gives -14, which throws OverflowException.
    ''' </summary>
    Public Function ESC_Locate_QR_CMD(ByVal Row As Integer, ByVal Col As Integer) As Byte()
        Dim ReturnCode(0 To 7) As Byte
        Dim ESC_PL As Integer = ((Col - 1) * 12) Mod 256
        Dim ESC_PH As Integer = Int(((Col - 1) * 12) / 256)
        Dim GS_PL As Integer = (Row * 30 - 14) Mod 256
        Dim GS_PH As Integer = Int((Row * 30 - 14) / 256)
        ReturnCode(0) = ESC
        ReturnCode(1) = &H24
        ReturnCode(2) = ESC_PL
        ReturnCode(3) = ESC_PH
        ReturnCode(4) = GS
        ReturnCode(5) = &H24
        ReturnCode(6) = GS_PL
        ReturnCode(7) = GS_PH
        Return ReturnCode
    End Function

    ''' <summary>
    ''' Builds the same 21 bytes as BCMD_T70PageMode, but Width is Integer and an overflow reaches
    ''' the caller instead of being skipped.
    ''' </summary>
    Public Function ESC_PageSet_CMD(ByVal Width As Integer, ByVal Length As Decimal, ByVal Direction As Integer) As Byte()
        Dim RetCode As Byte() = New Byte(0 To 20) {}
        Dim WL, WH, LL, LH As Integer
        WL = Width * 8 Mod 256
        WH = Int(Width * 8 / 256)
        LL = Length * 8 Mod 256
        LH = Int(Length * 8 / 256)
        RetCode(0) = &H1B
        RetCode(1) = &H40
        RetCode(2) = &H1B
        RetCode(3) = &H4C
        RetCode(4) = &H1D
        RetCode(5) = &H50
        RetCode(6) = &H0
        RetCode(7) = &H0
        RetCode(8) = &H1B
        RetCode(9) = &H57
        RetCode(10) = &H0
        RetCode(11) = &H0
        RetCode(12) = &H0
        RetCode(13) = &H0
        RetCode(14) = WL
        RetCode(15) = WH
        RetCode(16) = LL
        RetCode(17) = LH
        RetCode(18) = &H1B
        RetCode(19) = &H54
        RetCode(20) = Direction
        Return RetCode
    End Function

    ''' <summary>
    ''' The position comes first, as GS $ with Row * 30 and then ESC $ with (Col - 1) * 12. The text
    ''' is encoded with Encoding.Default and copied after a 17-byte header, giving 17 + CT bytes.
    ''' </summary>
    Public Function ESC_Prn_CMD(ByVal Row As Decimal, ByVal Col As Integer, ByVal FontType As Integer, ByVal Emphasized As Integer, ByVal DoubleH As Integer, ByVal DoubleW As Integer, ByVal UnderLine As Integer, ByVal PrintData As String) As Byte()
        Dim CC As Byte() = Encoding.Default.GetBytes(PrintData)
        Dim CT As Integer = CC.Length
        Dim ReturnCode As Byte()
        Dim i, W, UL As Integer
        Dim GS_PL As Integer = (Row * 30) Mod 256
        Dim GS_PH As Integer = Int((Row * 30) / 256)
        Dim ESC_PL As Integer = ((Col - 1) * 12) Mod 256
        Dim ESC_PH As Integer = Int(((Col - 1) * 12) / 256)

        ' A size above 1 selects the multiplier form: GS ! gets DoubleH + 16 * DoubleW, so DoubleH
        ' 2 and DoubleW 3 give 50. Emphasis and underline go as separate ESC E and ESC - commands.
        If DoubleW > 1 Or DoubleH > 1 Then
            ReDim ReturnCode(0 To 16 + CT)
            W = 1 * DoubleH + 16 * DoubleW
            Emphasized = Emphasized
            UL = UnderLine
            ReturnCode(0) = GS
            ReturnCode(1) = &H24
            ReturnCode(2) = GS_PL
            ReturnCode(3) = GS_PH
            ReturnCode(4) = ESC
            ReturnCode(5) = &H24
            ReturnCode(6) = ESC_PL
            ReturnCode(7) = ESC_PH
            ReturnCode(8) = ESC
            ReturnCode(9) = &H45
            ReturnCode(10) = Emphasized
            ReturnCode(11) = ESC
            ReturnCode(12) = &H2D
            ReturnCode(13) = UL
            ReturnCode(14) = &H1D
            ReturnCode(15) = &H21
            ReturnCode(16) = W

            For i = 1 To CT
                ReturnCode(16 + i) = CC(i - 1)
            Next
            Return ReturnCode
        Else
            ReDim ReturnCode(0 To 16 + CT)
            ' With 0/1 flags, the flags are packed three ways: GS ! gets DoubleH + 16 * DoubleW,
            ' ESC ! gets FontType + 8 * Emphasized + 16 * DoubleH + 32 * DoubleW + 128 *
            ' UnderLine, and FS ! gets 4 * DoubleW + 8 * DoubleH + 128 * UnderLine. FontType 1,
            ' Emphasized 1 and DoubleH 1 give 1, 25 and 8.
            W = 1 * DoubleH + 16 * DoubleW
            Emphasized = 1 * FontType + 8 * Emphasized + 16 * DoubleH + 32 * DoubleW + 128 * UnderLine
            UL = 4 * DoubleW + 8 * DoubleH + 128 * UnderLine
            ReturnCode(0) = GS
            ReturnCode(1) = &H24
            ReturnCode(2) = GS_PL
            ReturnCode(3) = GS_PH
            ReturnCode(4) = ESC
            ReturnCode(5) = &H24
            ReturnCode(6) = ESC_PL
            ReturnCode(7) = ESC_PH
            ReturnCode(8) = &H1D
            ReturnCode(9) = &H21
            ReturnCode(10) = W
            ReturnCode(11) = &H1B
            ReturnCode(12) = &H21
            ReturnCode(13) = Emphasized
            ReturnCode(14) = &H1C
            ReturnCode(15) = &H21
            ReturnCode(16) = UL

            For i = 1 To CT
                ReturnCode(16 + i) = CC(i - 1)
            Next
            Return ReturnCode
        End If
    End Function

    Public Function ESC_ProcessID_CMD(ByVal D1 As Integer, ByVal D2 As Integer, ByVal D3 As Integer, ByVal D4 As Integer) As Byte()
        ' GS ( H with a count of 6, two fixed &H30 bytes and four ID bytes. ESC_Send_Counter_CMD
        ' builds the same command from a number.
        Return {&H1D, &H28, &H48, &H6, &H0, &H30, &H30, D1, D2, D3, D4}
    End Function

    ''' <summary>
    ''' Uses the same CT + 41 byte layout as BCMD_QRCode, but the text goes straight to UTF-8 and
    ''' the model, size and error level come from the caller. Nothing traps errors here, so data
    ''' over 65532 bytes throws when PH is stored.
    ''' </summary>
    Public Function ESC_QRCode_UTF8(ByVal QRModel As Integer, ByVal QRSize As Integer, ByVal QRErrorLevel As Integer, ByVal PrintData As String) As Byte()
        Dim CC As Byte() = Encoding.UTF8.GetBytes(PrintData)
        Dim CT, PL, PH As Integer
        Dim ReturnCode() As Byte
        Dim i As Integer
        CT = CC.Length
        PL = (CT + 3) Mod 256
        PH = Int((CT + 3) / 256)
        ReDim ReturnCode(0 To CT + &H28)
        ReturnCode(0) = &H1D
        ReturnCode(1) = &H28
        ReturnCode(2) = &H6B
        ReturnCode(3) = &H4
        ReturnCode(4) = &H0
        ReturnCode(5) = &H31
        ReturnCode(6) = &H41
        ReturnCode(7) = QRModel
        ReturnCode(8) = &H0
        ReturnCode(9) = &H1D
        ReturnCode(10) = &H28
        ReturnCode(11) = &H6B
        ReturnCode(12) = &H3
        ReturnCode(13) = &H0
        ReturnCode(14) = &H31
        ReturnCode(15) = &H43
        ReturnCode(16) = QRSize
        ReturnCode(17) = &H1D
        ReturnCode(18) = &H28
        ReturnCode(19) = &H6B
        ReturnCode(20) = &H3
        ReturnCode(21) = &H0
        ReturnCode(22) = &H31
        ReturnCode(23) = &H45
        ReturnCode(24) = QRErrorLevel
        PL = (CT + 3) Mod 256
        PH = Int((CT + 3) / 256)
        ReturnCode(25) = &H1D
        ReturnCode(26) = &H28
        ReturnCode(&H1B) = &H6B
        ReturnCode(&H1C) = PL
        ReturnCode(&H1D) = PH
        ReturnCode(30) = &H31
        ReturnCode(31) = &H50
        ReturnCode(32) = &H30

        For i = 1 To CT
            ReturnCode(32 + i) = CC(i - 1)
        Next

        ReturnCode(33 + CT) = &H1D
        ReturnCode(34 + CT) = &H28
        ReturnCode(35 + CT) = &H6B
        ReturnCode(&H24 + CT) = &H3
        ReturnCode(37 + CT) = &H0
        ReturnCode(38 + CT) = &H31
        ReturnCode(39 + CT) = &H51
        ReturnCode(&H28 + CT) = &H30

        Return ReturnCode
    End Function

    Public Function ESC_QRCode_CMD(ByVal QRModel As Integer, ByVal QRSize As Integer, ByVal QRErrorLevel As Integer, ByVal PrintData As String) As Byte()
        ' Matches ESC_QRCode_UTF8 except that the data bytes come from Encoding.Default.
        Dim CC As Byte() = Encoding.Default.GetBytes(PrintData)
        Dim CT, PL, PH As Integer
        Dim ReturnCode() As Byte
        Dim i As Integer
        CT = CC.Length
        PL = (CT + 3) Mod 256
        PH = Int((CT + 3) / 256)
        ReDim ReturnCode(0 To CT + &H28)
        ReturnCode(0) = &H1D
        ReturnCode(1) = &H28
        ReturnCode(2) = &H6B
        ReturnCode(3) = &H4
        ReturnCode(4) = &H0
        ReturnCode(5) = &H31
        ReturnCode(6) = &H41
        ReturnCode(7) = QRModel
        ReturnCode(8) = &H0
        ReturnCode(9) = &H1D
        ReturnCode(10) = &H28
        ReturnCode(11) = &H6B
        ReturnCode(12) = &H3
        ReturnCode(13) = &H0
        ReturnCode(14) = &H31
        ReturnCode(15) = &H43
        ReturnCode(16) = QRSize
        ReturnCode(17) = &H1D
        ReturnCode(18) = &H28
        ReturnCode(19) = &H6B
        ReturnCode(20) = &H3
        ReturnCode(21) = &H0
        ReturnCode(22) = &H31
        ReturnCode(23) = &H45
        ReturnCode(24) = QRErrorLevel
        PL = (CT + 3) Mod 256
        PH = Int((CT + 3) / 256)
        ReturnCode(25) = &H1D
        ReturnCode(26) = &H28
        ReturnCode(&H1B) = &H6B
        ReturnCode(&H1C) = PL
        ReturnCode(&H1D) = PH
        ReturnCode(30) = &H31
        ReturnCode(31) = &H50
        ReturnCode(32) = &H30

        For i = 1 To CT
            ReturnCode(32 + i) = CC(i - 1)
        Next

        ReturnCode(33 + CT) = &H1D
        ReturnCode(34 + CT) = &H28
        ReturnCode(35 + CT) = &H6B
        ReturnCode(&H24 + CT) = &H3
        ReturnCode(37 + CT) = &H0
        ReturnCode(38 + CT) = &H31
        ReturnCode(39 + CT) = &H51
        ReturnCode(&H28 + CT) = &H30

        Return ReturnCode
    End Function

    Public Function ESC_Send_Counter_CMD(ByVal num As Integer) As Byte()
        Dim ReturnCode As Byte()
        ' Formats num as exactly three characters. Str puts a space before non-negative values,
        ' LTrim drops it, and Right keeps the last three, so 7 gives "007" and 1234 gives "234".
        ' Mid from a position returns the rest of the string, and Asc takes its first character.
        Dim N1 As String = Right("000" & LTrim(Str(num)), 3)
        Dim n2, N3, n4 As Integer
        Dim BarCode As Byte()
        n2 = Asc(Mid(N1, 1))
        N3 = Asc(Mid(N1, 2))
        n4 = Asc(Mid(N1, 3))
        ' Uses the ESC_ProcessID_CMD layout with the first ID byte fixed at &H20, so 7 gives &H20,
        ' &H30, &H30, &H37.
        BarCode = {&H1D, &H28, &H48, &H6, &H0, &H30, &H30, &H20, n2, N3, n4}
        ReturnCode = BarCode
        Return ReturnCode
    End Function

#End Region

End Module
