Imports System.Security.Cryptography.X509Certificates

''' <summary>
''' The test certificates that tests/make-cert.sh puts into CurrentUser\My.
''' </summary>
Module TestCert
    ''' <summary>
    ''' Finds certificates in CurrentUser\My whose subject name contains commonName, including ones
    ''' that fail validation; taking the first match throws when no such certificate is installed.
    ''' </summary>
    Public Function Find(ByVal commonName As String) As X509Certificate2
        Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        store.Open(OpenFlags.ReadOnly)
        Dim found = store.Certificates.Find(X509FindType.FindBySubjectName, commonName, False)
        store.Close()
        Return found(0)
    End Function

    Public Function WithKey() As X509Certificate2
        Return Find("GarbeVik Test")
    End Function

    Public Function WithoutKey() As X509Certificate2
        Return Find("GarbeVik NoKey")
    End Function
End Module
