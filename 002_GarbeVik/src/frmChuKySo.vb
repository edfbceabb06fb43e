''' <summary>
''' Shown by clsSign.swich_SignDigital so that its handle parents the certificate picker.
''' </summary>
Public Class frmChuKySo

End Class
