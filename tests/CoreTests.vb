''' <summary>
''' Tests the main form on the UI thread through OnUI. Open stands in for the open dialog by filling
''' the form's private file list and running the same loading steps, so it must come before any
''' Process click. Result reads the processed bitmap from a private shared field, and Spread
''' measures local contrast. The tests cover the start-up state, loading a JPEG's EXIF values and
''' pixels, label reset for a file without EXIF, the contrast slider's effect and repeatability, and
''' aborting a run with a second click.
''' </summary>
Public Class CoreTests
    ''' <summary>
    ''' The sample JPEG is read from the data folder next to the test assembly. FilesTests and
    ''' SettingsTests use it as well.
    ''' </summary>
    Friend Shared ReadOnly sPhoto As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "photo.jpg")

    ''' <summary>
    ''' What OpenButton does once its dialog returns the files: list them, load the first, build
    ''' the thumbnails and, for one file, PreProcess.
    ''' </summary>
    Friend Shared Function Open(ByVal f As AutoHDR.Form1, ParamArray sFiles() As String) As List(Of AutoHDR.Form1.HDRFile)
        f.Show()
        ' Files go straight into the form's own list, found by reflection, so the form sees them
        ' just as if its dialog had added them.
        Dim aFiles As List(Of AutoHDR.Form1.HDRFile) = Field(f, "HDRFiles")
        For Each sFile As String In sFiles
            aFiles.Add(New AutoHDR.Form1.HDRFile(sFile))
        Next
        f.LoadItem(aFiles(0))
        CallPrivate(f, "LoadThumbnails")
        ' PreProcess runs only when a single file is open. With several files, only the first is
        ' loaded and thumbnails are built for all.
        If aFiles.Count = 1 Then CallPrivate(f, "PreProcess", True)
        CallPrivate(f, "DisableButtons", False)
        Return aFiles
    End Function

    Friend Shared Function Result() As Bitmap
        ' aNewBitmap is private and Shared, so the lookup needs NonPublic Or Static and reads it
        ' with a Nothing target.
        Return GetType(AutoHDR.Form1).GetField("aNewBitmap", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
    End Function

    ''' <summary>Mean step between neighbouring pixels of the green channel: a measure of local contrast.</summary>
    Friend Shared Function Spread(ByVal aBitmap As Bitmap) As Double
        Dim nSum As Double
        For y As Integer = 0 To aBitmap.Height - 2
            For x As Integer = 0 To aBitmap.Width - 2
                Dim v As Integer = aBitmap.GetPixel(x, y).G
                ' Only the right and lower neighbours are compared, so the last row and column are
                ' skipped as starting points.
                nSum += Math.Abs(v - aBitmap.GetPixel(x + 1, y).G) + Math.Abs(v - aBitmap.GetPixel(x, y + 1).G)
            Next
        Next
        ' Dividing by the (W-1)(H-1) starting pixels gives the mean. A bitmap one pixel wide or
        ' high gives 0/0, which is NaN.
        Return nSum / ((aBitmap.Width - 1) * (aBitmap.Height - 1))
    End Function

    <Fact>
    Public Sub StartShowsTitleIntroPresetsAndSliders()
        OnUI(Sub()
                 Dim f As AutoHDR.Form1 = MainForm()
                 f.Show()
                 Application.DoEvents()
                 Assert.StartsWith("AutoHDR Free v2.1.5 by ", f.Text)
                 Assert.Contains("Open", f.IntroBox.Text)
                 Assert.True(f.IntroBox.Visible)
                 Assert.Equal(24, f.PresetBox.Items.Count)
                 Assert.Equal(24, f.PresetIcons.Images.Count)
                 Assert.Equal(7, {f.UserDetail, f.UserContrast, f.UserSaturation, f.UserShadow, f.UserHighlight, f.UserNoise, f.UserSharpen}.Length)
                 f.Dispose()
             End Sub)
    End Sub

    <Fact>
    Public Sub OpenJpegShowsImageExifRulersAndThumbnail()
        OnUI(Sub()
                 Dim f As AutoHDR.Form1 = MainForm()
                 Dim aFiles = Open(f, sPhoto)
                 Assert.False(f.IntroBox.Visible)
                 Assert.Equal(sPhoto, f.FileNameLbl.Text)
                 ' The ISO label can carry spaces and line breaks, which both trims remove before
                 ' comparing.
                 Assert.Equal("200", Trim(f.ISOLbl.Text).Trim(vbCr, vbLf))
                 Assert.Equal("f/2.8", f.ApertureLbl.Text)
                 Assert.Equal("1/250", f.ShutterLbl.Text)
                 Assert.Equal("+0.67", f.CompensationLbl.Text)
                 Assert.Equal(320, CInt(Field(f, "nOriginalWidth")))
                 ' The last argument rounds both ratios to one decimal place, so the box only has
                 ' to keep roughly the 4:3 shape.
                 Assert.Equal(320 / 240, f.OriginalBox.Width / f.OriginalBox.Height, 1)
                 Assert.Equal(60, aFiles(0).ThumbnailBitmap.Width)
                 Using aSource As New Bitmap(sPhoto)
                     For Each x As Integer In {40, 160, 230, 300}
                         ' CInt makes the subtraction Integer, so a negative difference does not
                         ' overflow Byte. Each sampled pixel must be within 2 of the library's own
                         ' decode.
                         Assert.InRange(AutoHDR.Form1.aOriginalBitmap.GetPixel(x, 120).R - CInt(aSource.GetPixel(x, 120).R), -2, 2)
                     Next
                 End Using
                 ' The same compensation stored as 2/3 rather than 67/100 shows the same.
                 Dim b() As Byte = File.ReadAllBytes(sPhoto), sThird As String = Path.Combine(TempDir(), "third.jpg")
                 ' The 8 bytes are the rational 67/100 as two little-endian 32-bit values. First
                 ' throws if they are not found.
                 Dim n As Integer = Enumerable.Range(0, b.Length - 8).First(Function(i) b.Skip(i).Take(8).SequenceEqual(New Byte() {67, 0, 0, 0, 100, 0, 0, 0}))
                 ' 2/3 = 0.666…, which rounds to the same "+0.67" as 67/100.
                 b(n) = 2 : b(n + 4) = 3
                 File.WriteAllBytes(sThird, b)
                 f.LoadItem(New AutoHDR.Form1.HDRFile(sThird))
                 Assert.Equal("+0.67", f.CompensationLbl.Text)
             End Sub)
    End Sub

    <Fact>
    Public Sub OpenPngAfterAProcessedJpegShowsDashes()
        OnUI(Sub()
                 Dim sFile As String = Path.Combine(TempDir(), "plain.png")
                 Using aBitmap As New Bitmap(400, 300)
                     aBitmap.Save(sFile, Imaging.ImageFormat.Png)
                 End Using
                 Dim f As AutoHDR.Form1 = MainForm()
                 Open(f, sPhoto)
                 f.ProcessButton.PerformClick()
                 CType(Field(f, "HDRFiles"), List(Of AutoHDR.Form1.HDRFile)).Clear()
                 Open(f, sFile)
                 ' After a processed JPEG, opening a PNG with no EXIF must reset all four labels
                 ' rather than keep the JPEG's values.
                 Assert.Equal({"---", "---", "---", "---"}, {f.ISOLbl.Text, f.ApertureLbl.Text, f.ShutterLbl.Text, f.CompensationLbl.Text})
             End Sub)
    End Sub

    <Fact>
    Public Sub ProcessToneMapsAndContrastSliderRaisesContrast()
        OnUI(Sub()
                 Dim f As AutoHDR.Form1 = MainForm()
                 Open(f, sPhoto)
                 Dim nOriginal As Double = Spread(AutoHDR.Form1.aOriginalBitmap)
                 f.UserContrast.Value = 0
                 f.ProcessButton.PerformClick()
                 Dim nLow As Double = Spread(Result())
                 f.UserContrast.Value = 10
                 f.ProcessButton.PerformClick()
                 Dim nHigh As Double = Spread(Result())
                 Assert.NotEqual(nOriginal, nLow)
                 ' The failure message shows both spreads. A higher contrast setting must raise
                 ' the mean step by more than one level.
                 Assert.True(nHigh > nLow + 1, nLow & " " & nHigh)
                 Assert.Equal("Custom", f.PresetBox.Text)
                 ' The same picture, opened again from a copy, comes out the same.
                 Dim aHigh = f.OutputData(0).pixRGB.Clone(), sCopy As String = Path.Combine(TempDir(), "copy.jpg")
                 File.Copy(sPhoto, sCopy)
                 CType(Field(f, "HDRFiles"), List(Of AutoHDR.Form1.HDRFile)).Clear()
                 Open(f, sCopy)
                 f.ProcessButton.PerformClick()
                 ' Assert.Equal compares the arrays element by element. The same pixels under
                 ' another file name, with the slider still at 10, must give identical output.
                 Assert.Equal(aHigh, f.OutputData(0).pixRGB)
             End Sub)
    End Sub

    <Fact>
    Public Sub StopAbortsProcessing()
        OnUI(Sub()
                 Dim f As AutoHDR.Form1 = MainForm()
                 Dim aFiles = Open(f, sPhoto)
                 Dim aTimer As New Windows.Forms.Timer With {.Interval = 1}
                 ' The timer stops itself so it clicks only once. That click can land only while
                 ' the first run is still going, so processing has to pump messages for this test
                 ' to pass.
                 AddHandler aTimer.Tick, Sub()
                                             aTimer.Stop()
                                             f.ProcessButton.PerformClick()
                                         End Sub
                 aTimer.Start()
                 f.ProcessButton.PerformClick()
                 ' The aborted run leaves the file unprocessed and puts the button's text back to
                 ' "Process".
                 Assert.False(aFiles(0).Processed)
                 Assert.Equal("Process", f.ProcessButton.Text)
             End Sub)
    End Sub
End Class
