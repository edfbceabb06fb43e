Imports System.IO
Imports System.Windows.Forms
Imports Xunit

Public Class DialogTests
    ''' <summary>
    ''' Separator line placed between the sections of the error dialog's description.
    ''' </summary>
    Private Const Rule As String = "==================================================="
    ''' <summary>What the last message box showed: its message, its visible buttons, its default button.</summary>
    Private shown As String
    ''' <summary>Where the last message box put its visible buttons: their left edges.</summary>
    Private layout As String

    ''' <summary>
    ''' Registers a handler for the next frmMsgBox and then calls show. When the modal box opens,
    ''' the handler records the message, the visible button names, the AcceptButton and the button
    ''' left edges, then clicks the named button so show returns that button's result.
    ''' </summary>
    Private Function Answer(ByVal press As String, ByVal show As Func(Of Long)) As Long
        WhenOpen(Of GarbeVik.frmMsgBox)(Sub(f)
                                            Dim visible = From b In {f.cmdOK, f.cmdYes, f.cmdNo, f.cmdCancel} Where b.Visible
                                            shown = f.lblMsg.Text & "|" & String.Join(",", visible.Select(Function(b) b.Name)) & "|" & CType(f.AcceptButton, Button).Name
                                            layout = String.Join(",", visible.Select(Function(b) b.Left))
                                            ' The button is looked up by name among Panel1's
                                            ' controls, so press must be a control name such as
                                            ' cmdYes.
                                            CType(f.Panel1.Controls(press), Button).PerformClick()
                                        End Sub)
        Return show()
    End Function

    <Fact>
    Public Sub MsgBox_ShowsButtonsAndDefault_ReturnsButtonPressed()
        Assert.Equal(CLng(DialogResult.OK), Answer("cmdOK", Function() GarbeVik.clsSign.MsgBox("Đã ký xong", MessageBoxButtons.OK)))
        Assert.Equal("Đã ký xong|cmdOK|cmdOK", shown)
        Dim app As New GarbeVik.clsMyAppParent
        ' Button2 with YesNo makes cmdNo the AcceptButton, and Button3 with YesNoCancel makes
        ' cmdCancel the AcceptButton.
        Assert.Equal(CLng(DialogResult.Yes), Answer("cmdYes", Function() app.MsgBox("Tiếp tục?", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2)))
        Assert.Equal("Tiếp tục?|cmdYes,cmdNo|cmdNo", shown)
        Assert.Equal(CLng(DialogResult.No), Answer("cmdNo", Function() app.MsgBox("Lưu hóa đơn?", MessageBoxButtons.YesNoCancel, MessageBoxDefaultButton.Button3)))
        Assert.Equal("Lưu hóa đơn?|cmdYes,cmdNo,cmdCancel|cmdCancel", shown)
        ' a line a little over 15 characters keeps the three buttons where a short one has them
        Dim shortLayout As String = layout
        Assert.Equal(CLng(DialogResult.Cancel), Answer("cmdCancel", Function() app.MsgBox("Lưu hóa đơn này?", MessageBoxButtons.YesNoCancel)))
        Assert.Equal(shortLayout, layout)
    End Sub

    <Fact>
    Public Sub ErrHandle_LogsEntry_ShowsTitleMessageAndException()
        ' Throwing and catching gives ex a real StackTrace for the dialog text and log checks.
        Dim ex As Exception = Nothing
        Dim detail As String = "Không mở được tệp " & Guid.NewGuid.ToString
        Try
            Throw New IOException(detail)
        Catch e As Exception
            ex = e
        End Try
        Dim text As String = Nothing
        WhenOpen(Of GarbeVik.frmErrHandle)(Sub(f)
                                               text = f.Text & "|" & f.txtErrorDescription.Text
                                               f.cmdDong.PerformClick()
                                           End Sub)
        ' The caption must be fixed. The description joins title, message, exception message and
        ' stack trace with CRLF and Rule lines, and the log gets the #Title, #Message and
        ' #StackTrace entries.
        Call New GarbeVik.clsMyAppParent().ErrHandle(ex, "Ký hóa đơn", "Lỗi khi ký")
        Assert.Equal("Có lỗi khi thao tác|Ký hóa đơn" & vbCrLf & Rule & vbCrLf & "Lỗi khi ký" & vbCrLf & Rule & vbCrLf &
                     detail & vbCrLf & Rule & vbCrLf & ex.StackTrace, text)
        Dim log As String = File.ReadAllText(Path.Combine(Environment.CurrentDirectory, "GARBEVIKLOG.txt"))
        Assert.Contains("#Title: Ký hóa đơn" & vbCrLf & "#Message: Lỗi khi ký" & vbCrLf & detail & vbCrLf & "#StackTrace: " & ex.StackTrace, log)
    End Sub
End Class
