' This part of the main form sets up the form's lookup tables and starting state, shows the
' original or processed image (whole or as a zoomed crop), saves the user's options when the form
' closes, and loads dropped or opened files into the HDRFiles list. Both loading paths follow the
' same order: clear the old list, add one HDRFile per path, show the first file with LoadItem,
' then start a Task that builds the missing thumbnails in the background. ClearFiles is the shared
' gate: closing is cancelled when it returns False, and a new load runs only after it. Settings
' are read with GetSetting in the constructor and written with SaveSetting on closing, under the
' same key names.
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Threading
Imports System.Security

Partial Public Class Form1
    Inherits Form

    Private nFirstThumbnail As Integer = 1
    Private tskThumbnails As Task ' the last LoadThumbnails run; ClearFiles waits for it
    ''' <summary>
    ''' Precision limits as a bit count (2 to 16) and as a value (2 to 65535); 65535 equals
    ''' bmask(16), the largest mask the constructor builds.
    ''' </summary>
    Public MinPrecisionBits As Integer = 2
    Public MaxPrecisionBits As Integer = 16
    Public MinPrecisionValue As Integer = 2
    Public MaxPrecisionValue As Integer = 65535
    ''' <summary>
    ''' Bit tables that the constructor fills: bitMask(n) = 2^(32-n) - 1 for n 0 to 31, bmask(n) =
    ''' 2^n - 1, extendTest(n) = 2^(n-1), and extendOffset(n) = 1 - 2^n wrapped to 32 bits. Entries
    ''' the loops never reach stay 0.
    ''' </summary>
    Public bitMask(32), bmask(17), extendTest(17), extendOffset(17) As UInteger
    ''' <summary>
    ''' Built on the form's thread while the form is constructed, so callbacks posted to it from
    ''' worker tasks run on that thread.
    ''' </summary>
    Public SC As New WindowsFormsSynchronizationContext
    Public controlFont As New Font("Trebuchet MS", 8.25, FontStyle.Regular)
    Public total_size As UInt64 = 0
    Private nBorder As Integer = 20
    Private aFont As New Font("Arial", 10, FontStyle.Regular)
    Private TextFormat As New StringFormat
    Private BigTotal As Long = 0
    ''' <summary>
    ''' Two slots, selected by CurrentData. UpdateView treats slot 0 as the main view and any other
    ''' value as the preview window.
    ''' </summary>
    Public InputData(2) As ImageData
    Public OutputData(2) As ImageData
    Public CurrentData As UInt16 = 0
    Private bAborted As Boolean = False
    Private Is100Percent As Boolean
    Private nDefListLength As Integer = 100
    Private nScaleResolution As Integer = 256
    ''' <summary>
    ''' Field initializers run in declaration order, so nScaleResolution must stay above this line.
    ''' 255 * 256 = 65280, so the lookup arrays below have 65281 entries, indexed 0 to 65280.
    ''' </summary>
    Private nArraySize As Integer = 255 * nScaleResolution
    Private nInvArraySize As Double = 1 / nArraySize
    Private LookupContrast(nArraySize) As UInt16
    Private LookupSaturation(nArraySize) As UInt16
    Private nBigHistogram(nArraySize + 1) As Double
    Private nRotations As Integer = 300
    Private nRotationStep As Integer = 101
    ''' <summary>
    ''' 65280 / 2 = 32640. The Double result converts exactly to Integer.
    ''' </summary>
    Private nHalfArraySize As Integer = nArraySize / 2
    Private aHistogramOriginalBitmap As Bitmap = Nothing
    Private aHistogramBitmap As Bitmap = Nothing
    Private nWindowW As Integer
    Private nWindowH As Integer
    Private PixelLists(nArraySize + 1) As PixList
    Private bZoom As Boolean = False
    Private bThumbs As Boolean = True
    Private sPreset1, sPreset2, sPreset3 As String
    ''' <summary>
    ''' Together with OffsetY this gives 16 (x, y) pairs, a 4 by 4 grid at offsets -3, -1, 1 and 3
    ''' on both axes.
    ''' </summary>
    Private OffsetX() As Integer = {-3, -3, -3, -3, -1, -1, -1, -1, 1, 1, 1, 1, 3, 3, 3, 3}
    Private OffsetY() As Integer = {-3, -1, 1, 3, -3, -1, 1, 3, -3, -1, 1, 3, -3, -1, 1, 3}
    Private RadiusSteps(10) As Double
    Private HDRFiles As New List(Of HDRFile)
    Private sDirectory As String = "C:\"
    Private nTiles As Integer = 0
    Private nTileWidth As Integer = 0
    Private nTileLength As Integer = 0
    Private bSuppressPreview As Boolean = False

    ''' <summary>
    ''' In the main view without zoom, the whole original or processed bitmap is shown. With zoom, a
    ''' crop the size of the box is taken around the point at fraction (xpc, ypc) of the image. Any
    ''' CurrentData other than 0 shows the preview bitmap instead. While bProcessing is set, no
    ''' image is assigned, though the zoom crop is still rebuilt.
    ''' </summary>
    Public Sub UpdateView(ByVal bOriginal As Boolean, Optional ByVal xpc As Single = 0.0F, Optional ByVal ypc As Single = 0.0F)
        Dim rect As Rectangle
        Dim nX, nY As Integer
        Dim pt As Point
        If CurrentData = 0 Then
            If Not bZoom Then
                If Not bProcessing Then
                    If bOriginal Then
                        OriginalBox.Image = aOriginalBitmap
                    Else
                        OriginalBox.Image = aNewBitmap
                    End If
                End If
            Else
                With InputData(CurrentData)
                    ' The crop's left edge centres it on xpc and is kept between 0 and W - box
                    ' width - 1. Example: W = 4000, box width 800, xpc = 0.5 gives 4000 * 0.5 -
                    ' 400 = 1600, well within 0 to 3199. If the image is narrower than the box,
                    ' the upper bound drops to 0.
                    nX = capInt(CInt(.W * xpc - OriginalBox.Width / 2), 0, Math.Max(0, .W - OriginalBox.Width - 1))
                    nY = capInt(CInt(.H * ypc - OriginalBox.Height / 2), 0, Math.Max(0, .H - OriginalBox.Height - 1))
                    pt.X = nX
                    pt.Y = nY
                    ' rect starts empty at (0, 0), so Offset moves it to exactly (nX, nY).
                    rect.Offset(pt)
                    ' The crop is two pixels smaller than the box, and never larger than the image
                    ' itself.
                    pt.X = Math.Min(OriginalBox.Width - 2, CInt(.W))
                    pt.Y = Math.Min(OriginalBox.Height - 2, CInt(.H))
                    rect.Size = CType(pt, Size)
                    ' Until a full-resolution result exists, the crop comes from the original even
                    ' when the processed view is asked for.
                    If bOriginal Or Not bFullProcessed Then
                        a100Bitmap = aOriginalBitmap.Clone(rect, PixelFormat.Undefined)
                    Else
                        a100Bitmap = aNewBitmap.Clone(rect, PixelFormat.Undefined)
                    End If
                    If Not bProcessing Then
                        OriginalBox.Image = a100Bitmap
                    End If
                End With
            End If
        ElseIf Not bProcessing Then
            PreviewWindow.PreviewBox.Image = aPreviewBitmap
        End If
    End Sub

    Public Sub New()
        InitializeComponent()
        Me.Text = "AutoHDR Free " & SharedFunctions.sVersion & " by Sam Example"
        bProcessing = False
        bFullProcessed = False
        bPreviewProcessed = False
        Is100Percent = False
        FullImageData = New ImageData
        InputData(0) = New ImageData
        InputData(1) = New ImageData
        OutputData(0) = New ImageData
        OutputData(1) = New ImageData
        ' The start directory is read before the dialog uses it. It is saved back from the same
        ' text box when the form closes.
        AdvancedOptions.StartDirectory.Text = GetSetting("AutoHDR", "User", "StartDir", "C:\")
        OpenFileDialog1.InitialDirectory = AdvancedOptions.StartDirectory.Text
        OpenFileDialog1.FileName = ""
        ' Fills entries 0 to nArraySize; the array has one entry more than that.
        For nIndex As Integer = 0 To nArraySize
            PixelLists(nIndex) = New PixList
        Next
        nUserDetail = Convert.ToInt32(UserDetail.Value)
        nUserNoise = Convert.ToInt32(UserNoise.Value)
        nUserSaturation = Convert.ToInt32(UserSaturation.Value)
        nUserContrast = Convert.ToInt32(UserContrast.Value)
        nUserShadow = Convert.ToInt32(UserShadow.Value)
        nUserHighlight = Convert.ToInt32(UserHighlight.Value)
        nUserSharpen = Convert.ToInt32(UserSharpen.Value)
        ' Each nLast value starts equal to the current user value, so the first comparison between
        ' them finds no change.
        nLastDetail = nUserDetail
        nLastNoise = nUserNoise
        nLastStrength = nUserStrength
        nLastSaturation = nUserSaturation
        nLastContrast = nUserContrast
        nLastShadow = nUserShadow
        nLastHighlight = nUserHighlight
        nLastSharpen = nUserSharpen
        ' A preset is stored as a string, with "55555555" as the default when nothing has been
        ' saved yet. It is written back under the same key on closing.
        sPreset1 = GetSetting("AutoHDR", "User", "Preset1", "55555555")
        sPreset2 = GetSetting("AutoHDR", "User", "Preset2", "55555555")
        sPreset3 = GetSetting("AutoHDR", "User", "Preset3", "55555555")
        JpegOption.Checked = True
        OriginalBox.AllowDrop = True
        CanvasArea.AllowDrop = True
        IntroBox.AllowDrop = True
        If aHistogramBitmap IsNot Nothing Then
            aHistogramBitmap.Dispose()
        End If
        aHistogramBitmap = New Bitmap(112, 40)
        If aHistogramOriginalBitmap IsNot Nothing Then
            aHistogramOriginalBitmap.Dispose()
        End If
        aHistogramOriginalBitmap = New Bitmap(112, 40)
        PresetBox.DrawMode = DrawMode.OwnerDrawFixed
        PreviewWindow.Hide()
        PreviewWindow.TopMost = True
        ' Fills from the low end: bitMask(31) = 1, bitMask(30) = 3, and so on to bitMask(0) =
        ' 4294967295. bitMask(32) stays 0.
        bitMask(31) = 1
        For nBit As Integer = 30 To 0 Step -1
            bitMask(nBit) = bitMask(nBit + 1) * 2UL + 1UL
        Next
        bmask(0) = 0
        extendTest(0) = 0
        extendOffset(0) = 0
        ' Example for n = 3: bmask = 7, extendTest = 4, extendOffset = 2^32 - 7. Adding that
        ' offset to an n-bit value in 32-bit arithmetic gives value - 7 in two's complement, so 2
        ' becomes -5.
        For nBit As Integer = 1 To 16
            bmask(nBit) = bmask(nBit - 1) * 2UL + 1UL
            extendTest(nBit) = 2 ^ (nBit - 1)
            extendOffset(nBit) = (UInteger.MaxValue << nBit) + 1UI
        Next
        ' The D65 reference white in CIE XYZ, scaled so that Y is 1.
        Tiff.nD65White(0) = 0.950456
        Tiff.nD65White(1) = 1.0
        Tiff.nD65White(2) = 1.088754
        Tiff.xyz(0) = 1.0
        Tiff.xyz(1) = 1.0
        Tiff.xyz(2) = 1.0
    End Sub

    ''' <summary>
    ''' If ClearFiles(True) returns False, the close is cancelled before any setting is written.
    ''' Otherwise every option is saved, and the watermark choice becomes a string of L and/or R.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If ClearFiles(True) = False Then
            e.Cancel = True
            Exit Sub
        End If
        Dim resizeBefore, resizeAfter As String
        Dim sWatermark As String
        Dim sSmoothing As String
        Dim ThumbResize, sFontStyle As String
        sWatermark = ""
        If AdvancedOptions.WMLeft.Checked = True Then
            sWatermark = sWatermark & "L"
        End If
        If AdvancedOptions.WMRight.Checked = True Then
            sWatermark = sWatermark & "R"
        End If
        SaveSetting("AutoHDR", "User", "Version", SharedFunctions.sVersion)

        If AdvancedOptions.AutoPreview.Checked = True Then
            SaveSetting("AutoHDR", "User", "AutoPreview", "Y")
        Else
            SaveSetting("AutoHDR", "User", "AutoPreview", "N")
        End If
        If AdvancedOptions.Preview100.Checked = True Then
            SaveSetting("AutoHDR", "User", "CropPreview", "Y")
        Else
            SaveSetting("AutoHDR", "User", "CropPreview", "N")
        End If
        SaveSetting("AutoHDR", "User", "Watermark", sWatermark)
        SaveSetting("AutoHDR", "User", "WMLeft", AdvancedOptions.WMTextLeft.Text)
        SaveSetting("AutoHDR", "User", "WMRight", AdvancedOptions.WMTextRight.Text)
        SaveSetting("AutoHDR", "User", "StartDir", AdvancedOptions.StartDirectory.Text)
        SaveSetting("AutoHDR", "User", "PreviewSize", AdvancedOptions.PreviewSize.Text)
        SaveSetting("AutoHDR", "User", "JPEG", AdvancedOptions.JPEGQuality.Text)
        SaveSetting("AutoHDR", "User", "MainDIR", AdvancedOptions.MainDir.Text)
        SaveSetting("AutoHDR", "User", "MainName", AdvancedOptions.MainName.Text)
        SaveSetting("AutoHDR", "User", "ThumbName", AdvancedOptions.ThumbName.Text)
        If AdvancedOptions.ThumbnailBox.Checked = True Then
            SaveSetting("AutoHDR", "User", "Thumbnail", "Yes")
        End If
        If AdvancedOptions.ThumbnailBox.Checked = False Then
            SaveSetting("AutoHDR", "User", "Thumbnail", "No")
        End If

        ' Two check boxes are packed into one digit: both checked gives 3, only the "2" box gives
        ' 1, only the "3" box gives 2, and neither gives 0. The resize-after and thumbnail
        ' settings below use the same code.
        resizeBefore = "0"
        If AdvancedOptions.Resize2Before.Checked = True And AdvancedOptions.Resize3Before.Checked = True Then
            resizeBefore = "3"
        End If
        If AdvancedOptions.Resize2Before.Checked = True And AdvancedOptions.Resize3Before.Checked = False Then
            resizeBefore = "1"
        End If
        If AdvancedOptions.Resize2Before.Checked = False And AdvancedOptions.Resize3Before.Checked = True Then
            resizeBefore = "2"
        End If
        SaveSetting("AutoHDR", "User", "NewResizeBefore", resizeBefore)

        resizeAfter = "0"
        If AdvancedOptions.Resize2After.Checked = True And AdvancedOptions.Resize3After.Checked = True Then
            resizeAfter = "3"
        End If
        If AdvancedOptions.Resize2After.Checked = True And AdvancedOptions.Resize3After.Checked = False Then
            resizeAfter = "1"
        End If
        If AdvancedOptions.Resize2After.Checked = False And AdvancedOptions.Resize3After.Checked = True Then
            resizeAfter = "2"
        End If
        SaveSetting("AutoHDR", "User", "NewResizeAfter", resizeAfter)

        ' The checks run in order and a later checked box overrides an earlier one. With none
        ' checked, the value stays "Soft".
        sSmoothing = "Soft"
        If AdvancedOptions.Smooth0.Checked Then
            sSmoothing = "None"
        End If
        If AdvancedOptions.Smooth1.Checked Then
            sSmoothing = "Soft"
        End If
        If AdvancedOptions.Smooth2.Checked Then
            sSmoothing = "Normal"
        End If
        If AdvancedOptions.Smooth3.Checked Then
            sSmoothing = "Strong"
        End If
        If AdvancedOptions.Smooth4.Checked Then
            sSmoothing = "Simplified"
        End If
        SaveSetting("AutoHDR", "User", "Smoothing", sSmoothing)

        ThumbResize = "0"
        If AdvancedOptions.Option2Thumb.Checked = True And AdvancedOptions.Option3Thumb.Checked = True Then
            ThumbResize = "3"
        End If
        If AdvancedOptions.Option2Thumb.Checked = True And AdvancedOptions.Option3Thumb.Checked = False Then
            ThumbResize = "1"
        End If
        If AdvancedOptions.Option2Thumb.Checked = False And AdvancedOptions.Option3Thumb.Checked = True Then
            ThumbResize = "2"
        End If
        SaveSetting("AutoHDR", "User", "ThumbResizeType", ThumbResize)

        SaveSetting("AutoHDR", "User", "MaximumHeightBefore", AdvancedOptions.MaximumHeightBefore.Text)
        SaveSetting("AutoHDR", "User", "MaximumWidthBefore", AdvancedOptions.MaximumWidthBefore.Text)
        SaveSetting("AutoHDR", "User", "MaximumHeightAfter", AdvancedOptions.MaximumHeightAfter.Text)
        SaveSetting("AutoHDR", "User", "MaximumWidthAfter", AdvancedOptions.MaximumWidthAfter.Text)
        SaveSetting("AutoHDR", "User", "MaximumHeightThumb", AdvancedOptions.MaximumHeightThumb.Text)
        SaveSetting("AutoHDR", "User", "MaximumWidthThumb", AdvancedOptions.MaximumWidthThumb.Text)

        SaveSetting("AutoHDR", "User", "Preset1", sPreset1)
        SaveSetting("AutoHDR", "User", "Preset2", sPreset2)
        SaveSetting("AutoHDR", "User", "Preset3", sPreset3)

        ' Str puts a leading space before non-negative numbers, so these values are stored with
        ' that space, for example " 128". Each colour channel is stored under its own key.
        SaveSetting("AutoHDR", "User", "LeftWatermarkType", Str(SharedFunctions.LeftWatermarkType))
        SaveSetting("AutoHDR", "User", "LeftWatermarkRed", Str(SharedFunctions.LeftWatermarkColour.R))
        SaveSetting("AutoHDR", "User", "LeftWatermarkGreen", Str(SharedFunctions.LeftWatermarkColour.G))
        SaveSetting("AutoHDR", "User", "LeftWatermarkBlue", Str(SharedFunctions.LeftWatermarkColour.B))
        SaveSetting("AutoHDR", "User", "LeftWaterMarkFontFamily", SharedFunctions.LeftWatermarkFont.Name)
        SaveSetting("AutoHDR", "User", "LeftWaterMarkFontSize", Str(SharedFunctions.LeftWatermarkFont.SizeInPoints))
        ' "R" is written only when the style is exactly Regular. Otherwise there is one letter per
        ' set flag, so Bold plus Italic is stored as "BI".
        sFontStyle = ""
        If SharedFunctions.LeftWatermarkFont.Style = FontStyle.Regular Then
            sFontStyle = sFontStyle & "R"
        End If
        If (SharedFunctions.LeftWatermarkFont.Style And FontStyle.Bold) <> 0 Then
            sFontStyle = sFontStyle & "B"
        End If
        If (SharedFunctions.LeftWatermarkFont.Style And FontStyle.Italic) <> 0 Then
            sFontStyle = sFontStyle & "I"
        End If
        If (SharedFunctions.LeftWatermarkFont.Style And FontStyle.Underline) <> 0 Then
            sFontStyle = sFontStyle & "U"
        End If
        If (SharedFunctions.LeftWatermarkFont.Style And FontStyle.Strikeout) <> 0 Then
            sFontStyle = sFontStyle & "S"
        End If
        SaveSetting("AutoHDR", "User", "LeftWaterMarkFontStyle", sFontStyle)

        SaveSetting("AutoHDR", "User", "RightWatermarkType", Str(SharedFunctions.RightWatermarkType))
        SaveSetting("AutoHDR", "User", "RightWatermarkRed", Str(SharedFunctions.RightWatermarkColour.R))
        SaveSetting("AutoHDR", "User", "RightWatermarkGreen", Str(SharedFunctions.RightWatermarkColour.G))
        SaveSetting("AutoHDR", "User", "RightWatermarkBlue", Str(SharedFunctions.RightWatermarkColour.B))
        SaveSetting("AutoHDR", "User", "RightWaterMarkFontFamily", SharedFunctions.RightWatermarkFont.Name)
        SaveSetting("AutoHDR", "User", "RightWaterMarkFontSize", Str(SharedFunctions.RightWatermarkFont.SizeInPoints))
        sFontStyle = ""
        If SharedFunctions.RightWatermarkFont.Style = FontStyle.Regular Then
            sFontStyle = sFontStyle & "R"
        End If
        If (SharedFunctions.RightWatermarkFont.Style And FontStyle.Bold) <> 0 Then
            sFontStyle = sFontStyle & "B"
        End If
        If (SharedFunctions.RightWatermarkFont.Style And FontStyle.Italic) <> 0 Then
            sFontStyle = sFontStyle & "I"
        End If
        If (SharedFunctions.RightWatermarkFont.Style And FontStyle.Underline) <> 0 Then
            sFontStyle = sFontStyle & "U"
        End If
        If (SharedFunctions.RightWatermarkFont.Style And FontStyle.Strikeout) <> 0 Then
            sFontStyle = sFontStyle & "S"
        End If
        SaveSetting("AutoHDR", "User", "RightWaterMarkFontStyle", sFontStyle)

        SaveSetting("AutoHDR", "User", "LeftWatermarkBitmap", SharedFunctions.LeftWatermarkBitmap)
        SaveSetting("AutoHDR", "User", "RightWatermarkBitmap", SharedFunctions.RightWatermarkBitmap)
        ' Runs only after every setting has been written. Exit closes this form again (reason
        ' ApplicationExitCall); under Mono a second Exit from there would recurse without end.
        If e.CloseReason <> CloseReason.ApplicationExitCall Then Application.Exit()
    End Sub
    ''' <summary>
    ''' Records the new window size, lays the controls out again, then refreshes the view. In zoom
    ''' mode, both calls place the crop at the image's top-left corner, because negative and zero
    ''' fractions are both raised to 0.
    ''' </summary>
    Private Sub Form1_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Dim frm = CType(sender, Control)
        nWindowW = frm.Size.Width
        nWindowH = frm.Size.Height
        ResizeControls()
        UpdateView(False, -1.0F, 0.0F)
        UpdateView(False, 0.0F, 0.0F)
    End Sub
    Private Sub DragIn(sender As Object, e As DragEventArgs)
        ' Only file drops get an effect. Any other data keeps the default of no effect, so the
        ' drop is refused.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then e.Effect = DragDropEffects.Move
    End Sub
    Private Sub PreviewBox_DragEnter(sender As Object, e As DragEventArgs)
        DragIn(sender, e)
    End Sub
    Private Sub PreviewShadow_DragEnter(sender As Object, e As DragEventArgs)
        DragIn(sender, e)
    End Sub
    Private Sub OriginalBox_DragEnter(sender As Object, e As DragEventArgs) Handles OriginalBox.DragEnter
        DragIn(sender, e)
    End Sub
    Private Sub CanvasArea_DragEnter(sender As Object, e As DragEventArgs) Handles CanvasArea.DragEnter
        DragIn(sender, e)
    End Sub
    Private Sub IntroBox_DragEnter(sender As Object, e As DragEventArgs) Handles IntroBox.DragEnter
        DragIn(sender, e)
    End Sub
    ''' <summary>
    ''' Only files without a thumbnail are built. A file that throws is skipped by On Error Resume
    ''' Next, and the loop moves on to the next one.
    ''' </summary>
    Private Sub LoadThumbnails()
        On Error Resume Next
        Dim HDR As HDRFile
        For Each HDR In HDRFiles
            If HDR.ThumbnailBitmap Is Nothing Then
                HDR.BuildThumbnail(False)
                ' This loop runs on a Task thread, so the repaint that shows the new thumbnail is
                ' queued through SC. SC was created with the form, so it runs on the form's thread.
                SC.Post(New SendOrPostCallback(AddressOf CanvasArea.Invalidate), Nothing)
            End If
        Next
        HDR = Nothing
    End Sub
    ''' <summary>
    ''' Buttons are disabled first so nothing else can start while the list is replaced. ClearFiles
    ''' runs before any new file is added, so the old list and its thumbnail task are gone first.
    ''' </summary>
    Private Sub DropIn(sender As Object, e As DragEventArgs)
        DisableButtons(True)
        nFirstThumbnail = 1
        ClearFiles(False)
        ' Set after ClearFiles, so any error from here on moves to the next statement. An empty or
        ' unreadable drop therefore still reaches DisableButtons(False) at the end.
        On Error Resume Next
        ' The file names, as Mono's drops hand them over: its GetFileDropList cannot read them.
        Dim dropData As String() = e.Data.GetData(DataFormats.FileDrop)
        For i As Integer = 0 To dropData.Length - 1
            HDRFiles.Add(New HDRFile(dropData(i)))
        Next
        ' The first file is shown straight away. Thumbnails for all files are built on a
        ' background task, so the form stays responsive.
        LoadItem(HDRFiles(0))
        tskThumbnails = New Task(AddressOf LoadThumbnails)
        tskThumbnails.Start()

        ' Only a single dropped file is processed automatically, and only when auto-preview is on.
        ' Unlike the Open button, PreProcess is skipped here when auto-preview is off.
        If HDRFiles.Count = 1 Then
            If AdvancedOptions.AutoPreview.Checked Then
                PreProcess(True)
                Process(1)
                PreviewWindow.Show()
            End If
        End If
        DisableButtons(False)
    End Sub
    Private Sub PreviewBox_DragDrop(sender As Object, e As DragEventArgs)
        Call DropIn(sender, e)
    End Sub
    Private Sub PreviewShadow_DragDrop(sender As Object, e As DragEventArgs)
        Call DropIn(sender, e)
    End Sub
    Private Sub OriginalBox_DragDrop(sender As Object, e As DragEventArgs) Handles OriginalBox.DragDrop
        Call DropIn(sender, e)
    End Sub
    Private Sub IntroBox_DragDrop(sender As Object, e As DragEventArgs) Handles IntroBox.DragDrop
        Call DropIn(sender, e)
    End Sub
    Private Sub CanvasArea_DragDrop(sender As Object, e As DragEventArgs) Handles CanvasArea.DragDrop
        Call DropIn(sender, e)
    End Sub
    Private Sub OpenButton_Click(sender As Object, e As EventArgs) Handles OpenButton.Click
        ' The current list is cleared before the dialog opens, so cancelling the dialog leaves no
        ' files loaded.
        ClearFiles(False)
        OpenFileDialog1.FileName = ""
        Dim rslt As DialogResult = OpenFileDialog1.ShowDialog()
        If rslt = Windows.Forms.DialogResult.OK Then
            For i As Integer = 0 To OpenFileDialog1.FileNames.Count - 1
                HDRFiles.Add(New HDRFile(OpenFileDialog1.FileNames(i)))
            Next
            LoadItem(HDRFiles(0))
            tskThumbnails = New Task(AddressOf LoadThumbnails)
            tskThumbnails.Start()

            ' For a single file, PreProcess always runs. Process and the preview window follow
            ' only when auto-preview is on.
            If HDRFiles.Count = 1 Then
                PreProcess(True)
                If AdvancedOptions.AutoPreview.Checked Then
                    Process(1)
                    PreviewWindow.Show()
                End If
            End If
            DisableButtons(False)
            ' The next dialog opens in the folder of the first chosen file. The saved start
            ' directory is left unchanged.
            sDirectory = GetDirName(HDRFiles(0).InputFile)
            OpenFileDialog1.InitialDirectory = sDirectory
        End If
    End Sub
End Class
