<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Watermarks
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
        Me.Preview2 = New System.Windows.Forms.PictureBox
        Me.Preview1 = New System.Windows.Forms.PictureBox
        Me.Preview3 = New System.Windows.Forms.PictureBox
        Me.Preview5 = New System.Windows.Forms.PictureBox
        Me.Preview4 = New System.Windows.Forms.PictureBox
        Me.Preview6 = New System.Windows.Forms.PictureBox
        Me.Preview7 = New System.Windows.Forms.PictureBox
        Me.Preview8 = New System.Windows.Forms.PictureBox
        Me.Preview9 = New System.Windows.Forms.PictureBox
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog
        Me.FontDialog1 = New System.Windows.Forms.FontDialog
        Me.Foreground2 = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.FontBtn = New System.Windows.Forms.Button
        Me.WatermarkText = New System.Windows.Forms.TextBox
        Me.CheckBitmap = New System.Windows.Forms.CheckBox
        Me.SelectBmp = New System.Windows.Forms.Button
        Me.TextCheck = New System.Windows.Forms.CheckBox
        Me.WatermarkBitmap = New System.Windows.Forms.TextBox
        Me.OpenWatermarkFile = New System.Windows.Forms.OpenFileDialog
        CType(Me.Preview2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Preview1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Preview3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Preview5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Preview4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Preview6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Preview7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Preview8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Preview9, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Preview2
        '
        Me.Preview2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Preview2.Image = My.Resources.Resources.PreviewLeft
        Me.Preview2.InitialImage = My.Resources.Resources.autohdr
        Me.Preview2.Location = New System.Drawing.Point(138, 12)
        Me.Preview2.Name = "Preview2"
        Me.Preview2.Size = New System.Drawing.Size(120, 45)
        Me.Preview2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Preview2.TabIndex = 13
        Me.Preview2.TabStop = False
        '
        'Preview1
        '
        Me.Preview1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Preview1.Image = My.Resources.Resources.PreviewLeft
        Me.Preview1.InitialImage = My.Resources.Resources.autohdr
        Me.Preview1.Location = New System.Drawing.Point(12, 12)
        Me.Preview1.Name = "Preview1"
        Me.Preview1.Size = New System.Drawing.Size(120, 45)
        Me.Preview1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Preview1.TabIndex = 12
        Me.Preview1.TabStop = False
        '
        'Preview3
        '
        Me.Preview3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Preview3.Image = My.Resources.Resources.PreviewLeft
        Me.Preview3.InitialImage = My.Resources.Resources.autohdr
        Me.Preview3.Location = New System.Drawing.Point(264, 12)
        Me.Preview3.Name = "Preview3"
        Me.Preview3.Size = New System.Drawing.Size(120, 45)
        Me.Preview3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Preview3.TabIndex = 14
        Me.Preview3.TabStop = False
        '
        'Preview5
        '
        Me.Preview5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Preview5.Image = My.Resources.Resources.PreviewLeft
        Me.Preview5.InitialImage = My.Resources.Resources.autohdr
        Me.Preview5.Location = New System.Drawing.Point(138, 63)
        Me.Preview5.Name = "Preview5"
        Me.Preview5.Size = New System.Drawing.Size(120, 45)
        Me.Preview5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Preview5.TabIndex = 15
        Me.Preview5.TabStop = False
        '
        'Preview4
        '
        Me.Preview4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Preview4.Image = My.Resources.Resources.PreviewLeft
        Me.Preview4.InitialImage = My.Resources.Resources.autohdr
        Me.Preview4.Location = New System.Drawing.Point(12, 63)
        Me.Preview4.Name = "Preview4"
        Me.Preview4.Size = New System.Drawing.Size(120, 45)
        Me.Preview4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Preview4.TabIndex = 16
        Me.Preview4.TabStop = False
        '
        'Preview6
        '
        Me.Preview6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Preview6.Image = My.Resources.Resources.PreviewLeft
        Me.Preview6.InitialImage = My.Resources.Resources.autohdr
        Me.Preview6.Location = New System.Drawing.Point(264, 63)
        Me.Preview6.Name = "Preview6"
        Me.Preview6.Size = New System.Drawing.Size(120, 45)
        Me.Preview6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Preview6.TabIndex = 17
        Me.Preview6.TabStop = False
        '
        'Preview7
        '
        Me.Preview7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Preview7.Image = My.Resources.Resources.PreviewLeft
        Me.Preview7.InitialImage = My.Resources.Resources.autohdr
        Me.Preview7.Location = New System.Drawing.Point(12, 114)
        Me.Preview7.Name = "Preview7"
        Me.Preview7.Size = New System.Drawing.Size(120, 45)
        Me.Preview7.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Preview7.TabIndex = 18
        Me.Preview7.TabStop = False
        '
        'Preview8
        '
        Me.Preview8.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Preview8.Image = My.Resources.Resources.PreviewLeft
        Me.Preview8.InitialImage = My.Resources.Resources.autohdr
        Me.Preview8.Location = New System.Drawing.Point(138, 114)
        Me.Preview8.Name = "Preview8"
        Me.Preview8.Size = New System.Drawing.Size(120, 45)
        Me.Preview8.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Preview8.TabIndex = 19
        Me.Preview8.TabStop = False
        '
        'Preview9
        '
        Me.Preview9.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Preview9.Image = My.Resources.Resources.PreviewLeft
        Me.Preview9.InitialImage = My.Resources.Resources.autohdr
        Me.Preview9.Location = New System.Drawing.Point(264, 114)
        Me.Preview9.Name = "Preview9"
        Me.Preview9.Size = New System.Drawing.Size(120, 45)
        Me.Preview9.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Preview9.TabIndex = 20
        Me.Preview9.TabStop = False
        '
        'Foreground2
        '
        Me.Foreground2.BackColor = System.Drawing.Color.DarkSlateBlue
        Me.Foreground2.Location = New System.Drawing.Point(93, 165)
        Me.Foreground2.Name = "Foreground2"
        Me.Foreground2.Size = New System.Drawing.Size(39, 23)
        Me.Foreground2.TabIndex = 26
        Me.Foreground2.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 170)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 13)
        Me.Label1.TabIndex = 28
        Me.Label1.Text = "Foreground"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(138, 170)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(28, 13)
        Me.Label3.TabIndex = 30
        Me.Label3.Text = "Font"
        '
        'FontBtn
        '
        Me.FontBtn.BackColor = System.Drawing.SystemColors.Control
        Me.FontBtn.Location = New System.Drawing.Point(172, 165)
        Me.FontBtn.Name = "FontBtn"
        Me.FontBtn.Size = New System.Drawing.Size(212, 23)
        Me.FontBtn.TabIndex = 31
        Me.FontBtn.Text = "10pt Tahoma"
        Me.FontBtn.UseVisualStyleBackColor = False
        '
        'WatermarkText
        '
        Me.WatermarkText.Location = New System.Drawing.Point(65, 192)
        Me.WatermarkText.Name = "WatermarkText"
        Me.WatermarkText.Size = New System.Drawing.Size(193, 20)
        Me.WatermarkText.TabIndex = 33
        '
        'CheckBitmap
        '
        Me.CheckBitmap.AutoSize = True
        Me.CheckBitmap.Location = New System.Drawing.Point(264, 192)
        Me.CheckBitmap.Name = "CheckBitmap"
        Me.CheckBitmap.Size = New System.Drawing.Size(96, 17)
        Me.CheckBitmap.TabIndex = 35
        Me.CheckBitmap.Text = "Custom Bitmap"
        Me.CheckBitmap.UseVisualStyleBackColor = True
        '
        'SelectBmp
        '
        Me.SelectBmp.Location = New System.Drawing.Point(359, 188)
        Me.SelectBmp.Name = "SelectBmp"
        Me.SelectBmp.Size = New System.Drawing.Size(25, 23)
        Me.SelectBmp.TabIndex = 36
        Me.SelectBmp.Text = "..."
        Me.SelectBmp.UseVisualStyleBackColor = True
        '
        'TextCheck
        '
        Me.TextCheck.AutoSize = True
        Me.TextCheck.Location = New System.Drawing.Point(12, 192)
        Me.TextCheck.Name = "TextCheck"
        Me.TextCheck.Size = New System.Drawing.Size(47, 17)
        Me.TextCheck.TabIndex = 34
        Me.TextCheck.Text = "Text"
        Me.TextCheck.UseVisualStyleBackColor = True
        '
        'WatermarkBitmap
        '
        Me.WatermarkBitmap.Location = New System.Drawing.Point(172, 127)
        Me.WatermarkBitmap.Name = "WatermarkBitmap"
        Me.WatermarkBitmap.Size = New System.Drawing.Size(193, 20)
        Me.WatermarkBitmap.TabIndex = 37
        Me.WatermarkBitmap.Visible = False
        '
        'OpenWatermarkFile
        '
        Me.OpenWatermarkFile.FileName = "OpenFileDialog1"
        '
        'Watermarks
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(394, 219)
        Me.Controls.Add(Me.WatermarkBitmap)
        Me.Controls.Add(Me.SelectBmp)
        Me.Controls.Add(Me.CheckBitmap)
        Me.Controls.Add(Me.TextCheck)
        Me.Controls.Add(Me.WatermarkText)
        Me.Controls.Add(Me.FontBtn)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Foreground2)
        Me.Controls.Add(Me.Preview9)
        Me.Controls.Add(Me.Preview8)
        Me.Controls.Add(Me.Preview7)
        Me.Controls.Add(Me.Preview6)
        Me.Controls.Add(Me.Preview4)
        Me.Controls.Add(Me.Preview5)
        Me.Controls.Add(Me.Preview3)
        Me.Controls.Add(Me.Preview2)
        Me.Controls.Add(Me.Preview1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Watermarks"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Watermarks"
        CType(Me.Preview2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Preview1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Preview3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Preview5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Preview4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Preview6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Preview7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Preview8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Preview9, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Preview1 As System.Windows.Forms.PictureBox
    Friend WithEvents Preview2 As System.Windows.Forms.PictureBox
    Friend WithEvents Preview3 As System.Windows.Forms.PictureBox
    Friend WithEvents Preview5 As System.Windows.Forms.PictureBox
    Friend WithEvents Preview4 As System.Windows.Forms.PictureBox
    Friend WithEvents Preview6 As System.Windows.Forms.PictureBox
    Friend WithEvents Preview7 As System.Windows.Forms.PictureBox
    Friend WithEvents Preview8 As System.Windows.Forms.PictureBox
    Friend WithEvents Preview9 As System.Windows.Forms.PictureBox
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog
    Friend WithEvents Foreground2 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents FontBtn As System.Windows.Forms.Button
    Friend WithEvents WatermarkText As System.Windows.Forms.TextBox
    Friend WithEvents CheckBitmap As System.Windows.Forms.CheckBox
    Friend WithEvents SelectBmp As System.Windows.Forms.Button
    Friend WithEvents TextCheck As System.Windows.Forms.CheckBox
    Friend WithEvents WatermarkBitmap As System.Windows.Forms.TextBox
    Friend WithEvents OpenWatermarkFile As System.Windows.Forms.OpenFileDialog
End Class
