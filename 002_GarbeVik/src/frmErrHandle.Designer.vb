<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmErrHandle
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmErrHandle))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtErrorDescription = New System.Windows.Forms.TextBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdDong = New System.Windows.Forms.Button
        Me.cmdGuiLoi = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtErrorDescription)
        Me.GroupBox1.ForeColor = System.Drawing.Color.MediumBlue
        Me.GroupBox1.Location = New System.Drawing.Point(4, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(529, 229)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Thông tin mô tả lỗi"
        '
        'txtErrorDescription
        '
        Me.txtErrorDescription.BackColor = System.Drawing.SystemColors.Window
        Me.txtErrorDescription.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtErrorDescription.ForeColor = System.Drawing.Color.Black
        Me.txtErrorDescription.Location = New System.Drawing.Point(6, 15)
        Me.txtErrorDescription.Multiline = True
        Me.txtErrorDescription.Name = "txtErrorDescription"
        Me.txtErrorDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtErrorDescription.Size = New System.Drawing.Size(516, 208)
        Me.txtErrorDescription.TabIndex = 1
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.ForeColor = System.Drawing.Color.MediumBlue
        Me.GroupBox2.Location = New System.Drawing.Point(4, 232)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(529, 89)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Hỗ trợ kỹ thuật"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(6, 62)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(256, 13)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "3. Đà Nẵng: Tel: 0000.0000005, Fax: 0000.0000006"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.AutoEllipsis = True
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(255, 40)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(272, 13)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "5. Bình Dương: Tel : 0000.0000009, Fax: 0000.0000010"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(255, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(258, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "4. Đồng Nai    : Tel: 0000.0000007, Fax: 0000.0000008"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(6, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(239, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "2. TPHCM: Tel: 0000.0000003, Fax: 0000.0000004"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(6, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(240, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "1. Hà Nội  : Tel: 0000.0000001, Fax: 0000.0000002"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdDong
        '
        Me.cmdDong.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdDong.Location = New System.Drawing.Point(448, 326)
        Me.cmdDong.Name = "cmdDong"
        Me.cmdDong.Size = New System.Drawing.Size(85, 25)
        Me.cmdDong.TabIndex = 4
        Me.cmdDong.Text = "Đó&ng"
        Me.cmdDong.UseVisualStyleBackColor = True
        '
        'cmdGuiLoi
        '
        Me.cmdGuiLoi.Location = New System.Drawing.Point(306, 326)
        Me.cmdGuiLoi.Name = "cmdGuiLoi"
        Me.cmdGuiLoi.Size = New System.Drawing.Size(139, 25)
        Me.cmdGuiLoi.TabIndex = 5
        Me.cmdGuiLoi.Text = "&Gửi lỗi tới nhà cung cấp"
        Me.cmdGuiLoi.UseVisualStyleBackColor = True
        '
        'frmErrHandle
        '
        Me.AcceptButton = Me.cmdDong
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdDong
        Me.ClientSize = New System.Drawing.Size(537, 356)
        Me.Controls.Add(Me.cmdGuiLoi)
        Me.Controls.Add(Me.cmdDong)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmErrHandle"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Có lỗi khi thao tác"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtErrorDescription As System.Windows.Forms.TextBox
    Friend WithEvents cmdDong As System.Windows.Forms.Button
    Friend WithEvents cmdGuiLoi As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
End Class
