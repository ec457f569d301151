' Stand-in for the e-invoice QR code library (com.tradevan.qrutil.QREncrypter), which is not to be
' had here. QRCodeINV builds the 77-character head of the left QR code as the published e-invoice
' layout gives it: invoice number, date, random number, sales and total amounts in 8 hex digits,
' buyer and seller IDs, and the 24-character check code, AES-128-CBC of invoice number and
' random number under the caller's hex key.
Imports System.Security.Cryptography
Imports System.Text

Public Class QREncrypter
    Private Shared ReadOnly IV As Byte() = Convert.FromBase64String("Dt8lyToo17X/XkXaQvihuA==")

    Public Function QRCodeINV(ByVal psInvoiceNumber As String, ByVal psInvoiceDate As String, ByVal psInvoiceTime As String,
                              ByVal psRandomNumber As String, ByVal pnSalesAmount As Decimal, ByVal pnTaxAmount As Decimal,
                              ByVal pnTotalAmount As Decimal, ByVal psBuyerIdentifier As String, ByVal psRepresentIdentifier As String,
                              ByVal psSellerIdentifier As String, ByVal psBusinessIdentifier As String, ByVal psAESKey As String) As String
        Dim lsBuyer As String = If(String.IsNullOrEmpty(psBuyerIdentifier), "00000000", psBuyerIdentifier)
        Return psInvoiceNumber & psInvoiceDate & psRandomNumber &
               CLng(pnSalesAmount).ToString("x8") & CLng(pnTotalAmount).ToString("x8") &
               lsBuyer & psSellerIdentifier & Encrypt(psInvoiceNumber & psRandomNumber, psAESKey)
    End Function

    Private Shared Function Encrypt(ByVal psText As String, ByVal psHexKey As String) As String
        Dim lKey(psHexKey.Length \ 2 - 1) As Byte
        For liAt As Integer = 0 To lKey.Length - 1
            lKey(liAt) = Convert.ToByte(psHexKey.Substring(liAt * 2, 2), 16)
        Next
        Using lAes As Aes = Aes.Create()
            lAes.Mode = CipherMode.CBC
            lAes.Padding = PaddingMode.PKCS7
            Using lEnc As ICryptoTransform = lAes.CreateEncryptor(lKey, IV)
                Dim lbText As Byte() = Encoding.UTF8.GetBytes(psText)
                Return Convert.ToBase64String(lEnc.TransformFinalBlock(lbText, 0, lbText.Length))
            End Using
        End Using
    End Function
End Class
