' Wraps PKCS#7 signing and verification from mdSignPKCS7, builds a multipart envelope around a
' detached signature, and lets the user pick a certificate from the current user's stores to test
' signing. swich_SignDigital shows a host form and calls GetCertificate for the picker. It then
' looks the chosen certificate up again in the personal store, saves it in the shared certificate
' field, and hashes and signs a message with its private key. SignCongKyPhanTan signs, then passes
' the data and base64 signature through EDI_Envelop_Sign and createMultiPart_PKCS7, using a
' boundary from CreateMessageID when none is given. GetCertificate also sets the shared Tittle and
' timer fields.
Imports System
Imports System.Security.Cryptography
Imports System.Text
Imports System.Security.Cryptography.X509Certificates
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing


Public Class clsSign

    ''' <summary>
    ''' Shared by all instances; swich_SignDigital overwrites it on every call, and it stays Nothing
    ''' when the picker is cancelled.
    ''' </summary>
    Public Shared certificate As X509Certificate2

    Public Declare Function InternetGetConnectedState Lib "wininet.dll" (ByRef lpdwFlags As Integer, _
                                                     ByVal dwReserved As Integer) _
                                                   As Integer
    Private Shared WithEvents timer As Timer
    Public count As Long

    Public rectParent As Rectangle = New Rectangle

    Public Shared Tittle As String = "Danh sách chứng thư số"
    Public Shared Function Verify_Sign(ByVal strData As String, ByVal PKCS7_Base64 As String) As Boolean
        Return mdSignPKCS7.Verify_Sign_PKCS7(strData, PKCS7_Base64)
    End Function

    '--- Trả về giá trị coi là có chữ ký
    Public Shared Function Sign(ByVal strData As String, ByVal Certificate As X509Certificate2, _
                                ByRef strDataOut As String) As Boolean
        Return mdSignPKCS7.Sign_PKCS7(strData, Certificate, strDataOut)
    End Function


    Public Shared Function SignV4(ByVal strData As String, ByVal Certificate As X509Certificate2, _
                                ByRef strDataOut As String, ByRef strCert As String) As Boolean
        ' Besides the signed output, a second string is handed back through strCert.
        Return mdSignPKCS7.SignDigital(strData, Certificate, strDataOut, strCert)
    End Function
    ''' <summary>
    ''' Shows frmMsgBox modally and reads ResultMessage before disposing the form. Inside this class
    ''' the name hides the Visual Basic MsgBox function.
    ''' </summary>
    Public Shared Function MsgBox(ByVal Message As String, Optional ByVal StyleMessage As Long = 0, Optional ByVal DefaultCommand As Long = 0) As Long
        Dim _fr As frmMsgBox
        _fr = New frmMsgBox
        _fr.Message = Message
        _fr.StyleMessage = StyleMessage
        _fr.DefaultCommand = DefaultCommand
        SetTitleFont(_fr)
        _fr.ShowDialog()
        MsgBox = _fr.ResultMessage
        _fr.Dispose()
    End Function
    '-- Set font label Title cho form
    Public Shared Sub SetTitleFont(ByVal frm As Form, Optional ByVal isTitleChange As Boolean = False)
        Call mdSignPKCS7.myApp.CheckFont()
        Call mdSignPKCS7.myApp.SetFontTitleForm(frm, False)
    End Sub
    ''' <summary>
    ''' Returns the result of Sign_PKCS7, but strDataOut is rewritten into the envelope whatever
    ''' that result is. With no boundary, a GUID such as one with 32 hex digits and four hyphens
    ''' becomes "----" plus those 32 digits in lower case, with the hyphens removed.
    ''' </summary>
    Public Function SignCongKyPhanTan(ByVal strData As String, ByVal Certificate As X509Certificate2, _
                                ByRef strDataOut As String, Optional ByVal boundary As String = "") As Boolean
        Dim boundarysplit As String = ""
        If boundary = "" Then
            boundarysplit = "----" & Me.CreateMessageID.ToLower.Replace("-", "")
        Else
            boundarysplit = boundary
        End If
        Dim kq As Boolean = mdSignPKCS7.Sign_PKCS7(strData, Certificate, strDataOut)
        strDataOut = EDI_Envelop_Sign(strData, strDataOut, boundarysplit)
        Return kq
    End Function
    Public Function EDI_Envelop_Sign(ByVal strEDI As String, ByVal sign_PKCS7_Base64 As String, ByVal boundary_split As String) As String
        Dim strMULTIPART As String = Me.createMultiPart_PKCS7(sign_PKCS7_Base64, boundary_split)
        ' Output is "--" and the boundary, CRLF, the EDI text unchanged, CRLF, then the signature
        ' part, so the EDI is the first part and the signature the second.
        Return "--" & boundary_split & vbCrLf & strEDI & vbCrLf & strMULTIPART
    End Function
    Public Function createMultiPart_PKCS7(ByVal strPKCS7_Base64 As String, ByVal Boundary_Split As String) As String
        Dim ContentType As String = "Content-Type: application/x-pkcs7-signature; name=""smime.p7s"""
        Dim ContentTransferEncoding As String = "Content-Transfer-Encoding: base64"
        Dim Content_Disposition As String = "Content-Disposition: attachment; filename=""smime.p7s"""
        ' Each header and the base64 body go through EDI_Create_Field as alphanumeric fields sized
        ' to their own length; "--" adds 2 to the opening boundary length and the closing
        ' "--boundary--" adds 4. The delimiter after the three headers separates them from the
        ' body, and the final delimiter ends the part.
        createMultiPart_PKCS7 = mdEDI_Function.EDI_Create_Field("--" & Boundary_Split, Len(Boundary_Split) + 2, mdEDI_Function.EDI_Type.an) & mdEDI_Function.EDI_Create_Field(ContentType, Len(ContentType), mdEDI_Function.EDI_Type.an) & mdEDI_Function.EDI_Create_Field(ContentTransferEncoding, Len(ContentTransferEncoding), mdEDI_Function.EDI_Type.an) & mdEDI_Function.EDI_Create_Field(Content_Disposition, Len(Content_Disposition), mdEDI_Function.EDI_Type.an) & Me.EDI_Create_Field_Delimiter() & mdEDI_Function.EDI_Create_Field(strPKCS7_Base64, Len(strPKCS7_Base64), mdEDI_Function.EDI_Type.an) & mdEDI_Function.EDI_Create_Field("--" & Boundary_Split & "--", Len(Boundary_Split) + 4, mdEDI_Function.EDI_Type.an) & Me.EDI_Create_Field_Delimiter()
    End Function
    Public Function EDI_Create_Field_Delimiter() As Object
        Return vbCrLf
    End Function

    Public Function CreateMessageID() As String
        Return CreateGUID()
    End Function
    Public Function CreateGUID() As String
        Dim strRet As String = ""
        ' A GUID string is never empty, so the loop body runs once.
        While (strRet = "")
            strRet = System.Guid.NewGuid.ToString.ToUpper
        End While
        Return strRet
    End Function


    Public Shared Function swich_SignDigital(ByVal MSGKDT As String) As Boolean

        Dim SHA1 As New SHA1Managed
        Dim rsaCSP As New RSACryptoServiceProvider
        Dim boCheckRSA As Boolean = False
        Dim descCert As String = "Danh sách chữ ký số"
        Dim msgCert As String = "Danh sách chữ ký số"
        ' Shown non-modally so its window handle can parent the certificate picker; it is closed
        ' once a choice is made.
        Dim frm As New frmChuKySo
        frm.Show()

        certificate = GetCertificate(frm.Handle, descCert, msgCert)
        ' The certificate is looked up again in CurrentUser\My by serial number. The picker also
        ' lists the TrustedPeople and AddressBook stores. A cancelled picker leaves Nothing.
        If certificate IsNot Nothing Then certificate = mdSignPKCS7.FindCertificate(StoreLocation.CurrentUser, StoreName.My, X509FindType.FindBySerialNumber, certificate.SerialNumber)
        frm.Close()

        '-- Hàm check nếu không lấy được rsaCsp thì vào catch để xử lý
        Dim boCheckGetCert As Boolean = False
        ' A Nothing certificate, a missing private key, or a key that will not convert to
        ' RSACryptoServiceProvider all land in the Catch and show the device-not-connected
        ' message.
        Try
            rsaCSP = certificate.PrivateKey
            If rsaCSP Is Nothing Then Throw New CryptographicException()
            boCheckGetCert = True
        Catch
            mdSignPKCS7.myApp.MsgBox("Thiết bị chưa được kết nối với máy tính!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
        End Try
        '-- Xử lý nếu đã lấy được certificate
        If boCheckGetCert = True Then
            Try
                ' The message is hashed as UTF-8 with SHA-1 and the hash is signed with the SHA-1
                ' OID; boCheckRSA becomes True only when SignHash succeeds, and any failure there
                ' shows the exception text and returns False.
                Dim byteToSign As Byte() = Encoding.UTF8.GetBytes(MSGKDT)
                Dim byteSHA1Hash As Byte() = SHA1.ComputeHash(byteToSign)
                Dim SignatureB64 As String = Convert.ToBase64String(rsaCSP.SignHash(byteSHA1Hash, CryptoConfig.MapNameToOID("SHA1")))
                boCheckRSA = True

            Catch ex As Exception
                mdSignPKCS7.myApp.MsgBox(ex.Message, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
                boCheckRSA = False
            End Try
        End If

        Return boCheckRSA


    End Function

    Public Shared Function GetCertificate(ByVal parentFormHandler As IntPtr, ByVal title As String, ByVal message As String) As X509Certificate2
        Tittle = title
        ' Tittle and the 1 ms timer are kept in shared fields, and the timer is started before the
        ' picker call blocks.
        timer = New Timer()
        timer.Interval = 1
        timer.Start()

        Dim storeCollection As X509Certificate2Collection
        ' Candidates come from TrustedPeople, AddressBook and My under CurrentUser, in that order.
        ' The first store is closed as soon as its collection is taken, and the other two are
        ' closed after the picker returns.
        Dim store As X509Store = New X509Store(StoreName.TrustedPeople, StoreLocation.CurrentUser)
        store.Open(OpenFlags.ReadOnly)
        storeCollection = store.Certificates
        store.Close()
        store = New X509Store(StoreName.AddressBook, StoreLocation.CurrentUser)
        store.Open(OpenFlags.ReadOnly)
        storeCollection.AddRange(store.Certificates)
        Dim store1 As X509Store = New X509Store(StoreName.My, StoreLocation.CurrentUser)
        store1.Open(OpenFlags.ReadOnly)
        storeCollection.AddRange(store1.Certificates)
        Dim certificate As X509Certificate2 = Nothing
        Dim collection As X509Certificate2Collection = X509Certificate2UI.SelectFromCollection(storeCollection, title, message, X509SelectionFlag.SingleSelection, parentFormHandler)
        ' SingleSelection yields at most one certificate; cancelling leaves the collection empty,
        ' so Nothing is returned.
        If collection.Count > 0 Then
            Dim iEnum As X509Certificate2Enumerator = collection.GetEnumerator
            iEnum.MoveNext()
            certificate = iEnum.Current
        End If
        store.Close()
        store1.Close()
        Return certificate
    End Function

End Class
