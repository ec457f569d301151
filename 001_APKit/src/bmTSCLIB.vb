Option Compare Text
Option Strict Off
Option Explicit On
Option Infer Off

Imports System.Text

#Const TEST_TSCLIB = 1

''' <summary>
''' 2014/08/04
''' </summary>
Friend Module bmTSCLIB

#Region "宣告"

    '
    'Open port function
    'Description:  When use USB or IP port, you don't need to assign the parallel port address,
    '              PrinterName is necessary.
    '              When use Parallel port, the function like openport(3), printername is useless
    '              in the function.
    'Example for USB port: openport("TSC TTP-243 series")
    'Example for IP port:  openport("192.168.1.10")
    'Example for Parallel: openport(3) -> use the port 'LPT3'
    Public Declare Sub openport Lib "tsclib.dll" Alias "openport" (ByVal PrinterName As String)
    '
    'Close port function
    'Description:  close the port ever used
    'Example:      closeport
    Public Declare Sub closeport Lib "tsclib.dll" Alias "closeport" ()
    '
    'Send command function
    'Description:  tsclib use sendcommand() as the method of communication with printer.
    'Example:      ex: sendcommand("PRINT 1,1" & vbcrlf)
    Public Declare Sub sendcommand Lib "tsclib.dll" Alias "sendcommand" (ByVal command_Renamed As String)
    '
    'Setup function
    'Description:  setup the paper size, printing speed, density, sensor type, 
    '              vertical distance, horizontal shift distance of label
    'Example:      ex: setup("40","30","4","8","0","3","0")
    '
    'Setup function
    'Description:  setup the paper size, printing speed, density, sensor type, 
    '              vertical distance, horizontal shift distance of label
    'Example:      ex: setup("40","30","4","8","0","3","0")
    Public Declare Sub setup Lib "tsclib.dll" Alias "setup" (ByVal LabelWidth As String, ByVal LabelHeight As String, ByVal Speed As String, ByVal Density As String, ByVal Sensor As String, ByVal Vertical As String, ByVal Offset As String)
    '
    'Downloadpcx function
    'Description:  downloading PCX file into printer
    'Example:      downloadpcx("Intel.pcx","Intel.pcx")
    Public Declare Sub downloadpcx Lib "tsclib.dll" Alias "downloadpcx" (ByVal Filename As String, ByVal ImageName As String)
    '
    'Barcode function
    'Description:  Print out the barcode
    'Example:      barcode("100","100","128","100","1","0","2","4","123456789")
    Public Declare Sub barcode Lib "tsclib.dll" Alias "barcode" (ByVal X As String, ByVal Y As String, ByVal CodeType As String, ByVal Height_Renamed As String, ByVal Readable As String, ByVal rotation As String, ByVal Narrow As String, ByVal Wide As String, ByVal Code As String)
    '
    'Printerfont function
    'Description:  Print out the text by building-in font (txt font).
    'Example:      printerfont("100","100","0","0","1","1","Hello..!!")
    Public Declare Sub printerfont Lib "tsclib.dll" Alias "printerfont" (ByVal X As String, ByVal Y As String, ByVal FontName As String, ByVal rotation As String, ByVal Xmul As String, ByVal Ymul As String, ByVal Content As String)
    '
    'Clearbuffer function
    'Description:  Clear the data in print image buffer
    'Example:      clearbuffer
    Public Declare Sub clearbuffer Lib "tsclib.dll" Alias "clearbuffer" ()
    '
    'Printlabel function
    'Description:  print out the label
    'Example:      printlabel("1","1")
    Public Declare Sub printlabel Lib "tsclib.dll" Alias "printlabel" (ByVal NumberOfSet As String, ByVal NumberOfCopy As String)
    '
    'Formfeed function
    'Description:  feed the label to prepare length and start position
    'Example:      formfeed
    Public Declare Sub formfeed Lib "tsclib.dll" Alias "formfeed" ()
    '
    'Nobackfeed function
    'Description:  cancelling backfeed function
    'Example:      nobackfeed
    Public Declare Sub nobackfeed Lib "tsclib.dll" Alias "nobackfeed" ()
    '
    'Windowsfont function (This function only for Windows 95/98/Me/2000/XP)
    'Description:  Print out the text by building-in font (true type font).
    'Example:      windowsfont(100, 100, 24, 0, 3, 1, "Arial", "Hello..!!")
    Public Declare Sub windowsfont Lib "tsclib.dll" Alias "windowsfont" (ByVal X As Short, ByVal Y As Short, ByVal fontheight_Renamed As Short, ByVal rotation As Short, ByVal fontstyle As Short, ByVal fontunderline As Short, ByVal FaceName As String, ByVal TextContent As String)


    Public Sub TSCLIB_Test(ByVal psPrinterName As String)

        Dim LoopIndex As Integer
        Dim s_number As Object
        Dim A_product_name As Object
        Dim form As String

        ' Any error jumps to Err_, which logs it and then goes to L0 so the port is still closed.
        On Error GoTo Err_

        'Open port
        'Example 1: Use USB port
        openport(psPrinterName)

        'setup paper size, printing speed, density, sensor type, vertical distance, and vertical offset
        setup("40", "30", "3", "10", "0", "1", "0")

        'Clear memory flash
        clearbuffer()

        'this is a example, that i need down load a form paper need to tell printer, i put the file in own pc. 
        form = "PUTBMP 70, 1," & Chr(34) & "1234.BMP" & Chr(34)

        '-----------------------
        '放底稿
        'Put background form
        '-----------------------
        sendcommand(form)

        windowsfont(CShort(10), CShort(65), CShort(40), CShort(0), CShort(2), CShort(0), "新細明體", "宮保雞丁")

        s_number = "123456789"
        barcode("10", "110", "93", "50", "0", "0", "1", "4", CStr(s_number))
        A_product_name = "葆光重慶店"
        windowsfont(CShort(10), CShort(165), CShort(25), CShort(0), CShort(2), CShort(0), "新細明體", CStr(A_product_name))
        A_product_name = "02-2555-0100"
        windowsfont(CShort(10), CShort(195), CShort(25), CShort(0), CShort(2), CShort(0), "新細明體", CStr(A_product_name))
        A_product_name = "$50"
        windowsfont(CShort(270), CShort(65), CShort(25), CShort(0), CShort(2), CShort(0), "新細明體", CStr(A_product_name))

        '-----------------------
        '開始列印
        'Start printing
        '-----------------------
        LoopIndex = 1

        ' Print out label 
        printlabel("1", CStr(LoopIndex))

L0:
        On Error Resume Next

        '關閉印表機
        'Close port
        closeport()
        Exit Sub

Err_:
        ErrorProc("TSCLIB_Test")
        GoTo L0
        Resume Next

    End Sub


    Public Sub TSCLIB_QRCode(ByVal psPrinterName As String)

        Dim LoopIndex As Integer
        Dim A_product_name As String

        Dim form As String

        On Error GoTo Err_

        'Open port
        'Example 1: Use USB port
        openport(psPrinterName)

        'setup paper size, printing speed, density, sensor type, vertical distance, and vertical offset
        setup("40", "30", "3", "10", "0", "1", "0")

        'Clear memory flash
        clearbuffer()

        ' The print direction is set before anything is drawn, so it applies to the QR code and
        ' the text that follow.
        sendcommand("DIRECTION 1")

        form = "QRCODE 60,50,Q,5,A,0,M2,S7," & Chr(34) & "http://203.0.113.10/download" & Chr(34)

        '-----------------------
        '放底稿
        'Put background form
        '-----------------------
        sendcommand(form)


        A_product_name = "this is bottom line.."

        ' This text line is rotated 180, while the QR code is placed with its own rotation of 0.
        windowsfont(CShort(270), CShort(37), CShort(25), CShort(180), CShort(2), CShort(0), "新細明體", A_product_name)

        '-----------------------
        '開始列印
        'Start printing
        '-----------------------
        LoopIndex = 1

        ' Print out label 
        printlabel("1", CStr(LoopIndex))

L0:
        On Error Resume Next

        '關閉印表機
        'Close port
        closeport()
        Exit Sub

Err_:
        ErrorProc("TSCLIB_Test")
        GoTo L0
        Resume Next

    End Sub


    '-------------------------------
    '列印三英吋 P 廠商用-------
    '-------------------------------
    Public Function TDP_35X25P(ByVal pvCount As Object, _
                             ByVal pvItemName As Object, ByVal pvPrice As Object, ByVal pvItemCode As Object, _
                             ByVal pvLine1 As Object, ByVal pvLine2 As Object, ByVal pvLine3 As Object, _
                             ByVal pvProdDate As Object, ByVal pvEndDate As Object, ByVal pvPrinterName As Object) As Object 'basTSCTDP
        '-----------------------
        '列印一些設定值
        'Print out some setting
        '-----------------------
        Dim BarcodeNo As String
        Dim Tmp1 As Object

        On Error GoTo Err_

        ' The return value stays False unless every command up to printlabel succeeds.
        TDP_35X25P = False

        'Open port
        'Example 1: Use USB port
        openport(CStr(pvPrinterName))
        clearbuffer()

        ' Draw barcode line 
        If Len(pvItemCode) > 0 Then
            BarcodeNo = pvItemCode
            ' Barcode and text on this label all use rotation 180. A new item needs the same
            ' rotation or it prints upside down relative to the rest.
            barcode("270", "197", "93", "50", "0", "180", "2", "4", CStr(BarcodeNo))
        End If

        ' Draw text line 
        Tmp1 = pvItemName & ""
        ' Names longer than 10 characters drop from height 30 to 20 so they stay within the label
        ' width.
        If Len(Tmp1) > 10 Then
            windowsfont(CShort(270), CShort(145), CShort(20), CShort(180), CShort(2), CShort(0), "新細明體", CStr(Tmp1))
        Else
            windowsfont(CShort(270), CShort(145), CShort(30), CShort(180), CShort(2), CShort(0), "新細明體", CStr(Tmp1))
        End If

        ' When production and expiry dates share their first four characters, the expiry date is
        ' shortened from the sixth character on. For values in yyyy/mm/dd form, the production
        ' date prints from its two-digit year and the expiry date as month/day only. Otherwise
        ' both print from the two-digit year.
        If Left(CStr(pvProdDate), 4) = Left(CStr(pvEndDate), 4) Then
            Tmp1 = "$" & pvPrice & " 效期:" & Mid(CStr(pvProdDate), 3) & "~" & Mid(CStr(pvEndDate), 6)
        Else
            Tmp1 = "$" & pvPrice & " 效期:" & Mid(CStr(pvProdDate), 3) & "~" & Mid(CStr(pvEndDate), 3)
        End If

        ' Draw text line 
        windowsfont(CShort(270), CShort(108), CShort(20), CShort(180), CShort(2), CShort(0), "新細明體", CStr(Tmp1))

        ' Draw text line 
        windowsfont(CShort(270), CShort(80), CShort(25), CShort(180), CShort(0), CShort(0), "新細明體", CStr(pvLine1))

        ' Draw text line 
        windowsfont(CShort(270), CShort(50), CShort(25), CShort(180), CShort(0), CShort(0), "新細明體", CStr(pvLine2))

        ' Print out label 
        printlabel("1", CStr(pvCount))

        TDP_35X25P = True

' Both the success path and the error path reach this point, so the port is closed either way.
L0:
        ' Errors from closeport are ignored here, so a close failure cannot turn a printed label
        ' into a reported failure.
        On Error Resume Next

        '關閉印表機
        'Close port
        closeport()
        Exit Function

Err_:
        ErrorProc("basTSCTDP_TDP_35X25P")
        GoTo L0
        Resume Next
    End Function

    '-------------------------------
    '列印三英吋 B 格式-------
    '-------------------------------
    Public Function TDP_35X25B(ByVal pvCount As Object, _
                             ByVal pvItemName As Object, ByVal pvPrice As Object, ByVal pvItemCode As Object, _
                             ByVal pvLine1 As Object, ByVal pvLine2 As Object, ByVal pvLine3 As Object, _
                             ByVal pvProdDate As Object, ByVal pvEndDate As Object, ByVal pvPrinterName As Object) As Object 'basTSCTDP
        '-----------------------
        '列印一些設定值
        'Print out some setting
        '-----------------------
        Dim BarcodeNo As String
        Dim Tmp1 As Object

        On Error GoTo Err_

        TDP_35X25B = False

        'Open port
        'Example 1: Use USB port
        openport(CStr(pvPrinterName))
        clearbuffer()

        ' Draw barcode line 
        If Len(pvItemCode) > 0 Then
            BarcodeNo = pvItemCode
            barcode("270", "197", "93", "50", "0", "180", "2", "4", CStr(BarcodeNo))
        End If

        ' Draw text line 
        Tmp1 = pvItemName & " $" & pvPrice
        windowsfont(CShort(270), CShort(145), CShort(30), CShort(180), CShort(2), CShort(0), "新細明體", CStr(Tmp1))

        ' Dates print exactly as passed, with no shortening, unlike TDP_35X25P.
        Tmp1 = "效期:" & pvProdDate & "~" & pvEndDate
        windowsfont(CShort(270), CShort(108), CShort(20), CShort(180), CShort(2), CShort(0), "新細明體", CStr(Tmp1))

        ' Draw text line 
        windowsfont(CShort(270), CShort(85), CShort(20), CShort(180), CShort(0), CShort(0), "新細明體", CStr(pvLine1))

        ' Draw text line 
        windowsfont(CShort(270), CShort(60), CShort(20), CShort(180), CShort(0), CShort(0), "新細明體", CStr(pvLine2))

        ' Draw text line 
        windowsfont(CShort(270), CShort(35), CShort(20), CShort(180), CShort(0), CShort(0), "新細明體", CStr(pvLine3))

        ' Print out label 
        printlabel("1", CStr(pvCount))

        TDP_35X25B = True

L0:
        On Error Resume Next

        '關閉印表機
        'Close port
        closeport()
        Exit Function

Err_:
        ErrorProc("basTSCTDP_TDP_35X25B")
        GoTo L0
        Resume Next
    End Function


    '-------------------------------
    '列印三英吋 C 格式-------
    '-------------------------------
    Public Function TDP_35X25C(ByVal pvCount As Object, _
                             ByVal pvItemName As Object, ByVal pvPrice As Object, ByVal pvItemCode As Object, _
                             ByVal pvLine1 As Object, ByVal pvLine2 As Object, ByVal pvLine3 As Object, _
                             ByVal pvPrinterName As Object) As Object 'basTSCTDP
        '-----------------------
        '列印一些設定值
        'Print out some setting
        '-----------------------
        Dim BarcodeNo As String
        Dim Tmp1 As Object

        On Error GoTo Err_

        TDP_35X25C = False

        'Open port
        'Example 1: Use USB port
        openport(pvPrinterName)
        clearbuffer()

        ' Draw barcode line 
        If Len(pvItemCode) > 0 Then
            BarcodeNo = pvItemCode
            barcode("270", "197", "93", "50", "0", "180", "2", "4", CStr(BarcodeNo))
        End If

        ' Draw text line 
        Tmp1 = pvItemName & ""
        windowsfont(CShort(270), CShort(145), CShort(30), CShort(180), CShort(2), CShort(0), "新細明體", CStr(Tmp1))
        Tmp1 = _T("價格:", "") & " $" & FormatFS(pvPrice, gAmtFmt)
        windowsfont(CShort(270), CShort(108), CShort(20), CShort(180), CShort(2), CShort(0), "新細明體", CStr(Tmp1))

        ' Draw text line 
        windowsfont(CShort(270), CShort(80), CShort(25), CShort(180), CShort(0), CShort(0), "新細明體", CStr(pvLine1))

        ' Draw text line 
        windowsfont(CShort(270), CShort(50), CShort(25), CShort(180), CShort(0), CShort(0), "新細明體", CStr(pvLine2))

        ' Print out label 
        printlabel("1", CStr(pvCount))

        TDP_35X25C = True

L0:
        On Error Resume Next

        '關閉印表機
        'Close port
        closeport()
        Exit Function

Err_:
        ErrorProc("basTSCTDP_TDP_35X25C")
        GoTo L0
        Resume Next
    End Function

    Public Function TDP_SY(ByVal pvCount As Object, ByVal pvItemName As Object, _
                           ByVal pvPrice As Object, ByVal pvItemCode As Object, _
                           ByVal pvLine1 As Object, ByVal pvLine2 As Object, _
                           ByVal pvPrinterName As Object) As Object 'basTSCTDP
        '-----------------------
        '列印一些設定值
        'Print out some setting
        '-----------------------
        Dim BarcodeNo As Object
        Dim Tmp1 As Object
        On Error GoTo Err_

        TDP_SY = False

        'Open port
        'Example 1: Use USB port
        openport(pvPrinterName)
        clearbuffer()

        'setup paper size, printing speed, density, sensor type, vertical distance, and vertical offset
        setup("60", "40", "3", "10", "0", "1", "0")

        ' Draw text line 
        Tmp1 = pvItemName & ""
        windowsfont(CShort(420), CShort(290), CShort(42), CShort(180), CShort(2), CShort(0), "新細明體", CStr(Tmp1))

        ' Draw barcode line 
        If Len(pvItemCode) > 0 Then
            BarcodeNo = pvItemCode
            barcode("420", "230", "93", "50", "0", "180", "2", "4", CStr(BarcodeNo))
        End If

        ' The price goes through Format with gAmtFmt here, while the other layouts use FormatFS.
        Tmp1 = Format(pvPrice, gAmtFmt) & "元"
        windowsfont(CShort(150), CShort(225), CShort(42), CShort(180), CShort(0), CShort(0), "新細明體", CStr(Tmp1))

        Tmp1 = pvLine1
        windowsfont(CShort(420), CShort(165), CShort(25), CShort(180), CShort(0), CShort(0), "新細明體", CStr(Tmp1))

        Tmp1 = pvLine2
        windowsfont(CShort(260), CShort(125), CShort(35), CShort(180), CShort(0), CShort(0), "新細明體", CStr(Tmp1))

        ' Print out label 
        printlabel("1", CStr(pvCount))

        TDP_SY = True

L0:
        On Error Resume Next

        ' 關閉印表機
        ' Close port
        closeport()
        Exit Function

Err_:
        ErrorProc("basTSCTDP_TDP_SY")
        GoTo L0
        Resume Next
    End Function

    Public Function TDP_F40(ByVal pvCount As Object, ByVal pvItemName As Object, _
                           ByVal pvPrice As Object, ByVal pvItemCode As Object, _
                           ByVal pvLine1 As Object, ByVal pvLine2 As Object, _
                           ByVal pvPrinterName As Object) As Object 'basTSCTDP
        '-----------------------
        '列印一些設定值
        'Print out some setting
        '-----------------------
        Dim BarcodeNo As Object
        Dim Tmp1 As Object
        On Error GoTo Err_

        TDP_F40 = False

        'Open port
        'Example 1: Use USB port
        openport(CStr(pvPrinterName))
        clearbuffer()

        'setup paper size, printing speed, density, sensor type, vertical distance, and vertical offset
        setup("35", "30", "3", "10", "0", "1", "0")

        ' The customer name from gCustName prints as the top line of every F40 label.
        windowsfont(CShort(270), CShort(230), CShort(25), CShort(180), CShort(2), CShort(0), "新細明體", gCustName)

        '''''''''商品編碼
        Select Case Len(pvItemCode)
            ' An empty item code prints no barcode at all.
            Case 0
            Case Is <= 5
                '操作說明書nnnYYYYY       0-10057000006000 $60  廠商貨號~五碼
                BarcodeNo = pvItemCode & Format(pvPrice, "00000")
                barcode("270", "197", "93", "50", "0", "180", "2", "4", CStr(BarcodeNo))

            ' Longer codes go to the barcode unchanged, with narrow bar width 1 instead of 2, so
            ' the symbol takes less width.
            Case Else
                BarcodeNo = pvItemCode
                barcode("270", "197", "93", "50", "0", "180", "1", "4", CStr(BarcodeNo))

        End Select

        ' Draw text line 商品名稱
        Tmp1 = pvItemName & ""
        windowsfont(CShort(270), CShort(139), CShort(25), CShort(180), CShort(2), CShort(0), "新細明體", CStr(Tmp1))

        ' Draw text line 掃描枱號
        windowsfont(CShort(270), CShort(105), CShort(25), CShort(180), CShort(2), CShort(0), "新細明體", CStr(pvLine1))

        ' A code of exactly 13 characters leaves out the total price line. Every other length,
        ' including empty, prints it.
        If Len(pvItemCode) <> 13 Then
            Tmp1 = _T("總價:", "") & " $" & FormatFS(pvPrice, gAmtFmt) & _T("元", "")
            windowsfont(CShort(270), CShort(71), CShort(25), CShort(180), CShort(2), CShort(0), "新細明體", CStr(Tmp1))
        End If

        ' Draw text line 供應商貨號
        windowsfont(CShort(270), CShort(37), CShort(25), CShort(180), CShort(2), CShort(0), "新細明體", CStr(pvLine2))

        ' Print out label 
        printlabel("1", CStr(pvCount))

        TDP_F40 = True

L0:
        On Error Resume Next

        ' 關閉印表機
        ' Close port
        closeport()
        Exit Function

Err_:
        ErrorProc("basTSCTDP_TDP_F40")
        GoTo L0
        Resume Next
    End Function 'basTSCTDP


    '-------------------------------
    '列印明基
    '-------------------------------
    Public Function TDP245(ByVal pvCount As Object, ByVal pvItemName As Object, _
                       ByVal pvPrice As Object, ByVal pvPriceCap As Object, _
                       ByVal pvRemark As Object, ByVal pvCheckNo As Object, _
                       ByVal pvTotalCount As Object, _
                       ByVal pvPrintCount As Object, ByVal pvTblName As Object) As Object 'basTSCTDP
        '-----------------------
        '列印一些設定值
        'Print out some setting
        '-----------------------
        Dim LoopIndex As Object
        Dim Tmp1 As String
        Dim Tmp2 As Object
        Dim Tmp3 As Object
        Dim Tmp4 As Object
        Dim Tmp5 As Object
        Dim PriceCap As Object
        Dim bytes() As Byte
        Dim InvBase As String

        On Error GoTo Err_

        TDP245 = False

        InvBase = ""

        ' The price caption, when present, is appended to the item name after a dash.
        If pvPriceCap = "" Then
            PriceCap = ""
        Else
            PriceCap = "-" & pvPriceCap
        End If

        Tmp2 = pvItemName & PriceCap
    
        ' TDP245 never opens or closes the port. OpenPrinter must be called first and ClosePrinter
        ' afterwards, or these commands have no open port to go to.
        clearbuffer()
        ' Draw text line 
        DoEvents()
        ' The buffer is cleared before this half-second wait, and DoEvents on both sides keeps the
        ' form responsive during the pause.
        Pause(0.5!)
        DoEvents()

        ' Length is measured in bytes of the system default ANSI code page, so a double-byte
        ' character counts as two.
        bytes = Encoding.Default.GetBytes(Tmp2)

        ' Over 36 bytes, the name plus price suffix is cut to its first 14 characters.
        If bytes.Length > 36 Then
            Tmp2 = Mid(CStr(Tmp2), 1, 14)
        End If

        Tmp3 = Mid(CStr(Tmp2), 1, 9)
        Tmp4 = Mid(CStr(Tmp2), 10)

        For LoopIndex = 1 To pvCount
            ' The addition runs before the "&" concatenation, so numbering continues from
            ' pvPrintCount. For example, pvPrintCount 2, pvTotalCount 5 and pvCount 3 give "3/5",
            ' "4/5", "5/5". A pvCount of zero or less prints nothing and still returns True.
            Tmp5 = LoopIndex + pvPrintCount & "/" & pvTotalCount

            Dim sTitle As String
            If InvBase = "" Then
                sTitle = " 單號."
            Else
                If pvTblName = "" Then
                    sTitle = " 單號."
                Else
                    sTitle = "[" & pvTblName & "]"
                End If
            End If

            Tmp1 = sTitle + pvCheckNo + "   數." + Tmp5

            ' Each row sits 14 or 28 dots below the one above (10, 25, 50, 78, 106, 134, 162) in
            ' the built-in font. A new row needs its Y chosen to avoid overlap.
            printerfont("15", "10", "TST24.BF2", "0", "1", "1", CStr(Tmp1))


            Tmp1 = "--------------------"
            printerfont("15", "25", "TST24.BF2", "0", "1", "1", Tmp1)

            bytes = Encoding.Default.GetBytes(Tmp2)

            ' Up to 18 bytes the text fits on the first line, and the second line stays blank.
            ' Longer text is split across the two lines, with the second line starting at the 11th
            ' character.
            If bytes.Length <= 18 Then
                Tmp1 = "  " & Tmp2
                printerfont("15", "50", "TST24.BF2", "0", "1", "1", Tmp1)

                Tmp1 = "  "
                printerfont("15", "78", "TST24.BF2", "0", "1", "1", Tmp1)

            Else
                Tmp1 = "  " & bmBase.LeftFS(CStr(Tmp2), 10) & ""
                printerfont("15", "50", "TST24.BF2", "0", "1", "1", Tmp1)

                Tmp1 = "  " & Mid(CStr(Tmp2), 11)
                printerfont("15", "78", "TST24.BF2", "0", "1", "1", Tmp1)
            End If

            If pvRemark = "" Then
                Tmp1 = "  "
            Else
                Tmp1 = "  " & pvRemark & ""
            End If

            printerfont("15", "106", "TST24.BF2", "0", "1", "1", Tmp1)
            Tmp1 = "  "
            printerfont("15", "134", "TST24.BF2", "0", "1", "1", Tmp1)

            If InvBase = "" Then
                Tmp1 = FixLenRight("[" & pvTblName & "]", 20)
            Else
                Tmp1 = FixLenRight(InvBase, 20)
            End If

            printerfont("15", "162", "TST24.BF2", "0", "1", "1", Tmp1)

            ' Every pass prints a single label, so each slip carries its own running number
            ' instead of being a copy.
            printlabel("1", "1")

        Next

        TDP245 = True

L0:
        On Error Resume Next

        Exit Function

Err_:
        ErrorProc("basTSCTDP_TDP245")
        GoTo L0
        Resume Next
    End Function 'basTSCTDP

    ''' <summary>
    ''' Closes the port that OpenPrinter opened. It returns False only if closeport raises an error.
    ''' </summary>
    Public Function ClosePrinter() As Boolean

        On Error GoTo Err_

        ClosePrinter = False
        'Close port
        '關閉印表機
        closeport()

        ClosePrinter = True

L0:
        On Error Resume Next

        Exit Function

Err_:
        ErrorProc("basTSCTDP_ClosePrinter")
        GoTo L0
        Resume Next

    End Function 'basTSCTDP


    '-------------------------------
    '開啟 TSC 標籤機
    '-------------------------------
    Public Function OpenPrinter(ByVal pvPrinterName As Object) As Boolean 'basTSCTDP
        Dim lvPrinterName As Object

        On Error GoTo Err_

        ' An empty name falls back to the fixed printer name below.
        If pvPrinterName = "" Then
            lvPrinterName = "TSC TDP-245"
        Else
            lvPrinterName = pvPrinterName
        End If

        OpenPrinter = False
        'Open port
        'Example 1: Use USB port
        openport(lvPrinterName)
        ' The buffer is cleared right after opening, so leftover drawing commands from an earlier
        ' job are not printed with the next label.
        clearbuffer()

        OpenPrinter = True

L0:
        On Error Resume Next

        Exit Function

Err_:
        ErrorProc("basTSCTDP_OpenPrinter")
        GoTo L0
        Resume Next
    End Function 'basTSCTDP
#End Region

End Module
