Imports System.Text
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.X509Certificates

''' <summary>
''' PKCS#7 (CMS SignedData) signing and verifying behind clsSign, and the certificate look-up.
''' </summary>
Module mdSignPKCS7
    ''' <summary>
    ''' The application helper that clsSign uses for CheckFont, SetFontTitleForm and MsgBox.
    ''' </summary>
    Public myApp As New clsMyAppParent

    ''' <summary>
    ''' Detached signature of the UTF-8 bytes of strData; strDataOut is its Base64.
    ''' </summary>
    Public Function Sign_PKCS7(ByVal strData As String, ByVal Certificate As X509Certificate2, _
                               ByRef strDataOut As String) As Boolean
        Try
            Dim cms As New SignedCms(New ContentInfo(Encoding.UTF8.GetBytes(strData)), True)
            Dim signer As New CmsSigner(SubjectIdentifierType.IssuerAndSerialNumber, Certificate)
            signer.IncludeOption = X509IncludeOption.EndCertOnly
            cms.ComputeSignature(signer, True)
            strDataOut = Convert.ToBase64String(cms.Encode())
            Return True
        Catch ex As Exception
            WriteToErrorLog(ex.Message, ex.StackTrace, "Sign_PKCS7")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True only when PKCS7_Base64 is a valid signature of exactly strData. The chain is not checked.
    ''' </summary>
    Public Function Verify_Sign_PKCS7(ByVal strData As String, ByVal PKCS7_Base64 As String) As Boolean
        Try
            Dim cms As New SignedCms(New ContentInfo(Encoding.UTF8.GetBytes(strData)), True)
            cms.Decode(Convert.FromBase64String(PKCS7_Base64))
            cms.CheckSignature(True)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' RSA signature of the SHA-1 hash of the UTF-8 text, as swich_SignDigital computes it, and the
    ''' certificate's DER, both in Base64.
    ''' </summary>
    Public Function SignDigital(ByVal strData As String, ByVal Certificate As X509Certificate2, _
                                ByRef strDataOut As String, ByRef strCert As String) As Boolean
        Try
            Dim rsaCSP As RSACryptoServiceProvider = Certificate.PrivateKey
            Dim byteSHA1Hash As Byte() = New SHA1Managed().ComputeHash(Encoding.UTF8.GetBytes(strData))
            strDataOut = Convert.ToBase64String(rsaCSP.SignHash(byteSHA1Hash, CryptoConfig.MapNameToOID("SHA1")))
            strCert = Convert.ToBase64String(Certificate.Export(X509ContentType.Cert))
            Return True
        Catch ex As Exception
            WriteToErrorLog(ex.Message, ex.StackTrace, "SignDigital")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The first certificate of the store that matches, Nothing when none does.
    ''' </summary>
    Public Function FindCertificate(ByVal location As StoreLocation, ByVal name As StoreName, _
                                    ByVal findType As X509FindType, ByVal findValue As Object) As X509Certificate2
        Dim store As New X509Store(name, location)
        store.Open(OpenFlags.ReadOnly)
        Try
            Dim found As X509Certificate2Collection = store.Certificates.Find(findType, findValue, False)
            If found.Count > 0 Then Return found(0)
            Return Nothing
        Finally
            store.Close()
        End Try
    End Function
End Module
