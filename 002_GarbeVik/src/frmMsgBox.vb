''' <summary>
''' Shows a custom message dialog whose size and buttons follow its public fields. The caller sets
''' Message, StyleMessage and DefaultCommand before the form loads. Load sizes the form to the text
''' and shows the icon and buttons for the style. Shown then picks the default button once the form
''' is visible, and each button click stores its DialogResult value in ResultMessage and closes the
''' form. Only the OK, YesNo and YesNoCancel styles show any button.
''' </summary>
Public Class frmMsgBox
    ''' <summary>
    ''' Split on vbCr into lines: the longest line sets the width and the line count sets the
    ''' height.
    ''' </summary>
    Public Message As String = ""
    ''' <summary>
    ''' Holds a DialogResult value as a number; it stays 0 unless one of the buttons closed the
    ''' form.
    ''' </summary>
    Public ResultMessage As Long
    Public StyleMessage As Long
    ''' <summary>
    ''' Compared against MessageBoxDefaultButton values; any other value falls back to Yes.
    ''' </summary>
    Public DefaultCommand As Long
    ''' <summary>
    ''' Each line past this count grows the form by 13 pixels.
    ''' </summary>
    Public maxLine As Integer = 4
    Private Sub frmMsgBox_Activated(ByVal sender As System.Object, _
                ByVal e As System.EventArgs) Handles Me.Activated
    End Sub

    ''' <summary>
    ''' Everything is hidden first, so only the icon and buttons for the chosen style end up
    ''' visible.
    ''' </summary>
    Private Sub frmMsgBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblMsg.Text = Message
        cmdOK.Visible = False
        cmdYes.Visible = False
        cmdNo.Visible = False
        cmdCancel.Visible = False
        Pic_info.Visible = False
        Pic_Question.Visible = False
        Dim sMsg() As String
        sMsg = Message.Split(vbCr)
        Dim MaxLeng As Long = 0
        Dim i As Long
        For i = 0 To sMsg.Length - 1
            If MaxLeng < sMsg(i).Length Then
                MaxLeng = sMsg(i).Length
            End If
        Next
        ' The designer widths are halved, then 6 pixels are added per character past 15, so a
        ' 25-character line on a 400-pixel form gives 200 + 60 = 260.
        Dim IncreaseWide As Long
        If MaxLeng <= 15 Then
            lblMsg.Width = lblMsg.Width - (lblMsg.Width / 2)
            Me.Width = Me.Width - (Me.Width / 2)
            Panel1.Width = Panel1.Width - (Panel1.Width / 2)
        Else
            IncreaseWide = (MaxLeng - 15) * 6
            lblMsg.Width = lblMsg.Width - (lblMsg.Width / 2) + IncreaseWide
            Me.Width = Me.Width - (Me.Width / 2) + IncreaseWide
            Panel1.Width = Panel1.Width - (Panel1.Width / 2) + IncreaseWide
        End If
        ' Two- and three-button rows need at least 220 and 320 pixels; only the form and panel are
        ' widened here, not the label.
        If StyleMessage = Windows.Forms.MessageBoxButtons.YesNo AndAlso Me.Width < 220 Then
            Me.Width = 220
            Panel1.Width = 220
        End If
        If StyleMessage = Windows.Forms.MessageBoxButtons.YesNoCancel AndAlso Me.Width < 320 Then
            Me.Width = 320
            Panel1.Width = 320
        End If
        ' Example: 6 lines with maxLine 4 add 26 pixels; the icons move down 13 to stay level with
        ' the text and the button panel moves the full 26 to stay below it.
        If sMsg.Length > maxLine Then
            Dim IncreaseHeight As Integer = (sMsg.Length - maxLine) * 13
            Me.Height = Me.Height + IncreaseHeight
            lblMsg.Height += IncreaseHeight
            Pic_info.Location = New System.Drawing.Point(Pic_info.Location.X, Pic_info.Location.Y + Math.Round(IncreaseHeight / 2))
            Pic_Question.Location = New System.Drawing.Point(Pic_Question.Location.X, Pic_Question.Location.Y + Math.Round(IncreaseHeight / 2))
            Panel1.Location = New System.Drawing.Point(Panel1.Location.X, Panel1.Location.Y + IncreaseHeight)
        End If


        If StyleMessage = Windows.Forms.MessageBoxButtons.OK Then
            Pic_info.Visible = True
            cmdOK.Visible = True
            cmdOK.Left = (Panel1.Width - cmdOK.Width) / 2
        ElseIf StyleMessage = Windows.Forms.MessageBoxButtons.YesNo Then
            Pic_Question.Visible = True
            cmdYes.Visible = True
            cmdNo.Visible = True
            ' Yes starts where a row of plain buttons would be centred in the panel, and each next
            ' button follows 7 pixels after the one before.
            cmdYes.Left = (Panel1.Width - cmdYes.Width * 2) / 2
            cmdNo.Left = cmdYes.Left + cmdYes.Width + 7
        ElseIf StyleMessage = Windows.Forms.MessageBoxButtons.YesNoCancel Then
            Pic_Question.Visible = True
            cmdYes.Visible = True
            cmdNo.Visible = True
            cmdCancel.Visible = True
            cmdYes.Left = (Panel1.Width - cmdYes.Width * 3) / 2
            cmdNo.Left = cmdYes.Left + cmdYes.Width + 7
            cmdCancel.Left = cmdNo.Left + cmdNo.Width + 7
        End If
        ' Centred on the primary screen's full bounds, after all size changes are done.
        Me.Left = (My.Computer.Screen.Bounds.Width - Me.Width) / 2
        Me.Top = (My.Computer.Screen.Bounds.Height - Me.Height) / 2
    End Sub
    Private Sub cmdYes_Click(ByVal sender As System.Object, _
                ByVal e As System.EventArgs) Handles cmdYes.Click
        ' The value stays on the form after Close, so the code that opened the dialog can read it.
        Me.ResultMessage = Windows.Forms.DialogResult.Yes
        Me.Close()
    End Sub

    Private Sub cmdNo_Click(ByVal sender As System.Object, _
                ByVal e As System.EventArgs) Handles cmdNo.Click
        Me.ResultMessage = Windows.Forms.DialogResult.No
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, _
                    ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.ResultMessage = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, _
                    ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.ResultMessage = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    ''' <summary>
    ''' AcceptButton makes Enter press the chosen button and Focus puts the keyboard on it; for the
    ''' OK style DefaultCommand is ignored.
    ''' </summary>
    Private Sub SetDefaultCommand()
        If Me.StyleMessage = Windows.Forms.MessageBoxButtons.OK Then
            Me.AcceptButton = cmdOK
            Me.cmdOK.Focus()
        ElseIf Me.StyleMessage = Windows.Forms.MessageBoxButtons.YesNo Then
            If Me.DefaultCommand = Windows.Forms.MessageBoxDefaultButton.Button1 Then
                Me.AcceptButton = cmdYes
                Me.cmdYes.Focus()
            ElseIf Me.DefaultCommand = Windows.Forms.MessageBoxDefaultButton.Button2 Then
                Me.AcceptButton = cmdNo
                Me.cmdNo.Focus()
            Else
                Me.AcceptButton = cmdYes
                Me.cmdYes.Focus()
            End If
        ElseIf Me.StyleMessage = Windows.Forms.MessageBoxButtons.YesNoCancel Then
            If Me.DefaultCommand = Windows.Forms.MessageBoxDefaultButton.Button1 Then
                Me.AcceptButton = cmdYes
                Me.cmdYes.Focus()
            ElseIf Me.DefaultCommand = Windows.Forms.MessageBoxDefaultButton.Button2 Then
                Me.AcceptButton = cmdNo
                Me.cmdNo.Focus()
            ElseIf Me.DefaultCommand = Windows.Forms.MessageBoxDefaultButton.Button3 Then
                Me.AcceptButton = cmdCancel
                Me.cmdCancel.Focus()
            Else
                Me.AcceptButton = cmdYes
                Me.cmdYes.Focus()
            End If
        End If
    End Sub


    Private Sub frmMsgBox_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Focus only takes effect on a visible control, so the default button is set here rather
        ' than in Load.
        SetDefaultCommand()
    End Sub
End Class
