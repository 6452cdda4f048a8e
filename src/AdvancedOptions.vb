''' <summary>
''' Holds the advanced settings as control values. The constructor reads each one with GetSetting
''' from the "AutoHDR" application's "User" section and decodes letter flags, Y/N or Yes/No strings
''' and bit digits into check boxes. ReadWatermark turns one side's stored values into a type,
''' colour, brush, font and optional bitmap. The left and right watermark buttons share
''' OpenWatermarks, which gives a Watermarks dialog the side and the current text. The AutoPreview
''' click tells Form1, and OK only closes the form.
''' </summary>
Public Class AdvancedOptions

    ''' <summary>
    ''' Reads back what Form1_FormClosing saved, in its encodings. StartDirectory is read by
    ''' Form1.New.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Dim sWatermark As String = GetSetting("AutoHDR", "User", "Watermark", "")
        ' The watermark value is a string of side letters: "LR" ticks both boxes and "" ticks
        ' neither. InStr returns a 1-based position, or 0 when the letter is absent.
        WMLeft.Checked = InStr(sWatermark, "L") > 0
        WMRight.Checked = InStr(sWatermark, "R") > 0
        ' Only the exact string "Y" ticks the box, so the default "N" and any other stored text
        ' leave it clear.
        AutoPreview.Checked = GetSetting("AutoHDR", "User", "AutoPreview", "N") = "Y"
        Preview100.Checked = GetSetting("AutoHDR", "User", "CropPreview", "N") = "Y"
        WMTextLeft.Text = GetSetting("AutoHDR", "User", "WMLeft", "")
        WMTextRight.Text = GetSetting("AutoHDR", "User", "WMRight", "")
        PreviewSize.Text = GetSetting("AutoHDR", "User", "PreviewSize", "600")
        JPEGQuality.Text = GetSetting("AutoHDR", "User", "JPEG", "10")
        MainDir.Text = GetSetting("AutoHDR", "User", "MainDIR", "")
        MainName.Text = GetSetting("AutoHDR", "User", "MainName", "<name>_hdr.<ext>")
        ThumbName.Text = GetSetting("AutoHDR", "User", "ThumbName", "<name>_thumb.<ext>")
        ' Unlike the Y/N keys above, this one compares against "Yes".
        ThumbnailBox.Checked = GetSetting("AutoHDR", "User", "Thumbnail", "No") = "Yes"
        ' The resize digits: 1 = width only, 2 = height only, 3 = both, 0 = neither.
        Dim nResize As Integer = Val(GetSetting("AutoHDR", "User", "NewResizeBefore", "3"))
        ' With the default "3", bit 1 ticks width and bit 2 ticks height. With "2", only
        ' Resize3Before is ticked. Val returns 0 for empty or non-numeric text, which clears both
        ' boxes.
        Resize2Before.Checked = (nResize And 1) <> 0
        Resize3Before.Checked = (nResize And 2) <> 0
        ' nResize is reused for each group. Here the default "0" leaves both After boxes clear
        ' until a value has been saved.
        nResize = Val(GetSetting("AutoHDR", "User", "NewResizeAfter", "0"))
        Resize2After.Checked = (nResize And 1) <> 0
        Resize3After.Checked = (nResize And 2) <> 0
        nResize = Val(GetSetting("AutoHDR", "User", "ThumbResizeType", "3"))
        Option2Thumb.Checked = (nResize And 1) <> 0
        Option3Thumb.Checked = (nResize And 2) <> 0
        Dim sSmoothing As String = GetSetting("AutoHDR", "User", "Smoothing", "Soft")
        Smooth0.Checked = sSmoothing = "None"
        Smooth2.Checked = sSmoothing = "Normal"
        Smooth3.Checked = sSmoothing = "Strong"
        Smooth4.Checked = sSmoothing = "Simplified"
        ' Smooth1 is the fallback. The default "Soft" and any unrecognised string match none of
        ' the four names above, so exactly one of the five options ends up checked.
        Smooth1.Checked = Not (Smooth0.Checked Or Smooth2.Checked Or Smooth3.Checked Or Smooth4.Checked)
        ' The limits stay as text and are not checked for being numbers here.
        MaximumWidthBefore.Text = GetSetting("AutoHDR", "User", "MaximumWidthBefore", "1600")
        MaximumHeightBefore.Text = GetSetting("AutoHDR", "User", "MaximumHeightBefore", "1200")
        MaximumWidthAfter.Text = GetSetting("AutoHDR", "User", "MaximumWidthAfter", "1600")
        MaximumHeightAfter.Text = GetSetting("AutoHDR", "User", "MaximumHeightAfter", "1200")
        MaximumWidthThumb.Text = GetSetting("AutoHDR", "User", "MaximumWidthThumb", "200")
        MaximumHeightThumb.Text = GetSetting("AutoHDR", "User", "MaximumHeightThumb", "200")
        ' Each call builds its key names from the side name and fills that side's six values
        ' through ByRef.
        ReadWatermark("Left", LeftWatermarkType, LeftWatermarkColour, LeftWatermarkBrush, LeftWatermarkFont, LeftWatermarkBitmap, LeftWatermarkBmp)
        ReadWatermark("Right", RightWatermarkType, RightWatermarkColour, RightWatermarkBrush, RightWatermarkFont, RightWatermarkBitmap, RightWatermarkBmp)
    End Sub

    ''' <summary>
    ''' One side's watermark settings. Numbers were saved with Str's leading space, which Val
    ''' skips; the font style letters are B, I, U and S (Regular writes R, which adds none).
    ''' </summary>
    Private Sub ReadWatermark(ByVal sSide As String, ByRef nType As Integer, ByRef aColour As Color, ByRef aBrush As Brush, ByRef aFont As Font, ByRef sBitmap As String, ByRef aBmp As Bitmap)
        nType = Val(GetSetting("AutoHDR", "User", sSide & "WatermarkType", "6"))
        ' Color.FromArgb throws if any Val result falls outside 0 to 255.
        aColour = Color.FromArgb(Val(GetSetting("AutoHDR", "User", sSide & "WatermarkRed", "72")), Val(GetSetting("AutoHDR", "User", sSide & "WatermarkGreen", "61")), Val(GetSetting("AutoHDR", "User", sSide & "WatermarkBlue", "139")))
        aBrush = New SolidBrush(aColour)
        Dim sStyle As String = GetSetting("AutoHDR", "User", sSide & "WaterMarkFontStyle", "")
        Dim nStyle As FontStyle = FontStyle.Regular
        ' Bit n of FontStyle matches letter n of "BIUS": Bold 1, Italic 2, Underline 4, Strikeout
        ' 8. A stored "BI" gives 1 Or 2 = 3, which is Bold Or Italic.
        For n As Integer = 0 To 3
            If InStr(sStyle, "BIUS".Substring(n, 1)) > 0 Then nStyle = nStyle Or (1 << n)
        Next
        ' The size passes through Val and CSng. The Font constructor needs it to be greater than
        ' zero.
        aFont = New Font(GetSetting("AutoHDR", "User", sSide & "WaterMarkFontFamily", "Tahoma"), CSng(Val(GetSetting("AutoHDR", "User", sSide & "WaterMarkFontSize", "10"))), nStyle)
        sBitmap = GetSetting("AutoHDR", "User", sSide & "WatermarkBitmap", "")
        ' The bitmap is loaded only when the path is non-empty and the file exists. Otherwise aBmp
        ' is left as it was.
        If sBitmap <> "" AndAlso FileIO.FileSystem.FileExists(sBitmap) Then aBmp = Image.FromFile(sBitmap)
    End Sub

    Private Sub AutoPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoPreview.Click
        ' Click comes only from the user; PreviewWindow unchecking the box must not reload the file.
        Form1.AutoPreviewChanged()
    End Sub

    ''' <summary>
    ''' A click on one of the dialog's previews writes the text back into WMTextLeft or WMTextRight.
    ''' </summary>
    Private Sub OpenWatermarks(ByVal bSide As Boolean, ByVal sText As String)
        ' A new dialog is made on every click and disposed after ShowDialog returns.
        Dim aDialog As New Watermarks
        aDialog.bLeft = bSide
        aDialog.WatermarkText.Text = sText
        ' The previews are refreshed before the dialog opens, so they already show the passed
        ' text.
        aDialog.UpdateWatermarks()
        aDialog.ShowDialog()
        aDialog.Dispose()
    End Sub

    Private Sub WMLeftButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WMLeftButton.Click
        OpenWatermarks(True, WMTextLeft.Text)
    End Sub

    Private Sub WMRightButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WMRightButton.Click
        OpenWatermarks(False, WMTextRight.Text)
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub
End Class
