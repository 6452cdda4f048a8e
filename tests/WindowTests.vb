''' <summary>
''' Drives Form1, PreviewWindow and AdvancedOptions the way a user does: button clicks, preset
''' choices and mouse events raised on their controls. Each test runs inside OnUI, and the presets
''' test runs twice with settings kept, so the second, fresh Form1 reads what the first one saved.
''' BigImage writes a picture whose left and right halves differ, so the zoomed crop's colour tells
''' which side is shown. Thumbnail positions from CoreTests.Open are read after the form has
''' painted.
''' </summary>
Public Class WindowTests
    Private Shared Function Options() As AutoHDR.AdvancedOptions
        Return AutoHDR.My.MyProject.Forms.AdvancedOptions
    End Function

    Private Shared Function Mouse(ByVal x As Integer, ByVal y As Integer, Optional ByVal aButton As MouseButtons = MouseButtons.Left) As MouseEventArgs
        ' A single click at (x, y); hover moves pass MouseButtons.None.
        Return New MouseEventArgs(aButton, 1, x, y, 0)
    End Function

    ''' <summary>A 1200x900 picture, dark on the left and light on the right.</summary>
    Private Shared Function BigImage() As String
        Dim sFile As String = Path.Combine(TempDir(), "big.png")
        Using aBitmap As New Bitmap(1200, 900), g As Graphics = Graphics.FromImage(aBitmap)
            ' Black on the left half and white on the right, so any pixel of a crop tells which
            ' side it came from.
            g.FillRectangle(Brushes.Black, 0, 0, 600, 900)
            g.FillRectangle(Brushes.White, 600, 0, 600, 900)
            aBitmap.Save(sFile, Imaging.ImageFormat.Png)
        End Using
        Return sFile
    End Function

    <Fact>
    Public Sub PreviewShowsProcessedCropOriginalOnPressAndMovePicksAnotherArea()
        OnUI(Sub()
                 Dim f As AutoHDR.Form1 = MainForm()
                 Options().PreviewSize.Text = "100"
                 CoreTests.Open(f, CoreTests.sPhoto)
                 f.PreviewButton.PerformClick()
                 Dim p As AutoHDR.PreviewWindow = AutoHDR.My.MyProject.Forms.PreviewWindow
                 Assert.True(p.Visible)
                 Assert.Equal(New Size(100, 75), p.PreviewBox.Size)
                 ' The processed preview must differ from the original one in spread.
                 Assert.NotEqual(CoreTests.Spread(f.aOriginalPreviewBitmap), CoreTests.Spread(f.aPreviewBitmap))
                 Raise(p.PreviewBox, "MouseDown", Mouse(10, 10))
                 ' While the button is held down, the box shows the original preview.
                 Assert.Same(f.aOriginalPreviewBitmap, p.PreviewBox.Image)
                 p.MoveButton.PerformClick()
                 Raise(p.PreviewBox, "MouseMove", Mouse(-20, -20)) ' dragged past the top left: the frame stops at the edge
                 p.PreviewBox.Refresh()
                 Raise(p.PreviewBox, "MouseUp", Mouse(0, 0))
                 Using aSource As New Bitmap(CoreTests.sPhoto)
                     ' After the drag to the top left, the original preview's pixel matches the
                     ' source photo's pixel at the same place, within 3 in green.
                     Assert.InRange(f.aOriginalPreviewBitmap.GetPixel(50, 37).G - CInt(aSource.GetPixel(50, 37).G), -3, 3)
                 End Using
                 Assert.Same(f.aPreviewBitmap, p.PreviewBox.Image)
                 ' Releasing brings back the processed preview, which is marked processed.
                 Assert.True(f.bPreviewProcessed)
             End Sub)
    End Sub

    <Fact>
    Public Sub PresetsSetTheSlidersAndASliderChangeRepreviewsAsCustom()
        OnUI(Sub()
                 ' Stored before MainForm creates the form, so User Preset 1 gives the slider
                 ' values checked below.
                 SaveSetting("AutoHDR", "User", "Preset1", "A123456")
                 Dim f As AutoHDR.Form1 = MainForm()
                 Dim aSliders() As NumericUpDown = {f.UserDetail, f.UserContrast, f.UserSaturation, f.UserShadow, f.UserHighlight, f.UserNoise, f.UserSharpen}
                 f.PresetBox.SelectedItem = "Sharp"
                 Assert.Equal({7, 5, 5, 2, 2, 5, 7}, aSliders.Select(Function(s) CInt(s.Value)))
                 f.PresetBox.SelectedItem = "User Preset 1"
                 Assert.Equal({10, 1, 2, 3, 4, 5, 6}, aSliders.Select(Function(s) CInt(s.Value)))
                 Options().PreviewSize.Text = "100"
                 Options().AutoPreview.Checked = True
                 CoreTests.Open(f, CoreTests.sPhoto)
                 ' Cleared so that only the slider change can set it again through the automatic
                 ' preview.
                 f.bPreviewProcessed = False
                 f.UserNoise.Value = 2
                 Assert.Equal("Custom", f.PresetBox.Text)
                 Assert.True(f.bPreviewProcessed)
                 Assert.True(AutoHDR.My.MyProject.Forms.PreviewWindow.Visible)
                 ' A Yes is queued ahead of the click, because the message box the save brings up
                 ' blocks until it is answered.
                 Dim aAnswered = AnswerMessages(DialogResult.Yes)
                 f.SavePreset2.PerformClick()
                 f.Close()
             End Sub, True)
        ' A new thread gets a new Form1, and True keeps the stored settings, so User Preset 2
        ' comes from the save above.
        OnUI(Sub()
                 Dim f As AutoHDR.Form1 = MainForm()
                 f.PresetBox.SelectedItem = "User Preset 2"
                 Assert.Equal(2, f.UserNoise.Value)
                 Assert.Equal(10, f.UserDetail.Value)
             End Sub, True)
    End Sub

    <Fact>
    Public Sub ZoomShowsA100PercentCropThatFollowsTheMouse()
        OnUI(Sub()
                 Dim f As AutoHDR.Form1 = MainForm()
                 CoreTests.Open(f, BigImage())
                 f.ZoomButton.PerformClick()
                 Dim aCrop As Image = f.OriginalBox.Image
                 ' The crop spans the box's width less 2.
                 Assert.Equal(f.OriginalBox.Width - 2, aCrop.Width)
                 ' Hovering at the left edge shows the black half; the right edge shows the white
                 ' half.
                 Raise(f.OriginalBox, "MouseMove", Mouse(0, 0, MouseButtons.None))
                 Assert.Equal(0, CType(f.OriginalBox.Image, Bitmap).GetPixel(5, 5).R)
                 Raise(f.OriginalBox, "MouseMove", Mouse(f.OriginalBox.Width - 1, 0, MouseButtons.None))
                 Assert.Equal(255, CType(f.OriginalBox.Image, Bitmap).GetPixel(aCrop.Width - 5, 5).R)
                 ' Pressing in the zoomed box shows the original histogram only.
                 Raise(f.OriginalBox, "MouseDown", Mouse(5, 5))
                 Assert.True(f.OriginalHistogram.Visible)
                 Assert.False(f.NewHistogram.Visible)
                 f.ZoomButton.PerformClick()
                 ' A second click leaves zoom and shows the whole 1200-wide picture.
                 Assert.Equal(1200, f.OriginalBox.Image.Width)
             End Sub)
    End Sub

    <Fact>
    Public Sub ThumbnailStripScrollsHidesAndLoadsTheClickedFile()
        OnUI(Sub()
                 Dim sDir As String = TempDir()
                 Dim sFiles As New List(Of String)
                 ' Twelve thumbnails overflow the strip, so it can scroll.
                 For n As Integer = 1 To 12
                     sFiles.Add(Path.Combine(sDir, "img" & n & ".png"))
                     Using aBitmap As New Bitmap(64, 48)
                         aBitmap.Save(sFiles.Last(), Imaging.ImageFormat.Png)
                     End Using
                 Next
                 Dim f As AutoHDR.Form1 = MainForm()
                 Dim aFiles = CoreTests.Open(f, sFiles.ToArray())
                 ' The thumbnails' positions are only known after the form has painted.
                 f.Refresh() : Application.DoEvents()
                 Assert.True(f.DownButton.Enabled)
                 f.DownButton.PerformClick() : Application.DoEvents()
                 Assert.Equal(0, aFiles(0).yBottom)
                 Assert.True(f.UpButton.Enabled)
                 f.UpButton.PerformClick() : Application.DoEvents()
                 Assert.True(aFiles(0).yBottom > 0)
                 f.ThumbButton.PerformClick()
                 Assert.False(f.UpButton.Visible Or f.DownButton.Visible)
                 f.ThumbButton.PerformClick()
                 f.Refresh() : Application.DoEvents()
                 ' The click lands 2 pixels below the third thumbnail's top.
                 Raise(f.CanvasArea, "MouseDown", Mouse(15, aFiles(2).yTop + 2))
                 Assert.Equal(sFiles(2), f.FileNameLbl.Text)
             End Sub)
    End Sub

    <Fact>
    Public Sub MoreInfoTellsAboutTheOpenedImage()
        OnUI(Sub()
                 Dim f As AutoHDR.Form1 = MainForm()
                 CoreTests.Open(f, CoreTests.sPhoto)
                 ' Set up before the click, since the message box blocks; it collects the box's
                 ' caption.
                 Dim aAnswered = AnswerMessages(DialogResult.OK)
                 f.InfoButton.PerformClick()
                 Assert.Equal({"More Info"}, aAnswered)
             End Sub)
    End Sub
End Class
