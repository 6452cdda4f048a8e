Partial Class Form1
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ImageNumber = New System.Windows.Forms.ToolStripStatusLabel()
        Me.AllProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.OneProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.ProgressLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.IntroBox = New System.Windows.Forms.RichTextBox()
        Me.ContrastLbl = New System.Windows.Forms.Label()
        Me.SatLbl = New System.Windows.Forms.Label()
        Me.GifOption = New System.Windows.Forms.RadioButton()
        Me.TiffOption = New System.Windows.Forms.RadioButton()
        Me.PngOption = New System.Windows.Forms.RadioButton()
        Me.JpegOption = New System.Windows.Forms.RadioButton()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.Tiff48Lbl = New System.Windows.Forms.Label()
        Me.DetailLbl = New System.Windows.Forms.Label()
        Me.UserContrast = New System.Windows.Forms.NumericUpDown()
        Me.UserSaturation = New System.Windows.Forms.NumericUpDown()
        Me.UserDetail = New System.Windows.Forms.NumericUpDown()
        Me.FileNameLbl = New System.Windows.Forms.Label()
        Me.PresetBox = New System.Windows.Forms.ComboBox()
        Me.UserShadow = New System.Windows.Forms.NumericUpDown()
        Me.ShadowLbl = New System.Windows.Forms.Label()
        Me.UserHighlight = New System.Windows.Forms.NumericUpDown()
        Me.HighlightLbl = New System.Windows.Forms.Label()
        Me.PresetIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.UserNoise = New System.Windows.Forms.NumericUpDown()
        Me.NoiseLbl = New System.Windows.Forms.Label()
        Me.UserSharpen = New System.Windows.Forms.NumericUpDown()
        Me.SharpenLbl = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ISOLbl = New System.Windows.Forms.Label()
        Me.ApertureLbl = New System.Windows.Forms.Label()
        Me.ShutterLbl = New System.Windows.Forms.Label()
        Me.CompensationLbl = New System.Windows.Forms.Label()
        Me.ThumbButton = New System.Windows.Forms.Button()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.InfoButton = New System.Windows.Forms.Button()
        Me.ZoomButton = New System.Windows.Forms.Button()
        Me.Debug1 = New System.Windows.Forms.PictureBox()
        Me.OriginalHistogram = New System.Windows.Forms.PictureBox()
        Me.UpButton = New System.Windows.Forms.Button()
        Me.NewHistogram = New System.Windows.Forms.PictureBox()
        Me.DownButton = New System.Windows.Forms.Button()
        Me.OriginalBox = New System.Windows.Forms.PictureBox()
        Me.CurrentPreset = New System.Windows.Forms.PictureBox()
        Me.PictureBox7 = New System.Windows.Forms.PictureBox()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.HDRIButton = New System.Windows.Forms.Button()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PreviewButton = New System.Windows.Forms.Button()
        Me.OpenButton = New System.Windows.Forms.Button()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.SettingsButton = New System.Windows.Forms.Button()
        Me.ProcessButton = New System.Windows.Forms.Button()
        Me.SavePreset3 = New System.Windows.Forms.Button()
        Me.CanvasArea = New System.Windows.Forms.PictureBox()
        Me.SavePreset1 = New System.Windows.Forms.Button()
        Me.SavePreset2 = New System.Windows.Forms.Button()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.Panel9.SuspendLayout()
        CType(Me.UserContrast, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UserSaturation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UserDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UserShadow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UserHighlight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UserNoise, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UserSharpen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Debug1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OriginalHistogram, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NewHistogram, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OriginalBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrentPreset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CanvasArea, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(103, 48)
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(102, 22)
        Me.CopyToolStripMenuItem.Text = "Copy"
        '
        'PasteToolStripMenuItem
        '
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        Me.PasteToolStripMenuItem.Size = New System.Drawing.Size(102, 22)
        Me.PasteToolStripMenuItem.Text = "Paste"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        Me.OpenFileDialog1.Multiselect = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImageNumber, Me.AllProgress, Me.OneProgress, Me.ProgressLabel})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 551)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(784, 22)
        Me.StatusStrip1.TabIndex = 31
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ImageNumber
        '
        Me.ImageNumber.Name = "ImageNumber"
        Me.ImageNumber.Size = New System.Drawing.Size(64, 17)
        Me.ImageNumber.Text = "No Images"
        '
        'AllProgress
        '
        Me.AllProgress.Name = "AllProgress"
        Me.AllProgress.Size = New System.Drawing.Size(100, 16)
        Me.AllProgress.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'OneProgress
        '
        Me.OneProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.OneProgress.Name = "OneProgress"
        Me.OneProgress.Size = New System.Drawing.Size(100, 16)
        Me.OneProgress.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'ProgressLabel
        '
        Me.ProgressLabel.Name = "ProgressLabel"
        Me.ProgressLabel.Size = New System.Drawing.Size(358, 17)
        Me.ProgressLabel.Text = "Welcome to AutoHDR.  Drag an image into the canvas area to start"
        '
        'IntroBox
        '
        Me.IntroBox.ContextMenuStrip = Me.ContextMenuStrip1
        Me.IntroBox.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.IntroBox.Location = New System.Drawing.Point(229, 50)
        Me.IntroBox.Name = "IntroBox"
        Me.IntroBox.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.IntroBox.Size = New System.Drawing.Size(532, 472)
        Me.IntroBox.TabIndex = 47
        Me.IntroBox.Text = resources.GetString("IntroBox.Text")
        '
        'ContrastLbl
        '
        Me.ContrastLbl.AutoSize = True
        Me.ContrastLbl.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ContrastLbl.Location = New System.Drawing.Point(29, 233)
        Me.ContrastLbl.Name = "ContrastLbl"
        Me.ContrastLbl.Size = New System.Drawing.Size(53, 16)
        Me.ContrastLbl.TabIndex = 51
        Me.ContrastLbl.Text = "Contrast"
        '
        'SatLbl
        '
        Me.SatLbl.AutoSize = True
        Me.SatLbl.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SatLbl.Location = New System.Drawing.Point(29, 254)
        Me.SatLbl.Name = "SatLbl"
        Me.SatLbl.Size = New System.Drawing.Size(40, 16)
        Me.SatLbl.TabIndex = 52
        Me.SatLbl.Text = "Colour"
        '
        'GifOption
        '
        Me.GifOption.AutoSize = True
        Me.GifOption.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.GifOption.Enabled = False
        Me.GifOption.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GifOption.Location = New System.Drawing.Point(5, 27)
        Me.GifOption.Name = "GifOption"
        Me.GifOption.Size = New System.Drawing.Size(43, 20)
        Me.GifOption.TabIndex = 16
        Me.GifOption.TabStop = True
        Me.GifOption.Text = "GIF"
        Me.GifOption.UseVisualStyleBackColor = True
        '
        'TiffOption
        '
        Me.TiffOption.AutoSize = True
        Me.TiffOption.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.TiffOption.Enabled = False
        Me.TiffOption.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TiffOption.Location = New System.Drawing.Point(51, 27)
        Me.TiffOption.Name = "TiffOption"
        Me.TiffOption.Size = New System.Drawing.Size(48, 20)
        Me.TiffOption.TabIndex = 14
        Me.TiffOption.TabStop = True
        Me.TiffOption.Text = "TIFF"
        Me.TiffOption.UseVisualStyleBackColor = True
        '
        'PngOption
        '
        Me.PngOption.AutoSize = True
        Me.PngOption.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.PngOption.Enabled = False
        Me.PngOption.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PngOption.Location = New System.Drawing.Point(53, 1)
        Me.PngOption.Name = "PngOption"
        Me.PngOption.Size = New System.Drawing.Size(46, 20)
        Me.PngOption.TabIndex = 15
        Me.PngOption.TabStop = True
        Me.PngOption.Text = "PNG"
        Me.PngOption.UseVisualStyleBackColor = True
        '
        'JpegOption
        '
        Me.JpegOption.AutoSize = True
        Me.JpegOption.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.JpegOption.Enabled = False
        Me.JpegOption.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.JpegOption.Location = New System.Drawing.Point(4, 1)
        Me.JpegOption.Name = "JpegOption"
        Me.JpegOption.Size = New System.Drawing.Size(44, 20)
        Me.JpegOption.TabIndex = 11
        Me.JpegOption.TabStop = True
        Me.JpegOption.Text = "JPG"
        Me.JpegOption.UseVisualStyleBackColor = True
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.Tiff48Lbl)
        Me.Panel9.Controls.Add(Me.GifOption)
        Me.Panel9.Controls.Add(Me.JpegOption)
        Me.Panel9.Controls.Add(Me.TiffOption)
        Me.Panel9.Controls.Add(Me.PngOption)
        Me.Panel9.Location = New System.Drawing.Point(12, 104)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(104, 53)
        Me.Panel9.TabIndex = 71
        '
        'Tiff48Lbl
        '
        Me.Tiff48Lbl.AutoSize = True
        Me.Tiff48Lbl.Font = New System.Drawing.Font("Trebuchet MS", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Tiff48Lbl.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Tiff48Lbl.Location = New System.Drawing.Point(54, 41)
        Me.Tiff48Lbl.Name = "Tiff48Lbl"
        Me.Tiff48Lbl.Size = New System.Drawing.Size(27, 13)
        Me.Tiff48Lbl.TabIndex = 88
        Me.Tiff48Lbl.Text = "48-bit"
        '
        'DetailLbl
        '
        Me.DetailLbl.AutoSize = True
        Me.DetailLbl.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DetailLbl.Location = New System.Drawing.Point(29, 210)
        Me.DetailLbl.Name = "DetailLbl"
        Me.DetailLbl.Size = New System.Drawing.Size(37, 16)
        Me.DetailLbl.TabIndex = 72
        Me.DetailLbl.Text = "Detail"
        '
        'UserContrast
        '
        Me.UserContrast.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserContrast.Location = New System.Drawing.Point(85, 230)
        Me.UserContrast.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.UserContrast.Name = "UserContrast"
        Me.UserContrast.Size = New System.Drawing.Size(34, 20)
        Me.UserContrast.TabIndex = 75
        Me.UserContrast.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.UserContrast.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'UserSaturation
        '
        Me.UserSaturation.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserSaturation.Location = New System.Drawing.Point(85, 252)
        Me.UserSaturation.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.UserSaturation.Name = "UserSaturation"
        Me.UserSaturation.Size = New System.Drawing.Size(34, 20)
        Me.UserSaturation.TabIndex = 76
        Me.UserSaturation.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.UserSaturation.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'UserDetail
        '
        Me.UserDetail.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserDetail.Location = New System.Drawing.Point(85, 208)
        Me.UserDetail.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.UserDetail.Name = "UserDetail"
        Me.UserDetail.Size = New System.Drawing.Size(34, 20)
        Me.UserDetail.TabIndex = 78
        Me.UserDetail.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.UserDetail.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'FileNameLbl
        '
        Me.FileNameLbl.AutoSize = True
        Me.FileNameLbl.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FileNameLbl.Location = New System.Drawing.Point(122, 15)
        Me.FileNameLbl.Name = "FileNameLbl"
        Me.FileNameLbl.Size = New System.Drawing.Size(475, 16)
        Me.FileNameLbl.TabIndex = 82
        Me.FileNameLbl.Text = "No Image Loaded - Click the button to open one or drag/drop one into the canvas a" & _
    "rea below"
        '
        'PresetBox
        '
        Me.PresetBox.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PresetBox.FormattingEnabled = True
        Me.PresetBox.ItemHeight = 16
        Me.PresetBox.Items.AddRange(New Object() {"Default", "---", "Sharp", "Very Sharp", "---", "Architecture", "Landscape", "Macro", "People", "Transport", "Wildlife", "---", "Artistic", "Black&White", "Bold", "Detailed", "Natural", "Tinted", "---", "User Preset 1", "User Preset 2", "User Preset 3", "---", "Custom"})
        Me.PresetBox.Location = New System.Drawing.Point(27, 178)
        Me.PresetBox.Name = "PresetBox"
        Me.PresetBox.Size = New System.Drawing.Size(92, 24)
        Me.PresetBox.TabIndex = 85
        Me.PresetBox.Text = "Default"
        '
        'UserShadow
        '
        Me.UserShadow.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserShadow.Location = New System.Drawing.Point(85, 296)
        Me.UserShadow.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.UserShadow.Name = "UserShadow"
        Me.UserShadow.Size = New System.Drawing.Size(34, 20)
        Me.UserShadow.TabIndex = 91
        Me.UserShadow.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.UserShadow.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'ShadowLbl
        '
        Me.ShadowLbl.AutoSize = True
        Me.ShadowLbl.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ShadowLbl.Location = New System.Drawing.Point(29, 298)
        Me.ShadowLbl.Name = "ShadowLbl"
        Me.ShadowLbl.Size = New System.Drawing.Size(50, 16)
        Me.ShadowLbl.TabIndex = 90
        Me.ShadowLbl.Text = "Shadows"
        '
        'UserHighlight
        '
        Me.UserHighlight.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserHighlight.Location = New System.Drawing.Point(85, 318)
        Me.UserHighlight.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.UserHighlight.Name = "UserHighlight"
        Me.UserHighlight.Size = New System.Drawing.Size(34, 20)
        Me.UserHighlight.TabIndex = 94
        Me.UserHighlight.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.UserHighlight.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'HighlightLbl
        '
        Me.HighlightLbl.AutoSize = True
        Me.HighlightLbl.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HighlightLbl.Location = New System.Drawing.Point(29, 320)
        Me.HighlightLbl.Name = "HighlightLbl"
        Me.HighlightLbl.Size = New System.Drawing.Size(57, 16)
        Me.HighlightLbl.TabIndex = 93
        Me.HighlightLbl.Text = "Highlights"
        '
        'PresetIcons
        '
        Me.PresetIcons.ImageStream = CType(resources.GetObject("PresetIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.PresetIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.PresetIcons.Images.SetKeyName(0, "Blank.png")
        Me.PresetIcons.Images.SetKeyName(1, "Blank.png")
        Me.PresetIcons.Images.SetKeyName(2, "Blank.png")
        Me.PresetIcons.Images.SetKeyName(3, "Blank.png")
        Me.PresetIcons.Images.SetKeyName(4, "Blank.png")
        Me.PresetIcons.Images.SetKeyName(5, "Architecture.png")
        Me.PresetIcons.Images.SetKeyName(6, "Landscape.png")
        Me.PresetIcons.Images.SetKeyName(7, "Macro.png")
        Me.PresetIcons.Images.SetKeyName(8, "Portrait.png")
        Me.PresetIcons.Images.SetKeyName(9, "Transport.png")
        Me.PresetIcons.Images.SetKeyName(10, "Wildlife.png")
        Me.PresetIcons.Images.SetKeyName(11, "Blank.png")
        Me.PresetIcons.Images.SetKeyName(12, "Blank.png")
        Me.PresetIcons.Images.SetKeyName(13, "Blank.png")
        Me.PresetIcons.Images.SetKeyName(14, "Blank.png")
        Me.PresetIcons.Images.SetKeyName(15, "Blank.png")
        Me.PresetIcons.Images.SetKeyName(16, "Blank.png")
        Me.PresetIcons.Images.SetKeyName(17, "Blank.png")
        Me.PresetIcons.Images.SetKeyName(18, "Blank.png")
        Me.PresetIcons.Images.SetKeyName(19, "1.png")
        Me.PresetIcons.Images.SetKeyName(20, "2.png")
        Me.PresetIcons.Images.SetKeyName(21, "3.png")
        Me.PresetIcons.Images.SetKeyName(22, "Blank.png")
        Me.PresetIcons.Images.SetKeyName(23, "Blank.png")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(5, 366)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 16)
        Me.Label1.TabIndex = 110
        Me.Label1.Text = "Store:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(34, 162)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(50, 13)
        Me.Label2.TabIndex = 115
        Me.Label2.Text = "Options"
        '
        'UserNoise
        '
        Me.UserNoise.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserNoise.Location = New System.Drawing.Point(85, 274)
        Me.UserNoise.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.UserNoise.Name = "UserNoise"
        Me.UserNoise.Size = New System.Drawing.Size(34, 20)
        Me.UserNoise.TabIndex = 117
        Me.UserNoise.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.UserNoise.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'NoiseLbl
        '
        Me.NoiseLbl.AutoSize = True
        Me.NoiseLbl.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NoiseLbl.Location = New System.Drawing.Point(29, 276)
        Me.NoiseLbl.Name = "NoiseLbl"
        Me.NoiseLbl.Size = New System.Drawing.Size(35, 16)
        Me.NoiseLbl.TabIndex = 116
        Me.NoiseLbl.Text = "Noise"
        '
        'UserSharpen
        '
        Me.UserSharpen.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserSharpen.Location = New System.Drawing.Point(85, 339)
        Me.UserSharpen.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.UserSharpen.Name = "UserSharpen"
        Me.UserSharpen.Size = New System.Drawing.Size(34, 20)
        Me.UserSharpen.TabIndex = 120
        Me.UserSharpen.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.UserSharpen.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'SharpenLbl
        '
        Me.SharpenLbl.AutoSize = True
        Me.SharpenLbl.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SharpenLbl.Location = New System.Drawing.Point(29, 341)
        Me.SharpenLbl.Name = "SharpenLbl"
        Me.SharpenLbl.Size = New System.Drawing.Size(48, 16)
        Me.SharpenLbl.TabIndex = 119
        Me.SharpenLbl.Text = "Sharpen"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(5, 459)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(MIN_GET_BITS, 16)
        Me.Label3.TabIndex = 123
        Me.Label3.Text = "ISO"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(4, 475)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 16)
        Me.Label4.TabIndex = 124
        Me.Label4.Text = "Aperture"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(4, 491)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(46, 16)
        Me.Label5.TabIndex = 125
        Me.Label5.Text = "Shutter"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(4, 506)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(39, 16)
        Me.Label6.TabIndex = 126
        Me.Label6.Text = "Comp."
        '
        'ISOLbl
        '
        Me.ISOLbl.AutoSize = True
        Me.ISOLbl.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ISOLbl.Location = New System.Drawing.Point(94, 459)
        Me.ISOLbl.Name = "ISOLbl"
        Me.ISOLbl.Size = New System.Drawing.Size(20, 16)
        Me.ISOLbl.TabIndex = 127
        Me.ISOLbl.Text = "---"
        Me.ISOLbl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ApertureLbl
        '
        Me.ApertureLbl.AutoSize = True
        Me.ApertureLbl.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ApertureLbl.Location = New System.Drawing.Point(94, 475)
        Me.ApertureLbl.Name = "ApertureLbl"
        Me.ApertureLbl.Size = New System.Drawing.Size(20, 16)
        Me.ApertureLbl.TabIndex = 128
        Me.ApertureLbl.Text = "---"
        Me.ApertureLbl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ShutterLbl
        '
        Me.ShutterLbl.AutoSize = True
        Me.ShutterLbl.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ShutterLbl.Location = New System.Drawing.Point(94, 491)
        Me.ShutterLbl.Name = "ShutterLbl"
        Me.ShutterLbl.Size = New System.Drawing.Size(20, 16)
        Me.ShutterLbl.TabIndex = 129
        Me.ShutterLbl.Text = "---"
        Me.ShutterLbl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CompensationLbl
        '
        Me.CompensationLbl.AutoSize = True
        Me.CompensationLbl.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompensationLbl.Location = New System.Drawing.Point(94, 506)
        Me.CompensationLbl.Name = "CompensationLbl"
        Me.CompensationLbl.Size = New System.Drawing.Size(20, 16)
        Me.CompensationLbl.TabIndex = 130
        Me.CompensationLbl.Text = "---"
        Me.CompensationLbl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ThumbButton
        '
        Me.ThumbButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ThumbButton.Location = New System.Drawing.Point(201, 36)
        Me.ThumbButton.Name = "ThumbButton"
        Me.ThumbButton.Size = New System.Drawing.Size(6, 497)
        Me.ThumbButton.TabIndex = 131
        Me.ThumbButton.UseVisualStyleBackColor = False
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = My.Resources.Resources.Sharp
        Me.PictureBox4.Location = New System.Drawing.Point(7, 341)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox4.TabIndex = 134
        Me.PictureBox4.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.Noise
        Me.PictureBox1.Location = New System.Drawing.Point(7, 276)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox1.TabIndex = 133
        Me.PictureBox1.TabStop = False
        '
        'InfoButton
        '
        Me.InfoButton.Enabled = False
        Me.InfoButton.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InfoButton.Image = My.Resources.Resources.Histogram
        Me.InfoButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.InfoButton.Location = New System.Drawing.Point(7, 525)
        Me.InfoButton.Name = "InfoButton"
        Me.InfoButton.Size = New System.Drawing.Size(112, 23)
        Me.InfoButton.TabIndex = 132
        Me.InfoButton.Text = "More Info..."
        Me.InfoButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.InfoButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.InfoButton.UseVisualStyleBackColor = True
        Me.InfoButton.Visible = False
        '
        'ZoomButton
        '
        Me.ZoomButton.Image = My.Resources.Resources.Zoom
        Me.ZoomButton.Location = New System.Drawing.Point(154, 57)
        Me.ZoomButton.Name = "ZoomButton"
        Me.ZoomButton.Size = New System.Drawing.Size(23, 23)
        Me.ZoomButton.TabIndex = 122
        Me.ZoomButton.UseVisualStyleBackColor = False
        Me.ZoomButton.Visible = False
        '
        'Debug1
        '
        Me.Debug1.Location = New System.Drawing.Point(634, 57)
        Me.Debug1.Name = "Debug1"
        Me.Debug1.Size = New System.Drawing.Size(118, 117)
        Me.Debug1.TabIndex = 121
        Me.Debug1.TabStop = False
        Me.Debug1.Visible = False
        '
        'OriginalHistogram
        '
        Me.OriginalHistogram.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OriginalHistogram.Enabled = False
        Me.OriginalHistogram.Location = New System.Drawing.Point(7, 416)
        Me.OriginalHistogram.Name = "OriginalHistogram"
        Me.OriginalHistogram.Size = New System.Drawing.Size(112, 40)
        Me.OriginalHistogram.TabIndex = BITS_PER_LONG
        Me.OriginalHistogram.TabStop = False
        '
        'UpButton
        '
        Me.UpButton.Enabled = False
        Me.UpButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.UpButton.Image = My.Resources.Resources.UpArrow
        Me.UpButton.Location = New System.Drawing.Point(135, 40)
        Me.UpButton.Name = "UpButton"
        Me.UpButton.Size = New System.Drawing.Size(60, 10)
        Me.UpButton.TabIndex = 112
        Me.UpButton.Text = "Button1"
        Me.UpButton.UseVisualStyleBackColor = True
        '
        'NewHistogram
        '
        Me.NewHistogram.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NewHistogram.Enabled = False
        Me.NewHistogram.Location = New System.Drawing.Point(7, 416)
        Me.NewHistogram.Name = "NewHistogram"
        Me.NewHistogram.Size = New System.Drawing.Size(112, 40)
        Me.NewHistogram.TabIndex = 33
        Me.NewHistogram.TabStop = False
        Me.NewHistogram.Visible = False
        '
        'DownButton
        '
        Me.DownButton.Enabled = False
        Me.DownButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.DownButton.Image = My.Resources.Resources.DownArrow
        Me.DownButton.Location = New System.Drawing.Point(135, 512)
        Me.DownButton.Name = "DownButton"
        Me.DownButton.Size = New System.Drawing.Size(60, 10)
        Me.DownButton.TabIndex = 113
        Me.DownButton.Text = "Button2"
        Me.DownButton.UseVisualStyleBackColor = True
        '
        'OriginalBox
        '
        Me.OriginalBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OriginalBox.ContextMenuStrip = Me.ContextMenuStrip1
        Me.OriginalBox.Location = New System.Drawing.Point(140, 50)
        Me.OriginalBox.Name = "OriginalBox"
        Me.OriginalBox.Size = New System.Drawing.Size(456, 384)
        Me.OriginalBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.OriginalBox.TabIndex = 0
        Me.OriginalBox.TabStop = False
        '
        'CurrentPreset
        '
        Me.CurrentPreset.Location = New System.Drawing.Point(7, 181)
        Me.CurrentPreset.Name = "CurrentPreset"
        Me.CurrentPreset.Size = New System.Drawing.Size(16, 16)
        Me.CurrentPreset.TabIndex = 104
        Me.CurrentPreset.TabStop = False
        '
        'PictureBox7
        '
        Me.PictureBox7.Image = My.Resources.Resources.Detail
        Me.PictureBox7.Location = New System.Drawing.Point(7, 210)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox7.TabIndex = 108
        Me.PictureBox7.TabStop = False
        '
        'PictureBox5
        '
        Me.PictureBox5.Image = My.Resources.Resources.ShadowsIcon
        Me.PictureBox5.Location = New System.Drawing.Point(7, 298)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox5.TabIndex = 106
        Me.PictureBox5.TabStop = False
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = My.Resources.Resources.Colour
        Me.PictureBox3.Location = New System.Drawing.Point(7, 254)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox3.TabIndex = 103
        Me.PictureBox3.TabStop = False
        '
        'PictureBox6
        '
        Me.PictureBox6.Image = My.Resources.Resources.HighlightsIcon
        Me.PictureBox6.Location = New System.Drawing.Point(7, 320)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox6.TabIndex = 107
        Me.PictureBox6.TabStop = False
        '
        'HDRIButton
        '
        Me.HDRIButton.Enabled = False
        Me.HDRIButton.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HDRIButton.Image = My.Resources.Resources.AlignIcon
        Me.HDRIButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.HDRIButton.Location = New System.Drawing.Point(7, 35)
        Me.HDRIButton.Name = "HDRIButton"
        Me.HDRIButton.Size = New System.Drawing.Size(112, 23)
        Me.HDRIButton.TabIndex = 101
        Me.HDRIButton.Text = "Align && Merge"
        Me.HDRIButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.HDRIButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.HDRIButton.UseVisualStyleBackColor = True
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.Contrast
        Me.PictureBox2.Location = New System.Drawing.Point(7, 233)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox2.TabIndex = 102
        Me.PictureBox2.TabStop = False
        '
        'PreviewButton
        '
        Me.PreviewButton.Enabled = False
        Me.PreviewButton.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PreviewButton.Image = My.Resources.Resources.Preview
        Me.PreviewButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.PreviewButton.Location = New System.Drawing.Point(93, 58)
        Me.PreviewButton.Name = "PreviewButton"
        Me.PreviewButton.Size = New System.Drawing.Size(26, 23)
        Me.PreviewButton.TabIndex = 79
        Me.PreviewButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.PreviewButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.PreviewButton.UseVisualStyleBackColor = True
        '
        'OpenButton
        '
        Me.OpenButton.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpenButton.Image = My.Resources.Resources.OpenIcon
        Me.OpenButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.OpenButton.Location = New System.Drawing.Point(7, 12)
        Me.OpenButton.Name = "OpenButton"
        Me.OpenButton.Size = New System.Drawing.Size(112, 23)
        Me.OpenButton.TabIndex = 35
        Me.OpenButton.Text = "Open Image(s)"
        Me.OpenButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.OpenButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.OpenButton.UseVisualStyleBackColor = True
        '
        'SaveButton
        '
        Me.SaveButton.Enabled = False
        Me.SaveButton.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SaveButton.Image = My.Resources.Resources.Save
        Me.SaveButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SaveButton.Location = New System.Drawing.Point(7, 81)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(112, 23)
        Me.SaveButton.TabIndex = 5
        Me.SaveButton.Text = "Save"
        Me.SaveButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SaveButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.SaveButton.UseVisualStyleBackColor = True
        '
        'SettingsButton
        '
        Me.SettingsButton.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SettingsButton.Image = My.Resources.Resources.PreferencesIcon
        Me.SettingsButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SettingsButton.Location = New System.Drawing.Point(7, 387)
        Me.SettingsButton.Name = "SettingsButton"
        Me.SettingsButton.Size = New System.Drawing.Size(112, 23)
        Me.SettingsButton.TabIndex = 81
        Me.SettingsButton.Text = "More options"
        Me.SettingsButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SettingsButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.SettingsButton.UseVisualStyleBackColor = True
        '
        'ProcessButton
        '
        Me.ProcessButton.Enabled = False
        Me.ProcessButton.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ProcessButton.Image = My.Resources.Resources.Process
        Me.ProcessButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ProcessButton.Location = New System.Drawing.Point(7, 58)
        Me.ProcessButton.Name = "ProcessButton"
        Me.ProcessButton.Size = New System.Drawing.Size(86, 23)
        Me.ProcessButton.TabIndex = 4
        Me.ProcessButton.Text = "Process"
        Me.ProcessButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ProcessButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ProcessButton.UseVisualStyleBackColor = True
        '
        'SavePreset3
        '
        Me.SavePreset3.BackColor = System.Drawing.SystemColors.Control
        Me.SavePreset3.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SavePreset3.Image = My.Resources.Resources.User3
        Me.SavePreset3.Location = New System.Drawing.Point(95, 363)
        Me.SavePreset3.Name = "SavePreset3"
        Me.SavePreset3.Size = New System.Drawing.Size(24, 23)
        Me.SavePreset3.TabIndex = 97
        Me.SavePreset3.UseVisualStyleBackColor = False
        '
        'CanvasArea
        '
        Me.CanvasArea.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CanvasArea.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.CanvasArea.ContextMenuStrip = Me.ContextMenuStrip1
        Me.CanvasArea.Location = New System.Drawing.Point(125, 36)
        Me.CanvasArea.Name = "CanvasArea"
        Me.CanvasArea.Size = New System.Drawing.Size(647, 507)
        Me.CanvasArea.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.CanvasArea.TabIndex = 16
        Me.CanvasArea.TabStop = False
        '
        'SavePreset1
        '
        Me.SavePreset1.BackColor = System.Drawing.SystemColors.Control
        Me.SavePreset1.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SavePreset1.Image = My.Resources.Resources.User1
        Me.SavePreset1.Location = New System.Drawing.Point(45, 363)
        Me.SavePreset1.Name = "SavePreset1"
        Me.SavePreset1.Size = New System.Drawing.Size(24, 23)
        Me.SavePreset1.TabIndex = 95
        Me.SavePreset1.UseVisualStyleBackColor = False
        '
        'SavePreset2
        '
        Me.SavePreset2.BackColor = System.Drawing.SystemColors.Control
        Me.SavePreset2.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SavePreset2.Image = My.Resources.Resources.User2
        Me.SavePreset2.Location = New System.Drawing.Point(70, 363)
        Me.SavePreset2.Name = "SavePreset2"
        Me.SavePreset2.Size = New System.Drawing.Size(24, 23)
        Me.SavePreset2.TabIndex = 96
        Me.SavePreset2.UseVisualStyleBackColor = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 573)
        Me.Controls.Add(Me.PictureBox4)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.InfoButton)
        Me.Controls.Add(Me.ThumbButton)
        Me.Controls.Add(Me.CompensationLbl)
        Me.Controls.Add(Me.ShutterLbl)
        Me.Controls.Add(Me.ApertureLbl)
        Me.Controls.Add(Me.ISOLbl)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.ZoomButton)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Debug1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.SharpenLbl)
        Me.Controls.Add(Me.UserSharpen)
        Me.Controls.Add(Me.OriginalHistogram)
        Me.Controls.Add(Me.UserNoise)
        Me.Controls.Add(Me.NoiseLbl)
        Me.Controls.Add(Me.UpButton)
        Me.Controls.Add(Me.NewHistogram)
        Me.Controls.Add(Me.DownButton)
        Me.Controls.Add(Me.IntroBox)
        Me.Controls.Add(Me.OriginalBox)
        Me.Controls.Add(Me.CurrentPreset)
        Me.Controls.Add(Me.PictureBox7)
        Me.Controls.Add(Me.PictureBox5)
        Me.Controls.Add(Me.PictureBox3)
        Me.Controls.Add(Me.PictureBox6)
        Me.Controls.Add(Me.HDRIButton)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.FileNameLbl)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.Panel9)
        Me.Controls.Add(Me.PresetBox)
        Me.Controls.Add(Me.PreviewButton)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.UserHighlight)
        Me.Controls.Add(Me.OpenButton)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.SettingsButton)
        Me.Controls.Add(Me.ProcessButton)
        Me.Controls.Add(Me.HighlightLbl)
        Me.Controls.Add(Me.UserShadow)
        Me.Controls.Add(Me.UserDetail)
        Me.Controls.Add(Me.SavePreset3)
        Me.Controls.Add(Me.ShadowLbl)
        Me.Controls.Add(Me.CanvasArea)
        Me.Controls.Add(Me.UserSaturation)
        Me.Controls.Add(Me.SavePreset1)
        Me.Controls.Add(Me.SavePreset2)
        Me.Controls.Add(Me.DetailLbl)
        Me.Controls.Add(Me.UserContrast)
        Me.Controls.Add(Me.SatLbl)
        Me.Controls.Add(Me.ContrastLbl)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(640, 548)
        Me.Name = "Form1"
        Me.Text = "AutoHDR..."
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.Panel9.ResumeLayout(False)
        Me.Panel9.PerformLayout()
        CType(Me.UserContrast, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UserSaturation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UserDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UserShadow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UserHighlight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UserNoise, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UserSharpen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Debug1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OriginalHistogram, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NewHistogram, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OriginalBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrentPreset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CanvasArea, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
