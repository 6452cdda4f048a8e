<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdvancedOptions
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
        Me.AutoPreview = New System.Windows.Forms.CheckBox
        Me.Preview100 = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.PreviewSize = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Resize2Before = New System.Windows.Forms.CheckBox
        Me.MaximumWidthBefore = New System.Windows.Forms.TextBox
        Me.Resize3Before = New System.Windows.Forms.CheckBox
        Me.MaximumHeightBefore = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Resize2After = New System.Windows.Forms.CheckBox
        Me.MaximumWidthAfter = New System.Windows.Forms.TextBox
        Me.Resize3After = New System.Windows.Forms.CheckBox
        Me.MaximumHeightAfter = New System.Windows.Forms.TextBox
        Me.ThumbnailBox = New System.Windows.Forms.CheckBox
        Me.Option2Thumb = New System.Windows.Forms.CheckBox
        Me.MaximumWidthThumb = New System.Windows.Forms.TextBox
        Me.Option3Thumb = New System.Windows.Forms.CheckBox
        Me.MaximumHeightThumb = New System.Windows.Forms.TextBox
        Me.SmoothBox = New System.Windows.Forms.GroupBox
        Me.Smooth0 = New System.Windows.Forms.RadioButton
        Me.Smooth1 = New System.Windows.Forms.RadioButton
        Me.Smooth2 = New System.Windows.Forms.RadioButton
        Me.Smooth3 = New System.Windows.Forms.RadioButton
        Me.Smooth4 = New System.Windows.Forms.RadioButton
        Me.Label4 = New System.Windows.Forms.Label
        Me.JPEGQuality = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.MainDir = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.MainName = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.ThumbName = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.StartDirectory = New System.Windows.Forms.TextBox
        Me.WMLeft = New System.Windows.Forms.CheckBox
        Me.WMTextLeft = New System.Windows.Forms.TextBox
        Me.WMLeftButton = New System.Windows.Forms.Button
        Me.WMRight = New System.Windows.Forms.CheckBox
        Me.WMTextRight = New System.Windows.Forms.TextBox
        Me.WMRightButton = New System.Windows.Forms.Button
        Me.OKButton = New System.Windows.Forms.Button
        Me.SmoothBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'AutoPreview
        '
        Me.AutoPreview.AutoSize = True
        Me.AutoPreview.Location = New System.Drawing.Point(12, 12)
        Me.AutoPreview.Name = "AutoPreview"
        Me.AutoPreview.Size = New System.Drawing.Size(90, 17)
        Me.AutoPreview.TabIndex = 0
        Me.AutoPreview.Text = "Auto preview"
        '
        'Preview100
        '
        Me.Preview100.AutoSize = True
        Me.Preview100.Location = New System.Drawing.Point(120, 12)
        Me.Preview100.Name = "Preview100"
        Me.Preview100.Size = New System.Drawing.Size(130, 17)
        Me.Preview100.TabIndex = 1
        Me.Preview100.Text = "Square preview crop"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(260, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(70, 13)
        Me.Label1.Text = "Preview size"
        '
        'PreviewSize
        '
        Me.PreviewSize.Location = New System.Drawing.Point(350, 9)
        Me.PreviewSize.Name = "PreviewSize"
        Me.PreviewSize.Size = New System.Drawing.Size(60, 20)
        Me.PreviewSize.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 41)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 13)
        Me.Label2.Text = "Resize before"
        '
        'Resize2Before
        '
        Me.Resize2Before.AutoSize = True
        Me.Resize2Before.Location = New System.Drawing.Point(120, 40)
        Me.Resize2Before.Name = "Resize2Before"
        Me.Resize2Before.Size = New System.Drawing.Size(80, 17)
        Me.Resize2Before.TabIndex = 5
        Me.Resize2Before.Text = "Max width"
        '
        'MaximumWidthBefore
        '
        Me.MaximumWidthBefore.Location = New System.Drawing.Point(200, 37)
        Me.MaximumWidthBefore.Name = "MaximumWidthBefore"
        Me.MaximumWidthBefore.Size = New System.Drawing.Size(50, 20)
        Me.MaximumWidthBefore.TabIndex = 6
        '
        'Resize3Before
        '
        Me.Resize3Before.AutoSize = True
        Me.Resize3Before.Location = New System.Drawing.Point(270, 40)
        Me.Resize3Before.Name = "Resize3Before"
        Me.Resize3Before.Size = New System.Drawing.Size(80, 17)
        Me.Resize3Before.TabIndex = 7
        Me.Resize3Before.Text = "Max height"
        '
        'MaximumHeightBefore
        '
        Me.MaximumHeightBefore.Location = New System.Drawing.Point(350, 37)
        Me.MaximumHeightBefore.Name = "MaximumHeightBefore"
        Me.MaximumHeightBefore.Size = New System.Drawing.Size(60, 20)
        Me.MaximumHeightBefore.TabIndex = 8
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 67)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 13)
        Me.Label3.Text = "Resize on save"
        '
        'Resize2After
        '
        Me.Resize2After.AutoSize = True
        Me.Resize2After.Location = New System.Drawing.Point(120, 66)
        Me.Resize2After.Name = "Resize2After"
        Me.Resize2After.Size = New System.Drawing.Size(80, 17)
        Me.Resize2After.TabIndex = 10
        Me.Resize2After.Text = "Max width"
        '
        'MaximumWidthAfter
        '
        Me.MaximumWidthAfter.Location = New System.Drawing.Point(200, 63)
        Me.MaximumWidthAfter.Name = "MaximumWidthAfter"
        Me.MaximumWidthAfter.Size = New System.Drawing.Size(50, 20)
        Me.MaximumWidthAfter.TabIndex = 11
        '
        'Resize3After
        '
        Me.Resize3After.AutoSize = True
        Me.Resize3After.Location = New System.Drawing.Point(270, 66)
        Me.Resize3After.Name = "Resize3After"
        Me.Resize3After.Size = New System.Drawing.Size(80, 17)
        Me.Resize3After.TabIndex = 12
        Me.Resize3After.Text = "Max height"
        '
        'MaximumHeightAfter
        '
        Me.MaximumHeightAfter.Location = New System.Drawing.Point(350, 63)
        Me.MaximumHeightAfter.Name = "MaximumHeightAfter"
        Me.MaximumHeightAfter.Size = New System.Drawing.Size(60, 20)
        Me.MaximumHeightAfter.TabIndex = 13
        '
        'ThumbnailBox
        '
        Me.ThumbnailBox.AutoSize = True
        Me.ThumbnailBox.Location = New System.Drawing.Point(12, 92)
        Me.ThumbnailBox.Name = "ThumbnailBox"
        Me.ThumbnailBox.Size = New System.Drawing.Size(100, 17)
        Me.ThumbnailBox.TabIndex = 14
        Me.ThumbnailBox.Text = "Save thumbnail"
        '
        'Option2Thumb
        '
        Me.Option2Thumb.AutoSize = True
        Me.Option2Thumb.Location = New System.Drawing.Point(120, 92)
        Me.Option2Thumb.Name = "Option2Thumb"
        Me.Option2Thumb.Size = New System.Drawing.Size(80, 17)
        Me.Option2Thumb.TabIndex = 15
        Me.Option2Thumb.Text = "Max width"
        '
        'MaximumWidthThumb
        '
        Me.MaximumWidthThumb.Location = New System.Drawing.Point(200, 89)
        Me.MaximumWidthThumb.Name = "MaximumWidthThumb"
        Me.MaximumWidthThumb.Size = New System.Drawing.Size(50, 20)
        Me.MaximumWidthThumb.TabIndex = 16
        '
        'Option3Thumb
        '
        Me.Option3Thumb.AutoSize = True
        Me.Option3Thumb.Location = New System.Drawing.Point(270, 92)
        Me.Option3Thumb.Name = "Option3Thumb"
        Me.Option3Thumb.Size = New System.Drawing.Size(80, 17)
        Me.Option3Thumb.TabIndex = 17
        Me.Option3Thumb.Text = "Max height"
        '
        'MaximumHeightThumb
        '
        Me.MaximumHeightThumb.Location = New System.Drawing.Point(350, 89)
        Me.MaximumHeightThumb.Name = "MaximumHeightThumb"
        Me.MaximumHeightThumb.Size = New System.Drawing.Size(60, 20)
        Me.MaximumHeightThumb.TabIndex = 18
        '
        'SmoothBox
        '
        Me.SmoothBox.Controls.Add(Me.Smooth0)
        Me.SmoothBox.Controls.Add(Me.Smooth1)
        Me.SmoothBox.Controls.Add(Me.Smooth2)
        Me.SmoothBox.Controls.Add(Me.Smooth3)
        Me.SmoothBox.Controls.Add(Me.Smooth4)
        Me.SmoothBox.Location = New System.Drawing.Point(12, 115)
        Me.SmoothBox.Name = "SmoothBox"
        Me.SmoothBox.Size = New System.Drawing.Size(398, 42)
        Me.SmoothBox.Text = "Smoothing"
        '
        'Smooth0
        '
        Me.Smooth0.AutoSize = True
        Me.Smooth0.Location = New System.Drawing.Point(8, 17)
        Me.Smooth0.Name = "Smooth0"
        Me.Smooth0.Size = New System.Drawing.Size(55, 17)
        Me.Smooth0.TabIndex = 20
        Me.Smooth0.Text = "None"
        '
        'Smooth1
        '
        Me.Smooth1.AutoSize = True
        Me.Smooth1.Location = New System.Drawing.Point(70, 17)
        Me.Smooth1.Name = "Smooth1"
        Me.Smooth1.Size = New System.Drawing.Size(55, 17)
        Me.Smooth1.TabIndex = 21
        Me.Smooth1.Text = "Soft"
        '
        'Smooth2
        '
        Me.Smooth2.AutoSize = True
        Me.Smooth2.Location = New System.Drawing.Point(135, 17)
        Me.Smooth2.Name = "Smooth2"
        Me.Smooth2.Size = New System.Drawing.Size(65, 17)
        Me.Smooth2.TabIndex = 22
        Me.Smooth2.Text = "Normal"
        '
        'Smooth3
        '
        Me.Smooth3.AutoSize = True
        Me.Smooth3.Location = New System.Drawing.Point(210, 17)
        Me.Smooth3.Name = "Smooth3"
        Me.Smooth3.Size = New System.Drawing.Size(65, 17)
        Me.Smooth3.TabIndex = 23
        Me.Smooth3.Text = "Strong"
        '
        'Smooth4
        '
        Me.Smooth4.AutoSize = True
        Me.Smooth4.Location = New System.Drawing.Point(285, 17)
        Me.Smooth4.Name = "Smooth4"
        Me.Smooth4.Size = New System.Drawing.Size(90, 17)
        Me.Smooth4.TabIndex = 24
        Me.Smooth4.Text = "Simplified"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 169)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(230, 13)
        Me.Label4.Text = "JPEG compression (quality = 100 - value)"
        '
        'JPEGQuality
        '
        Me.JPEGQuality.Location = New System.Drawing.Point(350, 166)
        Me.JPEGQuality.Name = "JPEGQuality"
        Me.JPEGQuality.Size = New System.Drawing.Size(60, 20)
        Me.JPEGQuality.TabIndex = 26
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 195)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(90, 13)
        Me.Label5.Text = "Output folder"
        '
        'MainDir
        '
        Me.MainDir.Location = New System.Drawing.Point(120, 192)
        Me.MainDir.Name = "MainDir"
        Me.MainDir.Size = New System.Drawing.Size(290, 20)
        Me.MainDir.TabIndex = 28
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 221)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(90, 13)
        Me.Label6.Text = "File name"
        '
        'MainName
        '
        Me.MainName.Location = New System.Drawing.Point(120, 218)
        Me.MainName.Name = "MainName"
        Me.MainName.Size = New System.Drawing.Size(290, 20)
        Me.MainName.TabIndex = 30
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 247)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(90, 13)
        Me.Label7.Text = "Thumbnail name"
        '
        'ThumbName
        '
        Me.ThumbName.Location = New System.Drawing.Point(120, 244)
        Me.ThumbName.Name = "ThumbName"
        Me.ThumbName.Size = New System.Drawing.Size(290, 20)
        Me.ThumbName.TabIndex = 32
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 273)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(90, 13)
        Me.Label8.Text = "Start folder"
        '
        'StartDirectory
        '
        Me.StartDirectory.Location = New System.Drawing.Point(120, 270)
        Me.StartDirectory.Name = "StartDirectory"
        Me.StartDirectory.Size = New System.Drawing.Size(290, 20)
        Me.StartDirectory.TabIndex = 34
        '
        'WMLeft
        '
        Me.WMLeft.AutoSize = True
        Me.WMLeft.Location = New System.Drawing.Point(12, 298)
        Me.WMLeft.Name = "WMLeft"
        Me.WMLeft.Size = New System.Drawing.Size(100, 17)
        Me.WMLeft.TabIndex = 35
        Me.WMLeft.Text = "Left watermark"
        '
        'WMTextLeft
        '
        Me.WMTextLeft.Location = New System.Drawing.Point(120, 296)
        Me.WMTextLeft.Name = "WMTextLeft"
        Me.WMTextLeft.Size = New System.Drawing.Size(260, 20)
        Me.WMTextLeft.TabIndex = 36
        '
        'WMLeftButton
        '
        Me.WMLeftButton.Location = New System.Drawing.Point(385, 294)
        Me.WMLeftButton.Name = "WMLeftButton"
        Me.WMLeftButton.Size = New System.Drawing.Size(25, 23)
        Me.WMLeftButton.TabIndex = 37
        Me.WMLeftButton.Text = "..."
        '
        'WMRight
        '
        Me.WMRight.AutoSize = True
        Me.WMRight.Location = New System.Drawing.Point(12, 324)
        Me.WMRight.Name = "WMRight"
        Me.WMRight.Size = New System.Drawing.Size(105, 17)
        Me.WMRight.TabIndex = 38
        Me.WMRight.Text = "Right watermark"
        '
        'WMTextRight
        '
        Me.WMTextRight.Location = New System.Drawing.Point(120, 322)
        Me.WMTextRight.Name = "WMTextRight"
        Me.WMTextRight.Size = New System.Drawing.Size(260, 20)
        Me.WMTextRight.TabIndex = 39
        '
        'WMRightButton
        '
        Me.WMRightButton.Location = New System.Drawing.Point(385, 320)
        Me.WMRightButton.Name = "WMRightButton"
        Me.WMRightButton.Size = New System.Drawing.Size(25, 23)
        Me.WMRightButton.TabIndex = 40
        Me.WMRightButton.Text = "..."
        '
        'OKButton
        '
        Me.OKButton.Location = New System.Drawing.Point(335, 352)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(75, 23)
        Me.OKButton.TabIndex = 41
        Me.OKButton.Text = "OK"
        '
        'AdvancedOptions
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(422, 387)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.WMRightButton)
        Me.Controls.Add(Me.WMTextRight)
        Me.Controls.Add(Me.WMRight)
        Me.Controls.Add(Me.WMLeftButton)
        Me.Controls.Add(Me.WMTextLeft)
        Me.Controls.Add(Me.WMLeft)
        Me.Controls.Add(Me.StartDirectory)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.ThumbName)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.MainName)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.MainDir)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.JPEGQuality)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.SmoothBox)
        Me.Controls.Add(Me.MaximumHeightThumb)
        Me.Controls.Add(Me.Option3Thumb)
        Me.Controls.Add(Me.MaximumWidthThumb)
        Me.Controls.Add(Me.Option2Thumb)
        Me.Controls.Add(Me.ThumbnailBox)
        Me.Controls.Add(Me.MaximumHeightAfter)
        Me.Controls.Add(Me.Resize3After)
        Me.Controls.Add(Me.MaximumWidthAfter)
        Me.Controls.Add(Me.Resize2After)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.MaximumHeightBefore)
        Me.Controls.Add(Me.Resize3Before)
        Me.Controls.Add(Me.MaximumWidthBefore)
        Me.Controls.Add(Me.Resize2Before)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.PreviewSize)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Preview100)
        Me.Controls.Add(Me.AutoPreview)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AdvancedOptions"
        Me.ShowInTaskbar = False
        Me.Text = "More options"
        Me.SmoothBox.ResumeLayout(False)
        Me.SmoothBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents AutoPreview As System.Windows.Forms.CheckBox
    Friend WithEvents Preview100 As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PreviewSize As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Resize2Before As System.Windows.Forms.CheckBox
    Friend WithEvents MaximumWidthBefore As System.Windows.Forms.TextBox
    Friend WithEvents Resize3Before As System.Windows.Forms.CheckBox
    Friend WithEvents MaximumHeightBefore As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Resize2After As System.Windows.Forms.CheckBox
    Friend WithEvents MaximumWidthAfter As System.Windows.Forms.TextBox
    Friend WithEvents Resize3After As System.Windows.Forms.CheckBox
    Friend WithEvents MaximumHeightAfter As System.Windows.Forms.TextBox
    Friend WithEvents ThumbnailBox As System.Windows.Forms.CheckBox
    Friend WithEvents Option2Thumb As System.Windows.Forms.CheckBox
    Friend WithEvents MaximumWidthThumb As System.Windows.Forms.TextBox
    Friend WithEvents Option3Thumb As System.Windows.Forms.CheckBox
    Friend WithEvents MaximumHeightThumb As System.Windows.Forms.TextBox
    Friend WithEvents SmoothBox As System.Windows.Forms.GroupBox
    Friend WithEvents Smooth0 As System.Windows.Forms.RadioButton
    Friend WithEvents Smooth1 As System.Windows.Forms.RadioButton
    Friend WithEvents Smooth2 As System.Windows.Forms.RadioButton
    Friend WithEvents Smooth3 As System.Windows.Forms.RadioButton
    Friend WithEvents Smooth4 As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents JPEGQuality As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents MainDir As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents MainName As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ThumbName As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents StartDirectory As System.Windows.Forms.TextBox
    Friend WithEvents WMLeft As System.Windows.Forms.CheckBox
    Friend WithEvents WMTextLeft As System.Windows.Forms.TextBox
    Friend WithEvents WMLeftButton As System.Windows.Forms.Button
    Friend WithEvents WMRight As System.Windows.Forms.CheckBox
    Friend WithEvents WMTextRight As System.Windows.Forms.TextBox
    Friend WithEvents WMRightButton As System.Windows.Forms.Button
    Friend WithEvents OKButton As System.Windows.Forms.Button
End Class
