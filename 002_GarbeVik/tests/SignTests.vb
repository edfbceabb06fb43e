Imports System.Text
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class SignTests
    ''' <summary>
    ''' Vietnamese diacritics make the text non-ASCII, so the tests cover the encoding step; the
    ''' SignV4 check below hashes its UTF-8 bytes.
    ''' </summary>
    Private Const Text As String = "Hóa đơn GTGT số 0000123 - Công ty Cổ phần Thương mại"

    <Fact>
    Public Sub SignAndVerify_VietnameseText_AlteredTextFails()
        Dim signature As String = ""
        Assert.True(GarbeVik.clsSign.Sign(Text, TestCert.WithKey(), signature))
        Assert.True(GarbeVik.clsSign.Verify_Sign(Text, signature))
        ' Appending a single character must be enough to make the same signature fail.
        Assert.False(GarbeVik.clsSign.Verify_Sign(Text & ".", signature))
        Dim other As String = ""
        GarbeVik.clsSign.Sign("Văn bản khác", TestCert.WithKey(), other)
        Assert.False(GarbeVik.clsSign.Verify_Sign(Text, other))
        ' Input that is not Base64 is expected to give False rather than an exception.
        Assert.False(GarbeVik.clsSign.Verify_Sign(Text, "not base64!"))
    End Sub

    <Fact>
    Public Sub SignV4_VerifiesWithPublicKey_AndReturnsCertificate()
        Dim cert = TestCert.WithKey()
        Dim signature As String = "", strCert As String = ""
        Assert.True(GarbeVik.clsSign.SignV4(Text, cert, signature, strCert))
        Assert.Equal(cert.RawData, Convert.FromBase64String(strCert))
        ' This check does not use clsSign: the public key from the returned certificate checks an
        ' RSA signature over the SHA-1 hash of the text's UTF-8 bytes.
        Dim rsa As RSACryptoServiceProvider = New X509Certificate2(Convert.FromBase64String(strCert)).PublicKey.Key
        Dim hash = New SHA1Managed().ComputeHash(Encoding.UTF8.GetBytes(Text))
        Assert.True(rsa.VerifyHash(hash, CryptoConfig.MapNameToOID("SHA1"), Convert.FromBase64String(signature)))
    End Sub

    <Fact>
    Public Sub NoPrivateKey_SignFails()
        Dim out As String = ""
        Assert.False(GarbeVik.clsSign.Sign(Text, TestCert.WithoutKey(), out))
        ' One variable serves as both outputs because only the False result is checked.
        Assert.False(GarbeVik.clsSign.SignV4(Text, TestCert.WithoutKey(), out, out))
    End Sub
End Class
