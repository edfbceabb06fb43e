Imports Xunit

Public Class EnvelopeTests
    ''' <summary>
    ''' Pipe-separated text with Vietnamese characters, so the UTF-8 bytes differ from the character
    ''' count.
    ''' </summary>
    Private Const Text As String = "SỐ TỜ KHAI|101234567890|Nguyễn Văn A"
    Private Const Header As String = "Content-Type: application/x-pkcs7-signature; name=""smime.p7s""" & vbCrLf &
        "Content-Transfer-Encoding: base64" & vbCrLf &
        "Content-Disposition: attachment; filename=""smime.p7s""" & vbCrLf & vbCrLf

    ''' <summary>Checks the layout and returns the signature part's Base64.</summary>
    Private Function SignaturePart(ByVal envelope As String, ByVal boundary As String) As String
        ' Expected layout: opening boundary, the text, a second boundary, the signature headers
        ' ending in a blank line, the Base64, then CRLF and the closing boundary with two trailing
        ' CRLFs. The Substring keeps only what lies between.
        Dim opening As String = "--" & boundary & vbCrLf & Text & vbCrLf & "--" & boundary & vbCrLf & Header
        Dim closing As String = vbCrLf & "--" & boundary & "--" & vbCrLf & vbCrLf
        Assert.StartsWith(opening, envelope)
        Assert.EndsWith(closing, envelope)
        Return envelope.Substring(opening.Length, envelope.Length - opening.Length - closing.Length)
    End Function

    <Fact>
    Public Sub SignCongKyPhanTan_WithAndWithoutBoundary()
        Dim sign As New GarbeVik.clsSign
        Dim envelope As String = ""
        ' Signing succeeds with a certificate that holds its private key, and the given boundary
        ' is used verbatim.
        Assert.True(sign.SignCongKyPhanTan(Text, TestCert.WithKey(), envelope, "MYBOUNDARY"))
        ' The extracted part must verify as a detached signature over exactly Text.
        Assert.True(GarbeVik.clsSign.Verify_Sign(Text, SignaturePart(envelope, "MYBOUNDARY")))

        Assert.True(sign.SignCongKyPhanTan(Text, TestCert.WithKey(), envelope))
        ' With no boundary argument, one is generated. It is read from the first line, skipping
        ' the leading "--" and stopping at the first CRLF.
        Dim boundary As String = envelope.Substring(2, envelope.IndexOf(vbCrLf) - 2)
        ' The generated boundary is four dashes followed by 32 lowercase hex digits.
        Assert.Matches("^----[0-9a-f]{32}$", boundary)
        Assert.True(GarbeVik.clsSign.Verify_Sign(Text, SignaturePart(envelope, boundary)))
    End Sub

    <Fact>
    Public Sub EDI_Envelop_Sign_SameLayoutInBothClasses()
        ' "QUJD" is dropped in unchanged as the signature part, so both classes must produce
        ' exactly the same string.
        Dim expected As String = "--b1" & vbCrLf & Text & vbCrLf & "--b1" & vbCrLf & Header & "QUJD" & vbCrLf & "--b1--" & vbCrLf & vbCrLf
        Assert.Equal(expected, New GarbeVik.clsSign().EDI_Envelop_Sign(Text, "QUJD", "b1"))
        Assert.Equal(expected, New GarbeVik.clsEDI_Parent().EDI_Envelop_Sign(Text, "QUJD", "b1"))
    End Sub

    <Fact>
    Public Sub EDI_Create_Field_Rules()
        ' an: padded right, truncated left-most
        Assert.Equal("ab   " & vbCrLf, GarbeVik.EDI_Create_Field("ab", 5, GarbeVik.EDI_Type.an))
        Assert.Equal("abc" & vbCrLf, GarbeVik.EDI_Create_Field("abcdef", 3, GarbeVik.EDI_Type.an))
        ' n: trailing zeros dropped, right-aligned, only decimals cut
        Assert.Equal("  12.5" & vbCrLf, GarbeVik.EDI_Create_Field("12.500", 6, GarbeVik.EDI_Type.n))
        Assert.Equal("3" & vbCrLf, GarbeVik.EDI_Create_Field("3.000", 1, GarbeVik.EDI_Type.n))
        ' Integer digits are never cut, so 5 digits stay whole in a width of 3.
        Assert.Equal("12345" & vbCrLf, GarbeVik.EDI_Create_Field("12345", 3, GarbeVik.EDI_Type.n))
        ' Width 4 with "123.45": the decimals are dropped, leaving "123", which is padded to 4.
        Assert.Equal(" 123" & vbCrLf, GarbeVik.EDI_Create_Field("123.45", 4, GarbeVik.EDI_Type.n))
        ' These inputs come back unchanged from the number formatting.
        Assert.Equal(".50", GarbeVik.format_EDI_Number(".50"))
        Assert.Equal("100", GarbeVik.format_EDI_Number("100"))
        ' v: width in UTF-8 bytes, three a position
        Assert.Equal("Hà   " & vbCrLf, GarbeVik.EDI_Create_Field("Hà", 2, GarbeVik.EDI_Type.v))
        ' 8 one-byte characters are cut to the 6-byte limit.
        Assert.Equal("abcdef" & vbCrLf, GarbeVik.EDI_Create_Field("abcdefgh", 2, GarbeVik.EDI_Type.v))
        ' "Hộ" needs 4 bytes against a limit of 3, so the last character is dropped whole and the
        ' result is not padded.
        Assert.Equal("H" & vbCrLf, GarbeVik.EDI_Create_Field("Hộ", 1, GarbeVik.EDI_Type.v))
        ' d: right-aligned, never truncated
        Assert.Equal("  2024-01-31" & vbCrLf, GarbeVik.EDI_Create_Field("2024-01-31", 12, GarbeVik.EDI_Type.d))
        Assert.Equal("2024-01-31" & vbCrLf, GarbeVik.EDI_Create_Field("2024-01-31", 4, GarbeVik.EDI_Type.d))
    End Sub
End Class
