' Moves pictures between GDI+ bitmaps and ImageData pixel arrays, shrinks them by box averaging,
' sizes the working arrays and converts colours between RGB, HSL and HSV. Every pixel transfer
' goes through one shared byte buffer: LockBitmap fills g_PixBytes from a locked bitmap, the
' caller reads or writes it row by row using g_RowSizeBytes, and UnlockBitmap copies it back and
' releases the lock. Because the buffer and m_BitmapData are held in fields, only one bitmap can
' be locked at a time, and each LockBitmap must be paired with an UnlockBitmap on the same bitmap.
' ResampleMem and MemRGBtoHSL split their work across threads, each iteration writing only its own
' row or pixel. The four colour-space routines share RGBtoHue and HueToRGB.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so that handler methods can attach to these controls through Handles
    ''' clauses.
    ''' </summary>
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
    Friend WithEvents GifOption As System.Windows.Forms.RadioButton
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
    ''' Byte width of one locked row, which GDI+ pads to a multiple of 4, so it can exceed Width
    ''' times the bytes per pixel.
    ''' </summary>
    Private g_RowSizeBytes As Integer
    ''' <summary>
    ''' Locks the whole bitmap in its own pixel format and takes a byte copy of it; m_BitmapData
    ''' stays set until UnlockBitmap, which needs it to find Scan0 again.
    ''' </summary>
    Public Sub LockBitmap(ByVal bm As Bitmap)
        Dim rect As New Rectangle(0, 0, bm.Width, bm.Height)
        m_BitmapData = bm.LockBits(rect, ImageLockMode.ReadWrite, bm.PixelFormat)
        g_RowSizeBytes = m_BitmapData.Stride
        total_size = m_BitmapData.Stride * m_BitmapData.Height
        ' ReDim takes an upper bound, so the buffer gets total_size + 1 bytes; only the first
        ' total_size are copied either way.
        ReDim g_PixBytes(CInt(total_size))
        System.Runtime.InteropServices.Marshal.Copy(m_BitmapData.Scan0, g_PixBytes, 0, CInt(total_size))
    End Sub

    ''' <summary>
    ''' The partner of LockBitmap: copies g_PixBytes back into the bitmap and unlocks it. m_BitmapData
    ''' is left Nothing, which callers read as "nothing is locked".
    ''' </summary>
    Public Sub UnlockBitmap(ByVal bm As Bitmap)
        ' Must run before UnlockBits, because Scan0 only points at the pixel memory while the lock
        ' is held.
        System.Runtime.InteropServices.Marshal.Copy(g_PixBytes, 0, m_BitmapData.Scan0, CInt(total_size))
        bm.UnlockBits(m_BitmapData)
        m_BitmapData = Nothing
    End Sub

    ''' <summary>
    ''' Makes bmp anew as a 24-bit bitmap of data's size holding data's pixels, value \ 256 per channel.
    ''' </summary>
    Public Sub MemToBmp(ByVal data As ImageData, ByRef bmp As Bitmap)
        Dim nPos As Long
        ' With a 24-bit format, every pixel in the buffer is three bytes in blue, green, red
        ' order, which is what the offsets below assume.
        bmp = New Bitmap(data.W, data.H, PixelFormat.Format24bppRgb)
        LockBitmap(bmp)
        For y As Integer = 0 To data.H - 1
            ' Each row starts at y times the stride, not y times 3W: for a 5-pixel-wide image a
            ' row holds 15 bytes of data but the stride is 16, so the padding byte is skipped.
            nPos = y * g_RowSizeBytes
            For x As Integer = 0 To data.W - 1
                With data.pixRGB(y * data.W + x)
                    ' Red sits at offset +2 because of the BGR order. The quotient goes into a
                    ' byte, so channel values must stay below 256 times nScaleResolution.
                    g_PixBytes(nPos + 2) = .R \ nScaleResolution
                    g_PixBytes(nPos + 1) = .G \ nScaleResolution
                    g_PixBytes(nPos) = .B \ nScaleResolution
                End With
                nPos += 3
            Next
        Next
        ' The edited bytes only reach the bitmap here, when UnlockBitmap copies the buffer back.
        UnlockBitmap(bmp)
    End Sub

    ''' <summary>
    ''' Copies bmp's pixels, in any pixel format, into data (sized to bmp), each 8-bit value times 256.
    ''' </summary>
    Public Sub BmpToRGB(ByVal bmp As Bitmap, ByVal data As ImageData)
        Dim nPos As Long
        ' Redrawing the source into a 24-bit copy means indexed, 32-bit or other formats all
        ' arrive as BGR triples, so a single read loop serves every source format.
        Dim a24 As New Bitmap(bmp.Width, bmp.Height, PixelFormat.Format24bppRgb)
        Dim aGraphics As Graphics = Graphics.FromImage(a24)
        ' The destination rectangle is given in pixels, so the copy is not rescaled by the
        ' source's resolution setting.
        aGraphics.DrawImage(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
        aGraphics.Dispose()
        ' data is sized to the bitmap before the loop, which reads data.W and data.H.
        data.Resize(bmp.Width, bmp.Height)
        data.ResizeRGB()
        LockBitmap(a24)
        For y As Integer = 0 To data.H - 1
            nPos = y * g_RowSizeBytes
            For x As Integer = 0 To data.W - 1
                With data.pixRGB(y * data.W + x)
                    .R = g_PixBytes(nPos + 2) * nScaleResolution
                    .G = g_PixBytes(nPos + 1) * nScaleResolution
                    .B = g_PixBytes(nPos) * nScaleResolution
                End With
                nPos += 3
            Next
        Next
        ' The temporary copy is only read, but the unlock is still needed to release it before
        ' disposal.
        UnlockBitmap(a24)
        a24.Dispose()
    End Sub

    ''' <summary>
    ''' Averages the full-size src down (or copies it) into dst at nResizedW x nResizedH.
    ''' </summary>
    Private Sub ResampleMem(ByVal src As ImageData, ByVal dst As ImageData)
        ' The target size comes from nResizedW and nResizedH, not from dst, so any earlier size of
        ' dst is replaced.
        dst.Resize(nResizedW, nResizedH)
        dst.ResizeRGB()
        ' Each parallel iteration writes only its own dst row and only reads src, so the threads
        ' never write to the same element.
        Parallel.For(0, dst.H, Sub(y As Integer)
                                   ' Source rows y0 to y1 - 1 feed output row y. Shrinking 10 rows
                                   ' to 4 gives rows 0-1, 2-4, 5-6 and 7-9. When enlarging, the
                                   ' integer bounds can be equal, and Math.Max keeps at least one
                                   ' row, so n never reaches zero.
                                   Dim y0 As Integer = y * src.H \ dst.H, y1 As Integer = Math.Max(y0 + 1, (y + 1) * src.H \ dst.H)
                                   For x As Integer = 0 To dst.W - 1
                                       Dim x0 As Integer = x * src.W \ dst.W, x1 As Integer = Math.Max(x0 + 1, (x + 1) * src.W \ dst.W)
                                       ' Long sums keep large boxes from overflowing before the
                                       ' division.
                                       Dim r As Long = 0, g As Long = 0, b As Long = 0, n As Long = 0
                                       For sy As Integer = y0 To y1 - 1
                                           For sx As Integer = x0 To x1 - 1
                                               With src.pixRGB(sy * src.W + sx)
                                                   r += .R : g += .G : b += .B
                                               End With
                                               n += 1
                                           Next
                                       Next
                                       With dst.pixRGB(y * dst.W + x)
                                           .R = r \ n : .G = g \ n : .B = b \ n
                                       End With
                                   Next
                               End Sub)
    End Sub

    ''' <summary>
    ''' Sizes InputData and OutputData: 0 to the resized image, 1 to the preview.
    ''' </summary>
    Private Sub SizeAllArrays()
        InputData(0).Resize(nResizedW, nResizedH)
        OutputData(0).Resize(nResizedW, nResizedH)
        InputData(1).Resize(nPreviewW, nPreviewH)
        OutputData(1).Resize(nPreviewW, nPreviewH)
    End Sub

    ''' <summary>
    ''' Both working arrays take their length from whichever data set CurrentData selects, so this
    ''' must run after that set has been resized. ReDim drops their old contents.
    ''' </summary>
    Private Sub SizeWorkingArrays()
        ReDim nOBSmooth(InputData(CurrentData).PixCount), nOBHDR(InputData(CurrentData).PixCount)
    End Sub

    ''' <summary>
    ''' Fills data.pixHSL from data.pixRGB: S and L on 0..nArraySize, H in degrees * 128.
    ''' </summary>
    Private Sub MemRGBtoHSL(ByVal data As ImageData)
        ' ReDim gives PixCount + 1 entries, and the loop below fills indexes 0 to PixCount - 1.
        ReDim data.pixHSL(data.PixCount)
        Parallel.For(0, data.PixCount, Sub(i As Integer)
                                           Dim h, s, l As Double
                                           With data.pixRGB(i)
                                               ' Each channel is scaled by nInvArraySize and
                                               ' clamped to 0..1, so RGBtoHSL always gets inputs in
                                               ' its expected range even when a stored value falls
                                               ' outside it.
                                               RGBtoHSL(cap(.R * nInvArraySize, 0, 1, False), cap(.G * nInvArraySize, 0, 1, False), cap(.B * nInvArraySize, 0, 1, False), h, s, l)
                                           End With
                                           ' Hue in degrees times 128, so 120 degrees is stored as
                                           ' 15360 and the full circle spans 0 to 46080.
                                           data.pixHSL(i).H = h * 128
                                           data.pixHSL(i).S = s * nArraySize
                                           data.pixHSL(i).L = l * nArraySize
                                       End Sub)
    End Sub

    ''' <summary>
    ''' Returns v clamped to nMin..nMax. A NaN v fails both tests and is returned unchanged.
    ''' </summary>
    Public Function cap(ByVal v As Double, ByVal nMin As Double, ByVal nMax As Double, ByVal bFlag As Boolean) As Double
        If v < nMin Then Return nMin
        If v > nMax Then Return nMax
        Return v
    End Function

    ''' <summary>
    ''' Reflects a position that falls off the image edge back inside it: -3 becomes 3, and
    ''' nMax + 2 becomes nMax - 2.
    ''' </summary>
    Public Function capIntBounce(ByVal n As Integer, ByVal nMin As Integer, ByVal nMax As Integer) As Integer
        ' One reflection handles offsets up to the width of the range. Anything left over goes to
        ' capInt: with range 0..10, n = -25 reflects to 25, then to -5.
        If n < nMin Then n = 2 * nMin - n
        If n > nMax Then n = 2 * nMax - n
        Return capInt(n, nMin, nMax)
    End Function

    ''' <summary>
    ''' r, g, b, s and l on 0..1, h in degrees 0..360.
    ''' </summary>
    Public Sub RGBtoHSL(ByVal r As Double, ByVal g As Double, ByVal b As Double, ByRef h As Double, ByRef s As Double, ByRef l As Double)
        ' Example: r = 1, g = 0.5, b = 0 gives max 1, min 0, l = 0.5, s = 1 and hue 30.
        Dim nMax As Double = Math.Max(r, Math.Max(g, b))
        Dim nMin As Double = Math.Min(r, Math.Min(g, b))
        l = (nMax + nMin) / 2
        h = RGBtoHue(r, g, b, nMax, nMin)
        ' For a grey pixel, both saturation denominators could be zero (black gives max + min = 0,
        ' white gives 2 - max - min = 0), so this case is settled first.
        If nMax = nMin Then
            s = 0
        ElseIf l <= 0.5 Then
            s = (nMax - nMin) / (nMax + nMin)
        Else
            s = (nMax - nMin) / (2 - nMax - nMin)
        End If
    End Sub

    Public Sub HSLtoRGB(ByRef r As Double, ByRef g As Double, ByRef b As Double, ByVal h As Double, ByVal s As Double, ByVal l As Double)
        ' Chroma c is largest at l = 0.5 and zero at black or white. l - c / 2 is the amount every
        ' channel is raised by. For h = 30, s = 1, l = 0.5: c = 1 and the offset is 0, which gives
        ' back r = 1, g = 0.5, b = 0.
        Dim c As Double = (1 - Math.Abs(2 * l - 1)) * s
        HueToRGB(r, g, b, h, c, l - c / 2)
    End Sub

    Public Sub RGBtoHSV(ByVal r As Double, ByVal g As Double, ByVal b As Double, ByRef h As Double, ByRef s As Double, ByRef v As Double)
        v = Math.Max(r, Math.Max(g, b))
        Dim nMin As Double = Math.Min(r, Math.Min(g, b))
        h = RGBtoHue(r, g, b, v, nMin)
        ' Black has no defined saturation, and setting it to 0 avoids dividing by v = 0.
        If v = 0 Then s = 0 Else s = (v - nMin) / v
    End Sub

    Public Sub HSVtoRGB(ByRef r As Double, ByRef g As Double, ByRef b As Double, ByVal h As Double, ByVal s As Double, ByVal v As Double)
        ' In HSV the chroma is v times s, and the minimum channel is v minus that chroma.
        HueToRGB(r, g, b, h, v * s, v - v * s)
    End Sub

    Private Function RGBtoHue(ByVal r As Double, ByVal g As Double, ByVal b As Double, ByVal nMax As Double, ByVal nMin As Double) As Double
        If nMax = nMin Then Return 0
        ' Adding 360 before Mod brings negative hues into range: r = 1, g = 0, b = 0.5 gives -30,
        ' which becomes 330. When red ties for the maximum, this branch wins because it is tested
        ' first.
        If nMax = r Then Return (60 * (g - b) / (nMax - nMin) + 360) Mod 360
        ' The green and blue branches give values within 60..180 and 180..300, so they need no
        ' wrapping.
        If nMax = g Then Return 60 * (b - r) / (nMax - nMin) + 120
        Return 60 * (r - g) / (nMax - nMin) + 240
    End Function

    ''' <summary>
    ''' Chroma c at hue h (degrees), lifted by m: the last step shared by HSL and HSV to RGB.
    ''' </summary>
    Private Sub HueToRGB(ByRef r As Double, ByRef g As Double, ByRef b As Double, ByVal h As Double, ByVal c As Double, ByVal m As Double)
        ' h is folded into 0..360 even when negative (-30 becomes 330) and then divided into six
        ' 60-degree sectors, so hh lies in 0..6.
        Dim hh As Double = (((h Mod 360) + 360) Mod 360) / 60
        ' x is the middle channel. It rises and falls linearly across each sector: at hh = 0.5 it
        ' is c / 2.
        Dim x As Double = c * (1 - Math.Abs(hh Mod 2 - 1))
        ' The whole part of hh picks the sector, which sets which channel takes c, which takes x
        ' and which takes 0. Sector 5 falls to Case Else.
        Select Case Int(hh)
            Case 0 : r = c : g = x : b = 0
            Case 1 : r = x : g = c : b = 0
            Case 2 : r = 0 : g = c : b = x
            Case 3 : r = 0 : g = x : b = c
            Case 4 : r = x : g = 0 : b = c
            Case Else : r = c : g = 0 : b = x
        End Select
        r += m : g += m : b += m
    End Sub
End Class
