' Rebuilds the InvE detail rows for one invoice number and hands the printable item lines back to
' the caller. getSetInvE reads the Invoice header and its OCheck bill. It loads the InvE header
' rows (ListNo below 1) into the InvExt passed by reference, and writes those header rows itself
' when none exist. It then deletes every InvE row with ListNo above 0 and regenerates them from
' the bill's ORDERI lines. Balancing sales, discount and NT-discount lines are added so the detail
' covers the invoice amount. Finally it stores the pre-tax and non-taxable totals, inserting them
' on a first build or updating them only when they changed.
Option Compare Text

Imports ADODB
Imports system.string
Imports bmBase
Imports bmBK3

Partial Public Class fmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when control reaches the end. Every early exit shows or logs a message and
    ''' returns False, possibly leaving puInvExt partly filled and plsItems partly built.
    ''' </summary>
    Private Function getSetInvE(ByVal poFC As FitsConnection, ByVal psInvNo As String, ByRef puInvExt As InvExt, ByRef plsItems As List(Of String)) As Boolean
        On Error GoTo ErrorHandler
        ' Set first so that every Exit Function and the error path through Finish report failure.
        getSetInvE = False

        ' puInvExt is ByRef and the header loop below only sets fields whose LineType row exists,
        ' so every field is cleared to keep values from a previous call from surviving.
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

        Dim mi As Integer
        Dim rs As FitsRS
        Dim rsI As FitsRS
        Dim rsA As FitsRS
        Dim sListNo As String
        Dim sLineType As String
        Dim sLineText As String

        Dim sRemark As String = ""
        Dim sStoreID As String
        Dim sMsg As String
        Dim bAdd As Boolean

        vSQL = "Select * From Invoice Where InvNo = " & QuotStr(psInvNo, False)
        rs = poFC.Execute(vSQL, 0)

        If rs.EOF Then
            sMsg = "查不到發票資料"
            frmMsg.ShowMsg(sMsg, "", False)
            Exit Function
        End If

        puInvExt.InvDate = rs("InvDate") & ""
        puInvExt.CheckNo = rs("CheckNo") & ""
        puInvExt.BNo = rs("BNo") & ""
        puInvExt.FileDate = rs("FileDate") & ""
        ' This amount can be replaced below by an InvAmt header row from InvE, which then drives
        ' all the balancing arithmetic.
        puInvExt.InvAmt = ValFS(rs("InvAmt") & "")

        sRemark = rs("Remark") & ""
        sStoreID = rs("StoreID") & ""
        ' Option Compare Text makes the prefix test case-insensitive; for example, a remark
        ' "C/N:4111222233334444" yields the last four characters "4444".
        If LeftFS(sRemark, 4) = "C/N:" And Len(sRemark) > 4 Then
            puInvExt.CardNo = "卡號末四碼:" & RightFS(sRemark, 4)
        End If
        puInvExt.PosID = rs("PosID") & ""

        bAdd = False

        ' Rows with ListNo below 1 are the header rows; finding none marks a first build, and bAdd
        ' makes the method write them.
        vSQL = "Select * From InvE Where InvNo = " & QuotStr(psInvNo, False)
        vSQL = vSQL & " And ListNo < 1 "
        vSQL = vSQL & " Order By ListNo "
        rs = poFC.Execute(vSQL, 0)
        If rs.EOF Then
            sMsg = "補上InvE發票明細:" & psInvNo
            WriteLog(sMsg)
            bAdd = True
        End If

        vSQL = "Select * From OCheck Where CheckNo = " & QuotStr(puInvExt.CheckNo, False)
        rsI = poFC.Execute(vSQL, 0)
        If rsI.EOF Then
            sMsg = "查不到帳單資料"
            frmMsg.ShowMsg(sMsg, "", False)
            Exit Function
        End If

        Dim sPayType As String
        Dim sInvPayType As String
        Dim dDiscount As Decimal
        sPayType = rsI("PayType") & ""
        dDiscount = ValFS(rsI("Discount") & "")
        ' Maps the bill's pay type to the invoice pay type: empty gives "1", "1" gives "3", and
        ' any other value gives "5".
        Select Case sPayType
            Case ""
                sInvPayType = "1"
            Case "1"
                sInvPayType = "3"
            Case Else
                sInvPayType = "5"
        End Select

        ' Only the listed LineTypes are read back. CheckNo, PayType, Remark and BNO rows are
        ' written by this method but ignored here. Matching is case-insensitive because of Option
        ' Compare Text.
        While Not rs.EOF
            mi = ValFS(rs("ListNo") & "")
            sLineType = rs("LineType") & ""
            sLineText = rs("LineText") & ""

            If mi <= 0 Then
                Select Case sLineType
                    Case "Random"
                        puInvExt.RandomCode = sLineText
                    Case "CarrierType"
                        puInvExt.CarrierType = sLineText
                    Case "CarrierCode"
                        puInvExt.CarrierCode = sLineText
                    Case "LoveCode"
                        puInvExt.LoveCode = sLineText
                    Case "InvPayType"
                        puInvExt.PayType = sLineText
                    Case "InvAmt"
                        puInvExt.InvAmt = ValFS(sLineText)
                    Case "InvPreTaxAmt"
                        puInvExt.InvPreTaxAmt = ValFS(sLineText)
                    Case "NTAmt"
                        puInvExt.NTAmt = ValFS(sLineText)
                End Select
            End If
            rs.MoveNext()
        End While

        ' One InvE object is reused for every insert; only ListNo, LineType and LineText change
        ' between AddNew calls, so POSID, OPDate, InvNo, Remark and StoreID are shared by all
        ' rows.
        Dim cInvE As New InvE
        cInvE.POSID = puInvExt.PosID
        cInvE.OPDate = puInvExt.InvDate
        cInvE.InvNo = psInvNo
        cInvE.Remark = ""
        cInvE.StoreID = sStoreID

        If bAdd Then
            ' -0 is plain integer 0, which keeps header rows inside the ListNo < 1 query and
            ' outside the ListNo > 0 delete.
            cInvE.ListNo = -0
            cInvE.LineType = "CheckNo"
            cInvE.LineText = puInvExt.CheckNo
            If cInvE.AddNew(poFC) = False Then
                sMsg = "add_InvE Error"
                frmMsg.ShowMsg(sMsg, "", False)
                Exit Function
            End If

            cInvE.LineType = "PayType"
            cInvE.LineText = sPayType
            If cInvE.AddNew(poFC) = False Then
                sMsg = "add_InvE Error"
                frmMsg.ShowMsg(sMsg, "", False)
                Exit Function
            End If

            cInvE.LineType = "InvPayType"
            cInvE.LineText = sInvPayType
            If cInvE.AddNew(poFC) = False Then
                sMsg = "add_InvE Error"
                frmMsg.ShowMsg(sMsg, "", False)
                Exit Function
            End If

            cInvE.LineType = "InvAmt"
            cInvE.LineText = puInvExt.InvAmt
            If cInvE.AddNew(poFC) = False Then
                sMsg = "add_InvE Error"
                frmMsg.ShowMsg(sMsg, "", False)
                Exit Function
            End If

            ' Four random bytes become a UInt32 taken modulo 9999, so the code lies in 0000–9998;
            ' for example, 123456 Mod 9999 = 3468 gives "3468".
            Dim abRnd(3) As Byte
            Using oRng As New System.Security.Cryptography.RNGCryptoServiceProvider()
                oRng.GetBytes(abRnd)
            End Using
            puInvExt.RandomCode = Strings.Format(BitConverter.ToUInt32(abRnd, 0) Mod 9999UI, "0000")
            cInvE.LineType = "Random"
            cInvE.LineText = puInvExt.RandomCode
            If cInvE.AddNew(poFC) = False Then
                sMsg = "add_InvE Error"
                frmMsg.ShowMsg(sMsg, "", False)
                Exit Function
            End If

            If sRemark <> "" Then
                cInvE.LineType = "Remark"
                cInvE.LineText = sRemark
                If cInvE.AddNew(poFC) = False Then
                    sMsg = "add_InvE Error"
                    frmMsg.ShowMsg(sMsg, "", False)
                    Exit Function
                End If
            End If

            If puInvExt.BNo <> "" Then
                cInvE.LineType = "BNO"
                cInvE.LineText = puInvExt.BNo
                If cInvE.AddNew(poFC) = False Then
                    sMsg = "add_InvE Error"
                    frmMsg.ShowMsg(sMsg, "", False)
                    Exit Function
                End If
            End If

        End If

        ' Header rows survive this delete, so calling the method again regenerates the item lines
        ' without duplicating the header.
        vSQL = "Delete From InvE Where InvNo = " & QuotStr(psInvNo, False)
        vSQL = vSQL & " And ListNo > 0 "
        poFC.Execute(vSQL, 0)

        vSQL = "SELECT * "
        vSQL = vSQL & " From ORDERI i "
        vSQL = vSQL & " WHERE RefCheckNo =  " & QuotStr(puInvExt.CheckNo, False)
        vSQL = vSQL & " order by OrderPID, OrderTime, ListNo"
        rsA = poFC.Execute(vSQL, 0)
        plsItems.Clear()
        Dim dSaleAmt As Decimal
        Dim dIAAmt As Decimal
        Dim dRefundAmt As Decimal
        Dim sText As String
        Dim sItemName As String
        Dim sRefKPType As String
        Dim sItemType As String
        Dim sPriceCap As String
        Dim dPrice As Decimal
        Dim dQty As Decimal
        Dim dAmt As Decimal
        Dim iSerno As Integer
        Dim dSDDC As Decimal
        Dim dDiscNTAmt As Decimal
        Dim dSaleAmtNT As Decimal
        Dim vCalUPrice As Object
        Dim dOPrice As Decimal

        dSaleAmt = 0
        dIAAmt = 0
        dRefundAmt = 0
        dDiscNTAmt = 0
        dSDDC = 0
        dSaleAmtNT = 0

        iSerno = 0
        ' When this stored setting is "Y" (any case), zero-amount items of types S2, A1, T1, SX,
        ' AN and TN are skipped entirely.
        vCalUPrice = GetSetting("BK3", "IP", "chkInvNoS2A1", "")

        While Not rsA.EOF
            sItemName = rsA("ItemName") & ""
            sRefKPType = rsA("RefKPType") & ""
            sPriceCap = rsA("PriceCap") & ""
            dPrice = ValFS(rsA("Price") & "")
            dQty = ValFS(rsA("Qty") & "")
            dAmt = ValFS(rsA("Amt") & "")

            ' The next three checks collapse a line to quantity 1 at its amount: qty 1.5 at 40
            ' with amount 60 becomes 1 at 60, and qty 3 at 33.3 with amount 100 becomes 1 at 100.
            If dQty = Int(dQty) Then
            Else
                dQty = 1
                dPrice = dAmt
            End If

            If dPrice = Int(dPrice) Then
            Else
                dQty = 1
                dPrice = dAmt
            End If


            If dPrice * dQty <> dAmt Then
                dQty = 1
                dPrice = dAmt
            End If

            ' dOPrice keeps the sign from before the return flip and decides which branch the line
            ' takes.
            dOPrice = dPrice
            ' A return such as qty -2 at 50 becomes "(退)" with qty 2 at -50; dOPrice stays 50, so
            ' it still goes through the sales branch with a negative amount.
            If dQty < 0 Then
                sItemName = sItemName & "(退)"
                dQty = dQty * -1
                dPrice = dPrice * -1
            End If

            sItemType = rsA("ItemType") & ""
            Select Case sItemType
                Case "S2", "A1", "T1", "SX", "AN", "TN"
                    If dAmt = 0 And vCalUPrice = "Y" Then
                        GoTo TaxFreeItem
                    End If
            End Select

            ' Lines with a negative price are tallied but write no InvE row, add nothing to
            ' plsItems and stay out of dSDDC. Their value therefore shows up in the InvAmt − dSDDC
            ' gap handled after the loop.
            If dOPrice < 0 Then
                If sItemType = "IA" Then
                    dIAAmt = dIAAmt + dAmt
                Else
                    dRefundAmt = dRefundAmt - dAmt
                End If
                sText = sItemName + "(" + CStr(dOPrice) + "):" + CStr(dQty) + ":0: :0"
            Else
                If sPriceCap <> "" Then
                    sItemName = sItemName + "(" + sPriceCap + ")"
                End If

                If sItemType = "NT" Then
                    dSaleAmtNT = dSaleAmtNT + dAmt
                Else
                    dSaleAmt = dSaleAmt + dAmt
                    If puInvExt.BNo <> "" Then
                        ' With a buyer number, the taxable unit price is divided by 1.05 to four
                        ' places; for example, 105 becomes 100, and qty 2 then adds 200 to
                        ' dDiscNTAmt.
                        dPrice = Math.Round(Val(dPrice) / 1.05, 4)
                    End If
                    If dAmt <> 0 Then
                        dDiscNTAmt = dDiscNTAmt + dPrice * dQty
                    End If
                End If

                ' Line text is name:qty:price:flag:amount, for example "Tea(L):2:50: :100". The
                ' price shows 0 for zero-amount lines, and the flag is "NT" for NT items.
                sText = sItemName + ":"
                sText = sText + CStr(dQty) + ":"
                If dAmt = 0 Then
                    sText = sText + CStr(dAmt) + ":"
                Else
                    sText = sText + CStr(dPrice) + ":"
                End If

                If sItemType = "NT" Then
                    sText = sText + "NT"
                Else
                    sText = sText + " "
                End If

                sText = sText + ":" + CStr(dAmt)

                ' dSDDC sums the amounts of the lines actually written, NT included, and is later
                ' compared against InvAmt.
                dSDDC = dSDDC + dAmt
                iSerno = iSerno + 1

                cInvE.ListNo = iSerno
                cInvE.LineType = ""
                cInvE.LineText = sText
                If cInvE.AddNew(poFC) = False Then
                    sMsg = "add_InvE Error2"
                    frmMsg.ShowMsg(sMsg, "", False)
                    Exit Function
                End If
                plsItems.Add(sText)

            End If
TaxFreeItem:
            rsA.MoveNext()
        End While

        Dim dDiscAmt As Decimal
        Dim dNetAmt As Decimal
        Dim sMemo As String

        dDiscAmt = 0
        dNetAmt = 0
        sMemo = ""

        ' No written lines but a positive invoice amount: one sales line covers the whole amount
        ' and counts as taxable without the 1.05 division. dSDDC stays 0, so the gap block below
        ' is skipped.
        If dSDDC = 0 And puInvExt.InvAmt > 0 Then
            WriteLog("getSetInvE:處理作廢發票" & psInvNo & "/" & puInvExt.CheckNo)
            iSerno = iSerno + 1

            cInvE.ListNo = iSerno
            cInvE.LineType = ""
            dQty = 1
            dPrice = puInvExt.InvAmt
            sText = "銷售:"
            sText = sText + CStr(dQty) + ":"
            sText = sText + CStr(dPrice) + ":  "
            sText = sText + ":" + CStr(dPrice)
            cInvE.LineText = sText
            If cInvE.AddNew(poFC) = False Then
                sMsg = "add_InvE Error2"
                frmMsg.ShowMsg(sMsg, "", False)
                Exit Function
            End If
            plsItems.Add(sText)
            dDiscNTAmt = dPrice
            dSaleAmtNT = 0

        End If

        ' A gap appears only when at least one line was written; for example, InvAmt 330 with
        ' dSDDC 300 gives dDiscAmt 30.
        If dSDDC > 0 And dSDDC <> puInvExt.InvAmt Then
            dDiscAmt = puInvExt.InvAmt - dSDDC
        End If

        ' A positive gap becomes an extra sales line, for example "銷售:1:30:  :30", or 28.5714 as
        ' the price with a buyer number.
        If dDiscAmt > 0 Then
            WriteLog("getSetInvE:補銷售明細" & psInvNo & "/" & puInvExt.CheckNo)
            dPrice = dDiscAmt
            If puInvExt.BNo <> "" Then
                dPrice = Math.Round(Val(dPrice) / 1.05, 4)
            End If
            iSerno = iSerno + 1
            cInvE.ListNo = iSerno
            cInvE.LineType = ""
            dQty = 1
            sText = "銷售:"
            sText = sText + CStr(dQty) + ":"
            sText = sText + CStr(dPrice) + ":  "
            sText = sText + ":" + CStr(dPrice)
            cInvE.LineText = sText
            If cInvE.AddNew(poFC) = False Then
                sMsg = "add_InvE Error2"
                frmMsg.ShowMsg(sMsg, "", False)
                Exit Function
            End If
            plsItems.Add(sText)
            dDiscNTAmt = dDiscNTAmt + dPrice
            dDiscAmt = 0
        End If

        ' A negative gap is first charged against the taxable total. With dDiscAmt -30 and
        ' dDiscNTAmt 200, the line is -30 and 170 remains. With -250 against 200, the line is -200
        ' and -50 carries on to the NT block.
        If dDiscAmt < 0 And dDiscNTAmt > 0 Then
            If dDiscAmt * -1 <= dDiscNTAmt Then
                dPrice = dDiscAmt
                If puInvExt.BNo <> "" Then
                    dPrice = Math.Round(Val(dPrice) / 1.05, 4)
                End If
                dDiscNTAmt = dDiscNTAmt + dDiscAmt
                dDiscAmt = 0
            Else
                dPrice = dDiscNTAmt * -1
                If puInvExt.BNo <> "" Then
                    dPrice = Math.Round(Val(dPrice) / 1.05, 4)
                End If
                dDiscAmt = dDiscAmt + dDiscNTAmt
                dDiscNTAmt = 0
            End If
            iSerno = iSerno + 1

            cInvE.ListNo = iSerno
            cInvE.LineType = ""
            dQty = 1
            sText = "折扣:"
            sText = sText + CStr(dQty) + ":"
            sText = sText + CStr(dPrice) + ":  "
            sText = sText + ":" + CStr(dPrice)
            cInvE.LineText = sText
            If cInvE.AddNew(poFC) = False Then
                sMsg = "add_InvE Error2"
                frmMsg.ShowMsg(sMsg, "", False)
                Exit Function
            End If
            plsItems.Add(sText)

        End If

        ' Any remaining negative gap is charged against the NT sales, capped at dSaleAmtNT. A
        ' remainder left after both blocks writes no line.
        If dDiscAmt < 0 And dSaleAmtNT > 0 Then
            If dDiscAmt * -1 <= dSaleAmtNT Then
                dPrice = dDiscAmt
                dSaleAmtNT = dSaleAmtNT + dPrice
                dDiscAmt = 0
            Else
                dPrice = dSaleAmtNT * -1
                dDiscAmt = dDiscAmt + dSaleAmtNT
                dSaleAmtNT = 0
            End If
            iSerno = iSerno + 1

            cInvE.ListNo = iSerno
            cInvE.LineType = ""
            dQty = 1
            sText = "折扣NT:"
            sText = sText + CStr(dQty) + ":"
            sText = sText + CStr(dPrice) + ":NT"
            sText = sText + ":" + CStr(dPrice)
            cInvE.LineText = sText
            If cInvE.AddNew(poFC) = False Then
                sMsg = "add_InvE Error3"
                frmMsg.ShowMsg(sMsg, "", False)
                Exit Function
            End If
            plsItems.Add(sText)
        End If

        ' Int floors, so adding 0.5 rounds half up: 170.5 becomes 171 and 170.4 becomes 170. The
        ' NT total is floored unless gvCalAmtMode is "2".
        dDiscNTAmt = Int(dDiscNTAmt + 0.5)
        If gvCalAmtMode = "2" Then
            dSaleAmtNT = Int(dSaleAmtNT + 0.5)
        Else
            dSaleAmtNT = Int(dSaleAmtNT)
        End If
        ' The NT total never exceeds the invoice amount. When it equals that amount, the pre-tax
        ' total is set to the same value.
        If dSaleAmtNT > puInvExt.InvAmt Then
            dSaleAmtNT = puInvExt.InvAmt
        End If
        If dSaleAmtNT = puInvExt.InvAmt Then
            dDiscNTAmt = dSaleAmtNT
        End If
        ' A first build inserts the two totals as new header rows at ListNo 0. Otherwise the
        ' existing rows are rewritten only when the recomputed value differs, and each update is
        ' logged.
        If bAdd Then
            puInvExt.NTAmt = dSaleAmtNT
            puInvExt.InvPreTaxAmt = dDiscNTAmt

            cInvE.ListNo = -0
            cInvE.LineType = "InvPreTaxAmt"
            cInvE.LineText = puInvExt.InvPreTaxAmt
            If cInvE.AddNew(poFC) = False Then
                sMsg = "add_InvE Error3"
                frmMsg.ShowMsg(sMsg, "", False)
                Exit Function
            End If

            cInvE.LineType = "NTAmt"
            cInvE.LineText = puInvExt.NTAmt
            If cInvE.AddNew(poFC) = False Then
                sMsg = "add_InvE Error3"
                frmMsg.ShowMsg(sMsg, "", False)
                Exit Function
            End If

        Else
            If puInvExt.NTAmt <> dSaleAmtNT Then
                puInvExt.NTAmt = dSaleAmtNT
                ' The update is matched on LineType alone for this invoice, so it rewrites every
                ' NTAmt row of the invoice, the header row included.
                vSQL = "Update InvE Set LineText = " & QuotStr(puInvExt.NTAmt & "", False)
                vSQL = vSQL & " Where InvNo = " & QuotStr(psInvNo, False)
                vSQL = vSQL & "   And LineType = 'NTAmt' "
                poFC.Execute(vSQL, 0)
                WriteLog("Update NTAmt:" & vSQL)
            End If

            If puInvExt.InvPreTaxAmt <> dDiscNTAmt Then
                puInvExt.InvPreTaxAmt = dDiscNTAmt
                vSQL = "Update InvE Set LineText = " & QuotStr(puInvExt.InvPreTaxAmt & "", False)
                vSQL = vSQL & " Where InvNo = " & QuotStr(psInvNo, False)
                vSQL = vSQL & "   And LineType = 'InvPreTaxAmt' "
                poFC.Execute(vSQL, 0)
                WriteLog("Update InvPreTaxAmt:" & vSQL)
            End If

        End If

        getSetInvE = True
Finish:
        On Error Resume Next
        Exit Function
' ErrorProc is called and execution resumes at Finish, leaving the return value False.
ErrorHandler:
        ErrorProc("getSetInvE")
        Resume Finish

    End Function
End Class
