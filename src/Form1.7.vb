' Runs HDR processing over every loaded file and writes the results to disk. Process walks
' HDRFiles: it converts each image, smooths it again only when needed, computes the HDR result
' and, when several files are loaded, saves each one automatically. SaveImage resizes the
' processed bitmap by blending a bicubic and a bilinear rendering, adds watermarks and a Software
' metadata tag that names the preset, then writes the chosen format and an optional JPEG
' thumbnail. Save is the manual single-file path behind the Save button. Both callers pass the
' output format to SaveImage through SaveFileDialog1.FilterIndex (1 JPEG, 2 PNG, 3 GIF, 4 TIFF),
' so it must be set before SaveImage runs.
Option Compare Text

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Seven-character codes compared with the CodePreset result in SaveImage, which swaps a
    ''' matching code for a readable preset name in the saved metadata; under Option Compare Text
    ''' the match ignores letter case, so "855335a" would also match here.
    ''' </summary>
    Const PresetDefault As String = "5555555"
    Const PresetSharp As String = "7552257"
    Const PresetVerySharp As String = "855335A"
    Const PresetArchitecture As String = "A456357"
    Const PresetLandscape As String = "3565553"
    Const PresetMacro As String = "3668857"
    Const PresetPeople As String = "6654655"
    Const PresetTransport As String = "8776657"
    Const PresetWildlife As String = "A555355"
    Const PresetArtistic As String = "357A755"
    Const PresetDetailed As String = "A555857"
    Const PresetNatural As String = "3553753"
    Const PresetBold As String = "A777555"
    Const PresetTinted As String = "A52AA55"
    Const PresetBlackWhite As String = "A504857"

    ''' <summary>
    ''' Kept between saves so the previous save bitmap can be disposed before a new one replaces it;
    ''' it holds the blended, watermarked image with the copied metadata.
    ''' </summary>
    Private aSaveBitmap As Bitmap 'Image that is saved
    ''' <summary>
    ''' Disposed and rebuilt on each save that has the thumbnail option checked.
    ''' </summary>
    Private aThumbBitmap As Bitmap 'Thumbnail image
    ''' <summary>
    ''' Smoothing level used by the last Process pass; a different level on the next pass forces
    ''' smoothing to run again.
    ''' </summary>
    Private nLastSmoothing As Integer ' Holdes smoothing value used

    ''' <summary>
    ''' nIdx picks the InputData set: 0 marks the full result as processed, any other value marks
    ''' the preview. The first file is used as already loaded, and only later files are loaded
    ''' inside the loop. Returns False at once when no files are loaded or when CalculateHDR fails.
    ''' </summary>
    Private Function Process(ByVal nIdx As UInt16) As Boolean ' Processes exposure information
        Dim HDRFile As HDRFile
        Dim i As Long
        If HDRFiles.Count = 0 Then Exit Function

        CurrentData = nIdx
        bProcessing = True

        DisableButtons(True)
        Dim startTime As Date = Now()

        UpdateFunctions()

        For Each HDRFile In HDRFiles
            If HDRFiles.IndexOf(HDRFile) > 0 Then
                LoadItem(HDRFile)
            End If

            MemRGBtoHSL(InputData(CurrentData))

            With InputData(CurrentData)
                ' Megapixels are rounded to the nearest whole number in Double, e.g. 4000x3000
                ' gives 12 + 0.5, which truncates to 12.
                ProgressLabel.Text = "Image " & (HDRFiles.IndexOf(HDRFile) + 1) & " of " & HDRFiles.Count & " - " & HDRFile.InputFile & " (" & Trim(Str(.W)) & "x" & Trim(Str(.H)) & ") " & Trim(Str(Int((CDbl(.W) * .H) / 1000000 + 0.5))) & "MP not processed"
                ProgressLabel.Invalidate()
            End With

            ' ReDim upper bounds give PixCount + 1 elements (indexes 0..PixCount), while the fill
            ' loop below uses only 0..PixCount - 1.
            ReDim nMins(InputData(CurrentData).PixCount), nMaxs(InputData(CurrentData).PixCount)
            ' When several boxes are checked, the last one wins; when none is checked,
            ' nUserSmoothing keeps its earlier value.
            If AdvancedOptions.Smooth0.Checked Then nUserSmoothing = 0
            If AdvancedOptions.Smooth1.Checked Then nUserSmoothing = 1
            If AdvancedOptions.Smooth2.Checked Then nUserSmoothing = 2
            If AdvancedOptions.Smooth3.Checked Then nUserSmoothing = 3
            If AdvancedOptions.Smooth4.Checked Then nUserSmoothing = 4

            ' Smoothing runs again only when the level changed or the current index's result is
            ' not marked processed. For example, a second preview at the same level skips it and
            ' reuses nOBSmooth.
            If (nLastSmoothing <> nUserSmoothing) Or (CurrentData = 1 And Not bPreviewProcessed) Or (CurrentData = 0 And Not bFullProcessed) Then
                SizeWorkingArrays()
                Smooth(HDRFile)
            End If

            nLastSmoothing = nUserSmoothing

            'Min and max pixel RGB are the same
            For i = 0 To (InputData(CurrentData).PixCount - 1)
                ' Each pixel's minimum and maximum start equal to its smoothed value before
                ' CalculateHDR uses them.
                nMins(i) = nOBSmooth(i)
                nMaxs(i) = nOBSmooth(i)
            Next

            ' A failed calculation leaves the loop at once, so later files are not processed or
            ' saved.
            If Not CalculateHDR(HDRFile) Then
                Return False
            End If

            ' The working arrays now hold only this index's data, so clearing the other flag makes
            ' the next run at the other index smooth again.
            If CurrentData = 0 Then
                bFullProcessed = True
                bPreviewProcessed = False
            Else
                bPreviewProcessed = True
                bFullProcessed = False
            End If

            UpdateImage(HDRFile)

            ' Only batches save themselves; a single file waits for the Save button.
            If HDRFiles.Count > 1 Then
                'Start saving this automatically
                Dim sNewFilename As String = GetNewFilename(HDRFile, False)
                Dim sNewThumbFilename As String = GetNewFilename(HDRFile, True)

                Dim newFilter As String

                ' The filter order fixes the FilterIndex values used here and read back in
                ' SaveImage.
                newFilter = "JPEG Files (*.jpg)|*.jpg|PNG Files (*.png)|*.png|GIF Files (*.gif)|*.gif|48-bit TIFF Files (*.tiff)|*.tiff"

                ' CompareMethod.Text matches the token in any letter case.
                If JpegOption.Checked Then
                    sNewFilename = Replace(sNewFilename, "<EXT>", "JPG", , , CompareMethod.Text)
                    sNewFilename = Replace(sNewFilename, "<ext>", "jpg", , , CompareMethod.Text)
                    SaveFileDialog1.Filter = newFilter
                    SaveFileDialog1.FilterIndex = 1
                ElseIf PngOption.Checked Then
                    sNewFilename = Replace(sNewFilename, "<EXT>", "PNG", , , CompareMethod.Text)
                    sNewFilename = Replace(sNewFilename, "<ext>", "png", , , CompareMethod.Text)
                    SaveFileDialog1.Filter = newFilter
                    SaveFileDialog1.FilterIndex = 2
                ElseIf TiffOption.Checked Then
                    sNewFilename = Replace(sNewFilename, "<EXT>", "TIFF", , , CompareMethod.Text)
                    sNewFilename = Replace(sNewFilename, "<ext>", "tiff", , , CompareMethod.Text)
                    SaveFileDialog1.Filter = newFilter
                    SaveFileDialog1.FilterIndex = 4
                Else
                    sNewFilename = Replace(sNewFilename, "<EXT>", "GIF", , , CompareMethod.Text)
                    sNewFilename = Replace(sNewFilename, "<ext>", "gif", , , CompareMethod.Text)
                    SaveFileDialog1.Filter = newFilter
                    SaveFileDialog1.FilterIndex = 3
                End If

                ' OutputFile and Saved change only when SaveImage reports success.
                If SaveImage(sNewFilename, sNewThumbFilename) Then
                    HDRFile.OutputFile = sNewFilename
                    HDRFile.Saved = True
                End If
            End If

            ' A thumbnail is rebuilt only after a full-resolution pass, not after a preview.
            If CurrentData = 0 Then
                HDRFile.Processed = True
                HDRFile.BuildThumbnail(True)
            End If

            ' Once run, this handler stays in force for the rest of the method, so errors in later
            ' iterations also resume at the next statement.
            On Error Resume Next
            Me.Refresh()
        Next HDRFile

        'Reset progress
        bProcessing = False

        ' Minutes and Seconds are TimeSpan components: 125 seconds shows as 2 minutes 5 seconds.
        Dim processingTime As TimeSpan = Now() - startTime

        ' A single full result is reported as not saved because only batches save automatically.
        If HDRFiles.Count = 1 Then
            If CurrentData = 0 Then
                ProgressLabel.Text = "Complete but not saved, Time taken " & Trim(Str(processingTime.Minutes)) & " minutes " & Trim(Str(processingTime.Seconds)) & " seconds"
            Else
                ProgressLabel.Text = "Preview complete."
            End If
        Else
            ProgressLabel.Text = "All " & Trim(Str(HDRFiles.Count)) & " complete and saved, Time taken " & Trim(Str(processingTime.Minutes)) & " minutes " & Trim(Str(processingTime.Seconds)) & " seconds"
        End If
        ProgressLabel.Invalidate()
        DisableButtons(False)
    End Function
    ''' <summary>
    ''' Linear search of the installed GDI+ encoders by MIME type; returns Nothing when none
    ''' matches. Under Option Compare Text the comparison ignores case.
    ''' </summary>
    Private Shared Function GetEncoderInfo(ByVal mimeType As String) As Imaging.ImageCodecInfo
        Dim j As Integer
        Dim encoders As Imaging.ImageCodecInfo()
        encoders = Imaging.ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = mimeType Then Return encoders(j)
        Next j
        Return Nothing
    End Function
    ''' <summary>
    ''' Renders aNewBitmap at the save size, blends two interpolations, adds watermarks and
    ''' metadata, then writes the file in the format chosen by SaveFileDialog1.FilterIndex. Any
    ''' exception is shown in a message box, the buttons are enabled again, and the function returns
    ''' False.
    ''' </summary>
    Public Function SaveImage(ByVal sNewFilename As String, ByVal sNewThumbFilename As String) As Boolean
        Try
            ProgressLabel.Text = "Saving..." & sNewFilename
            ProgressLabel.Invalidate()

            nSaveW = aOriginalBitmap.Width
            nSaveH = aOriginalBitmap.Height
            ' Val returns 0 for blank or non-numeric text.
            Dim width As Integer = Val(AdvancedOptions.MaximumWidthAfter.Text)
            Dim height As Integer = Val(AdvancedOptions.MaximumHeightAfter.Text)

            ' With both limits the image fits inside the box and is never enlarged. For example,
            ' 4000x3000 with a limit of 1920x1080 gives 3000/1080 ≈ 2.78 > 4000/1920 ≈ 2.08, so
            ' the size becomes 1440x1080.
            If AdvancedOptions.Resize2After.Checked AndAlso AdvancedOptions.Resize3After.Checked Then
                'Resizing, should maintain original aspect ratio
                If nSaveH / height > nSaveW / width Then
                    nSaveW = Math.Min(nSaveW, (height * nSaveW) / nSaveH)
                    nSaveH = Math.Min(nSaveH, height)
                Else
                    nSaveH = Math.Min(nSaveH, (width * nSaveH) / nSaveW)
                    nSaveW = Math.Min(nSaveW, width)
                End If
            ElseIf AdvancedOptions.Resize2After.Checked Then
                ' A width-only limit scales the height by the same ratio and applies only when the
                ' image is wider than the limit.
                If nSaveW > width Then
                    nSaveH = Math.Min(nSaveH, (nSaveH * width) / nSaveW)
                    nSaveW = width
                End If
            ElseIf AdvancedOptions.Resize3After.Checked Then
                ' A height-only limit mirrors the width case.
                If nSaveH > height Then
                    nSaveW = Math.Min(nSaveW, (nSaveW * height) / nSaveH)
                    nSaveH = height
                End If
            End If

            'Mark - Image attributes used to keep true color information

            Dim myImageAttributes As New System.Drawing.Imaging.ImageAttributes
            ' TileFlipXY mirrors edge pixels for the interpolation filters, so the borders do not
            ' blend with transparent black.
            myImageAttributes.SetWrapMode(System.Drawing.Drawing2D.WrapMode.TileFlipXY)

            Dim aBicubicBitmap As Bitmap = New Bitmap(nSaveW, nSaveH, Imaging.PixelFormat.Format24bppRgb)

            Dim aBicubicGraphics As Graphics
            aBicubicGraphics = Graphics.FromImage(aBicubicBitmap)
            aBicubicGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            ' The source rectangle uses aOriginalBitmap's size, and the whole image is scaled into
            ' nSaveW x nSaveH.
            aBicubicGraphics.DrawImage(aNewBitmap, New Rectangle(0, 0, nSaveW, nSaveH), 0, 0, aOriginalBitmap.Width, aOriginalBitmap.Height, GraphicsUnit.Pixel, myImageAttributes)
            aBicubicGraphics.Dispose()

            Dim aBilinearBitmap As Bitmap = New Bitmap(nSaveW, nSaveH, Imaging.PixelFormat.Format24bppRgb)

            Dim aBilinearGraphics As Graphics
            aBilinearGraphics = Graphics.FromImage(aBilinearBitmap)
            aBilinearGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBilinear
            aBilinearGraphics.DrawImage(aNewBitmap, New Rectangle(0, 0, nSaveW, nSaveH), 0, 0, aOriginalBitmap.Width, aOriginalBitmap.Height, GraphicsUnit.Pixel, myImageAttributes)
            aBilinearGraphics.Dispose()

            ' q weights the bicubic copy and 1 - q the bilinear one. With nResizedW 1000 and
            ' nSaveW 800, q = 0.2, so the result is 20% bicubic and 80% bilinear.
            Dim q As Double = 1 - (nSaveW / nResizedW)

            ' VB upper bounds make each array (nSaveW + 1) x (nSaveH + 1); the loops use only
            ' 0..nSaveW - 1 and 0..nSaveH - 1.
            Dim aR2(nSaveW, nSaveH) As Single ' Holds contributing red pixel array
            Dim aG2(nSaveW, nSaveH) As Single ' Holds contributing green pixel array
            Dim aB2(nSaveW, nSaveH) As Single ' Holds contributing blue pixel array

            Dim i As Long  ' Pointer into Bitmap data
            Dim j As Long  ' Seperate pointer into Bitmap data
            Dim X As Integer  ' Used to count columns through Bitmap
            Dim Y As Integer  ' Used to count rows through Bitmap
            Dim nStride As Long ' Row length in bytes, padding included

            ' For example, width 1441 gives 4323 bytes, which is padded to 4324; every row starts
            ' at Y * nStride.
            nStride = nSaveW * 3
            'Byte sized images (RGB = 3 byte)
            'Bitmap is padded to multiple of four each line
            Do While nStride Mod 4 <> 0
                nStride = nStride + 1
            Loop

            ' The loops read the locked bitmap through g_PixBytes in 24bpp byte order: blue at
            ' offset i, green at i + 1, red at i + 2.
            LockBitmap(aBicubicBitmap)

            For Y = 0 To nSaveH - 1
                i = Y * nStride
                For X = 0 To nSaveW - 1
                    aR2(X, Y) = g_PixBytes(i + 2) * q ' Save the current red pixel value
                    aG2(X, Y) = g_PixBytes(i + 1) * q ' Save the current green pixel value
                    aB2(X, Y) = g_PixBytes(i) * q ' Save the current blue pixel value
                    i = i + 3 ' Move pointer to next pixel
                Next X
            Next Y

            UnlockBitmap(aBicubicBitmap)

            ' Switches the weight to the bilinear share, so the two weights add up to 1.
            q = 1 - q

            LockBitmap(aBilinearBitmap)

            For Y = 0 To nSaveH - 1
                j = Y * nStride
                For X = 0 To nSaveW - 1
                    aR2(X, Y) = aR2(X, Y) + (g_PixBytes(j + 2) * q) ' Save the current red pixel value
                    aG2(X, Y) = aG2(X, Y) + (g_PixBytes(j + 1) * q) ' Save the current green pixel value
                    aB2(X, Y) = aB2(X, Y) + (g_PixBytes(j) * q) ' Save the current blue pixel value
                    j = j + 3
                Next X
            Next Y

            UnlockBitmap(aBilinearBitmap)

            aBicubicBitmap.Dispose()
            aBilinearBitmap.Dispose()
            ' Both intermediate bitmaps are released before the next large allocation.
            System.GC.Collect()

            If aSaveBitmap IsNot Nothing Then aSaveBitmap.Dispose()
            ' aSaveBitmap has the same width and format as the blended copies, so the same stride
            ' nStride applies.
            aSaveBitmap = New Bitmap(nSaveW, nSaveH, Imaging.PixelFormat.Format24bppRgb)
            ' Writing g_PixBytes between Lock and Unlock is how the blended values reach
            ' aSaveBitmap.
            LockBitmap(aSaveBitmap)

            'lock bitmap
            For Y = 0 To nSaveH - 1
                i = Y * nStride

                For X = 0 To nSaveW - 1
                    g_PixBytes(i + 2) = CByte(aR2(X, Y)) ' Set the current red pixel value
                    g_PixBytes(i + 1) = CByte(aG2(X, Y)) ' Set the current green pixel value
                    g_PixBytes(i) = CByte(aB2(X, Y)) ' Set the current blue pixel value
                    i = i + 3 ' Move pointer to next pixel
                Next X
            Next Y

            'unlock bitmap
            UnlockBitmap(aSaveBitmap)
            ' Shrinking the arrays lets the collector reclaim the full-size channel buffers.
            ReDim aR2(1, 1), aG2(1, 1), aB2(1, 1)
            System.GC.Collect()

            'Mark - Option: Add Watermark first
            Dim sLeftText As String = ""
            ' Text is used only when its side's checkbox is set; otherwise an empty string is
            ' passed.
            If AdvancedOptions.WMLeft.Checked Then sLeftText = AdvancedOptions.WMTextLeft.Text
            Dim sRightText As String = ""
            If AdvancedOptions.WMRight.Checked Then sRightText = AdvancedOptions.WMTextRight.Text

            ' Each call fills only its own side's text and image slots and leaves the other side
            ' empty.
            AddWatermark(LeftWatermarkType, aSaveBitmap, sLeftText, "", LeftWatermarkBrush, LeftWatermarkFont, LeftWatermarkBmp, Nothing)
            AddWatermark(RightWatermarkType, aSaveBitmap, "", sRightText, RightWatermarkBrush, RightWatermarkFont, Nothing, RightWatermarkBmp)

            ' JPEG is the fallback when FilterIndex is outside 1..4.
            Dim ImageFormat As Imaging.ImageFormat = Imaging.ImageFormat.Jpeg
            If SaveFileDialog1.FilterIndex = 1 Then
                ImageFormat = Imaging.ImageFormat.Jpeg
            End If
            If SaveFileDialog1.FilterIndex = 2 Then
                ImageFormat = Imaging.ImageFormat.Png
            End If
            If SaveFileDialog1.FilterIndex = 3 Then
                ImageFormat = Imaging.ImageFormat.Gif
            End If
            If SaveFileDialog1.FilterIndex = 4 Then
                ImageFormat = Imaging.ImageFormat.Tiff
            End If

            ' A code that matches none of the constants is written into the tag unchanged.
            Dim sPreset As String = CodePreset()

            If sPreset = PresetDefault Then
                sPreset = "Default"
            End If
            If sPreset = PresetSharp Then
                sPreset = "Sharp"
            End If
            If sPreset = PresetVerySharp Then
                sPreset = "Very Sharp"
            End If
            If sPreset = PresetArchitecture Then
                sPreset = "Architecture"
            End If
            If sPreset = PresetLandscape Then
                sPreset = "Landscape"
            End If
            If sPreset = PresetMacro Then
                sPreset = "Macro"
            End If
            If sPreset = PresetPeople Then
                sPreset = "People"
            End If
            If sPreset = PresetTransport Then
                sPreset = "Transport"
            End If
            If sPreset = PresetWildlife Then
                sPreset = "Wildlife"
            End If
            If sPreset = PresetArtistic Then
                sPreset = "Artistic"
            End If
            If sPreset = PresetDetailed Then
                sPreset = "Detailed"
            End If
            If sPreset = PresetNatural Then
                sPreset = "Natural"
            End If
            If sPreset = PresetBold Then
                sPreset = "Bold"
            End If
            If sPreset = PresetTinted Then
                sPreset = "Tinted"
            End If
            If sPreset = PresetBlackWhite Then
                sPreset = "Black&White"
            End If

            ' Encoded one character per byte and null-terminated for the tag. bString has s.Length
            ' + 2 elements, so its last two bytes are 0.
            Dim s As String = "AutoHDR " & sVersion & " [" & sPreset & "]"
            Dim bString(s.Length + 1) As Byte
            Dim k As Integer
            For k = 1 To s.Length
                bString(k - 1) = Asc(Mid(s, k, 1))
            Next
            bString(s.Length) = 0

            Dim pItem As Imaging.PropertyItem
            Dim bPropSet As Boolean = False

            ' Each source property is copied. An existing Software tag (0x131) is first
            ' overwritten with the new string.
            For Each pItem In aOriginalBitmap.PropertyItems
                If pItem.Id = &H131 Then
                    pItem.Value = bString
                    pItem.Len = s.Length + 1
                    bPropSet = True
                End If

                ' Tags 0x201 and 0x202 (embedded JPEG thumbnail offset and length) and 0x501B
                ' (thumbnail data) are not copied, so the source's thumbnail is not carried over.
                If Not ((pItem.Id = &H201) OrElse (pItem.Id = &H202) OrElse (pItem.Id = &H501B)) Then
                    aSaveBitmap.SetPropertyItem(pItem)
                End If
            Next
            ' PropertyItem has no public constructor, so the first existing item is reused as a
            ' template. When the source has no properties, no Software tag is written.
            If Not bPropSet Then
                If aOriginalBitmap.PropertyItems.Count > 0 Then
                    pItem = aOriginalBitmap.PropertyItems(0)
                    pItem.Id = &H131
                    pItem.Value = bString
                    pItem.Len = s.Length + 1
                    aSaveBitmap.SetPropertyItem(pItem)
                End If
            End If

            If SaveFileDialog1.FilterIndex = 4 Then
                'Save as TIFF
                SaveTiffImage(sNewFilename)
            ElseIf SaveFileDialog1.FilterIndex = 1 Then
                '~~> Set the EncoderParameters object and the
                '~~> quality parameter of the Encoder object
                Dim myEncoderParameters As New Imaging.EncoderParameters(1)
                ' The field is inverted and clamped: "10" gives quality 90, blank gives 100, and
                ' "150" gives 0.
                Dim iQuality As Integer = Math.Max(0, Math.Min(100, 100 - Val(AdvancedOptions.JPEGQuality.Text)))
                Dim myEncoderParameter As New Imaging.EncoderParameter(Imaging.Encoder.Quality, iQuality)

                myEncoderParameters.Param(0) = myEncoderParameter
                '~~> When the quality parameter is set we save the image
                '~~> to the save path
                aSaveBitmap.Save(sNewFilename, GetEncoderInfo("image/jpeg"), myEncoderParameters)
            Else
                aSaveBitmap.Save(sNewFilename, ImageFormat)
            End If

            'Mark - save thumbnail (if option is checked, build and save a thumbnail)
            If AdvancedOptions.ThumbnailBox.Checked Then
                ' The thumbnail is scaled from aNewBitmap, not from the resized save image, so it
                ' carries no watermark or metadata.
                Dim nThumbW As Integer = aNewBitmap.Width
                Dim nThumbH As Integer = aNewBitmap.Height
                Dim thumbWidth As Integer = Val(AdvancedOptions.MaximumWidthThumb.Text)
                Dim thumbHeight As Integer = Val(AdvancedOptions.MaximumHeightThumb.Text)

                ' In the combined case, unlike the save size, the limiting side is set to the
                ' maximum even when the image is smaller, so the thumbnail can be enlarged.
                If AdvancedOptions.Option2Thumb.Checked AndAlso AdvancedOptions.Option3Thumb.Checked Then
                    'Resizing, should maintain original aspect ratio
                    If nThumbH / thumbHeight > nThumbW / thumbWidth Then
                        nThumbW = (thumbHeight * nThumbW) / nThumbH
                        nThumbH = thumbHeight
                    Else
                        nThumbH = (thumbWidth * nThumbH) / nThumbW
                        nThumbW = thumbWidth
                    End If
                ElseIf AdvancedOptions.Option2Thumb.Checked Then
                    If nThumbW > thumbWidth Then
                        nThumbH = (nThumbH * thumbWidth) / nThumbW
                        nThumbW = thumbWidth
                    End If
                ElseIf AdvancedOptions.Option3Thumb.Checked Then
                    If nThumbH > thumbHeight Then
                        nThumbW = (nThumbW * thumbHeight) / nThumbH
                        nThumbH = thumbHeight
                    End If
                End If

                'create bitmap
                If aThumbBitmap IsNot Nothing Then aThumbBitmap.Dispose()
                ' Replaces any earlier thumbnail bitmap after disposing it.
                aThumbBitmap = New Bitmap(nThumbW, nThumbH, Imaging.PixelFormat.Format24bppRgb)

                Dim NewGrfx As Graphics
                NewGrfx = Graphics.FromImage(aThumbBitmap)
                NewGrfx.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                NewGrfx.DrawImage(aNewBitmap, New Rectangle(0, 0, nThumbW, nThumbH), 0, 0, aNewBitmap.Width, aNewBitmap.Height, GraphicsUnit.Pixel, myImageAttributes)
                NewGrfx.Dispose()

                ' The thumbnail is always JPEG, whatever the main format, so its extension token
                ' is replaced with JPG.
                sNewThumbFilename = Replace(sNewThumbFilename, "<EXT>", "JPG", , , CompareMethod.Text)
                sNewThumbFilename = Replace(sNewThumbFilename, "<ext>", "jpg", , , CompareMethod.Text)

                aThumbBitmap.Save(sNewThumbFilename, Imaging.ImageFormat.Jpeg)
            End If

            ProgressLabel.Text = "Saved in " & sNewFilename
            ProgressLabel.Invalidate()
            System.GC.Collect()
            SaveImage = True
        Catch ex As Exception
            ' The caller sees False and leaves Saved unset.
            MsgBox(ex.ToString, , "An error occured during saving...")
            DisableButtons(False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Manual save for exactly one loaded image. It builds a default name and format from the
    ''' option buttons, then lets the user confirm or change both in the dialog.
    ''' </summary>
    Private Sub Save()
        Dim sNewFilename As String
        Dim newFilter As String
        Dim aResult As DialogResult

        If HDRFiles.Count = 0 Then
            MsgBox("You must load an image first")
            Exit Sub
        End If

        ' Batches are saved inside Process, so a manual save is refused when more than one file is
        ' loaded.
        If (HDRFiles.Count > 1) Then
            MsgBox("Multiple files are saved automatically after processing.")
            Exit Sub
        End If

        sNewFilename = GetNewFilename(HDRFiles(0), False)
        Dim sNewThumbFilename As String = GetNewFilename(HDRFiles(0), True)
        ' Cleared before the filter and default name are filled in below.
        SaveFileDialog1.FileName = ""

        newFilter = "JPEG Files (*.jpg)|*.jpg|PNG Files (*.png)|*.png|GIF Files (*.gif)|*.gif|48-bit TIFF Files (*.tiff)|*.tiff"

        If JpegOption.Checked Then
            sNewFilename = Replace(sNewFilename, "<EXT>", "JPG", , , CompareMethod.Text)
            sNewFilename = Replace(sNewFilename, "<ext>", "jpg", , , CompareMethod.Text)
            SaveFileDialog1.Filter = newFilter
            SaveFileDialog1.FilterIndex = 1
        ElseIf PngOption.Checked Then
            sNewFilename = Replace(sNewFilename, "<EXT>", "PNG", , , CompareMethod.Text)
            sNewFilename = Replace(sNewFilename, "<ext>", "png", , , CompareMethod.Text)
            SaveFileDialog1.Filter = newFilter
            SaveFileDialog1.FilterIndex = 2
        ElseIf TiffOption.Checked Then
            sNewFilename = Replace(sNewFilename, "<EXT>", "TIFF", , , CompareMethod.Text)
            sNewFilename = Replace(sNewFilename, "<ext>", "tiff", , , CompareMethod.Text)
            SaveFileDialog1.Filter = newFilter
            SaveFileDialog1.FilterIndex = 4
        Else
            sNewFilename = Replace(sNewFilename, "<EXT>", "GIF", , , CompareMethod.Text)
            sNewFilename = Replace(sNewFilename, "<ext>", "gif", , , CompareMethod.Text)
            SaveFileDialog1.Filter = newFilter
            SaveFileDialog1.FilterIndex = 3
        End If

        ' The directory prefix is cut off so the dialog opens in that folder with only the bare
        ' file name filled in.
        sDirectory = GetDirName(sNewFilename)
        sNewFilename = Mid(sNewFilename, Len(sDirectory) + 1)
        SaveFileDialog1.InitialDirectory = sDirectory
        SaveFileDialog1.FileName = sNewFilename
        ' SaveImage reads SaveFileDialog1.FilterIndex afterwards, so a filter the user picks in
        ' the dialog overrides the option buttons.
        aResult = SaveFileDialog1.ShowDialog
        If aResult = DialogResult.OK Then
            sNewFilename = SaveFileDialog1.FileName
            ' The thumbnail name comes from GetNewFilename, not from the dialog.
            If SaveImage(sNewFilename, sNewThumbFilename) Then HDRFiles(0).Saved = True
        End If

        ' Errors while repainting are ignored.
        On Error Resume Next
        Me.Refresh()
    End Sub

    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        Save()
    End Sub

End Class
