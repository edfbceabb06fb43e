Imports System.Windows.Forms
Imports Xunit

Public Class PickerTests
    ''' <summary>Selects the row of the certificate named commonName in the picker and presses OK.</summary>
    Private Sub Choose(ByVal commonName As String)
        ' The timer starts before the picker exists and acts only once the picker is visible, so
        ' Choose must run before the call that opens the picker.
        WhenOpen(Of GarbeVik.frmX509Select)(Sub(f)
                                               For Each item As ListViewItem In f.lvCertificates.Items
                                                   ' Setting Selected on every row clears the picker's
                                                   ' default first-row selection, so only rows whose
                                                   ' subject contains the given CN stay selected.
                                                   item.Selected = item.Text.Contains("CN=" & commonName)
                                               Next
                                               f.cmdOK.PerformClick()
                                           End Sub)
    End Sub

    <Fact>
    Public Sub SwichSignDigital_ChosenCertificate_WithAndWithoutKey()
        Choose("GarbeVik Test")
        Assert.True(GarbeVik.clsSign.swich_SignDigital("Tờ khai 101234567890"))
        Assert.Equal(TestCert.WithKey().Thumbprint, GarbeVik.clsSign.certificate.Thumbprint)

        Choose("GarbeVik NoKey")
        Dim message As String = Nothing
        ' This handler is queued before the signing call below, which shows this dialog after the
        ' no-key certificate is chosen; the handler reads the message text before OK closes the
        ' dialog.
        WhenOpen(Of GarbeVik.frmMsgBox)(Sub(f)
                                            message = f.lblMsg.Text
                                            f.cmdOK.PerformClick()
                                        End Sub)
        Assert.False(GarbeVik.clsSign.swich_SignDigital("Tờ khai 101234567890"))
        Assert.Equal("Thiết bị chưa được kết nối với máy tính!", message)

        ' a cancelled picker: False, the same message, and the helper form is closed
        WhenOpen(Of GarbeVik.frmX509Select)(Sub(f) f.cmdCancel.PerformClick())
        WhenOpen(Of GarbeVik.frmMsgBox)(Sub(f) f.cmdOK.PerformClick())
        Assert.False(GarbeVik.clsSign.swich_SignDigital("Tờ khai 101234567890"))
        ' Cancelling the picker must leave no frmChuKySo form open.
        Assert.Empty(Application.OpenForms.OfType(Of GarbeVik.frmChuKySo)())

        WhenOpen(Of GarbeVik.frmX509Select)(Sub(f) f.cmdCancel.PerformClick())
        ' With the picker cancelled, GetCertificate is expected to return Nothing rather than a
        ' certificate.
        Assert.Null(GarbeVik.clsSign.GetCertificate(IntPtr.Zero, "Chọn chứng thư số", "Danh sách"))
    End Sub
End Class
