''' <summary>
''' Displays an error report for an exception. The caller fills ex, title and an optional msgError
''' before showing the form. Load then writes the title, the message, the exception text and the
''' stack trace into txtErrorDescription, separated by rule lines.
''' </summary>
Public Class frmErrHandle
    Public ex As Exception
    Public msgError As String
    Public title As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub C1Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub
    Private Sub frmErrHandle_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Clearing msgError means a second showing of the same instance lists no earlier message
        ' unless the caller sets it again.
        Me.msgError = ""
    End Sub
    Private Sub frmErrHandle_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' With no exception set, the text box keeps whatever the designer gave it.
        If Me.ex Is Nothing Then Exit Sub
        Me.txtErrorDescription.Text = ""
        Me.txtErrorDescription.Text = Me.title & vbCrLf & "===================================================" & vbCrLf
        If Me.msgError <> "" Then
            Me.txtErrorDescription.Text &= Me.msgError & vbCrLf & "===================================================" & vbCrLf
        End If
        Me.txtErrorDescription.Text &= Me.ex.Message
        Me.txtErrorDescription.Text &= vbCrLf & "===================================================" & vbCrLf
        Me.txtErrorDescription.Text &= Me.ex.StackTrace
        ' Puts the caret at the start with nothing selected, so the report is seen from its first
        ' line.
        Me.txtErrorDescription.Select(0, 0)
    End Sub

    Private Sub cmdDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDong.Click
        Me.Close()
    End Sub

    Private Sub cmdGuiLoi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGuiLoi.Click
    End Sub
End Class
