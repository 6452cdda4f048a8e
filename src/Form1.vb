Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents OriginalBox As System.Windows.Forms.PictureBox
    Friend WithEvents ProcessButton As System.Windows.Forms.Button
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents CanvasArea As System.Windows.Forms.PictureBox
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ProgressLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents OriginalHistogram As System.Windows.Forms.PictureBox
    Friend WithEvents NewHistogram As System.Windows.Forms.PictureBox
    Friend WithEvents OpenButton As System.Windows.Forms.Button
    Friend WithEvents IntroBox As System.Windows.Forms.RichTextBox
    Friend WithEvents ContrastLbl As System.Windows.Forms.Label
    Friend WithEvents SatLbl As System.Windows.Forms.Label
    Friend WithEvents FMT4 As System.Windows.Forms.RadioButton
    Friend WithEvents TiffOption As System.Windows.Forms.RadioButton
    Friend WithEvents PngOption As System.Windows.Forms.RadioButton
    Friend WithEvents JpegOption As System.Windows.Forms.RadioButton
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents DetailLbl As System.Windows.Forms.Label
    Friend WithEvents UserContrast As System.Windows.Forms.NumericUpDown
    Friend WithEvents UserSaturation As System.Windows.Forms.NumericUpDown
    Friend WithEvents UserDetail As System.Windows.Forms.NumericUpDown
    Friend WithEvents PreviewButton As System.Windows.Forms.Button
    Friend WithEvents SettingsButton As System.Windows.Forms.Button
    Friend WithEvents FileNameLbl As System.Windows.Forms.Label
    Friend WithEvents PresetBox As System.Windows.Forms.ComboBox
    Friend WithEvents Tiff48Lbl As System.Windows.Forms.Label
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents PasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UserShadow As System.Windows.Forms.NumericUpDown
    Friend WithEvents ShadowLbl As System.Windows.Forms.Label
    Friend WithEvents UserHighlight As System.Windows.Forms.NumericUpDown
    Friend WithEvents HighlightLbl As System.Windows.Forms.Label
    Friend WithEvents SavePreset1 As System.Windows.Forms.Button
    Friend WithEvents SavePreset2 As System.Windows.Forms.Button
    Friend WithEvents SavePreset3 As System.Windows.Forms.Button
    Friend WithEvents HDRIButton As System.Windows.Forms.Button
    Friend WithEvents PresetIcons As System.Windows.Forms.ImageList
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents CurrentPreset As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox7 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents UpButton As System.Windows.Forms.Button
    Friend WithEvents DownButton As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents UserNoise As System.Windows.Forms.NumericUpDown
    Friend WithEvents NoiseLbl As System.Windows.Forms.Label
    Friend WithEvents UserSharpen As System.Windows.Forms.NumericUpDown
    Friend WithEvents SharpenLbl As System.Windows.Forms.Label
    Friend WithEvents Debug1 As System.Windows.Forms.PictureBox
    Friend WithEvents ZoomButton As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ISOLbl As System.Windows.Forms.Label
    Friend WithEvents ApertureLbl As System.Windows.Forms.Label
    Friend WithEvents ShutterLbl As System.Windows.Forms.Label
    Friend WithEvents CompensationLbl As System.Windows.Forms.Label
    Friend WithEvents ThumbButton As System.Windows.Forms.Button
    Friend WithEvents ImageNumber As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents AllProgress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents OneProgress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents InfoButton As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox

    Private Shared nThumbnailWidth As Integer = 60
    Private Shared aNewBitmap As Bitmap = Nothing
    Public Shared aOriginalBitmap As Bitmap = Nothing
    ''' <summary>
    ''' Copies every pixel byte of bm into g_PixBytes, leaving bm locked. The caller must call
    ''' UnlockBits with m_BitmapData before drawing, saving or locking bm again, because locking a
    ''' bitmap that is still locked throws.
    ''' </summary>
    Public Sub LockBitmap(ByVal bm As Bitmap)
        Dim rect As New Rectangle(0, 0, bm.Width, bm.Height)
        ' Locking in the bitmap's own pixel format means the bytes stay in that layout, so
        ' per-pixel offsets depend on bm.PixelFormat rather than on a fixed byte count.
        m_BitmapData = bm.LockBits(rect, ImageLockMode.ReadWrite, bm.PixelFormat)
        ' Stride is the row length in bytes including padding to a multiple of four. For example,
        ' a 101-pixel-wide 24-bit row is 303 bytes of pixels but has a stride of 304, so pixel
        ' offsets must use g_RowSizeBytes, not width times bytes per pixel.
        g_RowSizeBytes = m_BitmapData.Stride
        total_size = m_BitmapData.Stride * m_BitmapData.Height
        ' ReDim takes an upper bound, so the array holds total_size + 1 bytes and the last one is
        ' never filled by the copy.
        ReDim g_PixBytes(CInt(total_size))
        ' This is a copy, so edits to g_PixBytes do not reach the bitmap until they are copied
        ' back to Scan0 while it is still locked.
        System.Runtime.InteropServices.Marshal.Copy(m_BitmapData.Scan0, g_PixBytes, 0, CInt(total_size))
    End Sub
End Class
