<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMsgBox
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMsgBox))
        Me.cmdNo = New System.Windows.Forms.Button
        Me.cmdYes = New System.Windows.Forms.Button
        Me.lblMsg = New System.Windows.Forms.Label
        Me.Pic_Question = New System.Windows.Forms.PictureBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.Pic_info = New System.Windows.Forms.PictureBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        CType(Me.Pic_Question, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Pic_info, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdNo
        '
        Me.cmdNo.Image = CType(resources.GetObject("cmdNo.Image"), System.Drawing.Image)
        Me.cmdNo.Location = New System.Drawing.Point(189, 3)
        Me.cmdNo.Name = "cmdNo"
        Me.cmdNo.Size = New System.Drawing.Size(85, 25)
        Me.cmdNo.TabIndex = 5
        Me.cmdNo.Text = "&No"
        Me.cmdNo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdNo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdNo.UseVisualStyleBackColor = True
        '
        'cmdYes
        '
        Me.cmdYes.Image = CType(resources.GetObject("cmdYes.Image"), System.Drawing.Image)
        Me.cmdYes.Location = New System.Drawing.Point(278, 3)
        Me.cmdYes.Name = "cmdYes"
        Me.cmdYes.Size = New System.Drawing.Size(85, 25)
        Me.cmdYes.TabIndex = 6
        Me.cmdYes.Text = "&Yes"
        Me.cmdYes.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdYes.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdYes.UseVisualStyleBackColor = True
        '
        'lblMsg
        '
        Me.lblMsg.Location = New System.Drawing.Point(55, 2)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(300, 57)
        Me.lblMsg.TabIndex = 7
        Me.lblMsg.Text = "Phần mềm VELNONEX gửi toàn bộ thông tin tờ khai và các chứng từ khác đến Chi cục Hải q" & _
            "uan, hệ thống xử lý dữ liệu hải quan tự động tiếp nhận" & Global.Microsoft.VisualBasic.vbCrLf
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Pic_Question
        '
        Me.Pic_Question.Image = CType(resources.GetObject("Pic_Question.Image"), System.Drawing.Image)
        Me.Pic_Question.Location = New System.Drawing.Point(8, 26)
        Me.Pic_Question.Name = "Pic_Question"
        Me.Pic_Question.Size = New System.Drawing.Size(37, 36)
        Me.Pic_Question.TabIndex = 8
        Me.Pic_Question.TabStop = False
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.Location = New System.Drawing.Point(99, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(85, 25)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Pic_info
        '
        Me.Pic_info.Image = CType(resources.GetObject("Pic_info.Image"), System.Drawing.Image)
        Me.Pic_info.Location = New System.Drawing.Point(7, 26)
        Me.Pic_info.Name = "Pic_info"
        Me.Pic_info.Size = New System.Drawing.Size(37, 33)
        Me.Pic_info.TabIndex = 10
        Me.Pic_info.TabStop = False
        '
        'cmdOK
        '
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.Location = New System.Drawing.Point(10, 3)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(85, 25)
        Me.cmdOK.TabIndex = 11
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cmdYes)
        Me.Panel1.Controls.Add(Me.cmdOK)
        Me.Panel1.Controls.Add(Me.cmdCancel)
        Me.Panel1.Controls.Add(Me.cmdNo)
        Me.Panel1.Location = New System.Drawing.Point(-2, 60)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(363, 32)
        Me.Panel1.TabIndex = 15
        '
        'frmMsgBox
        '
        Me.AcceptButton = Me.cmdYes
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(306, 94)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Pic_info)
        Me.Controls.Add(Me.Pic_Question)
        Me.Controls.Add(Me.lblMsg)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmMsgBox"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " Thông báo"
        CType(Me.Pic_Question, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Pic_info, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdNo As System.Windows.Forms.Button
    Friend WithEvents cmdYes As System.Windows.Forms.Button
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents Pic_Question As System.Windows.Forms.PictureBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents Pic_info As System.Windows.Forms.PictureBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel

End Class
