Public Class SettingsTests

    ''' <summary>
    ''' Saves the settings as closing does, then drops the forms so that the next MainForm() is a
    ''' fresh run that reads them back. ApplicationExitCall is the reason Application.Exit closes the
    ''' form with, so the handler does not exit (which would close every open form).
    ''' </summary>
    Private Shared Function CloseAndRestart(ByVal f As AutoHDR.Form1) As AutoHDR.Form1
        CallPrivate(f, "Form1_FormClosing", f, New FormClosingEventArgs(CloseReason.ApplicationExitCall, False))
        AutoHDR.My.MyProject.Forms.Form1 = Nothing
        AutoHDR.My.MyProject.Forms.AdvancedOptions = Nothing
        AutoHDR.SharedFunctions.LeftWatermarkFont = Nothing
        Return MainForm()
    End Function

    ''' <summary>Mean green difference of two bitmaps over a w x h area at (x, y).</summary>
    Private Shared Function Diff(ByVal a As Bitmap, ByVal b As Bitmap, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As Double
        Dim nSum As Double = 0
        For i As Integer = x To x + w - 1
            For j As Integer = y To y + h - 1
                nSum += Math.Abs(CInt(a.GetPixel(i, j).G) - b.GetPixel(i, j).G)
            Next
        Next
        Return nSum / (w * h)
    End Function

    <Fact>
    Public Sub SettingsTakeEffectAndAreKeptAcrossRuns()
        Dim sDir As String = TempDir()
        OnUI(Sub()
                 Dim f As AutoHDR.Form1 = MainForm()
                 With AutoHDR.My.MyProject.Forms.AdvancedOptions
                     .AutoPreview.Checked = True : .Preview100.Checked = True : .PreviewSize.Text = "100"
                     .Resize2Before.Checked = True : .Resize3Before.Checked = False : .MaximumWidthBefore.Text = "160"
                     .Resize2After.Checked = False : .Resize3After.Checked = True : .MaximumHeightAfter.Text = "60"
                     .ThumbnailBox.Checked = True : .MaximumWidthThumb.Text = "40" : .MaximumHeightThumb.Text = "40"
                     .Smooth3.Checked = True : .JPEGQuality.Text = "60"
                     .MainDir.Text = sDir : .MainName.Text = "<n>-<name>.<ext>" : .ThumbName.Text = "<name>-t.<ext>"
                     .StartDirectory.Text = sDir
                 End With
                 AutoHDR.SharedFunctions.LeftWatermarkFont = New Font(FontFamily.GenericSansSerif, 12, FontStyle.Bold Or FontStyle.Italic)
                 AutoHDR.SharedFunctions.LeftWatermarkColour = Color.FromArgb(10, 20, 30)
                 f = CloseAndRestart(f)
                 Assert.Equal(sDir, f.OpenFileDialog1.InitialDirectory)
                 Assert.Equal(FontStyle.Bold Or FontStyle.Italic, AutoHDR.SharedFunctions.LeftWatermarkFont.Style)
                 Assert.Equal(12, AutoHDR.SharedFunctions.LeftWatermarkFont.SizeInPoints)
                 Assert.Equal(Color.FromArgb(10, 20, 30).ToArgb(), AutoHDR.SharedFunctions.LeftWatermarkColour.ToArgb())
                 Dim aFiles = CoreTests.Open(f, CoreTests.sPhoto)
                 Assert.False(f.PreviewButton.Enabled)
                 Assert.Equal({160, 100, 100}, {CInt(f.nResizedW), f.nPreviewW, f.nPreviewH})
                 f.ProcessButton.PerformClick()
                 Assert.Equal(3, CInt(Field(f, "nUserSmoothing")))
                 f.SaveFileDialog1.FilterIndex = 1
                 f.SaveImage(Replace(CallPrivate(f, "GetNewFilename", aFiles(0), False), "<ext>", "jpg"), CallPrivate(f, "GetNewFilename", aFiles(0), True))
                 Dim sSaved As String = Path.Combine(sDir, "1-photo.jpg")
                 Using aSaved As New Bitmap(sSaved), aThumb As New Bitmap(Directory.GetFiles(sDir, "photo-t.*").Single())
                     Assert.Equal(New Size(80, 60), aSaved.Size)
                     Assert.Equal(New Size(40, 30), aThumb.Size)
                 End Using
                 ' Quality 100 - 60 = 40 scales the first luminance table entry, 16, to 20.
                 Dim b() As Byte = File.ReadAllBytes(sSaved)
                 Dim n As Integer = 0
                 While Not (b(n) = &HFF AndAlso b(n + 1) = &HDB) : n += 1 : End While
                 Assert.Equal(20, CInt(b(n + 5)))
             End Sub)
    End Sub

    <Fact>
    Public Sub LeftTextAndRightBitmapWatermarksAppearOnTheSavedJpeg()
        Dim sDir As String = TempDir()
        Dim sMark As String = Path.Combine(sDir, "mark.png")
        Using aMark As New Bitmap(40, 20), g As Graphics = Graphics.FromImage(aMark)
            g.Clear(Color.Red)
            aMark.Save(sMark, Imaging.ImageFormat.Png)
        End Using
        OnUI(Sub()
                 ' A right bitmap chosen in an earlier run, as closing keeps it; style 1 draws bitmaps.
                 SaveSetting("AutoHDR", "User", "Watermark", "LR")
                 SaveSetting("AutoHDR", "User", "RightWatermarkType", Str(1))
                 SaveSetting("AutoHDR", "User", "RightWatermarkBitmap", sMark)
                 Dim f As AutoHDR.Form1 = MainForm()
                 CoreTests.Open(f, CoreTests.sPhoto)
                 Dim o As AutoHDR.AdvancedOptions = AutoHDR.My.MyProject.Forms.AdvancedOptions
                 ' The left text is typed into the Watermarks dialog that the settings open, and a click
                 ' on its second preview (plain text) picks it.
                 WhenFormOpens("Watermarks", Function(aForm)
                                                 CType(aForm, AutoHDR.Watermarks).WatermarkText.Text = "LEFT"
                                                 CallPrivate(CType(aForm, AutoHDR.Watermarks).Preview2, "OnClick", EventArgs.Empty)
                                                 Return True
                                             End Function)
                 CallPrivate(o.WMLeftButton, "OnClick", EventArgs.Empty)
                 Assert.Equal("LEFT", o.WMTextLeft.Text)
                 Dim sFile As String = Path.Combine(sDir, "out.jpg")
                 f.SaveFileDialog1.FilterIndex = 1
                 f.SaveImage(sFile, "")
                 Using aSaved As New Bitmap(sFile)
                     Dim nW As Integer = aSaved.Width, nH As Integer = aSaved.Height
                     ' The 40x20 bitmap sits 10 pixels in from the right and bottom edges.
                     Dim c As Color = aSaved.GetPixel(nW - 30, nH - 20)
                     Assert.True(c.R > 200 AndAlso c.G < 60 AndAlso c.B < 60, c.ToString())
                     ' The text and its fade mark the bottom left, not the image above it.
                     Assert.True(Diff(aSaved, CoreTests.Result(), 16, nH - 30, 40, 15) > 10, "no left watermark")
                     Assert.True(Diff(aSaved, CoreTests.Result(), 16, nH - 90, 40, 15) < 3, "image changed")
                 End Using
                 ' In the Watermarks dialog a cancelled font dialog keeps the font, and a file that is
                 ' not an image gives a message and no bitmap.
                 Using w As New AutoHDR.Watermarks
                     Dim aFont As Font = AutoHDR.SharedFunctions.LeftWatermarkFont, sFake As String = Path.Combine(sDir, "fake.png")
                     AnswerFileDialog(Nothing)
                     CallPrivate(w.FontBtn, "OnClick", EventArgs.Empty)
                     Assert.Same(aFont, AutoHDR.SharedFunctions.LeftWatermarkFont)
                     File.WriteAllText(sFake, "not an image")
                     AnswerFileDialog(sFake)
                     Dim aMessages = AnswerMessages(DialogResult.OK)
                     CallPrivate(w.SelectBmp, "OnClick", EventArgs.Empty)
                     Assert.Equal({"Not an image"}, aMessages)
                     Assert.Null(AutoHDR.SharedFunctions.LeftWatermarkBmp)
                     ' A bitmap picked while the text is on replaces the text and stays.
                     w.WatermarkText.Text = "text"
                     AnswerFileDialog(sMark)
                     CallPrivate(w.SelectBmp, "OnClick", EventArgs.Empty)
                     Assert.NotNull(AutoHDR.SharedFunctions.LeftWatermarkBmp)
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub AutoPreviewTickedInTheSettingsShowsTheProcessedPreview()
        OnUI(Sub()
                 Dim f As AutoHDR.Form1 = MainForm()
                 CoreTests.Open(f, CoreTests.sPhoto)
                 Dim o As AutoHDR.AdvancedOptions = AutoHDR.My.MyProject.Forms.AdvancedOptions
                 CallPrivate(o.AutoPreview, "OnClick", EventArgs.Empty)
                 Assert.True(o.AutoPreview.Checked)
                 Assert.True(AutoHDR.My.MyProject.Forms.PreviewWindow.Visible)
                 Assert.False(f.PreviewButton.Enabled)
                 ' An image opened later shows its preview too, as after a restart the window starts hidden.
                 AutoHDR.My.MyProject.Forms.PreviewWindow.Hide()
                 AnswerMessages(DialogResult.No) ' the unprocessed image is not kept
                 AnswerFileDialog(CoreTests.sPhoto)
                 f.OpenButton.PerformClick()
                 Assert.True(AutoHDR.My.MyProject.Forms.PreviewWindow.Visible)
             End Sub)
    End Sub

    <Fact>
    Public Sub ThumbnailWithoutSizeLimitsIsKept()
        OnUI(Sub()
                 Dim f As AutoHDR.Form1 = MainForm()
                 With AutoHDR.My.MyProject.Forms.AdvancedOptions
                     .Option2Thumb.Checked = False : .Option3Thumb.Checked = False
                 End With
                 CloseAndRestart(f)
                 With AutoHDR.My.MyProject.Forms.AdvancedOptions
                     Assert.False(.Option2Thumb.Checked Or .Option3Thumb.Checked)
                 End With
             End Sub)
    End Sub
End Class
