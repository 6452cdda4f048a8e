Public Class FilesTests
    Private Shared Function Options() As AutoHDR.AdvancedOptions
        Return AutoHDR.My.MyProject.Forms.AdvancedOptions
    End Function

    ''' <summary>
    ''' A grey scene with a dark bar whose left edge is at x = 300 + nShift, and a square that is
    ''' white at the brightest exposure. Without bBar, the bar is a strip along the top edge,
    ''' outside the area that is aligned.
    ''' </summary>
    Private Shared Function Scene(ByVal sDir As String, ByVal sName As String, ByVal nShift As Integer, ByVal nLevel As Integer, Optional ByVal bBar As Boolean = True) As String
        Dim sFile As String = Path.Combine(sDir, sName)
        Using aBitmap As New Bitmap(800, 600), g As Graphics = Graphics.FromImage(aBitmap)
            g.Clear(Color.FromArgb(nLevel, nLevel, nLevel))
            If Not bBar Then
                g.FillRectangle(Brushes.Black, 0, 0, 800, 20)
                aBitmap.Save(sFile, Imaging.ImageFormat.Png)
                Return sFile
            End If
            g.FillRectangle(Brushes.Black, 300 + nShift, 100, 120, 280)
            g.FillRectangle(New SolidBrush(Color.FromArgb(nLevel + 75, nLevel + 75, nLevel + 75)), 150 + nShift, 200, 60, 60)
            aBitmap.Save(sFile, Imaging.ImageFormat.Png)
        End Using
        Return sFile
    End Function

    ''' <summary>Black and white 8-px blocks, the same each time; in the top left quarter they lie nShift px further right.</summary>
    Private Shared Function Blocks(ByVal sDir As String, ByVal sName As String, ByVal nShift As Integer) As String
        Dim sFile As String = Path.Combine(sDir, sName), r As New Random(7)
        Using aBitmap As New Bitmap(800, 600), g As Graphics = Graphics.FromImage(aBitmap)
            g.Clear(Color.Black)
            For y As Integer = 0 To 592 Step 8
                For x As Integer = 0 To 792 Step 8
                    If r.Next(2) = 1 Then g.FillRectangle(Brushes.White, x + If(x < 400 And y < 300, nShift, 0), y, 8, 8)
                Next
            Next
            aBitmap.Save(sFile, Imaging.ImageFormat.Png)
        End Using
        Return sFile
    End Function

    Private Shared Function Mean(ByVal aBitmap As Bitmap) As Double
        Dim nSum As Double
        For y As Integer = 0 To aBitmap.Height - 1
            For x As Integer = 0 To aBitmap.Width - 1
                nSum += aBitmap.GetPixel(x, y).G
            Next
        Next
        Return nSum / (aBitmap.Width * aBitmap.Height)
    End Function

    <Fact>
    Public Sub DroppedFileLoadsLikeAnOpenedOne()
        OnUI(Sub()
                 Dim f As AutoHDR.Form1 = MainForm()
                 f.Show()
                 Dim aData As New DataObject(DataFormats.FileDrop, New String() {CoreTests.sPhoto})
                 Raise(f.IntroBox, "DragDrop", New DragEventArgs(aData, 0, 10, 10, DragDropEffects.All, DragDropEffects.Move))
                 Assert.Equal(CoreTests.sPhoto, f.FileNameLbl.Text)
                 Assert.Equal("f/2.8", f.ApertureLbl.Text)
                 Assert.False(f.IntroBox.Visible)
             End Sub)
    End Sub

    <Fact>
    Public Sub PasteLoadsTheClipboardImageAndCopyPutsTheResultThere()
        OnUI(Sub()
                 Dim f As AutoHDR.Form1 = MainForm()
                 Dim aFiles = CoreTests.Open(f, CoreTests.sPhoto)
                 AutoHDR.My.MyProject.Computer.Clipboard.SetImage(New Bitmap(CoreTests.sPhoto))
                 ' Asked whether to keep the unprocessed photo: Cancel pastes nothing, Yes puts the
                 ' pasted image, with its own thumbnail, after it, No leaves the pasted image alone.
                 AnswerMessages(DialogResult.Cancel, DialogResult.Yes, DialogResult.No)
                 f.PasteToolStripMenuItem.PerformClick()
                 Assert.Equal(CoreTests.sPhoto, aFiles.Single().InputFile)
                 f.PasteToolStripMenuItem.PerformClick()
                 Assert.Equal("Untitled.bmp", aFiles(1).InputFile)
                 Assert.NotNull(aFiles(1).ThumbnailBitmap)
                 f.PasteToolStripMenuItem.PerformClick()
                 Assert.Equal("Untitled.bmp", aFiles.Single().InputFile)
                 Assert.Equal(320, CInt(f.nResizedW))
                 f.ProcessButton.PerformClick()
                 f.CopyToolStripMenuItem.PerformClick()
                 Dim aCopy As Bitmap = AutoHDR.My.MyProject.Computer.Clipboard.GetImage()
                 Assert.Equal(CoreTests.Result().GetPixel(100, 100), aCopy.GetPixel(100, 100))
                 ' Save, with no output folder set, offers the pattern's name and writes where the dialog says.
                 Dim sFile As String = Path.Combine(TempDir(), "pasted.jpg")
                 AnswerFileDialog(sFile)
                 f.SaveButton.PerformClick()
                 Assert.True(File.Exists(sFile))
             End Sub)
    End Sub

    <Fact>
    Public Sub BatchProcessSavesEachFileByThePattern()
        OnUI(Sub()
                 Dim sDir As String = TempDir(), sOut As String = TempDir()
                 Options().MainDir.Text = sOut
                 Options().MainName.Text = "<n>-<name>.<ext>"
                 Dim f As AutoHDR.Form1 = MainForm()
                 CoreTests.Open(f, Scene(sDir, "a.png", 0, 120), Scene(sDir, "b.png", 0, 60), Scene(sDir, "c.png", 0, 180))
                 f.ProcessButton.PerformClick()
                 Assert.Equal({"1-a.jpg", "2-b.jpg", "3-c.jpg"}, Directory.GetFiles(sOut).Select(Function(s) Path.GetFileName(s).ToLower()).OrderBy(Function(s) s))
             End Sub)
    End Sub

    <Fact>
    Public Sub SaveWritesEachFormatResizedWithThumbnail()
        OnUI(Sub()
                 Dim sOut As String = TempDir()
                 Options().Resize2After.Checked = True
                 Options().MaximumWidthAfter.Text = "160"
                 Options().ThumbnailBox.Checked = True
                 Options().MaximumWidthThumb.Text = "40"
                 Options().MaximumHeightThumb.Text = "40"
                 Dim f As AutoHDR.Form1 = MainForm()
                 CoreTests.Open(f, CoreTests.sPhoto)
                 f.ProcessButton.PerformClick()
                 For n As Integer = 1 To 4
                     Dim sFile As String = Path.Combine(sOut, "out" & n & ".img")
                     f.SaveFileDialog1.FilterIndex = n
                     f.SaveImage(sFile, Path.Combine(sOut, "thumb.<ext>"))
                     If n = 4 Then Exit For ' Mono cannot read a 48-bit TIFF: its header is checked below
                     Using aSaved As New Bitmap(sFile)
                         Assert.Equal(New Size(160, 120), aSaved.Size)
                         Assert.InRange(Mean(aSaved) - Mean(CoreTests.Result()), -4, 4)
                     End Using
                 Next
                 Dim aTiff() As Byte = File.ReadAllBytes(Path.Combine(sOut, "out4.img"))
                 ' Tag -> value of each directory entry; 258's and 279's values point at their tables.
                 Dim aTags = Enumerable.Range(0, BitConverter.ToUInt16(aTiff, 8)).ToDictionary(Function(i) BitConverter.ToUInt16(aTiff, 10 + 12 * i), Function(i) CInt(BitConverter.ToUInt32(aTiff, 18 + 12 * i)))
                 Assert.Equal({16, 16, 16}, {BitConverter.ToUInt16(aTiff, aTags(258)), BitConverter.ToUInt16(aTiff, aTags(258) + 2), BitConverter.ToUInt16(aTiff, aTags(258) + 4)})
                 Assert.Equal(160 * 6, CInt(BitConverter.ToUInt32(aTiff, aTags(279) + 4 * 119))) ' the last of 120 rows
                 ' With both limits, a picture within them keeps its size.
                 Options().Resize3After.Checked = True
                 Options().MaximumWidthAfter.Text = "1000"
                 Options().MaximumHeightAfter.Text = "1200"
                 f.SaveFileDialog1.FilterIndex = 1
                 f.SaveImage(Path.Combine(sOut, "both.jpg"), Path.Combine(sOut, "thumb.<ext>"))
                 Using aSaved As New Bitmap(Path.Combine(sOut, "both.jpg"))
                     Assert.Equal(New Size(320, 240), aSaved.Size)
                 End Using
                 Using aThumb As New Bitmap(Directory.GetFiles(sOut, "thumb.*").Single())
                     Assert.Equal(New Size(40, 30), aThumb.Size)
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub AlignAndMergeLinesUpShiftedExposures()
        OnUI(Sub()
                 Dim sDir As String = TempDir()
                 Dim f As AutoHDR.Form1 = MainForm()
                 Dim aFiles As List(Of AutoHDR.Form1.HDRFile) = Field(f, "HDRFiles")
                 ' Opens the exposures in place of the listed files, merges them and gives the merged picture.
                 Dim Merge = Function(sFiles As String()) As Bitmap
                                 aFiles.Clear()
                                 CoreTests.Open(f, sFiles)
                                 AnswerMessages(DialogResult.Yes)
                                 f.HDRIButton.PerformClick()
                                 Return AutoHDR.Form1.aOriginalBitmap
                             End Function
                 Dim aMerged As Bitmap = Merge({Scene(sDir, "dark.png", -3, 60), Scene(sDir, "mid.png", 0, 120), Scene(sDir, "light.png", 4, 180)})
                 Assert.Equal("Untitled.bmp", aFiles.Single().InputFile)
                 ' The bar's left edge is one sharp step in the merged picture, not three.
                 Dim nSteps As Integer = 0
                 For x As Integer = 250 To 350
                     If Math.Abs(CInt(aMerged.GetPixel(x, 240).G) - aMerged.GetPixel(x + 1, 240).G) > 10 Then nSteps += 1
                 Next
                 Assert.InRange(nSteps, 1, 2)
                 ' The square, the brightest part of every exposure, comes out white once the luminance is stretched.
                 Assert.InRange(CInt(aMerged.GetPixel(178, 228).G), 231, 255)
                 ' Flat exposures match equally at every offset: they are not moved, so nothing is cropped.
                 Assert.Equal(New Size(800, 600), Merge({60, 120, 180}.Select(Function(n) Scene(sDir, "flat" & n & ".png", 0, n, False)).ToArray()).Size)
                 ' A quarter of one exposure lying 4 px off moves its quadrant by those 4 px, which the crop takes.
                 Assert.Equal(796, Merge({Blocks(sDir, "b0.png", -4), Blocks(sDir, "b1.png", 0), Blocks(sDir, "b2.png", 0)}).Width)
             End Sub)
    End Sub

    <Fact>
    Public Sub ClosingWithAProcessedUnsavedImageAsksFirst()
        OnUI(Sub()
                 Dim f As AutoHDR.Form1 = MainForm()
                 CoreTests.Open(f, CoreTests.sPhoto)
                 f.ProcessButton.PerformClick()
                 AnswerFileDialog(Nothing) ' a save whose dialog is cancelled saves nothing
                 f.SaveButton.PerformClick()
                 Dim aAnswered = AnswerMessages(DialogResult.Cancel)
                 f.Close()
                 Assert.Equal({"Unsaved Images"}, aAnswered)
                 Assert.True(f.Visible)
             End Sub)
    End Sub
End Class
