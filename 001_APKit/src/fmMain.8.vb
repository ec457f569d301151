' Rebuilds the stored detail rows of one invoice in table InvE and returns the invoice's print
' data through puInvExt and plsItems. It reads the Invoice row and any existing header rows of
' InvE (ListNo 0 or below). If no header rows exist yet, it inserts them from the bill in OCheck.
' It then deletes and regenerates every item row (ListNo above 0) from the ORDERI lines of that
' bill, adding each line's text to plsItems in the same order. Totals are checked against the
' invoice amount: a shortfall becomes a filler line, and the NTAmt and InvPreTaxAmt header rows
' are set to InvAmt. Option Compare Text makes every string comparison here case-insensitive,
' including the Select Case keys and the "Y" setting.
Option Compare Text

Imports System.IO.Ports
Imports System.Text
Imports ADODB

Partial Public Class fmMain
    Inherits System.Windows.Forms.Form

    '取得或新增InvE by RPSC固定規則
    Private Function getSetInvE_TALBEMEX(ByVal poFC As FitsConnection,
                                     ByVal psInvNo As String,
                                     ByRef puInvExt As InvExt,
                                     ByRef plsItems As List(Of String)) As Boolean
        ' Any runtime error jumps to errProc, which reports the error and leaves through exitProc,
        ' so the function then returns False.
        On Error GoTo errProc
        Dim blnOK As Boolean

        ' Every early exit and every failed insert returns this False; only reaching the end of
        ' the body sets it to True.
        blnOK = False

        ' A missing parameter leaves gvCustApp empty, which skips every TALBEMEX branch.
        If Not poFC.GetParamValue("CustApp", gvCustApp) Then gvCustApp = ""

        Dim rsInvE As FitsRS
        Dim rsChk As FitsRS
        Dim rsItem As FitsRS
        Dim iSeq As Integer
        Dim sLineType As String
        Dim sLineText As String
        Dim sMsg As String

        If gvCustApp <> "" Then
            sMsg = "CustApp = " & gvCustApp
            WriteLog(sMsg)
        End If

        ' Outputs are reset so a header key missing from InvE reads as empty or zero instead of
        ' keeping the caller's earlier values.
        puInvExt.InvDate = ""
        puInvExt.CheckNo = ""
        puInvExt.BNo = ""
        puInvExt.FileDate = ""
        puInvExt.InvAmt = 0
        puInvExt.CardNo = ""
        puInvExt.RandomCode = ""
        puInvExt.CarrierType = ""
        puInvExt.CarrierCode = ""
        puInvExt.LoveCode = ""
        puInvExt.PayType = ""
        puInvExt.SpecialAcctName = ""
        puInvExt.InvPreTaxAmt = 0
        puInvExt.TaxAmt = 0
        puInvExt.NTAmt = 0

        Dim sInvRemark As String = ""
        Dim sInvStoreID As String

        vSQL = "Select * From Invoice Where InvNo = " + QuotStr(psInvNo)
        rsInvE = poFC.Execute(vSQL)
        If rsInvE.EOF Then
            sMsg = "查不到發票資料"
            frmMsg.ShowMsg(sMsg, "")
            Exit Function
        End If

        puInvExt.InvDate = CStr(rsInvE!InvDate & "")
        puInvExt.CheckNo = CStr(rsInvE!CheckNo & "")
        puInvExt.BNo = CStr(rsInvE!BNo & "")
        puInvExt.FileDate = CStr(rsInvE!FileDate & "")
        puInvExt.InvAmt = ValFS(rsInvE!InvAmt & "")

        sInvRemark = CStr(rsInvE!Remark & "")
        sInvStoreID = CStr(rsInvE!StoreID & "")
        ' A remark such as "C/N:12345678" yields the card label followed by "5678"; a bare "C/N:"
        ' is ignored by the length test.
        If (LeftFS(sInvRemark, 4) = "C/N:") And (Len(sInvRemark) > 4) Then
            puInvExt.CardNo = "卡號末四碼:" + RightFS(sInvRemark, 4)
        End If
        puInvExt.PosID = rsInvE!PosID & ""

        Dim blnDtlE As Boolean

        blnDtlE = False
        ' Header rows are key/value pairs stored at ListNo 0 or below. Finding none sets blnDtlE,
        ' and that flag controls both header-writing blocks further down.
        vSQL = "Select * From InvE Where InvNo = " + QuotStr(psInvNo)
        vSQL = vSQL + " And ListNo < 1 "
        vSQL = vSQL + " Order By ListNo "
        rsInvE = poFC.Execute(vSQL)
        If rsInvE.EOF Then
            sMsg = "補上InvE發票明細:" + psInvNo
            WriteLog(sMsg)
            blnDtlE = True
        End If

        ' The bill is found through the CheckNo from the invoice row; a missing bill ends the call
        ' with False before anything is written.
        vSQL = "Select * From OCheck Where CheckNo = " & QuotStr(puInvExt.CheckNo)
        rsChk = poFC.Execute(vSQL)
        If rsChk.EOF Then
            sMsg = "查不到帳單資料"
            frmMsg.ShowMsg(sMsg, "")
            Exit Function
        End If
        Dim sPayType As String = CStr(rsChk!PayType & "")
        Dim cDiscount As Decimal = CDec(ValFS(rsChk!Discount & ""))
        Dim s付款方式 As String

        ' Bill pay types map to invoice pay types: empty gives "1", "1" gives "3", and any other
        ' value gives "5". The mapped value is stored only when header rows are created.
        Select Case sPayType
            Case Is = "" : s付款方式 = "1"
            Case Is = "1" : s付款方式 = "3"
            Case Else : s付款方式 = "5"
        End Select

        ' Recognised header keys override the values read from Invoice; for example, a stored
        ' "InvAmt" row replaces the amount from the Invoice table. When blnDtlE is set, this
        ' recordset is empty and nothing is copied.
        While Not rsInvE.EOF
            iSeq = CInt(ValFS(CStr(rsInvE!ListNo & "")))
            sLineType = CStr(rsInvE!LineType & "")
            sLineText = CStr(rsInvE!LineText & "")
            If iSeq <= 0 Then
                Select Case sLineType
                    Case Is = "Random" : puInvExt.RandomCode = sLineText
                    Case Is = "CarrierType" : puInvExt.CarrierType = sLineText
                    Case Is = "CarrierCode" : puInvExt.CarrierCode = sLineText
                    Case Is = "LoveCode" : puInvExt.LoveCode = sLineText
                    Case Is = "InvPayType" : puInvExt.PayType = sLineText
                    Case Is = "InvAmt" : puInvExt.InvAmt = CDec(ValFS(sLineText))
                    Case Is = "InvPreTaxAmt" : puInvExt.InvPreTaxAmt = CDec(ValFS(sLineText))
                    Case Is = "NTAmt" : puInvExt.NTAmt = CDec(ValFS(sLineText))
                End Select
            End If
            rsInvE.MoveNext()
        End While

        Dim cntInvE As InvE

        ' One InvE object serves every insert below. POSID, OPDate, InvNo and StoreID are set once
        ' here, and only ListNo, LineType and LineText change between AddNew calls.
        cntInvE = New InvE
        cntInvE.POSID = puInvExt.PosID
        cntInvE.OPDate = puInvExt.InvDate
        cntInvE.InvNo = psInvNo
        cntInvE.Remark = ""
        cntInvE.StoreID = sInvStoreID
        ' Header rows are inserted at ListNo 0 in this order: CheckNo, raw PayType, mapped
        ' InvPayType, InvAmt, Random, then Remark and BNO when non-empty. A failed insert returns
        ' False and keeps the rows already added.
        If blnDtlE Then
            cntInvE.ListNo = 0
            cntInvE.LineType = "CheckNo"
            cntInvE.LineText = puInvExt.CheckNo
            If Not cntInvE.AddNew(poFC) Then
                sMsg = "add_InvE Error"
                frmMsg.ShowMsg(sMsg, "")
                GoTo exitProc
            End If
            cntInvE.LineType = "PayType"
            cntInvE.LineText = CStr(sPayType)
            If Not cntInvE.AddNew(poFC) Then
                sMsg = "add_InvE Error"
                frmMsg.ShowMsg(sMsg, "")
                GoTo exitProc
            End If
            cntInvE.LineType = "InvPayType"
            cntInvE.LineText = s付款方式
            If Not cntInvE.AddNew(poFC) Then
                sMsg = "add_InvE Error"
                frmMsg.ShowMsg(sMsg, "")
                GoTo exitProc
            End If
            cntInvE.LineType = "InvAmt"
            cntInvE.LineText = puInvExt.InvAmt
            If Not cntInvE.AddNew(poFC) Then
                sMsg = "add_InvE Error"
                frmMsg.ShowMsg(sMsg, "")
                GoTo exitProc
            End If

            ' Four random bytes become a UInt32; taking it modulo 9999 gives 0 to 9998, padded to
            ' four digits, so 12 becomes "0012".
            Dim abRnd(3) As Byte
            Using rngRnd As New System.Security.Cryptography.RNGCryptoServiceProvider()
                rngRnd.GetBytes(abRnd)
            End Using
            puInvExt.RandomCode = Format(BitConverter.ToUInt32(abRnd, 0) Mod 9999UI, "0000")
            cntInvE.LineType = "Random"
            cntInvE.LineText = puInvExt.RandomCode
            If Not cntInvE.AddNew(poFC) Then
                sMsg = "add_InvE Error"
                frmMsg.ShowMsg(sMsg, "")
                GoTo exitProc
            End If

            If sInvRemark <> "" Then
                cntInvE.LineType = "Remark"
                cntInvE.LineText = sInvRemark
                If Not cntInvE.AddNew(poFC) Then
                    sMsg = "add_InvE Error"
                    frmMsg.ShowMsg(sMsg, "")
                    GoTo exitProc
                End If
            End If

            If puInvExt.BNo <> "" Then
                cntInvE.LineType = "BNO"
                cntInvE.LineText = puInvExt.BNo
                If Not cntInvE.AddNew(poFC) Then
                    sMsg = "add_InvE Error"
                    frmMsg.ShowMsg(sMsg, "")
                    GoTo exitProc
                End If
            End If
        End If

        ' Item rows are always rebuilt from the current order lines, while header rows survive
        ' between calls.
        vSQL = "Delete From InvE Where InvNo = " + QuotStr(psInvNo)
        vSQL = vSQL + " And ListNo > 0 "
        poFC.Execute(vSQL)

        vSQL = "SELECT * "
        vSQL = vSQL + " From ORDERI i "
        vSQL = vSQL + " WHERE RefCheckNo =  " + QuotStr(puInvExt.CheckNo)
        vSQL = vSQL + " order by OrderPID, OrderTime, ListNo"

        rsItem = poFC.Execute(vSQL)

        plsItems.Clear()
        Dim cAmtT As Decimal = 0
        Dim cAmtS As Decimal = 0
        Dim cAmtC As Decimal = 0
        Dim cAmtP As Decimal = 0
        Dim iSeqI As Integer = 0
        Dim sItemName As String
        Dim sItemType As String
        Dim cQty As Decimal
        Dim cAmt As Decimal
        Dim cAmtN As Decimal = 0
        Dim cTAmt As Decimal = 0
        Dim cBAmt As Decimal
        Dim sKPType As String
        Dim cPrice As Decimal = 0
        Dim chkS2A1 As Object
        Dim sKPValue As String
        Dim sPriceCap As String

        ' Read from the application's registry settings under BK3/IP. When it equals "Y",
        ' zero-amount lines of the subtotal-style item types are skipped.
        chkS2A1 = GetSetting("BK3", "IP", "chkInvNoS2A1", "")

        While Not rsItem.EOF
            sItemName = CStr(rsItem!ItemName & "")
            sKPType = CStr(rsItem!RefKPType & "")
            sPriceCap = CStr(rsItem!PriceCap & "")
            cPrice = ValFS(rsItem!Price & "")
            cQty = ValFS(rsItem!Qty & "")
            cAmt = ValFS(rsItem!Amt & "")

            ' For TALBEMEX, the item name is replaced by the description of its RefKPType code
            ' when one exists.
            If gvCustApp = "TALBEMEX" Then
                sKPValue = ""
                poFC.GetCodeDscp("KPType", sKPType, sKPValue)

                If sKPValue <> "" Then sItemName = sKPValue
            End If

            ' A line that cannot print as a whole quantity times a whole price collapses to
            ' quantity 1 with price equal to its amount. For example, qty 3, price 10 and amount
            ' 25 becomes qty 1 at price 25.
            If cQty <> Int(cQty) Then
                cQty = 1
                cPrice = cAmt
            ElseIf cPrice <> Int(cPrice) Then
                cQty = 1
                cPrice = cAmt
            ElseIf CDec(cPrice * cQty) <> cAmt Then
                cQty = 1
                cPrice = cAmt
            End If
            ' cBAmt keeps the price before the sign flip below. A refund such as qty -2, price 10,
            ' amount -20 is therefore still written as an item: it prints as "(退)" with qty 2 and
            ' price -10.
            cBAmt = cPrice
            If cQty < 0 Then
                sItemName = sItemName & "(退)"
                cQty = cQty * -1
                cPrice = cPrice * -1
            End If
            sItemType = CStr(rsItem!ItemType & "")
            Select Case sItemType
                Case Is = "S2", Is = "A1", Is = "T1", Is = "SX", Is = "AN", Is = "TN" '加小計,單頭金額,淨額,錄食,*AN合併
                    If cAmt = 0 And chkS2A1 = "Y" Then
                        GoTo next_rec
                    End If

            End Select

            ' Lines with a negative price are not written as items. Type IA adds to cAmtT; every
            ' other type adds its negated amount to cAmtP, which later decides whether the
            ' discount line appears.
            If cBAmt < 0 Then
                If sItemType = "IA" Then
                    cAmtT += cAmt
                Else
                    cAmtP = cAmtP - cAmt
                End If

                sLineText = sItemName & "(" & cBAmt & "):" & cQty & ":0: :0"

            Else
                ' For TALBEMEX every stored line is NT, so cAmtS and cAmtC only grow for other
                ' setups.
                If gvCustApp = "TALBEMEX" Then
                    sItemType = "NT"
                End If
                If sPriceCap <> "" Then sItemName = sItemName & "(" & sPriceCap & ")"
                If sItemType = "NT" Then
                    cAmtN = cAmtN + cAmt
                Else
                    ' When the invoice has a BNo, the stored price is divided by 1.05 and rounded
                    ' to four places, so 105 becomes 100. cAmtS sums gross values and cAmtC sums
                    ' these net values.
                    cAmtS = (cAmtS + CDec(cPrice * cQty))
                    If puInvExt.BNo <> "" Then
                        cPrice = CDec(Math.Round(Val(cPrice) / 1.05, 4))
                    End If
                    If cAmt <> 0 Then cAmtC = (cAmtC + CDec(cPrice * cQty))

                End If

                ' Item text has the form Name:Qty:Price:Type:Amt, for example "Tea:2:30:NT:60". A
                ' zero-amount line shows 0 as its price, and non-NT lines carry a space as the
                ' type.
                sLineText = (sItemName & ":")
                sLineText = sLineText & cQty & ":"
                If cAmt = 0 Then
                    sLineText = sLineText & cAmt & ":"
                Else
                    sLineText = sLineText & cPrice & ":"
                End If
                If sItemType = "NT" Then
                    sLineText = sLineText & "NT"
                Else
                    sLineText = sLineText & " "
                End If
                sLineText = sLineText & ":" & cAmt

                ' cTAmt totals the amounts actually written and drives both checks against the
                ' invoice amount below.
                cTAmt += cAmt

                ' Item numbering starts at 1, so item rows never share a ListNo with the header
                ' rows at 0.
                iSeqI += 1
                cntInvE.ListNo = iSeqI
                cntInvE.LineType = ""
                cntInvE.LineText = sLineText
                If Not cntInvE.AddNew(poFC) Then
                    sMsg = "add_InvE Error2"
                    frmMsg.ShowMsg(sMsg, "")
                    GoTo exitProc
                End If

                plsItems.Add(sLineText)

            End If

next_rec:
            rsItem.MoveNext()
        End While

        Dim cAmtX As Decimal

        ' For TALBEMEX, a non-zero sum of bill discount and cAmtP adds one line whose amount is
        ' the negated bill discount. A bill discount of 50 writes "會員調價:1:-50:NT:-50", and that
        ' amount is added to both cTAmt and cAmtN.
        cAmtX = cDiscount + cAmtP
        If gvCustApp = "TALBEMEX" And cAmtX <> 0 Then
            cAmt = (cDiscount * -1)
            cAmtX = 0
            cTAmt = cTAmt + cAmt

            iSeqI += 1
            cntInvE.ListNo = iSeqI
            cntInvE.LineType = ""
            cQty = 1
            cPrice = cAmt
            cAmtN = cAmtN + cPrice

            sLineText = "會員調價:"
            sLineText = sLineText & cQty & ":"
            sLineText = sLineText & cPrice & ":"
            sLineText = sLineText & "NT"
            sLineText = sLineText & ":" & cAmt
            cntInvE.LineText = sLineText
            If Not cntInvE.AddNew(poFC) Then
                sMsg = "add_InvE Error2"
                frmMsg.ShowMsg(sMsg, "")
                GoTo exitProc
            End If

            plsItems.Add(sLineText)
        End If

        'check normal goods
        If cTAmt <> ValFS(cAmtN) Then
            sMsg = "getSetInvE:Check Error1:" & psInvNo & "/" & puInvExt.CheckNo & "/" & cTAmt & "/" & cAmtN
            WriteLog(sMsg)
        End If

        'check invamt
        If cTAmt < ValFS(puInvExt.InvAmt) Then
            sMsg = "getSetInvE:Check Error2:" & psInvNo & "/" & puInvExt.CheckNo & "/" & cTAmt & "/" & puInvExt.InvAmt
            WriteLog(sMsg)

            iSeqI += 1
            cntInvE.ListNo = iSeqI
            cntInvE.LineType = ""
            cQty = 1
            cPrice = ValFS(puInvExt.InvAmt) - cTAmt

            sLineText = "副食品:"
            sLineText = sLineText & cQty & ":"
            sLineText = sLineText & cPrice & ":"
            sLineText = sLineText & "NT"
            sLineText = sLineText & ":" & cPrice
            cntInvE.LineText = sLineText
            If Not cntInvE.AddNew(poFC) Then
                sMsg = "add_InvE Error2"
                frmMsg.ShowMsg(sMsg, "")
                GoTo exitProc
            End If

            plsItems.Add(sLineText)
        End If
        ' An excess over the invoice amount is only logged; no line is removed.
        If cTAmt > ValFS(puInvExt.InvAmt) Then
            sMsg = "getSetInvE:Check Error2:" & psInvNo & "/" & puInvExt.CheckNo & "/" & cTAmt & "/" & puInvExt.InvAmt
            WriteLog(sMsg)
        End If

        ' In both branches, NTAmt and InvPreTaxAmt end equal to InvAmt. New headers get fresh rows
        ' at ListNo 0, while existing headers are updated only where the stored value differs.
        If blnDtlE Then
            puInvExt.NTAmt = puInvExt.InvAmt
            puInvExt.InvPreTaxAmt = puInvExt.NTAmt
            cntInvE.ListNo = 0
            cntInvE.LineType = "InvPreTaxAmt"
            cntInvE.LineText = puInvExt.InvPreTaxAmt
            If Not cntInvE.AddNew(poFC) Then
                sMsg = "add_InvE Error3"
                frmMsg.ShowMsg(sMsg, "")
                GoTo exitProc
            End If
            cntInvE.LineType = "NTAmt"
            cntInvE.LineText = puInvExt.NTAmt
            If Not cntInvE.AddNew(poFC) Then
                sMsg = "add_InvE Error3"
                frmMsg.ShowMsg(sMsg, "")
                GoTo exitProc
            End If
        Else
            If puInvExt.NTAmt <> puInvExt.InvAmt Then
                puInvExt.NTAmt = puInvExt.InvAmt
                vSQL = "Update InvE Set LineText = " + QuotStr(puInvExt.NTAmt & "")
                vSQL = vSQL + " Where InvNo = " + QuotStr(psInvNo)
                vSQL = vSQL + "   And LineType = 'NTAmt' "
                poFC.Execute(vSQL)
                WriteLog("Update NTAmt:" & CStr(vSQL))

            End If
            If puInvExt.InvPreTaxAmt <> puInvExt.InvAmt Then
                puInvExt.InvPreTaxAmt = puInvExt.NTAmt
                vSQL = "Update InvE Set LineText = " + QuotStr(puInvExt.InvPreTaxAmt & "")
                vSQL = vSQL + " Where InvNo = " + QuotStr(psInvNo)
                vSQL = vSQL + "   And LineType = 'InvPreTaxAmt' "
                poFC.Execute(vSQL)
                WriteLog("Update InvPreTaxAmt:" & CStr(vSQL))

            End If

        End If

        blnOK = True

exitProc:
        On Error Resume Next
        Return blnOK
' Reached only through On Error; ErrorProc receives the routine name before control returns
' through exitProc with blnOK still False.
errProc:
        ErrorProc("getSetInvE_TALBEMEX")
        GoTo exitProc
        Resume Next
    End Function
End Class
