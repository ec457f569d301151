' Builds electronic invoice proof slips and receipt slips from public fields and a list of
' colon-separated item strings, and sends them as text and command strings through EP_Put or
' PortPut to a printer port. The caller fills fields such as InvNO, InvDate, InvAmt, BNo and Head0
' to Head3, then calls one print method. Each print method reads its switches from the BK3/IP
' settings through GetSetting, opens the port, writes line by line and closes the port in its
' Finalize block, after success or after an error. The e-invoice methods derive the ROC year and
' two-month period from InvDate, build a barcode string and two QR payloads, split the items
' across the two codes, and take a 24-character cipher field from Encrypt. PrintInv_RP420 prints a
' paged roll and relies on InvHead to print headers and break pages as its line counter grows.
' Option Compare Text makes string =, Select Case and InStr comparisons case-insensitive, so a
' setting of "y" counts as "Y" and an item type "nt" counts as "NT".
Option Compare Text

Imports System.IO
Imports System.Text

''' <summary>
''' Holds one invoice's data in public fields that callers set before printing. Several print
''' methods also write back into these fields: Head1 is trimmed, BottomLine1, BottomLine2 and Remark
''' are cleared, CarrierCode is shortened and InvE_QRCodeKey gets a default. A reused instance
''' carries those changes into the next print.
''' </summary>
Public Class InvPrinter
    ''' <summary>
    ''' Port name handed to EP_Open by every print method except PrintByWPT810, which reads its port
    ''' from the InvPrintPort setting instead.
    ''' </summary>
    Public InvPrintPort As String = "COM1"
    Public InvPrintType As String = "T70E2"
    Public InvType As String = "2"
    ''' <summary>
    ''' Head0 is the centred title on e-invoice slips and the first header line in InvHead. The
    ''' e-invoice methods cut Head1 to its last eight characters and use it as the seller number.
    ''' The text after "TEL:" in Head3 becomes the phone line of the sales detail.
    ''' </summary>
    Public Head0 As String = "範例科技公司"
    Public Head1 As String = "12345678"
    Public Head2 As String = "0200000000"
    Public Head3 As String = "範例市範例路1號"
    Public POSID As String = "001"
    Public UserID As String = ""
    Public StoreID As String = ""
    Public InvDate As String = ""
    Public InvNO As String = ""
    ''' <summary>
    ''' The last four characters, with any "-" turned into "0", form the 序 sequence on e-invoice
    ''' slips. InvHead prints the whole value after 單 when table names are off.
    ''' </summary>
    Public CheckNo As String = "1812310001"
    Public BNo As String = ""
    Public CardNo As String = ""
    Public VIPNo As String = ""
    Public ProcMsg As String = ""
    Public ErrorMsg As String = ""
    Public ErrorCode As String = ""
    Public TblName As String = ""
    Public Remark As String = ""
    Public Buyer As String = ""
    Public BottomLine1 As String = ""
    Public BottomLine2 As String = ""
    ''' <summary>
    ''' A value of "Y" adds the C/N card suffix to the remark line of PrintInv_T70E2.
    ''' </summary>
    Public InvE_PrintCardNo As String = ""
    Public CarrierType As String = ""
    Public CarrierCode As String = ""
    Public LoveCode As String = ""
    ''' <summary>
    ''' Four-character code used in the barcode, in the QR header and, appended to InvNO, in the
    ''' text passed to Encrypt.
    ''' </summary>
    Public RandomCode As String = "1234"
    Public PayType As String = ""
    Public InvE_D As String = ""
    Public INVE_SetInvAmt As String = ""
    Public INVE_CarrierType As String = ""
    Public INVE_CarrierCode As String = ""
    Public INVE_LoveCode As String = ""
    Public InvE_RemarkLine As String = ""
    ''' <summary>
    ''' Key passed to QRCodeAES. New loads it from the QRCode setting, and the e-invoice methods
    ''' assign a built-in default string when it is empty.
    ''' </summary>
    Public InvE_QRCodeKey As String = ""
    ''' <summary>
    ''' The five card lines are written to msInFile by WriteFile. PrintInvEList2 prints all five
    ''' only when this first one is set.
    ''' </summary>
    Public InvE_UCardLine_1 As String = ""
    Public InvE_UCardLine_2 As String = ""
    Public InvE_UCardLine_3 As String = ""
    Public InvE_UCardLine_4 As String = ""
    Public InvE_UCardLine_5 As String = ""
    ''' <summary>
    ''' Treated as tax-inclusive: the sales and tax split divides it, or its taxed part, by 1.05.
    ''' </summary>
    Public InvAmt As Decimal = 0
    ''' <summary>
    ''' Read only when a buyer number is set, as the source of the sales-amount field in the QR
    ''' header.
    ''' </summary>
    Public InvPreTaxAmt As Decimal = 0
    ''' <summary>
    ''' PrintInv_RP420 subtracts it before computing tax and prints it as the 免稅額 line. The
    ''' e-invoice methods use the sum of NT item amounts instead.
    ''' </summary>
    Public NTAmt As Decimal = 0  '免稅
    Private mlsItems As List(Of String)


    Private mvInvEPrintLogo As String = ""
    Private mvPrintDetail As String = ""

    Public CCardNo As String = ""
    Public CCardRef As String = ""
    Public vCardNo As String = ""
    Public VCardRef As String = ""
    Public VCardBPoint As String = ""
    Public VCardBalPoint As String = ""
    Public PassportNo As String = ""
    Public SCharge As Decimal = 0
    Public Discount As Decimal = 0   '折扣
    Public TaxAdd As Decimal = 0
    Public OrderAmt As Decimal = 0
    Public DeductAmt As Decimal = 0
    Public Cash As Decimal = 0
    Public Change As Decimal = 0
    Public PrintCheckNTAmt As Decimal = 0 '免稅額
    Public HGONo As String = ""
    Public VIPInfo As String = ""
    Public UCard_PayType As String = ""
    Public UCardBalance As String = ""

    Public INV_UCARDMSG_1 As String = ""
    Public INV_UCARDMSG_2 As String = ""
    Public INV_UCARDMSG_3 As String = ""
    Public PageCount As Integer = 0
    ''' <summary>
    ''' Extra feed sent after each page's form feed. InvHead adds this count and piInvHeadSKip to
    ''' the line counter after every header.
    ''' </summary>
    Public piInvTailJump As Integer = 0 '往下跳行數
    Public piInvHeadSKip As Integer = 0 '自最上方跳行數
    Public INV_MKT_TEXT As String = "" '促銷文字
    ''' <summary>
    ''' Lines per physical page. At a page break and at the end of PrintInv_RP420, the printer is
    ''' fed this value minus the current line.
    ''' </summary>
    Const mcTLINES As Integer = 36
    Const mcHEADLINES As Integer = 9
    ''' <summary>
    ''' Page-break threshold checked by InvHead. New and PrintInv_RP420 reset it to 24, and the
    ''' CHT01 type raises it to 999, so a break then needs more than 999 lines.
    ''' </summary>
    Private mcPLINES = 24

    ''' <summary>
    ''' Exchange file paths set by New. WriteFile writes msInFile, and ReadErrFile reads the first
    ''' line of msErrFile.
    ''' </summary>
    Private msInFile As String = ""
    Private msOutFile As String = ""
    Private msErrFile As String = ""
    ''' <summary>
    ''' Label of the total line in PrintInv_RP420. It comes from the txtInvTotalDscp setting or
    ''' defaults to 消費合計, and a matching TblName or a "T:" Remark overrides it.
    ''' </summary>
    Private mvInvTotalDscp As String = ""
    Private mvChkPrintTime As String = ""
    Private mvChkPrintStoreNo As String = ""
    Private mvChkNoInvCopy As String = ""
    ''' <summary>
    ''' Set by InvHead after a successful roll-change renumber. Once set, later page breaks number
    ''' pages from the last printed header instead of from InvNO.
    ''' </summary>
    Private mvUpdInvNo As String = ""
    Private mvPrintTblName As String = ""
    Private mvNoRemark As String = ""
    Private mvNoUserID As String = ""
    Private mvNoBottomLine As String = ""
    Private mvM6X8base As Integer = 500
    Public mvSE_StoreName As String = ""

    ''' <summary>
    ''' Command strings built with Chr and referenced only by PrintByWPT810, which concatenates them
    ''' into the text it passes to PortPut.
    ''' </summary>
    Private PEC_SelectPageMode As String = Chr(27) & Chr(2)
    Private PEC_PrintAndCancelPageMode As String = Chr(27) & Chr(3)
    Private PEC_FeedPartialCut1 As String = Chr(29) & Chr(86) & Chr(66) & Chr(0)
    Private PEC_PrintNvImage As String = Chr(28) & Chr(112) & Chr(1) + Chr(48)
    '--selectFontSmoothing--
    Private PEC_SelectFontSmoothing As String = Chr(29) & Chr(98) & Chr(1)
    '--高寬1X  1列印 **注意所有大小轉換都一起用--
    Private PEC_SelectGlobalFontW1H1 As String = Chr(29) & Chr(33) + Chr(0)
    '寬1X 高2X
    Private PEC_SelectGlobalFontW1H2 As String = Chr(29) & Chr(33) + Chr(1)
    '放大一倍=寬2X高2X 
    Private PEC_SelectGlobalFontW2H2 As String = Chr(29) & Chr(33) + Chr(17)
    Private PEC_SelectFontBoldMode As String = Chr(27) & Chr(69) & Chr(1)
    '關閉加粗
    Private PEC_CancelFontBoldMode As String = Chr(27) & Chr(69) & Chr(0)
    '-----------------------------
    Private PEC_PaperFeed20Dots As String = Chr(27) & Chr(74) & Chr(20)
    Private PEC_PaperFeed12Dots As String = Chr(27) & Chr(74) & Chr(12)
    Private PEC_PaperBackFeed100Dots As String = Chr(27) & Chr(75) & Chr(100)
    Private PEC_PaperBackFeed32Dots As String = Chr(27) & Chr(75) & Chr(32)
    Private PEC_PaperBackFeed72Dots As String = Chr(27) & Chr(75) & Chr(72)
    '---selectAlignLeft--靠左0
    Private PEC_SelectAlignLeft As String = Chr(27) & Chr(97) & Chr(0)
    '--靠中1
    Private PEC_SelectAlignCenter As String = Chr(27) & Chr(97) & Chr(1)
    '--靠右2
    Private PEC_SelectAlignRight As String = Chr(27) & Chr(97) & Chr(2)
    '----------bar code width--, 以下為DOT 可改2或4
    Private PEC_SelectBarCodeWidthDot1 As String = Chr(29) & Chr(119) & Chr(1)
    '-------條碼高度----------
    Private PEC_SelectBarCodeHighDot48 As String = Chr(29) & Chr(104) & Chr(48)
    '印 code 39--,以下end by 空白
    Private PEC_PrnBarCode39EndByNull As String = Chr(29) & Chr(107) & Chr(4)
    '/0 hex(00)
    Private PEC_PrnBarCode39EndByNullEND As String = Chr(0)


    Private PEC_SelectQrCodeSize3Dot As String = ""
    Private PEC_SelectQrCodeSize4Dot As String = ""
    Private PEC_SelectQrCodeErrorCorrectionLevelL As String = Chr(29) & Chr(40) + Chr(107) + Chr(3) + Chr(0) + Chr(49) + Chr(69) + Chr(48)
    Private PEC_SelectQrCodeVersion6 As String = ""
    ''' <summary>
    ''' All eight characters are below 128. PrintByWPT810 overwrites the bytes at index 3 and 4 with
    ''' the real data length after converting to bytes, so whatever the constant holds there is
    ''' replaced.
    ''' </summary>
    Private PEC_QrCodeDataStoreLeading As String = Chr(29) & Chr(40) + Chr(107) + Chr(3) + Chr(0) + Chr(49) + Chr(80) + Chr(48)
    '--列印QR code--
    Private PEC_QrDataPrint As String = Chr(29) & Chr(40) + Chr(107) + Chr(3) + Chr(0) + Chr(49) + Chr(81) + Chr(48)

    Private Declare Sub QRCodeINV Lib "QRDLL.dll" (ByRef InvoiceNumber As String, ByRef InvoiceDate As String, ByRef InvoiceTime As String, ByRef RandomNumber As String, ByVal SalesAmount As Double, ByVal TaxAmount As Decimal, ByVal TotalAmount As Decimal, ByRef BuyerIdentifier As String, ByRef RepresentIdentifier As String, ByRef SellerIdentifier As String, ByRef BusinessIdentifier As String, ByRef AESKey As String, ByRef output As String, ByRef errorCode As Integer)
    ''' <summary>
    ''' Native routine in QRDLL.dll. Callers pre-fill the ByRef output string with 24 spaces and
    ''' read back whatever the call leaves in it.
    ''' </summary>
    Private Declare Sub Encrypt Lib "QRDLL.dll" (ByRef cipherText As String, ByRef key As String, ByRef out As String)

    ''' <summary>
    ''' Splits the item strings, in order, between two QR codes by their Encoding.Default byte size.
    ''' The first code starts at 94 and takes items while its total stays within 150; the second
    ''' starts at 2 and stays within 110. Both counts come back through the ByRef arguments and
    ''' their sum as the result, and items past both limits are left out. Example: five 20-byte
    ''' items fill the first code to 134 with two items, the second takes the other three, giving 2,
    ''' 3 and 5.
    ''' </summary>
    Private Function GetQRItemCount(ByVal pvArrItem() As String, ByRef pvQRCount1 As Integer, ByRef pvQRCount2 As Integer) As Integer
        On Error GoTo ErrorHand
        Dim i As Integer
        Dim lnLen As Integer
        Dim lnHeadLen As Integer
        Dim lnCnt1 As Integer = 0
        Dim lnCnt2 As Integer = 0
        Dim lnItems As Integer = pvArrItem.Length

        lnHeadLen = 94
        lnLen = 0
        lnLen = lnHeadLen
        '第一個QRCode可容納項數
        For i = 0 To UBound(pvArrItem)
            ' Stops at the first item that would overflow, so a shorter later item is never pulled
            ' forward; each count covers a run of consecutive items.
            If lnLen + Encoding.Default.GetByteCount(pvArrItem(i)) > 150 Then
                Exit For
            End If
            lnLen = lnLen + Encoding.Default.GetByteCount(pvArrItem(i))
            lnCnt1 = lnCnt1 + 1
        Next
        lnCnt2 = 0
        '第二個QRCode可容納項數
        If lnCnt1 < lnItems Then
            ' Reached only when the first code could not take every item. The loop resumes at the
            ' first item left over, charged against a fresh running size of 2.
            lnLen = 2
            For i = lnCnt1 To UBound(pvArrItem)
                If lnLen + Encoding.Default.GetByteCount(pvArrItem(i)) > 110 Then
                    Exit For
                End If
                lnLen = lnLen + Encoding.Default.GetByteCount(pvArrItem(i))
                lnCnt2 = lnCnt2 + 1
            Next
        End If

' Reached on success and from the error handler alike, so the caller gets whatever counts had been
' gathered when the error struck.
Finalize:
        On Error Resume Next
        pvQRCount1 = lnCnt1
        pvQRCount2 = lnCnt2
        GetQRItemCount = lnCnt1 + lnCnt2
        Exit Function

ErrorHand:
        Call ErrorProc("GetQRItemCount")
        GoTo Finalize
        Resume Next
    End Function

    ''' <summary>
    ''' Prints one e-invoice proof slip. It sends the logo or centred Head0, then the title, period,
    ''' invoice number, time, random code and total, seller and buyer, barcode, two QR codes, remark
    ''' and store line. A sales detail section follows when BNo is set, then a cut. Returns True
    ''' only when every step ran; an error goes to ErrorProc, and the port is still closed.
    ''' </summary>
    Public Function PrintInv_T70E2(ByRef plsItems As List(Of String), Optional ByVal pvReprint As Boolean = False) As Boolean
        On Error GoTo ErrorHand
        Dim lsArrItem() As String
        Dim lsDetails() As String
        Dim i As Integer
        Dim j As Integer
        Dim lnByteCnt As Integer
        Dim liPrintPtr As IntPtr
        Dim lnQRCnt1 As Integer
        Dim lnQRCnt2 As Integer

        Call WriteLog("PrintInv_T70E2:" & InvNO)
        ' An empty InvNO switches to sample data: setTestData overwrites the invoice fields and
        ' replaces the caller's item list with three sample items.
        If InvNO = "" Then
            setTestData(plsItems, 3)
        End If

        Dim lsBarCode As String
        Dim lsPrinterPort As String
        Dim lsQR1 As String
        Dim lsQR2 As String
        Dim lsEMsg As String = ""
        Dim lsEndMonth As String
        Dim lsBottom2 As String
        Dim lnQRCount As Integer
        Dim lsDay As String
        ' The printed time is the moment of printing, not InvDate.
        Dim lsNow As String = FormatFS(CStr(DateTime.Now), "yyyy-MM-dd HH:mm:ss")
        lsDay = ""
        Dim lsTermDscp As String = ""
        Dim lnAmt As Decimal
        Dim lnItemCount As Integer
        Dim lvItmDscp As Object
        Dim lsItmType As String
        Dim lsMsg As String
        Dim lsItem As String
        Dim lsMonth As String
        Dim lnNTAmt As Decimal
        Dim lnTotNTAmt As Decimal
        Dim lnPageLen As Decimal
        Dim lsQRText As String
        Dim lvQty As Object
        Dim lsCYear As String
        Dim lvTel As Object
        Dim lnCnt As Integer
        Dim lsWorkMsg As String

        lsBottom2 = BottomLine2
        lsEndMonth = ""
        Dim lsSeq As String = ""
        ' Both switches are re-read on every call, so a setting change applies to the next print
        ' without a new instance.
        mvInvEPrintLogo = UCase(GetSetting("BK3", "IP", "chkInvEPrintLogo", ""))
        Dim lsChkWPT810 As String = GetSetting("BK3", "IP", "chkWPT810", "")
        ' Trims the public field itself, so Head1 stays at eight characters for later calls and
        ' for the sales detail below.
        Head1 = Right(Head1, 8)
        lsPrinterPort = InvPrintPort
        Call EP_Open(lsPrinterPort, liPrintPtr, 9600, 0)
        If GetSetting("BK3", "IP", "chkPrintTblName", "") = "Y" Then
            mvPrintTblName = "Y"
        Else
            mvPrintTblName = "N"
        End If

        lnItemCount = plsItems.Count
        ' For an empty list this becomes ReDim to -1, an empty array, which GetQRItemCount counts
        ' as zero items.
        ReDim lsArrItem(lnItemCount - 1)
        lnNTAmt = 0
        lnTotNTAmt = 0
        ' Items follow the layout setTestData builds, description:qty:price:type:amount. Only the
        ' first three fields go into the QR entry, prefixed with ":" so the entries join into one
        ' colon-separated run. The type and amount feed the tax-free total.
        For i = 0 To plsItems.Count - 1
            lsItem = plsItems(i)
            lsDetails = Split(lsItem, ":")
            lnAmt = 0
            lsItmType = ""
            If UBound(lsDetails) < 2 Then
                Call WriteLog("Item資料錯誤")
                ' An item with fewer than three fields still takes a QR slot as a fixed error
                ' entry, so QR positions stay aligned with plsItems.
                lsArrItem(i) = ":ERROR_ITEM:1:0"
            Else
                lsArrItem(i) = ":" & lsDetails(0) & ":" & lsDetails(1) & ":" & lsDetails(2)
            End If
            If UBound(lsDetails) >= 3 Then
                lsItmType = Trim(lsDetails(3))
                If UBound(lsDetails) >= 4 Then
                    lnAmt = ValFS(lsDetails(4) & "")
                End If
            End If
            ' Only items typed NT add their fifth field to lnTotNTAmt, which is later taken out
            ' before the 1.05 split and added to the QR sales field.
            If lsItmType = "NT" Then
                lnNTAmt = lnAmt
            Else
                lnNTAmt = 0
            End If
            lnTotNTAmt = lnTotNTAmt + lnNTAmt
        Next

        '民國年+期別
        lsCYear = CStr(Year(CDate(InvDate)) - 1911)
        ' InvDate must parse with CDate and keep the yyyy/MM/dd layout, because month and day are
        ' cut by position. Example: 2019/02/01 gives year 108, month 02 and day 01, then period
        ' text 108年01-02月 and end month 02.
        lsMonth = Mid(InvDate, 6, 2)
        lsDay = Mid(InvDate, 9, 2)
        ' A month outside 1 to 12 leaves both the period text and the end month empty, so the
        ' barcode loses those two characters.
        Select Case ValFS(lsMonth)
            Case 1, 2
                lsTermDscp = lsCYear & "年01-02月"
                lsEndMonth = "02"
            Case 3, 4
                lsTermDscp = lsCYear & "年03-04月"
                lsEndMonth = "04"
            Case 5, 6
                lsTermDscp = lsCYear & "年05-06月"
                lsEndMonth = "06"
            Case 7, 8
                lsTermDscp = lsCYear & "年07-08月"
                lsEndMonth = "08"
            Case 9, 10
                lsTermDscp = lsCYear & "年09-10月"
                lsEndMonth = "10"
            Case 11, 12
                lsTermDscp = lsCYear & "年11-12月"
                lsEndMonth = "12"
        End Select
        ' Page length 74.5 goes to ESC_PageSet_CMD together with 52. The chkWPT810 switch adds 3,
        ' making 77.5, and sends the logo as a raw string after ESC_Locate_QR_CMD instead of
        ' through Print_NV_Data.
        lnPageLen = 74.5

        If lsChkWPT810 = "Y" Then
            lnPageLen = lnPageLen + 3
            EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_PageSet_CMD(52, lnPageLen, 0))
            If mvInvEPrintLogo = "Y" Then
                EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Locate_QR_CMD(3, 1))
                lsEMsg = Chr(28) & "p" & Chr(1) & Chr(0)
                EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
            Else
                ' Centres Head0 in 34 columns by byte count: a title of 12 bytes gets (34 - 12) \
                ' 2 = 11 leading spaces.
                lsMsg = Space((34 - Encoding.Default.GetBytes(Head0).Length) \ 2) & Head0
                EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(1.8, 1, 0, 1, 1, 0, 0, lsMsg))
            End If
        Else
            EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_PageSet_CMD(52, lnPageLen, 0))
            If mvInvEPrintLogo = "Y" Then
                EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.Print_NV_Data(1.45, 0, 32, 32, 1, 1, 0, 0, 8))
            Else
                lsMsg = Space((34 - Encoding.Default.GetBytes(Head0).Length) \ 2) & Head0
                EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(1.8, 1, 0, 1, 1, 0, 0, lsMsg))
            End If
        End If
        ' On a reprint the title drops its leading space, and a second ESC_Prn_CMD call with 30 as
        ' its second argument adds 補印. The time line further down also gets 補印.
        If pvReprint Then
            lsMsg = "電子發票證明聯"
            EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(3.5, 1, 0, 1, 1, 1, 0, lsMsg))
            lsMsg = "補印"
            EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(3.5, 30, 0, 1, 1, 0, 0, lsMsg))
        Else
            lsMsg = " 電子發票證明聯"
            EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(3.5, 1, 0, 1, 1, 1, 0, lsMsg))
        End If
        lsMsg = "  " & lsTermDscp
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(5.3, 1, 0, 1, 1, 1, 0, lsMsg))
        ' Splits the two track letters from the eight digits: XX12345678 prints as XX-12345678.
        lsMsg = Left(InvNO, 2) & "-" & Right(InvNO, 8)
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(7, 1, 0, 1, 1, 2, 0, lsMsg))
        lsMsg = FormatFS(lsNow, "YYYY-MM-DD HH:mm:ss")
        ' Only a buyer number adds the 格式:25 marker. Without one, this layout prints no format
        ' marker, while PrintInv_WPK650 prints 格式:22.
        If BNo <> "" Then
            lsMsg &= "  格式:25"
        End If
        If pvReprint Then
            lsMsg &= " 補印"
        End If
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(8, 1, 0, 1, 0, 0, 0, lsMsg))
        ' Random code on the left, with the total right-aligned in 22 columns by FixLenRight.
        lsMsg = "隨機碼:" & RandomCode & FixLenRight("總計:" & InvAmt, 22)
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(9, 1, 0, 1, 0, 0, 0, lsMsg))
        lsMsg = "賣方:" & RightFS(Head1, 8)
        If BNo <> "" Then
            lsMsg &= FixLenRight("買方:" & BNo, 20)
        End If
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(10, 1, 0, 1, 0, 0, 0, lsMsg))

        '條碼
        lsBarCode = lsCYear & lsEndMonth & InvNO & RandomCode
        ' The barcode text is the ROC year, the period's end month, the invoice number and the
        ' random code. Example: 108, 02, XX12345678 and 1234 give 10802XX123456781234.
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Locate_Bar_CMD(11, 4))
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Barcode_CMD(0, 0, 50, 1, 69, lsBarCode))

        'QRCode
        lsQRText = InvNO
        ' Header of the first QR code, in order: invoice number, seven-digit ROC date (1080201),
        ' random code, two eight-character hex amounts, buyer number or eight zeros, seller number
        ' from Head1, and the 24-character cipher. Example: InvAmt 168 is Hex A8 before
        ' FixLenRightWith0 widens it to eight characters.
        lsQRText = lsQRText & lsCYear & lsMonth & lsDay
        lsQRText &= RandomCode
        If BNo <> "" Then
            ' With a buyer number, the sales field is InvPreTaxAmt, plus the tax-free total unless
            ' the two are equal, and the second field is InvAmt. Without a buyer number, both
            ' fields hold InvAmt.
            If InvPreTaxAmt = lnTotNTAmt Then
                lsQRText &= FixLenRightWith0(Hex(InvPreTaxAmt), 8)
            Else
                lsQRText &= FixLenRightWith0(Hex(InvPreTaxAmt + lnTotNTAmt), 8)
            End If
            lsQRText &= FixLenRightWith0(Hex(InvAmt), 8)
            lsQRText &= BNo
        Else
            lsQRText &= FixLenRightWith0(Hex(InvAmt), 8)
            lsQRText &= FixLenRightWith0(Hex(InvAmt), 8)
            lsQRText &= "00000000"
        End If
        lsQRText &= Head1
        If InvE_QRCodeKey = "" Then
            InvE_QRCodeKey = "<QRCODE_AES_KEY>"
        End If
        ' Encrypts InvNO followed by RandomCode and appends the 24-character result as returned.
        lsQRText &= QRCodeAES(InvNO, RandomCode, InvE_QRCodeKey)
        ' The split counts come from the same lsArrItem entries that are appended below, so the
        ' counts written into the header match the entries actually placed.
        lnQRCount = GetQRItemCount(lsArrItem, lnQRCnt1, lnQRCnt2)
        lsQRText &= ":**********"
        ' After the ten-asterisk field come the number of items placed in the two codes, the total
        ' item count, and the literal 1.
        lsQRText = lsQRText & ":" & lnQRCount
        lsQRText = lsQRText & ":" & lnItemCount
        lsQRText &= ":1"
        lsQR1 = lsQRText
        For j = 0 To lnQRCnt1 - 1
            lsQR1 &= lsArrItem(j)
        Next
        lnByteCnt = Encoding.Default.GetByteCount(lsQR1)
        ' A first code under 148 bytes is padded with single-byte spaces to 170 bytes; 120 bytes
        ' gets 50 spaces, while 148 to 169 bytes stay as they are.
        If lnByteCnt < 148 Then
            lsQR1 &= Space(170 - lnByteCnt)
        End If
        ' The second code always starts with ** and then carries the items GetQRItemCount assigned
        ' to it.
        lsQR2 = "**"
        For j = lnQRCnt1 To lnQRCnt1 + lnQRCnt2 - 1
            lsQR2 &= lsArrItem(j)
        Next
        lnByteCnt = Encoding.Default.GetByteCount(lsQR2)
        ' Padding of the second code depends on HasChinese(lsQR1). With it, a bare ** goes to 200
        ' bytes, under 50 bytes goes to 170, under 99 goes to 130, and 99 or more stays unpadded.
        ' Without it, padding always targets 170.
        If HasChinese(lsQR1) Then
            If lnByteCnt = 2 Then
                lsQR2 &= Space(200 - lnByteCnt)
            ElseIf lnByteCnt < 50 Then
                lsQR2 &= Space(170 - lnByteCnt)
            ElseIf lnByteCnt < 99 Then
                lsQR2 &= Space(130 - lnByteCnt)
            End If
        Else
            lsQR2 &= Space(170 - lnByteCnt)
        End If
        ' The two codes share the first coordinate 13, with second coordinates 4 and 20;
        ' PrintInv_WPK650 uses 3 and 19.
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Locate_QR_CMD(13, 4))
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_QRCode_CMD(50, 3, 49, lsQR1))
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Locate_QR_CMD(13, 20))
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_QRCode_CMD(50, 3, 49, lsQR2))

        ' The remark line starts with the table name when chkPrintTblName is on, then the last
        ' four characters of a C/N: Remark when InvE_PrintCardNo is Y. If both add nothing, a
        ' fixed return notice is used, and a non-empty InvE_RemarkLine replaces the whole line.
        lsMsg = ""
        If mvPrintTblName = "Y" Then
            lsMsg = lsMsg & " T:" & TblName
        End If
        If InvE_PrintCardNo = "Y" Then
            ' The length test keeps a bare C/N: from printing its own last four characters.
            If Left(Remark, 4) = "C/N:" And Remark.Length > 4 Then
                lsMsg = lsMsg & " C/N:" & Right(Remark, 4)
            End If
        End If
        If lsMsg = "" Then
            lsMsg = "** 退貨請憑紙本電子發票正本辦理 **"
        End If
        If InvE_RemarkLine <> "" Then
            lsMsg = InvE_RemarkLine
        End If
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(18.7, 1, 0, 1, 0, 0, 0, lsMsg))
        ' Example: CheckNo 1812310001 gives 序:0001, and a value ending in 31-5 gives 3105.
        lsSeq = Right(CheckNo, 4)
        lsSeq = Replace(lsSeq, "-", "0")
        lsMsg = "店:" & FixLenLeft(StoreID, 12) & " 機:" & POSID & " 序:" & lsSeq
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(19.6, 1, 0, 1, 0, 0, 0, lsMsg))
        ' Form-feed character sent after the last positioned line of the proof, before the
        ' plain-text detail part.
        EP_Put(lsPrinterPort, liPrintPtr, Chr(&HC))

        '有統編時加印銷貨明細表
        If BNo <> "" Then
            ' Buyer-number slips get a 32-column plain-text sales detail below the proof; without
            ' BNo the slip goes straight to the cut.
            lsMsg = "--------------------------------"
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg & vbLf)
            lsMsg = "          銷 貨 明 細 表"
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg & vbLf)
            lsMsg = "營業人統編:" & Right(Head1, 8)
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg & vbLf)
            lsMsg = "櫃號:" & StoreID & "  機號:" & POSID
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg & vbLf)
            ' InStr is case-insensitive here. When Head3 holds no TEL:, InStr returns 0 and Mid
            ' starts at position 4, so the first three characters of Head3 are left out.
            lvTel = Mid(Head3, InStr(1, Head3, "TEL:") + 4)
            lsMsg = "電話:" & lvTel
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg & vbLf)
            lsMsg = "備註:"
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg & vbLf)
            lsMsg = "--------------------------------"
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg & vbLf)
            ' Item lines appear only when the global gvInvE_D is Y; the sales, tax and total lines
            ' print either way.
            If bmBK3.gvInvE_D = "Y" Then
                For i = 0 To plsItems.Count - 1
                    lsItem = plsItems(i)
                    ' This loop reads fields 3 and 4 directly, so each item needs at least five
                    ' fields here. A shorter item raises an error that skips the rest of the slip
                    ' and the cut.
                    lsDetails = Split(lsItem, ":")
                    lvItmDscp = lsDetails(0)
                    lvQty = Val(lsDetails(1) & "")
                    lsItmType = lsDetails(3) & ""
                    lnAmt = Val(lsDetails(4) & "")
                    lsMsg = lvItmDscp
                    ' NT items get the TN tag and all others TX, at the end of the quantity and
                    ' amount text.
                    If lsItmType = "NT" Then
                        lsWorkMsg = "X" & lvQty & "  $" & lnAmt & "TN"
                    Else
                        lsWorkMsg = "X" & lvQty & "  $" & lnAmt & "TX"
                    End If
                    ' The description's bytes plus the text length decide the layout. Coffee (6
                    ' bytes) with X2  $120TX (10) totals 16, which fits in 32 and prints on one
                    ' line with the gap padded. Over 32, the description gets its own line and the
                    ' text is right-aligned on the next.
                    lnCnt = Encoding.Default.GetByteCount(lvItmDscp) + Len(lsWorkMsg)
                    If lnCnt <= 32 Then
                        lsMsg = lvItmDscp & FixLenRight(lsWorkMsg, 32 - Encoding.Default.GetByteCount(lvItmDscp))
                        EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
                        EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
                    Else
                        lsMsg = lvItmDscp
                        EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
                        EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
                        lsMsg = FixLenRight(lsWorkMsg, 32)
                        EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
                        EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
                    End If
                Next
            End If
            lvItmDscp = "銷售額"
            lsMsg = lvItmDscp
            ' The sales amount removes the tax-free total, divides the rest by 1.05, rounds half
            ' up and adds the tax-free total back; tax is the taxed part minus that rounded value.
            ' Example: InvAmt 168 with no NT items gives 168 / 1.05 = 160 and Int(160.5) = 160, so
            ' 銷售額 is $160 and 稅額 is $8.
            lsMsg = lsMsg & FixLenRight("$" & (Int((InvAmt - lnTotNTAmt) / 1.05 + 0.5) + lnTotNTAmt), 32 - Encoding.Default.GetByteCount(lvItmDscp))
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
            EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
            lvItmDscp = "稅額"
            lsMsg = lvItmDscp
            lsMsg = lsMsg & FixLenRight("$" & ((InvAmt - lnTotNTAmt) - Int((InvAmt - lnTotNTAmt) / 1.05 + 0.5)), 32 - Encoding.Default.GetByteCount(lvItmDscp))
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
            EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
            lvItmDscp = "總計"
            lsMsg = lvItmDscp
            lsMsg = lsMsg & FixLenRight("$" & InvAmt, 32 - Encoding.Default.GetByteCount(lvItmDscp))
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
            EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
            ' BottomLine2, followed by a masked card suffix when Remark starts with C/N, showing
            ' only Remark's last four characters, as in [C/N:XXXX-1234].
            lsMsg = "" & lsBottom2
            If Left(Remark, 3) = "C/N" Then
                lsMsg = lsMsg & "[C/N:XXXX-" & Right(Remark, 4) & "]"
            End If
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg & vbLf)
        End If
        ' Sent only on success. An error skips the cut, and Finalize still closes the port.
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_CutPaper_CMD(66, 0))
        PrintInv_T70E2 = True

Finalize:
        On Error Resume Next
        ' The close runs under Resume Next, so an error in EP_Close is ignored and does not change
        ' the function's result.
        Call EP_Close(lsPrinterPort, liPrintPtr)
        Exit Function

ErrorHand:
        Call ErrorProc("InvPrinter_PrintInv_T70E2")
        GoTo Finalize
        Resume Next
    End Function

    ''' <summary>
    ''' Prints the same e-invoice proof as PrintInv_T70E2 with this layout's own values. The
    ''' differences are page length 70 with 50 as the first argument, no chkWPT810 branch, a 30-byte
    ''' guard on the title, 格式:22 for slips without a buyer and a blank remark row. Its sales detail
    ''' always lists items and adds a 付款方式 line from BottomLine1.
    ''' </summary>
    Public Function PrintInv_WPK650(ByRef plsItems As List(Of String), Optional ByVal pvReprint As Boolean = False) As Boolean
        On Error GoTo ErrorHand
        Dim lsArrItem() As String
        Dim lsDetails() As String
        Dim i As Integer
        Dim j As Integer
        Dim lnByteCnt As Integer
        Dim liPrintPtr As IntPtr
        Dim lnQRCnt1 As Integer
        Dim lnQRCnt2 As Integer

        Call WriteLog("PrintInv_WPK650:" & InvNO)
        If InvNO = "" Then
            setTestData(plsItems, 3)
        End If

        Dim lsBarCode As String
        Dim lsPrinterPort As String
        Dim lsQR1 As String
        Dim lsQR2 As String
        Dim lsEndMonth As String
        Dim lsBottom1 As String
        Dim lsBottom2 As String
        Dim lnQRCount As Integer
        Dim lsDay As String
        Dim lsNow As String = FormatFS(CStr(DateTime.Now), "yyyy-MM-dd HH:mm:ss")
        lsDay = ""
        Dim lsQRKey As String
        Dim lsTermDscp As String = ""
        Dim lvAmt As Object
        Dim lnItemCount As Integer
        Dim lvItmDscp As Object
        Dim lsItmType As String
        Dim lsMsg As String
        Dim lvItem As Object
        Dim lsMonth As String
        Dim lnNTAmt As Decimal
        Dim lnTotNTAmt As Decimal
        Dim lnPageLen As Decimal
        Dim lsQRText As String
        Dim lvQty As Object
        Dim lsCYear As String
        Dim lvTel As Object
        Dim lnCnt As Integer
        Dim lsWorkMsg As String

        lsBottom1 = BottomLine1
        lsBottom2 = BottomLine2
        lsEndMonth = ""
        Dim lsSeq As String = ""
        mvInvEPrintLogo = UCase(GetSetting("BK3", "IP", "chkInvEPrintLogo", ""))
        Head1 = Right(Head1, 8)
        lsPrinterPort = InvPrintPort
        Call EP_Open(lsPrinterPort, liPrintPtr, 9600, 0)
        If GetSetting("BK3", "IP", "chkPrintTblName", "") = "Y" Then
            mvPrintTblName = "Y"
        Else
            mvPrintTblName = "N"
        End If
        ' The log records only whether the QRCode setting is filled, not its value.
        lsQRKey = GetSetting("BK3", "IP", "QRCode", "")
        Call WriteLog("QRCodeKey:" & If(lsQRKey = "", "(none)", "(set)"))

        lnItemCount = plsItems.Count
        ReDim lsArrItem(lnItemCount - 1)
        lnNTAmt = 0
        lnTotNTAmt = 0
        ' Builds the same :desc:qty:price QR entries, error entries and NT total as
        ' PrintInv_T70E2.
        For i = 0 To plsItems.Count - 1
            lvItem = plsItems(i)
            lsDetails = Split(lvItem, ":")
            lvAmt = 0
            lsItmType = ""
            If UBound(lsDetails) < 2 Then
                Call WriteLog("Item資料錯誤")
                lsArrItem(i) = ":ERROR_ITEM:1:0"
            Else
                lsArrItem(i) = ":" & lsDetails(0) & ":" & lsDetails(1) & ":" & lsDetails(2)
            End If
            If UBound(lsDetails) >= 3 Then
                lsItmType = Trim(lsDetails(3))
                If UBound(lsDetails) >= 4 Then
                    lvAmt = ValFS(lsDetails(4) & "")
                End If
            End If
            If lsItmType = "NT" Then
                lnNTAmt = lvAmt
            Else
                lnNTAmt = 0
            End If
            lnTotNTAmt = lnTotNTAmt + lnNTAmt
        Next

        '民國年+期別
        lsCYear = CStr(Year(CDate(InvDate)) - 1911)
        ' Same ROC-year and two-month period derivation as PrintInv_T70E2, with the same
        ' yyyy/MM/dd precondition on InvDate.
        lsMonth = Mid(InvDate, 6, 2)
        lsDay = Mid(InvDate, 9, 2)
        Select Case ValFS(lsMonth)
            Case 1, 2
                lsTermDscp = lsCYear & "年01-02月"
                lsEndMonth = "02"
            Case 3, 4
                lsTermDscp = lsCYear & "年03-04月"
                lsEndMonth = "04"
            Case 5, 6
                lsTermDscp = lsCYear & "年05-06月"
                lsEndMonth = "06"
            Case 7, 8
                lsTermDscp = lsCYear & "年07-08月"
                lsEndMonth = "08"
            Case 9, 10
                lsTermDscp = lsCYear & "年09-10月"
                lsEndMonth = "10"
            Case 11, 12
                lsTermDscp = lsCYear & "年11-12月"
                lsEndMonth = "12"
        End Select
        lnPageLen = 70
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_PageSet_CMD(50, lnPageLen, 0))
        If mvInvEPrintLogo = "Y" Then
            EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.Print_NV_Data(1.45, 0, 32, 32, 1, 1, 0, 0, 8))
        Else
            ' Titles over 30 bytes are cut to 30 by FixLenLeft, and shorter ones are centred: 18
            ' bytes get (30 - 18) \ 2 = 6 spaces.
            If Encoding.Default.GetBytes(Head0).Length > 30 Then
                lsMsg = FixLenLeft(Head0, 30)
            Else
                lsMsg = Space((30 - Encoding.Default.GetBytes(Head0).Length) \ 2) & Head0
            End If
            EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(1.8, 1, 0, 1, 1, 0, 0, lsMsg))
        End If
        If pvReprint Then
            lsMsg = "電子發票證明聯"
            EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(3.5, 1, 0, 1, 1, 1, 0, lsMsg))
            lsMsg = "補印"
            EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(3.5, 30, 0, 1, 1, 0, 0, lsMsg))
        Else
            lsMsg = " 電子發票證明聯"
            EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(3.5, 1, 0, 1, 1, 1, 0, lsMsg))
        End If
        lsMsg = "  " & lsTermDscp
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(5.3, 1, 0, 1, 1, 1, 0, lsMsg))
        lsMsg = Left(InvNO, 2) & "-" & Right(InvNO, 8)
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(7, 1, 0, 1, 1, 2, 0, lsMsg))
        lsMsg = FormatFS(lsNow, "YYYY-MM-DD HH:mm:ss")
        ' Every slip in this layout gets a format marker: 25 with a buyer number, 22 without.
        If BNo <> "" Then
            lsMsg &= "  格式:25"
        Else
            lsMsg &= "  格式:22"
        End If
        If pvReprint Then
            lsMsg &= " 補印"
        End If
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(8, 1, 0, 1, 0, 0, 0, lsMsg))
        lsMsg = "隨機碼:" & RandomCode & FixLenRight("總計:" & InvAmt, 22)
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(9, 1, 0, 1, 0, 0, 0, lsMsg))
        lsMsg = "賣方:" & RightFS(Head1, 8)
        If BNo <> "" Then
            lsMsg &= FixLenRight("買方:" & BNo, 20)
        End If
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(10, 1, 0, 1, 0, 0, 0, lsMsg))

        '條碼
        lsBarCode = lsCYear & lsEndMonth & InvNO & RandomCode
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Locate_Bar_CMD(11, 3))
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Barcode_CMD(0, 0, 50, 1, 69, lsBarCode))

        'QRCode
        lsQRText = InvNO
        ' Same QR header, item split and padding rules as PrintInv_T70E2; only the placement and
        ' the third QR argument differ below.
        lsQRText = lsQRText & lsCYear & lsMonth & lsDay
        lsQRText &= RandomCode
        If BNo <> "" Then
            If InvPreTaxAmt = lnTotNTAmt Then
                lsQRText &= FixLenRightWith0(Hex(InvPreTaxAmt), 8)
            Else
                lsQRText &= FixLenRightWith0(Hex(InvPreTaxAmt + lnTotNTAmt), 8)
            End If
            lsQRText &= FixLenRightWith0(Hex(InvAmt), 8)
            lsQRText &= BNo
        Else
            lsQRText &= FixLenRightWith0(Hex(InvAmt), 8)
            lsQRText &= FixLenRightWith0(Hex(InvAmt), 8)
            lsQRText &= "00000000"
        End If
        lsQRText &= Head1
        If InvE_QRCodeKey = "" Then
            InvE_QRCodeKey = "<QRCODE_AES_KEY>"
        End If
        lsQRText &= QRCodeAES(InvNO, RandomCode, InvE_QRCodeKey)
        lnQRCount = GetQRItemCount(lsArrItem, lnQRCnt1, lnQRCnt2)
        lsQRText &= ":**********"
        lsQRText = lsQRText & ":" & lnQRCount
        lsQRText = lsQRText & ":" & lnItemCount
        lsQRText &= ":1"
        lsQR1 = lsQRText
        For j = 0 To lnQRCnt1 - 1
            lsQR1 &= lsArrItem(j)
        Next
        lnByteCnt = Encoding.Default.GetByteCount(lsQR1)
        If lnByteCnt < 148 Then
            lsQR1 &= Space(170 - lnByteCnt)
        End If
        lsQR2 = "**"
        For j = lnQRCnt1 To lnQRCnt1 + lnQRCnt2 - 1
            lsQR2 &= lsArrItem(j)
        Next
        lnByteCnt = Encoding.Default.GetByteCount(lsQR2)
        If HasChinese(lsQR1) Then
            If lnByteCnt = 2 Then
                lsQR2 &= Space(200 - lnByteCnt)
            ElseIf lnByteCnt < 50 Then
                lsQR2 &= Space(170 - lnByteCnt)
            ElseIf lnByteCnt < 99 Then
                lsQR2 &= Space(130 - lnByteCnt)
            End If
        Else
            lsQR2 &= Space(170 - lnByteCnt)
        End If
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Locate_QR_CMD(13, 3))
        ' The third argument of ESC_QRCode_CMD is 48 here, against 49 in PrintInv_T70E2.
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_QRCode_CMD(50, 3, 48, lsQR1))
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Locate_QR_CMD(13, 19))
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_QRCode_CMD(50, 3, 48, lsQR2))

        ' A two-space row takes the place of the remark line, so this layout prints no table name,
        ' card suffix or InvE_RemarkLine.
        lsMsg = "  "
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(17.7, 1, 0, 1, 0, 0, 0, lsMsg))
        ' The sequence is taken with RightFS rather than Right, under the same dash-to-zero rule.
        lsSeq = RightFS(CheckNo, 4)
        lsSeq = Replace(lsSeq, "-", "0")
        ' This layout labels the store field 櫃, where PrintInv_T70E2 prints 店.
        lsMsg = "櫃:" & FixLenLeft(StoreID, 12) & " 機:" & POSID & " 序:" & lsSeq
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_Prn_CMD(18.6, 1, 0, 1, 0, 0, 0, lsMsg))
        EP_Put(lsPrinterPort, liPrintPtr, Chr(&HC))

        '有統編時加印銷貨明細表
        If BNo <> "" Then
            ' Two blank rows separate the proof from the sales detail in this layout.
            lsMsg = "  " & vbCrLf
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
            lsMsg = "  " & vbCrLf
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
            lsMsg = "--------------------------------"
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
            EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
            lsMsg = "          銷 貨 明 細 表"
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg & vbLf)
            lsMsg = "營業人統編:" & Right(Head1, 8)
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg & vbLf)
            lsMsg = "櫃號:" & StoreID & "  機號:" & POSID
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg & vbLf)
            lvTel = Mid(Head3, InStr(1, Head3, "TEL:") + 4)
            lsMsg = "電話:" & lvTel
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg & vbLf)
            lsMsg = "備註:"
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg & vbLf)
            lsMsg = "--------------------------------"
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
            EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
            ' Items print regardless of gvInvE_D, and each one needs at least five fields, because
            ' fields 3 and 4 are read directly.
            For i = 0 To plsItems.Count - 1
                lvItem = plsItems(i)
                lsDetails = Split(lvItem, ":")
                lvItmDscp = lsDetails(0)
                lvQty = Val(lsDetails(1) & "")
                lsItmType = lsDetails(3) & ""
                lvAmt = Val(lsDetails(4) & "")
                lsMsg = lvItmDscp
                If lsItmType = "NT" Then
                    lsWorkMsg = "X" & lvQty & "  $" & lvAmt & "TN"
                Else
                    lsWorkMsg = "X" & lvQty & "  $" & lvAmt & "TX"
                End If
                lnCnt = Encoding.Default.GetByteCount(lvItmDscp) + Len(lsWorkMsg)
                If lnCnt <= 32 Then
                    lsMsg = lvItmDscp & FixLenRight(lsWorkMsg, 32 - Encoding.Default.GetByteCount(lvItmDscp))
                    EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
                    EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
                Else
                    lsMsg = lvItmDscp
                    EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
                    EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
                    lsMsg = FixLenRight(lsWorkMsg, 32)
                    EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
                    EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
                End If
            Next
            lvItmDscp = "銷售額"
            lsMsg = lvItmDscp
            lsMsg = lsMsg & FixLenRight("$" & (Int((InvAmt - lnTotNTAmt) / 1.05 + 0.5) + lnTotNTAmt), 32 - Encoding.Default.GetByteCount(lvItmDscp))
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
            EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
            lvItmDscp = "稅額"
            lsMsg = lvItmDscp
            lsMsg = lsMsg & FixLenRight("$" & ((InvAmt - lnTotNTAmt) - Int((InvAmt - lnTotNTAmt) / 1.05 + 0.5)), 32 - Encoding.Default.GetByteCount(lvItmDscp))
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
            EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
            lvItmDscp = "總計"
            lsMsg = lvItmDscp
            lsMsg = lsMsg & FixLenRight("$" & InvAmt, 32 - Encoding.Default.GetByteCount(lvItmDscp))
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
            EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
            ' Payment line: BottomLine1 right-aligned after the label, in whatever remains of the
            ' 32 columns.
            lvItmDscp = "付款方式"
            lsMsg = lvItmDscp
            lsMsg = lsMsg & FixLenRight(lsBottom1, 32 - Encoding.Default.GetByteCount(lvItmDscp))
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
            EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
            lsMsg = "" & lsBottom2
            If Left(Remark, 3) = "C/N" Then
                lsMsg = lsMsg & "[C/N:XXXX-" & Right(Remark, 4) & "]"
            End If
            EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
            EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
        End If
        EP_Put(lsPrinterPort, liPrintPtr, EPSON_TM.ESC_CutPaper_CMD(66, 0))
        PrintInv_WPK650 = True

Finalize:
        On Error Resume Next
        Call EP_Close(lsPrinterPort, liPrintPtr)
        Exit Function

ErrorHand:
        Call ErrorProc("InvPrinter_PrintInv_WPK650")
        GoTo Finalize
        Resume Next
    End Function

    ''' <summary>
    ''' Runs Encrypt on any text and key with a 24-space output buffer and returns what the call
    ''' leaves there. It has no error handler, so a failure reaches the caller.
    ''' </summary>
    Public Function TestQREncode(ByVal psText As String, ByVal psAESKey As String) As String
        Dim lsOut As String
        TestQREncode = Space(24)
        lsOut = Space(24)
        Encrypt(psText, psAESKey, lsOut)
        TestQREncode = lsOut
    End Function

    ''' <summary>
    ''' Returns the 24-character cipher of psBNo followed by psRandomNo; the e-invoice methods pass
    ''' InvNO and RandomCode. On error, ErrorProc runs and 24 spaces are returned, so the QR header
    ''' keeps its length.
    ''' </summary>
    Public Function QRCodeAES(ByVal psBNo As String, ByVal psRandomNo As String, ByVal psAESKey As String) As String
        On Error GoTo ErrorHand
        QRCodeAES = Space(24)
        Dim lsOut As String = Space(24)
        Dim lsText As String = psBNo & psRandomNo
        Encrypt(lsText, psAESKey, lsOut)
        QRCodeAES = lsOut

Finalize:
        On Error Resume Next
        Exit Function

ErrorHand:
        Call ErrorProc("QRCodeAES")
        GoTo Finalize
        Resume Next
    End Function

    ''' <summary>
    ''' Encrypts a fixed text with the fixed default key and shows the cipher in a message box; True
    ''' means the box was shown.
    ''' </summary>
    Public Function testAES(ByVal pvBNo As Object, ByVal pvRandomNo As Object) As Boolean
        On Error GoTo ErrorHand
        Dim lsOut As String
        testAES = False
        lsOut = Space(24)
        Dim lsText As String = "CE284633466974"
        Dim lsKey As String = "<QRCODE_AES_KEY>"
        Encrypt(lsText, lsKey, lsOut)
        MsgBox(lsOut)
        testAES = True

Finalize:
        On Error Resume Next
        Exit Function

ErrorHand:
        Call ErrorProc("testAES")
        GoTo Finalize
        Resume Next
    End Function

    ''' <summary>
    ''' Loads a fixed sample invoice into the public fields and rebuilds plsItem. A count above one
    ''' gives that many entries of the form 豬肉漢堡n:qty:100: :amount:, with quantity and amount
    ''' growing by item; any other count gives one 餐飲費 item of 168. Example for 2: 豬肉漢堡1:1:100:
    ''' :100: and 豬肉漢堡2:2:100: :200:.
    ''' </summary>
    Public Sub setTestData(ByRef plsItem As List(Of String), piItemCount As Integer)
        On Error GoTo ErrorHand

        Dim lsItem As String = ""
        InvType = "2"
        InvNO = "XX12345678"
        CheckNo = "1812310001"
        BNo = "12345678"
        CardNo = ""
        VIPNo = ""
        ProcMsg = ""
        ErrorMsg = ""
        ErrorCode = ""
        Head0 = "範例科技公司"
        Head1 = "12345678"
        Head2 = "0200000000"
        Head3 = "範例市範例路1號"
        TblName = ""
        POSID = "001"
        InvDate = "2019/02/01"
        UserID = "Admin"
        StoreID = "S001"
        Remark = ""
        Buyer = ""
        BottomLine1 = ""
        BottomLine2 = ""
        InvAmt = 168
        InvPreTaxAmt = 168
        NTAmt = 0
        DeductAmt = 0
        SCharge = 0
        Discount = 0
        TaxAdd = 0
        OrderAmt = 0
        Cash = 0
        Change = 0
        PrintCheckNTAmt = 0
        ' The list is passed by reference, so clearing it empties the calling print method's list
        ' before the sample items go in.
        plsItem.Clear()
        Select Case piItemCount
            Case Is > 1
                Dim lnQty As Decimal = 1
                Dim lnPrice As Decimal = 100
                Dim lnAmt As Decimal = 100
                Dim lcNA As String = " "
                Dim lsItmDscp As String = ""
                Dim lsWorkItm As String = ""
                Dim i As Integer = 0
                lsItmDscp = "豬肉漢堡"
                For i = 1 To piItemCount
                    lsItem = lsItmDscp
                    lnQty = i
                    lnAmt = i * lnPrice
                    ' Items 1 to 3 get a bare digit suffix, and later items get the number in
                    ' brackets, as in 豬肉漢堡(4).
                    Select Case i
                        Case 1
                            lsItem = lsItem & "1"
                        Case 2
                            lsItem = lsItem & "2"
                        Case 3
                            lsItem = lsItem & "3"
                        Case Else
                            lsItem = lsItem & "(" & i & ")"
                    End Select
                    lsWorkItm = ""
                    lsWorkItm = lsWorkItm & lsItem & ":"
                    lsWorkItm = lsWorkItm & lnQty & ":"
                    lsWorkItm = lsWorkItm & lnPrice & ":"
                    ' The type field is a single space, so no sample item is typed NT and all
                    ' count as taxed.
                    lsWorkItm = lsWorkItm & lcNA & ":"
                    lsWorkItm = lsWorkItm & lnAmt & ":"
                    plsItem.Add(lsWorkItm)
                    lsItem = ""
                Next i
            Case Else
                lsItem = ""
                lsItem = lsItem & "餐飲費" & ":"
                lsItem = lsItem & "1" & ":"
                lsItem = lsItem & "168" & ":"
                lsItem = lsItem & " " & ":"
                ' No trailing colon here, so this entry splits into exactly five fields.
                lsItem = lsItem & "168"
                plsItem.Add(lsItem)
        End Select

Finalize:
        On Error Resume Next

        Exit Sub

ErrorHand:
        Call ErrorProc("setTestData")
        GoTo Finalize
        Resume Next
    End Sub

    ''' <summary>
    ''' Prints an e-invoice proof by assembling command strings and text itself, through PortOpen
    ''' and PortPut on the port named by the InvPrintPort setting. The QR header comes from
    ''' QREncrypter.QRCodeINV, and items are split between two codes by UTF-8 size. Each code's data
    ''' length is patched into its byte array before sending. A one-character psInvNo loads sample
    ''' invoice data, and B also sets a buyer number.
    ''' </summary>
    Public Function PrintByWPT810(ByVal psInvNo As String, Optional ByVal pbReprint As Boolean = False) As Boolean
        On Error GoTo ErrorHand

        Dim liPort As IntPtr
        Dim lsSPort As String = GetSetting("BK3", "IP", "InvPrintPort", "")
        PortOpen(lsSPort, liPort, 9600, 0, 1000, 8)
        Dim llsItems As New List(Of String)
        Dim bPort As Byte()
        Dim lsInvDate As String = ""
        Dim lsInvTime As String = ""    '含日期時間
        Dim lsCYear As String = ""      '民國年
        Dim lsInvTerm As String = ""    '期別
        Dim lsInvMonth As String = ""   '發票日期(民國年月日)
        Dim lsTimeOnly As String = ""   '時間
        ' Key for QRCodeINV: the QRCode setting, or a built-in default string when that setting is
        ' empty.
        Dim lsQRCode As String = GetSetting("BK3", "IP", "QRCode", "")
        If lsQRCode = "" Then
            lsQRCode = "<QRCODE_AES_KEY>"
        End If
        Dim lsInvNo As String = psInvNo
        Dim lsBuyerNo As String = ""    '買方統編
        Dim lsTotalAmt As String = ""   '總額
        Dim lsSaleAmt As String = ""    '銷售額
        Dim lsInvSerial As String = ""
        Dim lsRandomNo As String = ""   '隨機碼
        Dim lnTotalAmt As Decimal = 0
        Dim lnSaleAmt As Decimal = 0
        Dim lnTaxAmt As Decimal = 0
        Dim lsStoreNo As String
        Dim lsSellerTxId As String
        Dim lsQR1 As String
        Dim lsQRBody1 As String
        Dim lsQR2 As String
        Dim lsTaxTypeCode As String     '課稅別代碼
        Dim lsQR0 As String
        Dim lsBarCode39 As String
        Dim lnLPage1 As Integer
        Dim lnLPage2 As Integer
        Dim lnQty As Integer
        Dim lnQry2 As Integer
        Dim lnItemCnt As Integer
        Dim lnQRLen As Integer
        Dim MyQRCodeEncrypter As com.tradevan.qrutil.QREncrypter

        '------測試資料
        If Len(psInvNo) = 1 Then
            lsInvNo = "AB12001688"
            If psInvNo = "B" Then
                lsBuyerNo = "12345678"
            Else
                lsBuyerNo = ""
            End If
            lsTotalAmt = "100"
            lsSaleAmt = "100"
            lsInvSerial = "170909-001"
            lsRandomNo = "9876"
            Head1 = "12345678"
            lsInvDate = "2017/09/09"
            lsStoreNo = "001"
            lsSellerTxId = "DEMO"
            lsInvTime = "2017/09/09 15:25:36"

            lsQR1 = ""
            lsQR1 = lsQR1 & "餐飲費" & ":"
            lsQR1 = lsQR1 & "1" & ":"
            lsQR1 = lsQR1 & "100" & ":"

            llsItems.Add(lsQR1)
        End If
        '取年+期別
        GetInvDate(lsInvDate, lsCYear, lsInvMonth)
        ' Example: 2017/09/09 gives lsCYear 106 and lsInvMonth 1060909, and GetInvTerm gives
        ' 09-10. The tax is the total minus the sales amount, which is 0 for the sample's 100 and
        ' 100.
        lnTotalAmt = ValFS(lsTotalAmt)
        lnSaleAmt = ValFS(lsSaleAmt)
        lnTaxAmt = lnTotalAmt - lnSaleAmt
        lsInvTerm = GetInvTerm(lsInvDate)
        lsTimeOnly = RightFS(lsInvTime, 8)
        lsTaxTypeCode = "00000000"
        MyQRCodeEncrypter = New com.tradevan.qrutil.QREncrypter()
        ' The time is passed without colons (152536 for the sample), and Head1 is passed twice, as
        ' both the ninth and tenth text arguments.
        lsQRBody1 = MyQRCodeEncrypter.QRCodeINV(lsInvNo, lsInvMonth, lsTimeOnly.Replace(":", ""), lsRandomNo, lnSaleAmt, lnTaxAmt, lnTotalAmt, lsBuyerNo, lsTaxTypeCode, Head1, Head1, lsQRCode)

        ' icount is a marker that is replaced below by the number of items actually placed; the
        ' count written after it is the full list size.
        lsQRBody1 = lsQRBody1 & ":**********:icount:" & llsItems.Count & ":1:"

        ' Running sizes charged before any item: 96 for the first code, and 2 for the second,
        ' matching its ** prefix.
        lnLPage1 = 96   '第一個QRCode起始長度
        lnLPage2 = 2    '第二個QRCode起始長度
        lnQty = 0       '第一個QRCode項數
        lnQry2 = 0      '第二個QRCode項數
        lnItemCnt = 0
        '動態計算可印項目
        lsQR2 = "**"
        lnQRLen = 0
        ' Each item costs its UTF-8 bytes plus 5. The first code takes items while its running
        ' total stays under 125; since that total also grows for rejected items, once one misses,
        ' every later item goes to the second code. The second code takes items while its own
        ' total stays under 130, and items that fit neither are left out. Example: 餐飲費:1:100: is
        ' 16 bytes and costs 21, and 96 + 21 = 117 puts it in the first code.
        For Each lsWork As String In llsItems
            lnQRLen = Encoding.UTF8.GetByteCount(lsWork) + 5
            lnLPage1 = lnLPage1 + lnQRLen
            If lnLPage1 < 125 Then
                lsQRBody1 = lsQRBody1 & lsWork
                lnQty = lnQty + 1
            Else
                lnLPage2 = lnLPage2 + lnQRLen
                If lnLPage2 < 130 Then
                    lsQR2 = lsQR2 & lsWork
                    lnQry2 = lnQry2 + 1
                End If
            End If
        Next
        lnItemCnt = lnQty + lnQry2
        ' The marker is replaced only after the loop, when the number of items placed in both
        ' codes is known.
        lsQRBody1 = lsQRBody1.Replace("icount", CStr(lnItemCnt))
        lsQR0 = ""
        ' The front part of the slip is built from the PEC_ sequences named for page mode,
        ' centring, bold and size. It holds the logo or Head0, the title, the period and the
        ' invoice number, then left-aligned text for time, random code, total and seller or buyer,
        ' then barcode and QR setup, all sent in one PortPut.
        lsQR0 = lsQR0 & PEC_SelectPageMode
        lsQR0 = lsQR0 & PEC_SelectAlignCenter
        mvInvEPrintLogo = UCase(GetSetting("BK3", "IP", "chkInvEPrintLogo", ""))
        ' With the logo switch on, the stored-image sequence takes the place of the Head0 text
        ' line.
        If mvInvEPrintLogo = "Y" Then
            lsQR0 = lsQR0 & PEC_PrintNvImage
            lsQR0 = lsQR0 & PEC_SelectFontBoldMode
            lsQR0 = lsQR0 & PEC_SelectGlobalFontW2H2
        Else
            lsQR0 = lsQR0 & PEC_SelectFontBoldMode
            lsQR0 = lsQR0 & PEC_SelectGlobalFontW2H2
            lsQR0 = lsQR0 & Head0 & vbCrLf
        End If
        lsQR0 = lsQR0 & "電子發票證明聯" & vbCrLf
        lsQR0 = lsQR0 & PEC_PaperFeed12Dots
        lsQR0 = lsQR0 & PEC_SelectGlobalFontW2H2
        lsQR0 = lsQR0 & lsCYear & "年" & lsInvTerm & "月" & vbCrLf
        lsQR0 = lsQR0 & PEC_PaperFeed12Dots
        ' Splits the track letters from the number: AB12001688 prints as AB-12001688.
        lsQR0 = lsQR0 & LeftFS(lsInvNo, 2) & "-" & Mid(lsInvNo, 3) & vbCrLf
        lsQR0 = lsQR0 & PEC_PaperFeed12Dots
        lsQR0 = lsQR0 & PEC_SelectAlignLeft
        lsQR0 = lsQR0 & PEC_SelectGlobalFontW1H1
        lsQR0 = lsQR0 & PEC_CancelFontBoldMode
        If lsBuyerNo <> "" Then
            ' Only a buyer number adds the 格式 25 marker after the date and time.
            lsQR0 = lsQR0 & Replace(lsInvDate, "/", "-") & " " & lsTimeOnly & "  格式 25" & vbCrLf
        Else
            lsQR0 = lsQR0 & Replace(lsInvDate, "/", "-") & " " & lsTimeOnly & vbCrLf
        End If
        ' Total right-aligned in 18 columns after the random code.
        lsQR0 = lsQR0 & "隨機碼 " & lsRandomNo & FixLenRight("總計:" & lsTotalAmt, 18) & vbCrLf
        If lsBuyerNo <> "" Then
            lsQR0 = lsQR0 & "賣方" & Head1 & "       買方:" & lsBuyerNo & vbCrLf
        Else
            lsQR0 = lsQR0 & "賣方" & Head1 & vbCrLf
        End If
        ' The barcode text is the ROC year, the last two characters of the period, the invoice
        ' number and the random code; the sample gives 10610AB120016889876.
        lsBarCode39 = lsCYear & RightFS(lsInvTerm, 2) & lsInvNo & lsRandomNo
        lsQR0 = lsQR0 & PEC_SelectAlignCenter
        lsQR0 = lsQR0 & PEC_SelectBarCodeWidthDot1
        lsQR0 = lsQR0 & PEC_SelectBarCodeHighDot48
        ' The barcode text sits between the code 39 print sequence and its terminating Chr(0)
        ' constant.
        lsQR0 = lsQR0 & PEC_PrnBarCode39EndByNull
        lsQR0 = lsQR0 & lsBarCode39
        lsQR0 = lsQR0 & PEC_PrnBarCode39EndByNullEND
        lsQR0 = lsQR0 & PEC_PaperFeed12Dots
        lsQR0 = lsQR0 & PEC_SelectQrCodeVersion6
        lsQR0 = lsQR0 & PEC_SelectQrCodeSize3Dot
        lsQR0 = lsQR0 & PEC_SelectQrCodeErrorCorrectionLevelL
        '--印第一個QRCODE 的前段內容
        PortPut(liPort, lsQR0)

        lsQR0 = PEC_SelectAlignLeft
        ' Sent after switching back to left alignment and before the first code's data is stored;
        ' a similar sequence with two back-feed sequences comes between the two codes.
        lsQR0 = lsQR0 & Chr(27) & Chr(92) & Chr(21) & Chr(0)
        PortPut(liPort, lsQR0)
        '--存入第一個QR資料
        lsQR0 = PEC_QrCodeDataStoreLeading
        ' The data store for the first code is the leading sequence followed by the whole header
        ' and first-code items.
        lsQR0 = lsQR0 & lsQRBody1
        ' Converted with UTF-8 so the length covers the bytes actually sent. Every command
        ' character is below 128 and takes one byte, which keeps the length slots at index 3 and
        ' 4.
        bPort = System.Text.Encoding.UTF8.GetBytes(lsQR0)
        ' The length counts every byte after the first five, low byte first. Example: 300 data
        ' bytes make a 308-byte array, and 303 is stored as 47 and 1.
        bPort(3) = CByte((bPort.Length - 5) And 255)
        bPort(4) = CByte((bPort.Length - 5) >> 8)
        PortPut(liPort, bPort)

        '-----印第一個QR------
        lsQR0 = PEC_QrDataPrint
        PortPut(liPort, lsQR0)

        ' Sent after printing the first code and before storing the second.
        lsQR0 = Chr(27) & Chr(92) & Chr(0) & Chr(1)
        lsQR0 = lsQR0 & PEC_PaperBackFeed100Dots
        lsQR0 = lsQR0 & PEC_PaperBackFeed32Dots
        PortPut(liPort, lsQR0)
        '--存入第二個QR資料
        lsQR0 = PEC_QrCodeDataStoreLeading
        ' The second code holds ** plus the items assigned to it, with the same length patch as
        ' the first.
        lsQR0 = lsQR0 & lsQR2
        bPort = System.Text.Encoding.UTF8.GetBytes(lsQR0)
        bPort(3) = CByte((bPort.Length - 5) And 255)
        bPort(4) = CByte((bPort.Length - 5) >> 8)
        PortPut(liPort, bPort)
        '-----印第二個QR-----
        lsQR0 = ""
        lsQR0 = lsQR0 & PEC_QrDataPrint
        ' Printing the second code is followed by the sequence named for printing and leaving page
        ' mode, then a left-aligned return notice and the partial-cut sequence.
        lsQR0 = lsQR0 & PEC_PrintAndCancelPageMode
        PortPut(liPort, lsQR0)
        lsQR0 = ""
        lsQR0 = lsQR0 & PEC_SelectAlignLeft
        lsQR0 = lsQR0 & "退費憑電子發票證明聯正本辦理" & vbCrLf
        lsQR0 = lsQR0 & PEC_FeedPartialCut1
        PortPut(liPort, lsQR0)
        PrintByWPT810 = True

Finalize:
        On Error Resume Next
        ' Closes the port after success and after an error alike.
        PortClose(liPort)
        Exit Function

ErrorHand:
        Call ErrorProc("PrintByWPT810")
        GoTo Finalize
        Resume Next
    End Function

    ''' <summary>
    ''' A Nothing name makes the Replace chain fail under Resume Next, so the function returns an
    ''' empty string.
    ''' </summary>
    Private Function RemoveQRCodeChar(ByVal psItemName As String) As String
        '去除品名中QRCode不可用的字元和分隔字元冒號":"
        Dim lsItemName As String = ""
        On Error Resume Next
        lsItemName = psItemName.Replace(":", "").Replace("【", "").Replace("】", "").Replace("$", "").
                                Replace("%", "").Replace("’", "").Replace("|", "")
        Return lsItemName
    End Function

    ''' <summary>
    ''' Fills the ROC year and the seven-digit ROC date and returns True. psOPDate must parse with
    ''' CVDate and keep the month at positions 6-7 and the day at 9-10. Example: 2017/09/09 gives
    ''' 106 and 1060909. A date that fails to parse runs ErrorSave and returns False with both
    ''' outputs untouched.
    ''' </summary>
    Private Function GetInvDate(ByVal psOPDate As String, ByRef psCYear As String, ByRef psInvDate As String) As Boolean
        On Error GoTo ErrorHand
        GetInvDate = False
        Dim lnCYear As Integer

        lnCYear = Year(CVDate(psOPDate)) - 1911

        psCYear = lnCYear
        psInvDate = psCYear & Mid(psOPDate, 6, 2) & Mid(psOPDate, 9, 2)
        GetInvDate = True

finalize:
        On Error Resume Next
        Exit Function

ErrorHand:
        ErrorSave("GetInvDate", "")
        GoTo finalize
        Resume Next
    End Function

    ''' <summary>
    ''' Maps the month of psOPDate to its two-month period text, so March gives 03-04. A date that
    ''' fails to parse runs ErrorSave and returns an empty string.
    ''' </summary>
    Private Function GetInvTerm(ByVal psOPDate As String) As String
        On Error GoTo ErrorHand
        GetInvTerm = ""
        Dim lsRetTerm As String
        Dim lnMonth As Integer

        lnMonth = Month(CVDate(psOPDate))
        lsRetTerm = ""
        Select Case lnMonth
            Case 1, 2
                lsRetTerm = "01-02"
            Case 3, 4
                lsRetTerm = "03-04"
            Case 5, 6
                lsRetTerm = "05-06"
            Case 7, 8
                lsRetTerm = "07-08"
            Case 9, 10
                lsRetTerm = "09-10"
            Case 11, 12
                lsRetTerm = "11-12"
        End Select
        GetInvTerm = lsRetTerm

finalize:
        On Error Resume Next
        Exit Function

ErrorHand:
        ErrorSave("GetInvTerm", "")
        GoTo finalize
        Resume Next
    End Function

    Private Sub InvHead(ByVal piPtr As IntPtr, ByRef piPage As Integer, ByRef piLine As Integer)
        On Error GoTo ErrorHand
        ' Static, so the number printed in the last header survives between calls on this instance
        ' and lets a renumbered roll continue from it.
        Static msOther As String
        Dim liPrintPtr As IntPtr
        Dim lsEMsg As String
        Dim lsInvNo As String = InvNO
        Dim lsPrinterPort As String

        liPrintPtr = piPtr
        lsPrinterPort = InvPrintPort
        Dim lvPos As Object
        Dim lvStoreNo As Object
        If piLine > mcPLINES Then
            lsEMsg = Chr(&H1B) & "d" & Chr(mcTLINES - piLine)
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
            lsEMsg = Chr(&H1B) & "o"
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
            lsEMsg = Chr(&HC)
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
            If piInvTailJump > 0 Then
                lsEMsg = Chr(&H1B) & "d" & Chr(piInvTailJump)
                Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
            End If
            If piPage > 0 Then
                ' Each page takes the next invoice number: InvNO AB12345678 on page 1 gives
                ' AB12345679 for page 2. The + binds tighter than &, so the page count is added
                ' only to the numeric part.
                lsInvNo = Left(InvNO, 2) & CInt(Mid(InvNO, 3)) + piPage
                ' A number ending in 000, 250, 500 or 750 asks the operator to change the invoice
                ' roll. When ShowMsg returns False, the number is written through
                ' fmInvCheck.SetUpdInvNo and, on success, kept in mvUpdInvNo.
                Select Case Right(lsInvNo, 3)
                    Case "000", "250", "500", "750"
                        vMsg = "請更換發票後按[確定]"
                        vMsg = vMsg & vbCrLf & "下一卷起始號:" & lsInvNo
                        If Not frmSure.ShowMsg(vMsg, "修改號碼", True) Then
                            If fmInvCheck.SetUpdInvNo(lsInvNo) = False Then
                                vMsg = "發票號碼修改失敗"
                            Else
                                mvUpdInvNo = lsInvNo
                            End If
                        End If
                        ''--reset--
                        lsEMsg = Chr(&H1B) & "z" & Chr(&H1)       '--資料處理後開啟全部紙張
                        ' After the roll prompt, the last two setup sequences from the start of
                        ' PrintInv_RP420 are sent again, the single-copy one only when
                        ' chkNoInvCopy is on.
                        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                        If mvChkNoInvCopy = "Y" Then
                            lsEMsg = Chr(&H1B) & "c0" & Chr(2)
                            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                        End If
                    Case Else
                        If mvUpdInvNo <> "" Then
                            ' After a renumber, pages follow the last header's number plus one
                            ' instead of InvNO plus the page count.
                            lsInvNo = Left(msOther, 2) & CLng(Mid(msOther, 3)) + 1
                        End If
                End Select
            End If
            piPage = piPage + 1
            piLine = 1
        End If

        If piLine <= 1 Then
            If piInvHeadSKip > 0 Then
                lsEMsg = Chr(&H1B) & "d" & Chr(piInvHeadSKip)
                Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
            End If
            ' Each empty Head line is replaced by a one-line skip, so the header keeps the same
            ' height.
            If Head0 = "" Then
                lsEMsg = Chr(&H1B) & "d" & Chr(&H1)
            Else
                lsEMsg = FixLenLeft(Head0, 24) & vbLf
            End If
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
            If Head1 = "" Then
                lsEMsg = Chr(&H1B) & "d" & Chr(&H1)
            Else
                lsEMsg = FixLenLeft(Head1, 24) & vbLf
            End If
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
            If Head2 = "" Then
                lsEMsg = Chr(&H1B) & "d" & Chr(&H1)
            Else
                lsEMsg = FixLenLeft(Head2, 24) & vbLf
            End If
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

            If Head3 = "" Then
                lsEMsg = Chr(&H1B) & "d" & Chr(&H1)
            Else
                lsEMsg = FixLenLeft(Head3, 24) & vbLf
            End If
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

            ' The print time is stored in the global gvInvPrintTime as well as printed;
            ' chkPrintTime adds hours and minutes.
            gvInvPrintTime = Now

            If mvChkPrintTime = "Y" Then
                lsEMsg = "日期:" & Format(gvInvPrintTime, "yyyy-MM-dd") & " " & Format(gvInvPrintTime, "HH:mm") & vbLf
            Else
                lsEMsg = "日期:" & Format(gvInvPrintTime, "yyyy-MM-dd") & vbLf
            End If
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

            lsEMsg = FixLenLeft(StoreID, 12) & " "
            lsEMsg = lsEMsg & "  " & FixLenRight(UserID, 8) & vbLf
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)


            ' When gvCustApp is SVCSE, only the last four characters of the number are shown, as
            ' 檢碼.
            If gvCustApp = "SVCSE" Then
                lsEMsg = "檢碼(" & Right(lsInvNo, 4) & ") "
            Else
                lsEMsg = lsInvNo & " "
            End If
            msOther = lsInvNo
            lsEMsg = lsEMsg & "機" & FixLenRight(POSID, 4) & "  "
            lsEMsg = lsEMsg & "頁:" & Format(piPage, "00") & vbLf
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)


            ' The table name is printed up to and including the first -, so A12-3 prints A12-;
            ' without a dash the whole name is printed.
            If mvPrintTblName = "Y" Then
                lvPos = InStr(1, TblName, "-")
                If lvPos <= 0 Then
                    lvPos = Len(TblName)
                End If
                lsEMsg = "T: " & Left(TblName, lvPos)
            Else
                If CheckNo = "" Then
                    lsEMsg = "  "
                Else
                    lsEMsg = "單" & CheckNo
                End If
            End If
            ' The StoreNo setting is read for every header but printed only when chkPrintStoreNo
            ' is on.
            lvStoreNo = GetSetting("BK3", "IP", "StoreNo", "")
            If mvChkPrintStoreNo = "Y" Then
                lsEMsg = lsEMsg & " 櫃" & lvStoreNo & vbLf
            Else
                lsEMsg = lsEMsg & vbLf
            End If

            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

            ' A passport number takes precedence over BNo and is masked to its last four
            ' characters; with neither, a one-line skip keeps the height.
            If PassportNo <> "" Then
                lsEMsg = "護照號碼: XXXXXX-" & Right(PassportNo, 4) & vbLf
            Else
                If Len(BNo) > 0 Then
                    lsEMsg = "客戶統編: " & BNo & vbLf
                Else
                    lsEMsg = Chr(&H1B) & "d" & Chr(&H1)
                End If
            End If
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
            ' Nine header lines were written, so the next line is 10, plus the lines skipped at
            ' the top and after the previous page.
            piLine = 10 + piInvHeadSKip + piInvTailJump
        End If

Finalize:
        On Error Resume Next
        Exit Sub

ErrorHand:
        ErrorProc("InvHead")
        GoTo Finalize
        Resume Next
    End Sub

    ''' <summary>
    ''' Prints a paged invoice roll, with the header printed through InvHead. When pvDetail is not
    ''' Y, it prints one summary: a deposit, a total only, a deduction list, a buyer split, a
    ''' tax-free split or a plain total. When pvDetail is Y, it prints an itemised copy. Payment,
    ''' card and note lines follow. Returns True after the final feed and sets PageCount; errors go
    ''' to ErrorSave, and the port is still closed.
    ''' </summary>
    Public Function PrintInv_RP420(ByVal pvDetail As String, ByVal plsItems As List(Of String), Optional ByVal pvReprint As Boolean = False) As Boolean
        On Error GoTo ErrorHand
        Dim lnLine As Integer
        Dim lnPage As Integer
        Dim liPrintPtr As IntPtr
        PrintInv_RP420 = False
        Dim lsEMsg As String
        Dim lsERRMsg As String = ""
        Dim lsPrinterPort As String
        Dim lsPrinterType As String = ""
        Dim lnPrice As Decimal
        Dim lvChk2 As Object
        Dim lvChk1 As Object
        Dim lsItmDscp As String
        Dim lsItmType As String
        Dim lsPayMode As String
        Dim lsItem As String
        Dim lnItemAmt As Decimal
        Dim lnQty As Object
        Dim lnCash As Integer
        ' A String that holds "False" or "True"; each If test converts it back to Boolean.
        Dim lcPrintTotal As String = False
        Dim lnTaxAmt As Object
        Dim lnItem As Integer
        Dim lnIAAmt As Decimal
        Dim lnTaxAmt1 As Decimal
        Dim lsTPTrans_Code As Object

        ' The settings are re-read here as in New, so a change between prints applies to the next
        ' call. mvUpdInvNo is cleared so a renumber from an earlier print does not carry over.
        mcPLINES = 24

        mvUpdInvNo = ""
        If GetSetting("BK3", "IP", "chkNoInvCopy", "") = "Y" Then
            mvChkNoInvCopy = "Y"
        Else
            mvChkNoInvCopy = "N"
        End If
        If GetSetting("BK3", "IP", "chkPrintTime", "") = "Y" Then
            mvChkPrintTime = "Y"
        Else
            mvChkPrintTime = "N"
        End If

        If GetSetting("BK3", "IP", "chkPrintStoreNo", "") = "Y" Then
            mvChkPrintStoreNo = "Y"
        Else
            mvChkPrintStoreNo = "N"
        End If
        If GetSetting("BK3", "IP", "chkNoUserID", "") = "Y" Then
            mvNoUserID = "Y"
        Else
            mvNoUserID = "N"
        End If
        ' With chkNoUserID on, the user field on the header becomes the fixed text USERID.
        If mvNoUserID = "Y" Then
            UserID = "USERID"
        End If

        If GetSetting("BK3", "IP", "chkNoRemark", "") = "Y" Then
            mvNoRemark = "Y"
        Else
            mvNoRemark = "N"
        End If
        If GetSetting("BK3", "IP", "chkNoBottomLine", "") = "Y" Then
            mvNoBottomLine = "Y"
        Else
            mvNoBottomLine = "N"
        End If
        If GetSetting("BK3", "IP", "chkPrintTblName", "") = "Y" Then
            mvPrintTblName = "Y"
        Else
            mvPrintTblName = "N"
        End If

        mvInvTotalDscp = Trim(GetSetting("BK3", "IP", "txtInvTotalDscp", ""))
        If mvInvTotalDscp = "" Then
            mvInvTotalDscp = "消費合計"
        End If

        ' A TblName ending in 入, 費 or 收 becomes the total label and selects the total-only
        ' summary.
        Select Case RightFS(TblName, 1)
            Case "入", "費", "收", "儲值金"      '收單入款
                mvInvTotalDscp = TblName
                lcPrintTotal = True
        End Select

        ' A Remark starting with T: supplies the total label instead, so T:訂金 prints 訂金. The
        ' Remark is then cleared so it is not printed again as a note.
        If LeftFS(Remark, 2) = "T:" Then
            mvInvTotalDscp = Mid(Remark, 3)
            lcPrintTotal = True
            Remark = ""
        End If

        If pvDetail = "Y" Then
            mvPrintDetail = "Y"
        Else
            mvPrintDetail = "N"
        End If


        ' CHT01 raises the page limit to 999 lines; RP420 and all other types keep 24.
        Select Case InvPrintType
            Case "CHT01" '不分頁
                mcPLINES = 999
            Case "RP420"
        End Select

        lsPrinterPort = InvPrintPort
        Call EP_Open(lsPrinterPort, liPrintPtr, 9600, 0)
        ' Setup sequences are sent first on the freshly opened port, with DoEvents between them.
        lsEMsg = Chr(&H1B) & "@"
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

        DoEvents()

        lsEMsg = Chr(&H1B) & "z" & Chr(&H1)
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
        ''------只印一聯
        If mvChkNoInvCopy = "Y" Then
            lsEMsg = Chr(&H1B) & "c0" & Chr(2)
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
        End If

        ' Page and line both start at 1, so the first InvHead call prints the header and moves the
        ' line to 10 plus the skip counts.
        PageCount = 1
        lnPage = 1
        lnLine = 1
        Call InvHead(liPrintPtr, lnPage, lnLine)

        ' chkPrintMore selects the deduction-list summary, and chkInvNoS2A1 drops zero-amount
        ' items of the listed types from the itemised copy.
        lvChk1 = GetSetting("BK3", "IP", "chkPrintMore", "")
        lvChk2 = GetSetting("BK3", "IP", "chkInvNoS2A1", "")

        If pvDetail <> "Y" Then
            ' Deposit slip: a two-line skip, the deposit amount right-aligned in 24 columns, then
            ' BottomLine1, which is cleared after printing so a later call on this instance does
            ' not repeat it.
            If LeftFS(TblName, 2) = "收訂" Then
                lsEMsg = Chr(&H1B) & "d" & Chr(&H2) '整張發票往下跳兩行
                Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                lnLine = lnLine + 2
                Call InvHead(liPrintPtr, lnPage, lnLine)
                lsEMsg = "訂金: " & FormatFS(InvAmt, "#,##0") & "元"
                lsEMsg = FixLenRight(lsEMsg, 24) & vbLf
                Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                lnLine = lnLine + 1
                If BottomLine1 <> "" And mvNoBottomLine <> "Y" Then
                    lsEMsg = BottomLine1 & vbLf
                    Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                    lnLine = lnLine + 1
                    BottomLine1 = ""
                End If
            Else
                If lcPrintTotal Then
                    ' Total-only summary, selected by a collection-type table name or a T: Remark.
                    lsEMsg = Chr(&H1B) & "d" & Chr(&H2) '整張發票往下跳兩行
                    Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                    lnLine = lnLine + 2
                    Call InvHead(liPrintPtr, lnPage, lnLine)

                    ' With the gvInvELog switch on and a buyer number, the total is split into
                    ' sales and tax: 168 / 1.05 * 0.05 = 8 and Int(8.5) = 8, so 銷售:160 and 稅額:8.
                    If bmBK3.gvInvELog = "Y" And Len(BNo) > 0 Then
                        lnTaxAmt = Int(InvAmt / 1.05 * 0.05 + 0.5)
                        lsEMsg = mvInvTotalDscp & ": " & FormatFS(InvAmt, "#,##0") & "元"
                        lsEMsg = FixLenRight(lsEMsg, 24) & vbLf
                        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                        lnLine = lnLine + 1
                        lsEMsg = "銷售:" + FormatFS(InvAmt - lnTaxAmt, "#,##0") + " "
                        lsEMsg = lsEMsg & " 稅額:" & lnTaxAmt & vbLf
                        Call InvHead(liPrintPtr, lnPage, lnLine)
                        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                        lnLine = lnLine + 1
                    Else
                        lsEMsg = mvInvTotalDscp & ": " & FormatFS(InvAmt, "#,##0") & "元"
                        lsEMsg = FixLenRight(lsEMsg, 24) & vbLf
                        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                        lnLine = lnLine + 1
                    End If

                ElseIf lvChk1 = "Y" And plsItems.Count >= 1 Then
                    ' Deduction-list summary, used when chkPrintMore is on and at least one item
                    ' exists.
                    lsEMsg = Chr(&H1B) & "d" & Chr(&H1) '往下跳一行
                    Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                    lnLine = lnLine + 1
                    Call InvHead(liPrintPtr, lnPage, lnLine)
                    '-印扣抵項目
                    lnIAAmt = 0
                    lnTaxAmt1 = 0
                    lnItem = 0
                    ' Lists only items with a positive quantity and a negative third field. Their
                    ' fifth field is summed into lnIAAmt for type IA and into lnTaxAmt1 for any
                    ' other type. Entries with fewer than five fields are logged and skipped.
                    For Each lsDetail As String In plsItems
                        lnItemAmt = 0
                        lnQty = 0
                        Dim lsDetails() As String = Split(lsDetail, ":")
                        If lsDetails.Length < 5 Then
                            lsERRMsg = "資料欄位錯誤:" & lsDetail
                            Call WriteLog(lsERRMsg)
                            Continue For
                        End If
                        lsItmDscp = lsDetails(0)
                        If UBound(lsDetails) >= 5 Then
                            lsPayMode = lsDetails(5) & ""
                        End If
                        lsItmType = lsDetails(3) & ""
                        lnItemAmt = ValFS(lsDetails(2))
                        lnPrice = ValFS(lsDetails(4))
                        lnQty = ValFS(lsDetails(1))
                        If lnQty > 0 And lnItemAmt < 0 Then
                            If lsItmType = "IA" Then
                                lnIAAmt = lnIAAmt + lnPrice
                            Else
                                lnTaxAmt1 = lnTaxAmt1 + lnPrice
                            End If
                            ' Item line of 24 columns: a 14-column name, a 3-column quantity and a
                            ' 7-column amount.
                            lsEMsg = FixLenLeft(lsItmDscp, 14)
                            lsEMsg = lsEMsg + FixLenRight(lnQty, 3)
                            lsEMsg = lsEMsg & FixLenRight(lnPrice, 7) & vbLf
                            Call InvHead(liPrintPtr, lnPage, lnLine)
                            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                            lnLine = lnLine + 1
                        End If
                    Next
                    lsEMsg = Chr(&H1B) & "d" & Chr(&H1) '往下跳一行
                    Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                    lnLine = lnLine + 1
                    Call InvHead(liPrintPtr, lnPage, lnLine)
                    lsTPTrans_Code = "TX"
                    lnTaxAmt = 0
                    ' Food or catering line: OrderAmt minus both deduction sums. The 合計 label
                    ' selects 食 品 instead of 餐 飲.
                    If ValFS(OrderAmt) <> 0 Then
                        lsEMsg = FixLenRight(Format(Val(OrderAmt) - lnIAAmt - lnTaxAmt1 - 0, "#,##0"), 7) & "元 "
                        If mvInvTotalDscp = "合計" Then
                            lsEMsg = "   食 品:" + lsEMsg + lsTPTrans_Code + vbLf
                        Else
                            lsEMsg = "   餐 飲:" + lsEMsg + lsTPTrans_Code + vbLf
                        End If
                        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                        lnLine = lnLine + 1
                    End If
                    If ValFS(SCharge) <> 0 Then
                        lsEMsg = FixLenRight(Format(SCharge, "#,##0"), 7) & "元 "
                        lsEMsg = "  服務費:" + lsEMsg + lsTPTrans_Code + vbLf
                        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                        lnLine = lnLine + 1
                    End If
                    If ValFS(Discount) <> 0 Then
                        lsEMsg = FixLenRight(Format(Discount, "#,##0"), 7) & "元 "
                        lsEMsg = "  折扣額:" & lsEMsg & vbLf
                        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                        lnLine = lnLine + 1
                    End If
                    If ValFS(TaxAdd) <> 0 Then
                        lsEMsg = FixLenRight(Format(TaxAdd, "#,##0"), 7) & "元 "
                        lsEMsg = "  溢  收:" & lsEMsg & vbLf
                        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                        lnLine = lnLine + 1
                    End If
                    If lnTaxAmt1 <> 0 Then
                        lsEMsg = FixLenRight(Format(lnTaxAmt1, "#,##0"), 7) & "元 "
                        lsEMsg = "  扣抵項:" & lsEMsg & vbLf
                        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                        lnLine = lnLine + 1
                    End If
                    If lnIAAmt <> 0 Then
                        lsEMsg = FixLenRight(Format(lnIAAmt, "#,##0"), 7) & "元 "
                        lsEMsg = "  IA抵扣:" & lsEMsg & vbLf
                        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                        lnLine = lnLine + 1
                    End If
                    If ValFS(DeductAmt) <> 0 Then
                        lsEMsg = FixLenRight(Format(DeductAmt, "#,##0"), 7) & "元 "
                        lsEMsg = "  抵  扣:" & lsEMsg & vbLf
                        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                        lnLine = lnLine + 1
                    End If
                    lsEMsg = "--------------------" & vbLf
                    Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                    lnLine = lnLine + 1

                    lsEMsg = mvInvTotalDscp & ": " & FormatFS(InvAmt, "#,##0") & "元"
                    lsEMsg = "    " & lsEMsg & vbLf
                    Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

                    lnLine = lnLine + 1
                    If ValFS(lnTaxAmt) > 0 Then
                        lsEMsg = "銷售:" + FormatFS(InvAmt - lnTaxAmt, "#,##0") + " "
                        lsEMsg = lsEMsg & " 稅額:" & lnTaxAmt & vbLf
                        Call InvHead(liPrintPtr, lnPage, lnLine)
                        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                        lnLine = lnLine + 1
                    End If
                ElseIf Len(BNo) > 0 Then
                    ' Buyer-number summary: tax is computed on InvAmt minus NTAmt, and 應稅額 is
                    ' InvAmt minus tax minus NTAmt. Example: InvAmt 260 and NTAmt 50 give 210 /
                    ' 1.05 * 0.05 = 10 and Int(10.5) = 10, so 應稅額 is 200, 稅額 is 10 and 免稅額 is 50.
                    lnTaxAmt = Int((InvAmt - NTAmt) / 1.05 * 0.05 + 0.5)
                    lsEMsg = mvInvTotalDscp & ": " & FormatFS(InvAmt, "#,##0") & "元"
                    lsEMsg = FixLenRight(lsEMsg, 24) & vbLf
                    Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                    lnLine = lnLine + 1
                    lsEMsg = FormatFS(InvAmt - lnTaxAmt - NTAmt, "#,##0") & "元"
                    lsEMsg = "應稅額: " & FixLenRight(lsEMsg, 11)
                    lsEMsg = lsEMsg & vbLf
                    Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                    lnLine = lnLine + 1
                    lsEMsg = FormatFS(lnTaxAmt, "#,##0") & "元"
                    lsEMsg = "  稅額: " & FixLenRight(lsEMsg, 11)
                    lsEMsg = lsEMsg & vbLf
                    Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                    lnLine = lnLine + 1
                    If NTAmt > 0 Then
                        lsEMsg = FormatFS(NTAmt, "#,##0") & "元"
                        lsEMsg = "免稅額: " & FixLenRight(lsEMsg, 11)
                        lsEMsg = lsEMsg & vbLf
                        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                        lnLine = lnLine + 1
                    End If
                ElseIf ValFS(NTAmt) > 0 Then
                    ' A tax-free amount without a buyer number prints the taxed part as InvAmt
                    ' minus NTAmt, with no tax line; 260 and 50 give 應稅額 210.
                    lsEMsg = mvInvTotalDscp & ": " & FormatFS(InvAmt, "#,##0") & "元"
                    lsEMsg = FixLenRight(lsEMsg, 24) & vbLf
                    Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                    lnLine = lnLine + 1
                    lsEMsg = FormatFS(InvAmt - NTAmt, "#,##0") & "元"
                    lsEMsg = "應稅額: " & FixLenRight(lsEMsg, 11)
                    lsEMsg = lsEMsg & vbLf
                    Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                    lnLine = lnLine + 1
                    lsEMsg = FormatFS(NTAmt, "#,##0") & "元"
                    lsEMsg = "免稅額: " & FixLenRight(lsEMsg, 11)
                    lsEMsg = lsEMsg & vbLf
                    Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                    lnLine = lnLine + 1
                Else
                    ' Plain total carrying the TX tag, used when no other summary applies.
                    lsEMsg = mvInvTotalDscp & ": " & FormatFS(InvAmt, "#,##0") & "元TX"
                    lsEMsg = FixLenRight(lsEMsg, 24) & vbLf
                    Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                    lnLine = lnLine + 1
                End If

                ' A zero total prints the no-prize notice instead of the cash, remark and bottom
                ' lines; the VIP and HGO lines still follow.
                If InvAmt = 0 Then
                    lsEMsg = " (發票歸零,無法對獎)" & vbLf
                    Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                    lnLine = lnLine + 1
                Else
                    ' A non-zero change prints cash and change and takes precedence over the
                    ' Remark line.
                    If Change <> 0 Then
                        lsEMsg = " " & vbLf
                        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                        lnLine = lnLine + 1
                        lsEMsg = "現收: " & Cash & vbLf
                        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg) '印現收
                        lnLine = lnLine + 1
                        lsEMsg = "找零: " & Change & vbLf
                        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg) '印找零
                        lnLine = lnLine + 1
                    ElseIf Remark <> "" And mvNoRemark <> "Y" Then
                        lsEMsg = FixLenLeft(Remark, 24) & vbLf
                        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                        lnLine = lnLine + 1
                    End If

                    ' BottomLine2 prints only after BottomLine1, and both are cleared once
                    ' printed.
                    If BottomLine1 <> "" And mvNoBottomLine <> "Y" Then
                        lsEMsg = BottomLine1 & vbLf
                        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                        lnLine = lnLine + 1
                        BottomLine1 = ""
                        If BottomLine2 <> "" Then
                            lsEMsg = BottomLine2 & vbLf
                            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                            lnLine = lnLine + 1
                            BottomLine2 = ""
                        End If
                    End If
                End If

                If VIPInfo <> "" Then
                    lsEMsg = VIPInfo & vbLf
                    Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                    lnLine = lnLine + 1

                End If
                '===============
                If HGONo <> "" Then
                    lsEMsg = "HGO:" & HGONo & vbLf
                    Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                    lnLine = lnLine + 1
                End If
            End If
        Else
            '--------------------------------------------------------------------
            '收據副聯列印
            '--------------------------------------------------------------------
            If pvDetail = "Y" And plsItems.Count >= 1 Then
                ' Itemised copy: each entry needs at least five fields, or it is logged and
                ' skipped.
                For Each lsDetail As String In plsItems
                    lnItemAmt = 0
                    lnQty = 0
                    Dim lsDetails() As String = Split(lsDetail, ":")
                    If lsDetails.Length < 5 Then
                        lsERRMsg = "資料欄位錯誤:" & lsDetail
                        Call WriteLog(lsERRMsg)
                        Continue For
                    End If
                    lsItmDscp = lsDetails(0)
                    If UBound(lsDetails) >= 5 Then
                        lsPayMode = lsDetails(5) & ""
                    End If
                    lsItmType = lsDetails(3) & ""
                    lnItemAmt = ValFS(lsDetails(2))
                    lnPrice = ValFS(lsDetails(4))
                    lnQty = ValFS(lsDetails(1))
                    lnCash = 0

                    Select Case lsItmType
                        ' With chkInvNoS2A1 on, zero-amount items of these types are left off the
                        ' copy.
                        Case "S2", "A1", "T1", "SX", "AN", "TN"
                            If lnPrice = 0 And lvChk2 = "Y" Then
                                Continue For
                            End If
                    End Select

                    lsItem = lsItmDscp
                    ' A quantity above 999 moves into the name, as in x1000, and the quantity
                    ' column is left blank.
                    If lnQty > 999 Then
                        lsItem = lsItem & "x" & lnQty
                        lnQty = ""
                    End If

                    ' A name over 14 bytes prints LeftFS(name, 7) here and characters 8 to 17 on
                    ' an extra line below.
                    If Encoding.Default.GetByteCount(lsItem) > 14 Then
                        lsEMsg = LeftFS(lsItem, 7)
                    Else
                        lsEMsg = lsItem
                    End If
                    lsEMsg = FixLenLeft(lsEMsg, 14)
                    ' The Remark value InvNoPrintQty blanks the quantity column. Otherwise a
                    ' one-digit quantity is right-aligned in two columns plus a space, and longer
                    ' ones are left-aligned in three.
                    If Remark = "InvNoPrintQty" Then
                        lsEMsg = lsEMsg & "   "
                    Else
                        If Len(lnQty & "") = 1 Then
                            lsEMsg = lsEMsg & FixLenRight(lnQty, 2) & " "
                        Else
                            lsEMsg = lsEMsg & FixLenLeft(lnQty, 3)
                        End If
                    End If

                    ' Amounts over 99999 take seven columns with no tag; others take five columns
                    ' plus TZ for NT items or TX.
                    If ValFS(lnPrice) > 99999 Then
                        lsEMsg = lsEMsg & FixLenRight(lnPrice, 7) & vbLf
                    Else
                        If lsItmType = "NT" Then
                            lsEMsg = lsEMsg & FixLenRight(lnPrice, 5) & "TZ" & vbLf
                        Else
                            lsEMsg = lsEMsg & FixLenRight(lnPrice, 5) & "TX" & vbLf
                        End If
                    End If
                    Call InvHead(liPrintPtr, lnPage, lnLine)
                    Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                    lnLine = lnLine + 1
                    If Encoding.Default.GetByteCount(lsItem) > 14 Then
                        Call InvHead(liPrintPtr, lnPage, lnLine)
                        lsEMsg = Mid(lsItem, 8, 10) & vbCrLf
                        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                        lnLine = lnLine + 1
                    End If

                Next
            End If
            ' The header check runs before each line from here on, so a long copy breaks the page
            ' before writing rather than after.
            Call InvHead(liPrintPtr, lnPage, lnLine)
            lsEMsg = " " & vbLf                                     '收據副聯多印一行
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
            lnLine = lnLine + 1
            If ValFS(OrderAmt) <> 0 Then
                Call InvHead(liPrintPtr, lnPage, lnLine)
                lsEMsg = FixLenRight(Format(OrderAmt, "#,##0"), 7) & "元 "
                lsEMsg = " 小計:" & lsEMsg & vbLf
                Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                lnLine = lnLine + 1
            End If

            If ValFS(SCharge) > 0 Then
                Call InvHead(liPrintPtr, lnPage, lnLine)
                lsEMsg = FixLenRight(Format(SCharge, "#,##0"), 7) & "元 "
                lsEMsg = " 服務費:" & lsEMsg & vbLf
                Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                lnLine = lnLine + 1
            End If

            If ValFS(Discount) > 0 Then
                Call InvHead(liPrintPtr, lnPage, lnLine)
                lsEMsg = FixLenRight(Format(Discount, "#,##0"), 7) & "元 "
                lsEMsg = " 折扣額:" & lsEMsg & vbLf
                Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                lnLine = lnLine + 1
            End If

            If ValFS(TaxAdd) > 0 Then
                Call InvHead(liPrintPtr, lnPage, lnLine)
                lsEMsg = FixLenRight(Format(TaxAdd, "#,##0"), 7) & "元 "
                lsEMsg = " 溢收:" & lsEMsg & vbLf
                Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                lnLine = lnLine + 1
            End If

            Call InvHead(liPrintPtr, lnPage, lnLine)
            lsEMsg = mvInvTotalDscp & ": " & FormatFS(InvAmt, "#,##0") & "元"
            lsEMsg = FixLenRight(lsEMsg, 24) & vbLf
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
            lnLine = lnLine + 1
            If InvAmt = 0 Then
                Call InvHead(liPrintPtr, lnPage, lnLine)
                lsEMsg = " (發票歸零,無法對獎)" & vbLf
                Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                lnLine = lnLine + 1
            End If
            ' --若有統一編號則印出銷售額及稅額
            If bmBK3.gvInvELog = "Y" And Len(BNo) > 0 Then
                ' Same sales and tax split as the total-only summary, printed only with the
                ' gvInvELog switch on and a buyer number.
                lnTaxAmt = Int(InvAmt / 1.05 * 0.05 + 0.5)
                lsEMsg = "銷售:" + FormatFS(InvAmt - lnTaxAmt, "#,##0") + " "
                lsEMsg = lsEMsg & " 稅額:" & lnTaxAmt & vbLf
                Call InvHead(liPrintPtr, lnPage, lnLine)
                Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                lnLine = lnLine + 1
            End If
            If HGONo <> "" Then
                Call InvHead(liPrintPtr, lnPage, lnLine)
                lsEMsg = "HGO:" & HGONo & vbLf
                Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                lnLine = lnLine + 1
            End If
            '信用卡號
            If CCardNo <> "" Then
                Call InvHead(liPrintPtr, lnPage, lnLine)
                lsEMsg = "信用卡號" & CCardNo & vbLf
                Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                lnLine = lnLine + 1
            End If

            If CCardRef <> "" Then
                Call InvHead(liPrintPtr, lnPage, lnLine)
                lsEMsg = "調閱編號   =   " & CCardRef & vbLf
                Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                lnLine = lnLine + 1
            End If

            '儲值卡號
            If vCardNo <> "" Then
                Call InvHead(liPrintPtr, lnPage, lnLine)
                lsEMsg = "儲值卡號" & vCardNo & vbLf
                Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                lnLine = lnLine + 1
            End If

            If VCardRef <> "" Then
                Call InvHead(liPrintPtr, lnPage, lnLine)
                lsEMsg = "調閱編號 = " & VCardRef & vbLf
                Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                lnLine = lnLine + 1
            End If

            If VCardBPoint <> "" Then
                Call InvHead(liPrintPtr, lnPage, lnLine)
                lsEMsg = "儲值餘額 = " & VCardBPoint & vbLf
                Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                lnLine = lnLine + 1
            End If

            If VCardBalPoint <> "" Then
                Call InvHead(liPrintPtr, lnPage, lnLine)
                lsEMsg = "紅利餘點 = " & VCardBalPoint & vbLf
                Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                lnLine = lnLine + 1
            End If
            If UCardBalance <> "" Then
                Call InvHead(liPrintPtr, lnPage, lnLine)
                lsEMsg = "悠遊卡餘額 = " & UCardBalance & vbLf
                Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                lnLine = lnLine + 1
            End If
            'VIPInfo
            If VIPInfo <> "" Then
                Call InvHead(liPrintPtr, lnPage, lnLine)
                lsEMsg = VIPInfo & vbLf
                Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                lnLine = lnLine + 1

            End If

            If Trim(Remark) <> "" And mvNoRemark <> "Y" Then
                Call InvHead(liPrintPtr, lnPage, lnLine)
                lsEMsg = FixLenLeft(Remark, 24) & vbLf
                Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                lnLine = lnLine + 1
            End If
            If Trim(BottomLine1) <> "" And mvNoBottomLine <> "Y" Then
                Call InvHead(liPrintPtr, lnPage, lnLine)
                lsEMsg = BottomLine1 & vbLf
                Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                lnLine = lnLine + 1
                BottomLine1 = ""

                If Trim(BottomLine2) <> "" Then
                    Call InvHead(liPrintPtr, lnPage, lnLine)
                    lsEMsg = BottomLine2 & vbLf
                    Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
                    lnLine = lnLine + 1
                    BottomLine2 = ""
                End If
            End If
        End If

        lsEMsg = Chr(&H1B) & "d" & Chr(Math.Max(mcTLINES - lnLine, 0))
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

        lsEMsg = Chr(&H1B) & "o"
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
        lsEMsg = Chr(&HC)
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

        If piInvTailJump > 0 Then
            lsEMsg = Chr(&H1B) & "d" & Chr(piInvTailJump)
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
        End If

        ' PageCount reports how many pages this print used, including pages opened by InvHead.
        PageCount = lnPage
        PrintInv_RP420 = True
Finalize:
        On Error Resume Next
        Call EP_Close(lsPrinterPort, liPrintPtr)
        Exit Function

ErrorHand:
        Call ErrorSave("PrintInv_RP420", "")
        GoTo Finalize
        Resume Next
    End Function


    ''' <summary>
    ''' Writes one pipe-separated record of 18 fields, in this fixed order, to msInFile through
    ''' WriteText. Empty fields still keep their slot, so positions stay fixed as long as no value
    ''' contains |.
    ''' </summary>
    Private Function WriteFile() As Boolean
        On Error GoTo ErrorHand
        Dim lsOutMsg As String

        lsOutMsg = CheckNo
        lsOutMsg = lsOutMsg & "|" & BNo
        lsOutMsg = lsOutMsg & "|" & CardNo
        lsOutMsg = lsOutMsg & "|" & VIPNo
        lsOutMsg = lsOutMsg & "|" & UCard_PayType
        lsOutMsg = lsOutMsg & "|" & ProcMsg

        lsOutMsg = lsOutMsg & "|" & INVE_SetInvAmt
        lsOutMsg = lsOutMsg & "|" & INVE_CarrierCode
        lsOutMsg = lsOutMsg & "|" & INVE_CarrierType
        lsOutMsg = lsOutMsg & "|" & INVE_LoveCode

        lsOutMsg = lsOutMsg & "|" & INV_UCARDMSG_1
        lsOutMsg = lsOutMsg & "|" & INV_UCARDMSG_2
        lsOutMsg = lsOutMsg & "|" & INV_UCARDMSG_3

        lsOutMsg = lsOutMsg & "|" & InvE_UCardLine_1
        lsOutMsg = lsOutMsg & "|" & InvE_UCardLine_2
        lsOutMsg = lsOutMsg & "|" & InvE_UCardLine_3
        lsOutMsg = lsOutMsg & "|" & InvE_UCardLine_4
        lsOutMsg = lsOutMsg & "|" & InvE_UCardLine_5
        Call WriteText(lsOutMsg, msInFile, Nothing)
        WriteFile = True
Finalize:
        On Error Resume Next
        Exit Function

ErrorHand:
        Call ErrorSave("WriteFile", "")
        GoTo Finalize
        Resume Next
    End Function

    ''' <summary>
    ''' Loads the first line of msErrFile into ErrorMsg and returns True. With no file, it returns
    ''' False and leaves ErrorMsg empty; a read error sets ErrorMsg to a fixed message through _T.
    ''' </summary>
    Private Function ReadErrFile() As Boolean
        On Error GoTo ErrorHand
        Dim lsError As String
        Dim iostream As StreamReader = Nothing

        ErrorMsg = ""
        If Not FileExists(msErrFile) Then
            Exit Function
        End If

        lsError = ""
        iostream = New StreamReader(msErrFile, _
                                    System.Text.Encoding.Default)
        lsError = iostream.ReadLine()
        ' The reader is closed right after the single line is read, before ErrorMsg is set.
        iostream.Close()
        DoEvents()
        ErrorMsg = lsError
        ReadErrFile = True

Finalize:
        On Error Resume Next
        Exit Function

ErrorHand:
        Call ErrorProc("ReadErrFile")
        ErrorMsg = _T("無法取得列印發票時的錯誤訊息", "")
        GoTo Finalize
        Resume Next
    End Function

    ''' <summary>
    ''' Sets the exchange-file paths under gWorkDir, or under C:\APClient when gWorkDir is empty. It
    ''' also loads the same print switches that PrintInv_RP420 re-reads, plus InvE_QRCodeKey from
    ''' the QRCode setting.
    ''' </summary>
    Public Sub New()
        On Error GoTo ErrorHand
        Dim lsLine As String = ""
        Dim lsTitle As String = ""

        If gWorkDir = "" Then
            msInFile = "C:\APClient\Inv_IN.txt"
            msOutFile = "C:\APClient\Inv_Out.txt"
            msErrFile = "C:\APClient\Inv_ERR.txt"

        Else
            msInFile = gWorkDir & "\Inv_IN.txt"
            msOutFile = gWorkDir & "\Inv_Out.txt"
            msErrFile = gWorkDir & "\Inv_ERR.txt"
        End If

        mcPLINES = 24

        mvUpdInvNo = ""
        If GetSetting("BK3", "IP", "chkNoInvCopy", "") = "Y" Then
            mvChkNoInvCopy = "Y"
        Else
            mvChkNoInvCopy = "N"
        End If
        If GetSetting("BK3", "IP", "chkPrintTime", "") = "Y" Then
            mvChkPrintTime = "Y"
        Else
            mvChkPrintTime = "N"
        End If

        If GetSetting("BK3", "IP", "chkPrintStoreNo", "") = "Y" Then
            mvChkPrintStoreNo = "Y"
        Else
            mvChkPrintStoreNo = "N"
        End If

        If GetSetting("BK3", "IP", "chkNoUserID", "") = "Y" Then
            mvNoUserID = "Y"
        Else
            mvNoUserID = "N"
        End If
        If mvNoUserID = "Y" Then
            UserID = "USERID"
        End If

        If GetSetting("BK3", "IP", "chkNoRemark", "") = "Y" Then
            mvNoRemark = "Y"
        Else
            mvNoRemark = "N"
        End If
        If GetSetting("BK3", "IP", "chkNoBottomLine", "") = "Y" Then
            mvNoBottomLine = "Y"
        Else
            mvNoBottomLine = "N"
        End If

        If GetSetting("BK3", "IP", "chkPrintTblName", "") = "Y" Then
            mvPrintTblName = "Y"
        Else
            mvPrintTblName = "N"
        End If

        mvInvTotalDscp = Trim(GetSetting("BK3", "IP", "txtInvTotalDscp", ""))
        If mvInvTotalDscp = "" Then
            mvInvTotalDscp = "消費合計"
        End If
        InvE_QRCodeKey = GetSetting("BK3", "IP", "QRCode", "")


Finalize:
        On Error Resume Next
        Exit Sub

ErrorHand:
        ErrorProc("BKInvoice_New")
        GoTo Finalize
        Resume Next
    End Sub

    ''' <summary>
    ''' Prints a transaction detail slip: centred Head0 and a title with the current time, 交易憑證 when
    ''' pvNoDetail is Y and 交易明細 otherwise. The item list and subtotal follow unless pvNoDetail is
    ''' Y. Then come the invoice total, payment method, BottomLine2, a masked card suffix, the five
    ''' card lines when the first is set, a feed and a cut.
    ''' </summary>
    Public Function PrintInvEList2(ByRef plsItems As List(Of String), Optional ByVal pvNoDetail As String = "") As Boolean
        '電子發票消費明細 快速結帳
        On Error GoTo ErrorHand
        Dim lsDetails() As String
        Dim lnLine As Integer
        PrintInvEList2 = False
        Dim lsEMsg As String
        Dim lsERRMsg As String = ""
        lsEMsg = ""
        Dim lsPrinterPort As String
        Dim lsInvTotalDscp As String
        Dim lnPrice As Decimal
        Dim lsItmDscp As String
        Dim lsItmType As String
        Dim lsMsg As String = ""
        Dim lsMemoDscp As String = ""
        Dim liPrintPtr As IntPtr

        lsInvTotalDscp = ""

        lsPrinterPort = InvPrintPort
        Call EP_Open(lsPrinterPort, liPrintPtr, 9600, 0)
        lsEMsg = Chr(&H1B) & "@"
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
        ' Pause and DoEvents run after the setup sequence and before any text is sent.
        Pause(0.2)
        DoEvents()

        lsEMsg = Chr(&H1B) & "a" & Chr(1)           '靠中
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
        lsEMsg = Head0 & vbCrLf
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
        lsEMsg = "==================================" & vbCrLf
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

        Dim lsTime As String = "(" & Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & ")"
        If pvNoDetail = "Y" Then
            lsEMsg = "交易憑證" & lsTime & vbCrLf
        Else
            lsEMsg = "交易明細" & lsTime & vbCrLf
        End If
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

        lsEMsg = "==================================" & vbCrLf
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

        lsEMsg = Chr(&H1B) & "a" & Chr(&H0)         '靠左
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

        If pvNoDetail <> "Y" Then
            Dim lnQty As Decimal
            Dim lnTotAmt As Decimal
            lnTotAmt = 0
            Dim lnCnt As Integer
            Dim lsWorkMsg As String
            ' Items need at least five fields. The subtotal adds the third field, and each line
            ' shows the quantity and the fifth field.
            For lnLine = 0 To plsItems.Count - 1
                lsMemoDscp = plsItems(lnLine)
                lsDetails = Split(lsMemoDscp, ":")
                If lsDetails.Length < 5 Then
                    lsERRMsg = "明細資料錯誤:" & lsMemoDscp
                    Call WriteLog(lsERRMsg)
                    Continue For
                End If
                lsItmDscp = lsDetails(0)
                lnQty = Val(lsDetails(1) & "")
                lsItmType = lsDetails(3) & ""
                lnPrice = Val(lsDetails(4) & "")
                lnTotAmt = lnTotAmt + Val(lsDetails(2) & "")
                lsMsg = lsItmDscp
                lsWorkMsg = "X" & lnQty & "  $" & lnPrice & ""
                lnCnt = Encoding.Default.GetByteCount(lsItmDscp) + Len(lsWorkMsg)
                ' Same layout rule as the invoice detail, but 34 columns wide; an overlong line
                ' wraps, with the amount right-aligned in 32.
                If lnCnt <= 34 Then
                    lsMsg = lsItmDscp & FixLenRight(lsWorkMsg, 34 - Encoding.Default.GetByteCount(lsItmDscp))
                    Call EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
                    Call EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
                Else
                    lsMsg = lsItmDscp
                    Call EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
                    Call EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
                    lsMsg = FixLenRight(lsWorkMsg, 32)
                    Call EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
                    Call EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
                End If
            Next
            lsMsg = "----------------------------------" & vbCrLf
            lsEMsg = lsMsg
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
            lsItmDscp = "小計"
            lsMsg = lsItmDscp
            ' The item count is plsItems.Count, the full list size. Example: three items summing
            ' to 600 print 小計 with 共3項,$600 right-aligned.
            lsMsg &= FixLenRight("共" & plsItems.Count & "項,$" & lnTotAmt, 34 - Encoding.Default.GetByteCount(lsItmDscp))
            lsEMsg = lsMsg & vbCrLf
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)   '小計項數

            lsMsg = "----------------------------------"
            lsEMsg = lsMsg & vbCrLf
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
        End If
        ' Total label from the txtInvTotalDscp setting, or 發票金額 when the setting is empty.
        lsInvTotalDscp = Trim(GetSetting("BK3", "IP", "txtInvTotalDscp", ""))
        If lsInvTotalDscp = "" Then
            lsInvTotalDscp = "發票金額"
        End If
        lsItmDscp = lsInvTotalDscp
        lsMsg = lsItmDscp
        lsMsg &= FixLenRight("$" & InvAmt, 34 - Encoding.Default.GetByteCount(lsItmDscp))
        lsEMsg = lsMsg & vbCrLf
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)       '發票金額
        If BottomLine1 <> "" Then
            lsItmDscp = "付款方式"
            lsMsg = lsItmDscp
            lsMsg &= FixLenRight(BottomLine1, 34 - Encoding.Default.GetByteCount(lsItmDscp))
            lsEMsg = lsMsg & vbCrLf
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)   '付款方式
        End If
        If BottomLine2 <> "" Then
            lsMsg = BottomLine2
            lsEMsg = lsMsg & vbCrLf
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
        End If

        If LeftFS(Remark, 3) = "C/N" Then
            lsMsg = "C/N:XXXX-" & Right(Remark, 4)
            lsEMsg = lsMsg & vbCrLf
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
        End If
        '卡片資訊
        If InvE_UCardLine_1 <> "" Then
            ' Printed only when the first card line is set; then all five lines are sent, blank
            ' ones as empty lines.
            lsMsg = "----------------------------------"
            lsEMsg = lsMsg & vbCrLf
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
            lsMsg = InvE_UCardLine_1
            lsEMsg = lsMsg & vbCrLf
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

            lsMsg = InvE_UCardLine_2
            lsEMsg = lsMsg & vbCrLf
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

            lsMsg = InvE_UCardLine_3
            lsEMsg = lsMsg & vbCrLf
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

            lsMsg = InvE_UCardLine_4
            lsEMsg = lsMsg & vbCrLf
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

            lsMsg = InvE_UCardLine_5
            lsEMsg = lsMsg & vbCrLf
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
        End If


        lsEMsg = vbCrLf
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

        '--走紙
        lsEMsg = Chr(&H1B) & "d" & Chr(&H4)
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

        '--切紙
        lsEMsg = Chr(&H1B) & "i" & Chr(&H1)
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
        PrintInvEList2 = True

Finalize:
        ' Reached after success and from the error handler, so the port is closed either way.
        Call EP_Close(lsPrinterPort, liPrintPtr)
        Exit Function

ErrorHand:
        Call ErrorProc("InvPrinter_PrintInvEList2")
        GoTo Finalize
        Resume Next
    End Function

    ''' <summary>
    ''' Prints a carrier transaction slip: centred Head0 and title, store and POS, Head3 as the
    ''' phone line, the time, check and invoice numbers, then the item list with subtotal. The
    ''' total, payment and card suffix, a return notice, the carrier code and love code when set, a
    ''' feed and a cut follow.
    ''' </summary>
    Public Function PrintInvCarrier(ByRef plsItems As List(Of String)) As Boolean
        '載具交易明細
        On Error GoTo ErrorHand
        Dim lsDetails() As String
        Dim lnLine As Integer
        PrintInvCarrier = False
        Dim lsEMsg As String
        Dim lsERRMsg As String = ""
        lsEMsg = ""
        Dim lsPrinterPort As String
        Dim lsInvTotalDscp As String
        Dim lnPrice As Decimal
        Dim lsItmDscp As String
        Dim lsItmType As String
        Dim lsMsg As String = ""
        Dim lsMemoDscp As String = ""
        Dim liPrintPtr As IntPtr

        lsInvTotalDscp = ""
        lsPrinterPort = InvPrintPort
        Call EP_Open(lsPrinterPort, liPrintPtr, 9600, 0)
        lsEMsg = Chr(&H1B) & "@"
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
        Pause(0.2)
        DoEvents()

        lsEMsg = Chr(&H1B) & "a" & Chr(1)           '靠中
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
        lsEMsg = Head0 & vbCrLf
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
        lsEMsg = "==================================" & vbCrLf
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

        lsEMsg = "載具交易明細" & vbCrLf
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

        lsEMsg = "==================================" & vbCrLf
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)


        lsEMsg = Chr(&H1B) & "a" & Chr(&H0)         '靠左
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

        Dim lsTime As String
        Dim lnQty As Decimal
        Dim lnTotAmt As Decimal
        Dim lnCnt As Integer
        Dim lsWorkMsg As String

        lsEMsg = "門市:" & StoreID & "(" & POSID & ")" & vbCrLf
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

        lsEMsg = "電話:" & Head3 & vbCrLf
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

        lsTime = Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss")
        lsEMsg = "交易時間:" & lsTime & vbCrLf
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

        ' Check number left-aligned in 14 columns, followed by the invoice number.
        lsEMsg = "帳單:" & FixLenLeft(CheckNo, 14) & "發票:" & InvNO & vbCrLf
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

        lsMsg = "----------------------------------"
        lsEMsg = lsMsg & vbCrLf
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
        lnTotAmt = 0
        ' Items need five fields and use the same 34-column layout as PrintInvEList2, with amounts
        ' converted by ValFS.
        For lnLine = 0 To plsItems.Count - 1
            lsMemoDscp = plsItems(lnLine)
            lsDetails = Split(lsMemoDscp, ":")
            If lsDetails.Length < 5 Then
                lsERRMsg = "明細資料錯誤:" & lsMemoDscp
                Call WriteLog(lsERRMsg)
                Continue For
            End If
            lsItmDscp = lsDetails(0)
            lnQty = ValFS(lsDetails(1) & "")
            lsItmType = lsDetails(3) & ""
            lnPrice = ValFS(lsDetails(4) & "")
            lnTotAmt = lnTotAmt + ValFS(lsDetails(2) & "")
            lsMsg = lsItmDscp
            lsWorkMsg = "X" & lnQty & "  $" & lnPrice & ""
            lnCnt = Encoding.Default.GetByteCount(lsItmDscp) + Len(lsWorkMsg)
            If lnCnt <= 34 Then
                lsMsg = lsItmDscp & FixLenRight(lsWorkMsg, 34 - Encoding.Default.GetByteCount(lsItmDscp))
                Call EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
                Call EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
            Else
                lsMsg = lsItmDscp
                Call EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
                Call EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
                lsMsg = FixLenRight(lsWorkMsg, 32)
                Call EP_Put(lsPrinterPort, liPrintPtr, lsMsg)
                Call EP_Put(lsPrinterPort, liPrintPtr, vbCrLf)
            End If
        Next
        lsItmDscp = "小計"
        lsMsg = lsItmDscp
        lsMsg &= FixLenRight("共" & plsItems.Count & "項,$" & lnTotAmt, 34 - Encoding.Default.GetByteCount(lsItmDscp))
        lsEMsg = lsMsg & vbCrLf
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)   '小計項數

        lsInvTotalDscp = Trim(GetSetting("BK3", "IP", "txtInvTotalDscp", ""))
        If lsInvTotalDscp = "" Then
            lsInvTotalDscp = "發票金額"
        End If
        lsItmDscp = lsInvTotalDscp
        lsMsg = lsItmDscp
        lsMsg &= FixLenRight("$" & InvAmt, 34 - Encoding.Default.GetByteCount(lsItmDscp))
        lsEMsg = lsMsg
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)       '發票金額

        If BottomLine1 <> "" Then
            lsItmDscp = "付款方式"
            lsMsg = lsItmDscp
            lsMsg &= FixLenRight(BottomLine1, 34 - Encoding.Default.GetByteCount(lsItmDscp))
            lsEMsg = lsMsg & vbCrLf
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)   '付款方式
        End If


        If LeftFS(Remark, 3) = "C/N" Then
            lsMsg = "C/N:XXXX-" & Right(Remark, 4)
            lsEMsg = lsMsg & vbCrLf
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)
        End If

        lsMsg = "----------------------------------" & vbCrLf
        lsEMsg = lsMsg
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

        lsItmDscp = "退貨請憑交易明細及載具(卡片)"
        lsMsg = lsItmDscp
        lsEMsg = lsMsg & vbCrLf
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

        '=====================
        If CarrierCode <> "" Then
            ' Keeps only the part after the first || and writes it back to CarrierCode, so a later
            ' call sees the shortened value. Example: ABC||/AB12345 becomes /AB12345.
            If InStr(1, CarrierCode, "||") > 0 Then
                CarrierCode = Mid(CarrierCode, InStr(1, CarrierCode, "||") + 2)
            End If
            ' Codes over 16 characters show their first 14 characters plus .., which is 16 in all.
            If Len(CarrierCode) > 16 Then
                lsItmDscp = "載具號碼:" & Left(CarrierCode, 14) & ".."
            Else
                lsItmDscp = "載具號碼:" & CarrierCode
            End If

            lsMsg = lsItmDscp
            lsEMsg = lsMsg & vbCrLf
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)       '載具號碼
        End If

        If LoveCode <> "" Then
            lsItmDscp = "愛心碼:" & LoveCode
            lsMsg = lsItmDscp
            lsEMsg = lsMsg & vbCrLf
            Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)       '愛心碼
        End If
        '======================

        lsEMsg = vbCrLf
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

        '--走紙
        lsEMsg = Chr(&H1B) & "d" & Chr(&H4)
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

        '--切紙
        lsEMsg = Chr(&H1B) & "i" & Chr(&H1)
        Call EP_Put(lsPrinterPort, liPrintPtr, lsEMsg)

        PrintInvCarrier = True
Finalize:
        Call EP_Close(lsPrinterPort, liPrintPtr)
        Exit Function

ErrorHand:
        Call ErrorProc("InvPrinter_PrintInvCarrier")
        GoTo Finalize
        Resume Next
    End Function

End Class
