' Builds a signed multipart message body: EDI_Envelop_Sign writes the opening boundary and the EDI
' text, then appends the signature part from createMultiPart_PKCS7, which adds the PKCS#7 headers,
' the Base64 signature and the closing boundary.
Imports System.Text
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.IO.Stream
Imports System.Data.SqlClient

Public Class clsEDI_Parent

    Function EDI_Envelop_Sign(ByVal strEDI As String, ByVal sign_PKCS7_Base64 As String, ByVal boundary_split As String) As String
        Dim strMultiPart As String
        strMultiPart = createMultiPart_PKCS7(sign_PKCS7_Base64, boundary_split)
        ' The boundary is passed without dashes, and both parts get the same value, so the opening
        ' and closing markers match.
        EDI_Envelop_Sign = "--" & boundary_split & vbCrLf & strEDI & vbCrLf & strMultiPart
    End Function

    Function createMultiPart_PKCS7(ByVal strPKCS7_Base64 As String, ByVal Boundary_Split As String) As String
        Dim Content_Type As String
        Dim Content_Transfer_Encoding As String
        Dim Content_Disposition As String

        Content_Type = "Content-Type: application/x-pkcs7-signature; name=""smime.p7s"""
        Content_Transfer_Encoding = "Content-Transfer-Encoding: base64"
        Content_Disposition = "Content-Disposition: attachment; filename=""smime.p7s"""

        ' Each length equals its text's length: for boundary "b1", "--b1" is 2+2=4 and "--b1--" is
        ' 2+4=6.
        createMultiPart_PKCS7 = _
            EDI_Create_Field("--" & Boundary_Split, Len(Boundary_Split) + 2, EDI_Type.an) & _
            EDI_Create_Field(Content_Type, Len(Content_Type), EDI_Type.an) & _
            EDI_Create_Field(Content_Transfer_Encoding, Len(Content_Transfer_Encoding), EDI_Type.an) & _
            EDI_Create_Field(Content_Disposition, Len(Content_Disposition), EDI_Type.an) & EDI_Create_Field_Delimiter() & _
            EDI_Create_Field(strPKCS7_Base64, Len(strPKCS7_Base64), EDI_Type.an) & _
            EDI_Create_Field("--" & Boundary_Split & "--", Len(Boundary_Split) + 4, EDI_Type.an) & EDI_Create_Field_Delimiter()

    End Function

    ''' <summary>
    ''' Supplies the CRLF that ends the part headers before the Base64 data.
    ''' </summary>
    Function EDI_Create_Field_Delimiter()
        EDI_Create_Field_Delimiter = vbCrLf
    End Function


End Class
