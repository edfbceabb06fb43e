' Stand-in for the Windows certificate picker, System.Security.Cryptography.X509Certificates.
' X509Certificate2UI.SelectFromCollection, which throws NotImplementedException under Mono.
' GarbeVik.vbproj compiles this file into GarbeVik when not building on Windows; being in GarbeVik's
' own namespace it is found before the imported class, so clsSign.GetCertificate calls it unchanged.
Imports System.Security.Cryptography.X509Certificates
Imports System.Windows.Forms

''' <summary>
''' Shows the certificates in a modal dialog and returns those chosen; an empty collection on Cancel.
''' </summary>
Public Class X509Certificate2UI
    Public Shared Function SelectFromCollection(ByVal certificates As X509Certificate2Collection, ByVal title As String, _
            ByVal message As String, ByVal selectionFlag As X509SelectionFlag, ByVal hwndParent As IntPtr) As X509Certificate2Collection
        Dim selected As New X509Certificate2Collection
        Using frm As New frmX509Select(certificates, title, message, selectionFlag = X509SelectionFlag.MultiSelection)
            If frm.ShowDialog(Control.FromHandle(hwndParent)) = DialogResult.OK Then
                For Each item As ListViewItem In frm.lvCertificates.SelectedItems
                    selected.Add(CType(item.Tag, X509Certificate2))
                Next
            End If
        End Using
        Return selected
    End Function
End Class

''' <summary>
''' The picker dialog: the message, a list of the certificates (subject, issuer, valid to), OK and
''' Cancel. The first certificate starts selected.
''' </summary>
Public Class frmX509Select
    Inherits Form
    Friend lvCertificates As New ListView
    Friend cmdOK As New Button
    Friend cmdCancel As New Button

    Public Sub New(ByVal certificates As X509Certificate2Collection, ByVal title As String, ByVal message As String, ByVal multiSelect As Boolean)
        Me.Text = title
        Me.ClientSize = New System.Drawing.Size(560, 300)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ShowInTaskbar = False
        Dim lblMessage As New Label
        lblMessage.Text = message
        lblMessage.SetBounds(8, 8, 544, 20)
        lvCertificates.Name = "lvCertificates"
        lvCertificates.SetBounds(8, 32, 544, 220)
        lvCertificates.View = View.Details
        lvCertificates.FullRowSelect = True
        lvCertificates.HideSelection = False
        lvCertificates.MultiSelect = multiSelect
        lvCertificates.Columns.Add("Subject", 250)
        lvCertificates.Columns.Add("Issuer", 190)
        lvCertificates.Columns.Add("Valid to", 100)
        For Each cert As X509Certificate2 In certificates
            Dim item As ListViewItem = lvCertificates.Items.Add(cert.Subject)
            item.SubItems.Add(cert.Issuer)
            item.SubItems.Add(cert.NotAfter.ToShortDateString)
            item.Tag = cert
        Next
        If lvCertificates.Items.Count > 0 Then lvCertificates.Items(0).Selected = True
        cmdOK.Name = "cmdOK"
        cmdOK.Text = "OK"
        cmdOK.SetBounds(386, 264, 80, 25)
        cmdOK.DialogResult = DialogResult.OK
        cmdCancel.Name = "cmdCancel"
        cmdCancel.Text = "Cancel"
        cmdCancel.SetBounds(472, 264, 80, 25)
        cmdCancel.DialogResult = DialogResult.Cancel
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        Me.Controls.AddRange(New Control() {lblMessage, lvCertificates, cmdOK, cmdCancel})
    End Sub
End Class
