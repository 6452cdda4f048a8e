' Aligns a set of exposures of one scene to the middle exposure, merges them into one image, and
' saves images as 16-bit TIFF; two small matrix helpers sit alongside. LoadExposures turns each
' resized exposure into a thresholded grayscale map and finds a whole-image shift by
' coarse-to-fine block matching, then one shift per quadrant. It interpolates those four shifts
' across the frame while averaging all exposures with mid-tone weights, stretches the luminance,
' and passes the result to InputData(0), the displayed bitmaps and a one-entry HDRFiles list.
' Pixel bytes are read from g_PixBytes only between LockBitmap and UnlockBitmap. SaveTiffImage
' box-filters OutputData(0) down to nSaveW by nSaveH, builds the whole file in BinaryData by
' advancing nPointer through the Put helpers, then writes it in one call.
Imports System.Drawing.Imaging

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Output buffer for SaveTiffImage; nPointer is the byte position the Put helpers write at, as
    ''' the offset comments in that method trace.
    ''' </summary>
    Private BinaryData() As Byte
    ''' <summary>
    ''' Bytes of the bitmap locked by LockBitmap, read in rows nBytes long with 3 bytes per pixel,
    ''' the byte at +2 used as red and +0 as blue.
    ''' </summary>
    Public g_PixBytes() As Byte
    ''' <summary>
    ''' Tested before Application.DoEvents, so messages are pumped only while this is Nothing.
    ''' </summary>
    Private m_BitmapData As BitmapData
    ''' <summary>
    ''' Set for the duration of LoadExposures and cleared at its end, together with DisableButtons.
    ''' </summary>
    Private bProcessing As Boolean
    Private aCombinedBitmap As Bitmap
    ''' <summary>
    ''' Target size of the saved TIFF; SaveTiffImage resamples from nResizedW by nResizedH to this
    ''' size.
    ''' </summary>
    Private nSaveW As Integer
    Private nSaveH As Integer
    Private nPointer As Long
    ''' <summary>
    ''' Written as the first two bytes of the TIFF header; "II" marks the file as little-endian.
    ''' </summary>
    Private sByteOrder As String

    ''' <summary>
    ''' Expects HDRFiles to hold every exposure and nResizedW/nResizedH to describe their
    ''' ResizedBitmap. It shrinks nResizedW/nResizedH to the area all exposures share and replaces
    ''' HDRFiles with one placeholder entry. Answering No exits before anything changes.
    ''' </summary>
    Public Sub LoadExposures()
        If MsgBox("This is an advanced step which is only used for multiple-exposure HDR" & vbLf & vbLf & "Are the images you have selected *all* exposures of the same scene?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub

        bProcessing = True
        DisableButtons(True)
        Dim aCount As Integer

        FileNameLbl.Text = "Multiple exposures (" & HDRFiles.Count & ")"
        For Each aHDRFile As HDRFile In HDRFiles
            ProgressLabel.Text = "Loading exposure " & Trim(Str(HDRFiles.IndexOf(aHDRFile) + 1)) & " of " & Trim(Str(HDRFiles.Count))
            ProgressLabel.Invalidate()
            LoadOneExposure(aHDRFile)
        Next aHDRFile

        Dim e As Integer
        Dim xi, yi As Integer
        ' Every file is zeroed first because the alignment loop skips the center image, which must
        ' keep a zero shift.
        For e = 0 To HDRFiles.Count - 1
            HDRFiles(e)._avgXOffset = 0
            HDRFiles(e)._avgYOffset = 0
            For xi = 0 To 1
                For yi = 0 To 1
                    HDRFiles(e)._subXOffset(xi, yi) = 0
                    HDRFiles(e)._subYOffset(xi, yi) = 0
                Next yi
            Next xi
        Next e

        Dim nBytes As Long
        ' Row stride: three bytes per pixel rounded up to a multiple of four, e.g. width 101 gives
        ' 303, padded to 304.
        nBytes = (3 * nResizedW) : While (nBytes Mod 4 <> 0) : nBytes += 1 : End While

        ' Layer 0 holds the reference exposure and layer 1 the exposure being aligned, each as
        ' grayscale in about 0..1 passed through Threshold.
        Dim thresholdMap(2, nResizedW, nResizedH) As Double

        Dim centerImage As Integer
        Dim grayX, grayY As Integer
        Dim refPos As Long

        ' The middle exposure is the reference: 5 files give index 2, and 4 files also give 2.
        centerImage = HDRFiles.Count \ 2

        LockBitmap(HDRFiles(centerImage).ResizedBitmap)
        For grayY = 0 To nResizedH - 1
            refPos = grayY * nBytes
            For grayX = 0 To nResizedW - 1
                ' 54 + 183 + 19 = 256, so the first division gives a weighted mean of the three
                ' bytes and the second scales it to about 0..1; white (255, 255, 255) gives
                ' 255/256.
                thresholdMap(0, grayX, grayY) = ((g_PixBytes(refPos + 2) * 54) + (g_PixBytes(refPos + 1) * 183) + (g_PixBytes(refPos) * 19)) / 256 / 256
                refPos += 3
            Next grayX
        Next grayY
        UnlockBitmap(HDRFiles(centerImage).ResizedBitmap)

        Threshold(thresholdMap, 0, nResizedW, nResizedH)

        ProgressLabel.Text = "Auto-Aligning"
        ProgressLabel.Invalidate()

        Dim pos As Long
        Dim shiftX, shiftY As Double
        Dim blockSize As Integer
        Dim blockMap(,,) As Double
        Dim layer As Integer
        Dim diffCount, minDiffCount As Double
        Dim iXOffset, iYOffset As Integer
        Dim edgeX, edgeY As Integer
        Dim RefXOffset, RefYOffset As Integer
        Dim quadX, quadY As Integer
        Dim subBlockMap(,,) As Double
        Dim subLayer, cellX, cellY, subX, subY As Integer
        Dim subDiffCount, minSubDiffCount As Double
        Dim iSubXOffset, iSubYOffset As Integer
        Dim subEdgeX, subEdgeY As Integer

        For aCount = 0 To HDRFiles.Count - 1

            OneProgress.Value = CInt((aCount + 1) / HDRFiles.Count * 100)

            ' Only non-reference exposures are matched; the reference keeps the zero offsets set
            ' above.
            If aCount <> centerImage Then

                LockBitmap(HDRFiles(aCount).ResizedBitmap)

                For grayY = 0 To nResizedH - 1
                    pos = grayY * nBytes
                    For grayX = 0 To nResizedW - 1
                        thresholdMap(1, grayX, grayY) = ((g_PixBytes(pos + 2) * 54) + (g_PixBytes(pos + 1) * 183) + (g_PixBytes(pos) * 19)) / 256 / 256
                        pos += 3
                    Next grayX
                Next grayY
                UnlockBitmap(HDRFiles(aCount).ResizedBitmap)

                Threshold(thresholdMap, 1, nResizedW, nResizedH)

                shiftX = 0
                shiftY = 0

                ' Coarse-to-fine search. At each block size the best one-cell step is applied, and
                ' the step repeats at that size until the best step is (0, 0) or the shift passes
                ' 64; then the size halves. CInt(1 / 2) rounds 0.5 to even, giving 0, so the sizes
                ' run 16, 8, 4, 2, 1 and the loop ends.
                blockSize = 16

                While blockSize > 0

                    ' ReDim clears the map on every pass, so the sums start at zero. Sizing
                    ' assumes each dimension exceeds 256, so that the 128-pixel margin fits on
                    ' both sides; width 800 with blockSize 16 gives an upper index of 544 \ 16 + 1
                    ' = 35.
                    ReDim blockMap(2, (nResizedW - 256) \ blockSize + 1, (nResizedH - 256) \ blockSize + 1)

                    For layer = 0 To 1
                        For grayX = 0 To nResizedW - 257
                            For grayY = 0 To nResizedH - 257
                                ' Only layer 1 is shifted. Shifts can reach at most 80 + 8 + 4 + 2
                                ' + 1 = 95 pixels, which keeps sample positions inside the
                                ' 128-pixel margin. Dividing by blockSize squared averages each
                                ' block.
                                blockMap(layer, grayX \ blockSize, grayY \ blockSize) += thresholdMap(layer, grayX + 128 + layer * shiftX, grayY + 128 + layer * shiftY) / blockSize / blockSize
                            Next grayY
                        Next grayX
                    Next layer

                    Threshold(blockMap, 0, (nResizedW - 256) \ blockSize + 1, (nResizedH - 256) \ blockSize + 1)
                    Threshold(blockMap, 1, (nResizedW - 256) \ blockSize + 1, (nResizedH - 256) \ blockSize + 1)

                    For xi = -1 To 1
                        For yi = -1 To 1

                            diffCount = 0
                            ' Cells 1 to count - 1 are compared, so the neighbour at ±1 in layer 1
                            ' stays inside the map; cells equal to 0.5 in either layer are left
                            ' out of the count.
                            For edgeX = 1 To ((nResizedW - 256) \ blockSize) - 1
                                For edgeY = 1 To ((nResizedH - 256) \ blockSize) - 1

                                    If (blockMap(0, edgeX, edgeY) <> 0.5) Then

                                        If (blockMap(1, edgeX + xi, edgeY + yi) <> 0.5) Then

                                            If (blockMap(0, edgeX, edgeY) <> blockMap(1, edgeX + xi, edgeY + yi)) Then
                                                diffCount += 1
                                            End If
                                        End If
                                    End If
                                Next edgeY
                            Next edgeX

                            ' The first candidate (-1, -1) always resets the minimum. Ties keep the
                            ' earlier candidate, except that (0, 0) wins a tie, so content that
                            ' matches equally at every offset is not moved.
                            If (diffCount < minDiffCount) Or ((xi = -1) AndAlso (yi = -1)) Or ((diffCount = minDiffCount) AndAlso (xi = 0) AndAlso (yi = 0)) Then
                                minDiffCount = diffCount
                                iXOffset = xi
                                iYOffset = yi
                            End If

                        Next yi
                    Next xi

                    ' The chosen step is scaled by the block size, so xi = 1 at blockSize 16 moves
                    ' layer 1 by 16 pixels.
                    shiftX += iXOffset * blockSize
                    shiftY += iYOffset * blockSize

                    ' Halve when no step improves the match, or once the accumulated shift has
                    ' passed 64, so the search cannot keep drifting at one size.
                    If (iXOffset = 0 AndAlso iYOffset = 0) Or (Math.Abs(shiftX) > 64) Or (Math.Abs(shiftY) > 64) Then
                        blockSize = CInt(blockSize / 2)
                    End If
                End While

                ' The whole-image shift is the starting point for each quadrant's refinement.
                RefXOffset = shiftX
                RefYOffset = shiftY

                ' Each quadrant is refined separately with block sizes 4, 2 and 1, giving four
                ' local shifts that the merge interpolates across the frame.
                For quadX = 0 To 1
                    For quadY = 0 To 1

                        blockSize = 4
                        shiftX = RefXOffset
                        shiftY = RefYOffset
                        While blockSize > 0

                            ' The grid covers half the image minus the 256-pixel margin. quadX and
                            ' quadY add half the width or height to the sample position, so
                            ' quadrant (1, 0) reads the right half.
                            ReDim subBlockMap(2, (nResizedW \ 2 - 256) \ blockSize + 1, (nResizedH \ 2 - 256) \ blockSize + 1)

                            For subLayer = 0 To 1
                                For cellX = 0 To ((nResizedW \ 2 - 256) \ blockSize)
                                    For cellY = 0 To ((nResizedH \ 2 - 256) \ blockSize)
                                        subBlockMap(subLayer, cellX, cellY) = 0
                                    Next cellY
                                Next cellX

                                For subX = 0 To nResizedW \ 2 - 257
                                    For subY = 0 To nResizedH \ 2 - 257
                                        subBlockMap(subLayer, subX \ blockSize, subY \ blockSize) += thresholdMap(subLayer, subX + 128 + subLayer * shiftX + quadX * nResizedW \ 2, subY + 128 + subLayer * shiftY + quadY * nResizedH \ 2) / blockSize / blockSize
                                    Next subY
                                Next subX
                            Next subLayer

                            Threshold(subBlockMap, 0, (nResizedW \ 2 - 256) \ blockSize + 1, (nResizedH \ 2 - 256) \ blockSize + 1)
                            Threshold(subBlockMap, 1, (nResizedW \ 2 - 256) \ blockSize + 1, (nResizedH \ 2 - 256) \ blockSize + 1)

                            For xi = -1 To 1
                                For yi = -1 To 1

                                    subDiffCount = 0
                                    For subEdgeX = 1 To ((nResizedW \ 2 - 256) \ blockSize) - 1
                                        For subEdgeY = 1 To ((nResizedH \ 2 - 256) \ blockSize) - 1

                                            If Not (subBlockMap(0, subEdgeX, subEdgeY) = 0.5) Then

                                                If Not (subBlockMap(1, subEdgeX + xi, subEdgeY + yi) = 0.5) Then

                                                    If Not (subBlockMap(0, subEdgeX, subEdgeY) = subBlockMap(1, subEdgeX + xi, subEdgeY + yi)) Then
                                                        subDiffCount += 1
                                                    End If
                                                End If
                                            End If
                                        Next subEdgeY
                                    Next subEdgeX

                                    If (subDiffCount < minSubDiffCount) Or ((xi = -1) AndAlso (yi = -1)) Or ((subDiffCount = minSubDiffCount) AndAlso (xi = 0) AndAlso (yi = 0)) Then
                                        minSubDiffCount = subDiffCount
                                        iSubXOffset = xi
                                        iSubYOffset = yi
                                    End If
                                Next yi
                            Next xi

                            ' The chosen step is taken; a perfect match (no differing cells) then
                            ' ends refinement at once.
                            shiftX += iSubXOffset * blockSize
                            shiftY += iSubYOffset * blockSize
                            If minSubDiffCount = 0 Then
                                blockSize = 0
                            Else
                                If (iSubXOffset = 0 AndAlso iSubYOffset = 0) Or (Math.Abs(shiftX) > 64) Or (Math.Abs(shiftY) > 64) Then
                                    blockSize = CInt(blockSize / 2)
                                End If
                            End If
                        End While

                        ' Index (0, 0) holds the top-left quadrant's shift and (1, 1) the
                        ' bottom-right, which is the layout the merge interpolates.
                        HDRFiles(aCount)._subXOffset(quadX, quadY) = shiftX
                        HDRFiles(aCount)._subYOffset(quadX, quadY) = shiftY

                    Next quadY
                Next quadX
            End If
        Next aCount

        Debug1.Visible = False

        ' From here to the end of the method, any runtime error is skipped and execution continues
        ' at the next statement.
        On Error Resume Next
        Me.Refresh()
        If (m_BitmapData Is Nothing) Then Application.DoEvents()

        Dim maxXOffset, minXOffset, maxYOffset, minYOffset As Integer
        Dim nFile, qx, qy As Integer
        minYOffset = 0 : maxYOffset = 0 : minXOffset = 0 : maxXOffset = 0

        ' Finds the largest shift in each direction over every quadrant of every file. Both bounds
        ' start at 0, so minXOffset ends up as the largest leftward (negative) shift written as a
        ' positive number.
        For nFile = 0 To HDRFiles.Count - 1
            For qx = 0 To 1
                For qy = 0 To 1
                    If (-HDRFiles(nFile)._subYOffset(qx, qy) >= minYOffset) Then minYOffset = -HDRFiles(nFile)._subYOffset(qx, qy)
                    If (HDRFiles(nFile)._subYOffset(qx, qy) >= maxYOffset) Then maxYOffset = HDRFiles(nFile)._subYOffset(qx, qy)
                    If (-HDRFiles(nFile)._subXOffset(qx, qy) >= minXOffset) Then minXOffset = -HDRFiles(nFile)._subXOffset(qx, qy)
                    If (HDRFiles(nFile)._subXOffset(qx, qy) >= maxXOffset) Then maxXOffset = HDRFiles(nFile)._subXOffset(qx, qy)
                Next qy
            Next qx
        Next nFile

        ProgressLabel.Text = "Merging all exposures..."
        On Error Resume Next
        Me.Refresh()
        If (m_BitmapData Is Nothing) Then Application.DoEvents()

        ' The canvas shrinks to the area every exposure covers. X shifts from -5 to +3 cut the
        ' width by 8, and sampling later adds minXOffset (5), so column 0 never reads left of the
        ' source.
        nResizedW = nResizedW - minXOffset - maxXOffset
        nResizedH = nResizedH - minYOffset - maxYOffset

        ' The arrays are sized to the shrunken canvas; they accumulate weighted colour sums and
        ' the weight total per output pixel.
        Dim AverageR(nResizedW, nResizedH) As Single
        Dim AverageG(nResizedW, nResizedH) As Single
        Dim AverageB(nResizedW, nResizedH) As Single
        Dim WeightSum(nResizedW, nResizedH) As Single

        SizeAllArrays()

        Dim lumWeight(255) As Double
        Dim lum As Integer

        ' Hat-shaped weight favouring mid-tones: luminance 0 or 255 gives 0.01 ^ 0.25 ≈ 0.32 and
        ' values near 128 give about 1.0, so very dark and very bright samples count less.
        For lum = 0 To 255
            lumWeight(lum) = (0.5 - 0.49 * Math.Cos(6.283185307 * lum / 255)) ^ 0.25
        Next lum

        Dim nExposure, x, y As Integer
        Dim r1, r2, weight As Double
        Dim pixelPos As Long
        Dim pixR, pixG, pixB, hue, saturation, aLuminance As Double

        For nExposure = 0 To HDRFiles.Count - 1

            ProgressLabel.Text = "Adding exposure " & Trim(Str(nExposure + 1))
            On Error Resume Next
            Me.Refresh()
            If (m_BitmapData Is Nothing) Then Application.DoEvents()

            With HDRFiles(nExposure)

                LockBitmap(.ResizedBitmap)

                'interpolate offsets

                For y = 0 To nResizedH - 1
                    ' Each quadrant's shift is treated as belonging to its quadrant centre (H/4 or
                    ' 3H/4). It is interpolated linearly between the two centres and extrapolated
                    ' toward the edges. With H = 400, top shift 2 and bottom shift 6, y = 100
                    ' gives 2, y = 300 gives 6 and y = 0 gives 0.
                    Dim leftOffset(2), rightOffset(2) As Double
                    leftOffset(0) = ._subXOffset(0, 0) + (._subXOffset(0, 1) - ._subXOffset(0, 0)) / (nResizedH / 2) * (y - nResizedH / 4)
                    leftOffset(1) = ._subYOffset(0, 0) + (._subYOffset(0, 1) - ._subYOffset(0, 0)) / (nResizedH / 2) * (y - nResizedH / 4)
                    rightOffset(0) = ._subXOffset(1, 0) + (._subXOffset(1, 1) - ._subXOffset(1, 0)) / (nResizedH / 2) * (y - nResizedH / 4)
                    rightOffset(1) = ._subYOffset(1, 0) + (._subYOffset(1, 1) - ._subYOffset(1, 0)) / (nResizedH / 2) * (y - nResizedH / 4)

                    For x = 0 To nResizedW - 1

                        Dim xGridOffset(2) As Double
                        ' The same interpolation across x, between the left and right values,
                        ' gives a fractional shift for this pixel.
                        xGridOffset(0) = leftOffset(0) + (rightOffset(0) - leftOffset(0)) / (nResizedW / 2) * (x - nResizedW / 4)
                        xGridOffset(1) = leftOffset(1) + (rightOffset(1) - leftOffset(1)) / (nResizedW / 2) * (x - nResizedW / 4)
                        ' Int floors, so r1 is the weight of the lower column. A shift of 2.25
                        ' samples columns +2 and +3 with weights 0.75 and 0.25; a shift of -0.25
                        ' gives Int -1 and r1 0.25.
                        r1 = 1 - (xGridOffset(0) - Int(xGridOffset(0)))
                        r2 = 1 - (xGridOffset(1) - Int(xGridOffset(1)))
                        Dim bilinear(2, 2) As Double

                        bilinear(0, 0) = (r1 * r2) : bilinear(1, 0) = ((1 - r1) * r2) : bilinear(0, 1) = (r1 * (1 - r2)) : bilinear(1, 1) = ((1 - r1) * (1 - r2))
                        For xi = 0 To 1
                            For yi = 0 To 1
                                pixelPos = (y + minYOffset + Int(xGridOffset(1)) + yi) * nBytes + (x + minXOffset + Int(xGridOffset(0)) + xi) * 3
                                ' Positions outside the pixel buffer are skipped, so such samples
                                ' add nothing to the sums.
                                If pixelPos >= 0 AndAlso pixelPos + 2 < g_PixBytes.Length Then
                                    pixR = g_PixBytes(pixelPos + 2)
                                    pixG = g_PixBytes(pixelPos + 1)
                                    pixB = g_PixBytes(pixelPos)
                                    RGBtoHSL(pixR / 255, pixG / 255, pixB / 255, hue, saturation, aLuminance)
                                    ' A sample's weight is its bilinear share times the mid-tone
                                    ' weight of its own luminance, so each output pixel leans on
                                    ' the exposures that show it nearest mid-gray.
                                    weight = bilinear(xi, yi) * lumWeight(CInt(aLuminance * 255))

                                    AverageR(x, y) += pixR * weight
                                    AverageG(x, y) += pixG * weight
                                    AverageB(x, y) += pixB * weight
                                    WeightSum(x, y) += weight
                                End If
                            Next yi
                        Next xi

                    Next x
                Next y
                UnlockBitmap(.ResizedBitmap)
            End With

        Next nExposure

        Dim minLum, maxLum As Double
        Dim px, py As Integer

        minLum = 1.0#
        maxLum = 0.0#

        For px = 0 To nResizedW - 1
            For py = 0 To nResizedH - 1

                ' Turns the weighted sums into averages and records the lowest and highest
                ' luminance of the merged image for the stretch below.
                AverageR(px, py) /= WeightSum(px, py)
                AverageG(px, py) /= WeightSum(px, py)
                AverageB(px, py) /= WeightSum(px, py)
                RGBtoHSL(AverageR(px, py) / 255, AverageG(px, py) / 255, AverageB(px, py) / 255, hue, saturation, aLuminance)
                If (aLuminance < minLum) Then minLum = aLuminance
                If (aLuminance > maxLum) Then maxLum = aLuminance

            Next py
        Next px

        Dim tx, ty As Integer
        Dim newLuminance, lumDistance, newLumDistance As Double

        For tx = 0 To nResizedW - 1
            For ty = 0 To nResizedH - 1

                RGBtoHSL(AverageR(tx, ty) / 255, AverageG(tx, ty) / 255, AverageB(tx, ty) / 255, hue, saturation, aLuminance)
                ' Stretches luminance to the full 0..1 range, and scales saturation by how far the
                ' pixel moved relative to 0.5. Luminance 0.2 with range 0.1..0.9 becomes 0.125;
                ' its distance from 0.5 grows from 0.3 to 0.375, so saturation is multiplied by
                ' 1.075, then passed through cap with bounds 0 and 1.
                newLuminance = ((aLuminance - minLum) / (maxLum - minLum))
                lumDistance = Math.Abs(0.5 - aLuminance)
                newLumDistance = Math.Abs(0.5 - newLuminance)
                saturation = cap(saturation - saturation * (lumDistance - newLumDistance), 0, 1, False)
                HSLtoRGB(pixR, pixG, pixB, hue, saturation, newLuminance)
                AverageR(tx, ty) = pixR * 255
                AverageG(tx, ty) = pixG * 255
                AverageB(tx, ty) = pixB * 255

            Next ty
        Next tx
        SizeAllArrays()

        ' The result is stored row-major, at index y * width + x, scaled by nScaleResolution into
        ' unsigned 16-bit channels.
        InputData(0).ResizeRGB()
        Dim counter As ULong
        Dim outX, outY As Integer
        For outY = 0 To nResizedH - 1
            counter = outY * nResizedW
            For outX = 0 To nResizedW - 1
                InputData(0).pixRGB(counter).R = CUShort(AverageR(outX, outY) * nScaleResolution)
                InputData(0).pixRGB(counter).G = CUShort(AverageG(outX, outY) * nScaleResolution)
                InputData(0).pixRGB(counter).B = CUShort(AverageB(outX, outY) * nScaleResolution)
                counter += 1
            Next outX
        Next outY

        Dim g As System.Drawing.Graphics
        If Not (aCombinedBitmap Is Nothing) Then aCombinedBitmap.Dispose()
        ' After the old bitmap is disposed, the new bitmap becomes aOriginalBitmap itself.
        ' aNewBitmap is a separate copy for the preview, so the two can change independently.
        aCombinedBitmap = New Drawing.Bitmap(nResizedW, nResizedH, PixelFormat.Format24bppRgb)
        MemToBmp(InputData(0), aCombinedBitmap)
        If Not (aOriginalBitmap Is Nothing) Then aOriginalBitmap.Dispose()
        aOriginalBitmap = aCombinedBitmap
        OriginalBox.Image = aOriginalBitmap

        If Not (aNewBitmap Is Nothing) Then aNewBitmap.Dispose()
        aNewBitmap = New Drawing.Bitmap(nResizedW, nResizedH, PixelFormat.Format24bppRgb)
        g = Graphics.FromImage(aNewBitmap)
        g.DrawImage(aCombinedBitmap, 0, 0)
        g.Dispose()
        PreviewWindow.PreviewBox.Image = aNewBitmap

        Dim nOld As Integer
        ' The source exposures are released and replaced by one placeholder entry standing for the
        ' merged image.
        For nOld = 0 To HDRFiles.Count - 1
            HDRFiles(nOld).ResizedBitmap.Dispose()
            If Not (HDRFiles(nOld).ThumbnailBitmap Is Nothing) Then HDRFiles(nOld).ThumbnailBitmap.Dispose()
        Next nOld
        HDRFiles.Clear()

        HDRFiles.Add(New HDRFile("Untitled.bmp"))
        HDRFiles(0).BuildThumbnail(True)

        BuildHistograms()
        ISOLbl.Text = "---" : ShutterLbl.Text = "---" : ApertureLbl.Text = "---" : CompensationLbl.Text = "---"
        ProgressLabel.Text = "HDRI calculation complete."
        ResizeControls()

        UpdateView(True, 0, 0)

        bProcessing = False
        DisableButtons(False)

        On Error Resume Next
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Writes an uncompressed little-endian TIFF with 16-bit RGB channels and one row per strip,
    ''' resampling OutputData(0) to nSaveW by nSaveH. Any exception is shown in a message box and
    ''' the buttons are re-enabled.
    ''' </summary>
    Public Sub SaveTiffImage(ByVal sFilename As String)
        Dim nSize As Long
        Dim nDataStart As ULong
        Dim nTags As Integer
        Dim nPixel As Long
        Dim nRowLength As ULong
        Dim pItem As PropertyItem
        Dim nStrip As ULong
        Dim nRow, nCol As Integer
        Dim sumR, sumG, sumB, total, weight As Single
        Dim xStart, xEnd, yStart, yEnd As Single
        Dim srcX, srcY As Single

        Try
            nSize = 0
            nTags = 8
            For Each pItem In aOriginalBitmap.PropertyItems
                If pItem.Id <> TiffTag.ImageWidth AndAlso pItem.Id <> TiffTag.ImageLength AndAlso pItem.Id <> TiffTag.BitsPerSample AndAlso pItem.Id <> TiffTag.Compression AndAlso pItem.Id <> TiffTag.PhotometricInterpretation AndAlso pItem.Id <> TiffTag.StripOffsets AndAlso pItem.Id <> TiffTag.SamplesPerPixel AndAlso pItem.Id <> TiffTag.RowsPerStrip Then
                    nTags += 1
                End If
            Next

            ' Layout: 8-byte header, directory at offset 8 ending at 122, bits-per-sample values
            ' at 122, strip offsets at 128, strip byte counts after them, then the pixels.
            nSize += 2 'byte order
            nSize += 2 'magic number
            nSize += 4 'offset of first directory
            nSize += 2 'number of tags
            nSize += 108 '9 tags of 12 bytes
            nSize += 4 'offset of next directory
            nSize += 6 'bits per sample
            nSize += nSaveH * 4 'strip offsets
            nSize += nSaveH * 4 'strip byte counts
            nSize += nSaveW * nSaveH * 6 'pixel data

            ' nSize totals the layout described above; for nSaveW 100 and nSaveH 50 it is 128 +
            ' 400 + 30000 = 30528.
            ReDim BinaryData(CInt(nSize))
            nPointer = 0
            sByteOrder = "II"
            PutString(sByteOrder)
            PutUShort(42)
            PutULong(8)
            PutUShort(9)

            'ImageWidth
            PutUShort(TiffTag.ImageWidth)
            ' Each directory entry holds the tag, the type (3 = SHORT, 4 = LONG), the count, and
            ' then either the value itself, padded with a zero SHORT when it fits in four bytes,
            ' or an offset to the values.
            PutUShort(3)
            PutULong(1)
            PutUShort(CUShort(nSaveW))
            PutUShort(0)

            'ImageLength
            PutUShort(TiffTag.ImageLength)
            PutUShort(3)
            PutULong(1)
            PutUShort(CUShort(nSaveH))
            PutUShort(0)

            'BitsPerSample
            PutUShort(TiffTag.BitsPerSample)
            PutUShort(3)
            PutULong(3)
            ' Written at offset 42, so 42 + 80 = 122, where the three 16s go.
            PutULong(CULng(nPointer + 80))

            'Compression
            PutUShort(TiffTag.Compression)
            PutUShort(3)
            PutULong(1)
            PutUShort(1)
            PutUShort(0)

            'PhotometricInterpretation
            PutUShort(TiffTag.PhotometricInterpretation)
            PutUShort(3)
            PutULong(1)
            PutUShort(2)
            PutUShort(0)

            'StripOffsets
            PutUShort(TiffTag.StripOffsets)
            PutUShort(4)
            PutULong(CULng(nSaveH))
            ' Written at offset 78, so 78 + 50 = 128, the start of the offset table.
            PutULong(CULng(nPointer + 50))

            'SamplesPerPixel
            PutUShort(TiffTag.SamplesPerPixel)
            PutUShort(3)
            PutULong(1)
            PutUShort(3)
            PutUShort(0)

            'RowsPerStrip
            PutUShort(TiffTag.RowsPerStrip)
            PutUShort(3)
            PutULong(1)
            PutUShort(1)
            PutUShort(0)

            'StripByteCounts
            PutUShort(TiffTag.StripByteCounts)
            PutUShort(4)
            PutULong(CULng(nSaveH))
            ' Written at offset 114: the counts follow the offset table at 128.
            PutULong(CULng(nPointer + 14 + nSaveH * 4))

            ' A next-directory offset of 0 ends the directory chain.
            PutULong(0)

            ' Bits per sample for R, G and B, at offset 122, where the BitsPerSample entry points.
            PutUShort(16)
            PutUShort(16)
            PutUShort(16)

            nRowLength = CULng(6 * nSaveW)
            ' Pixels follow the offset and count tables. For example, 100 rows start at
            ' 128 + 800 = 928, with each row 6 * nSaveW bytes further on.
            nDataStart = CULng(nPointer) + CULng(nSaveH * 8)
            For nStrip = 1 To nSaveH
                PutULong(nDataStart + (nStrip - 1) * nRowLength)
            Next nStrip
            For nStrip = 1 To nSaveH
                PutULong(nRowLength)
            Next nStrip

            ' Each output pixel averages the source rectangle it covers, with edge pixels weighted
            ' by the fraction covered. With width 1000 saved at 400, column 1 spans 2.5 to 5.0:
            ' source 2 weighs 0.5, 3 and 4 weigh 1, and 5 weighs 0, for a total of 2.5.
            For nRow = 0 To nSaveH - 1
                For nCol = 0 To nSaveW - 1
                    xStart = nCol * nResizedW / nSaveW
                    xEnd = (nCol + 1) * nResizedW / nSaveW
                    yStart = nRow * nResizedH / nSaveH
                    yEnd = (nRow + 1) * nResizedH / nSaveH

                    total = 0
                    sumR = 0
                    sumG = 0
                    sumB = 0
                    For srcX = Int(xStart) To Math.Min(Int(xEnd), nResizedW - 1)
                        For srcY = Int(yStart) To Math.Min(Int(yEnd), nResizedH - 1)
                            nPixel = srcY * nResizedW + srcX
                            weight = 1
                            ' When both ends fall in one source pixel the two factors multiply,
                            ' but dividing by total still gives that lone pixel full weight.
                            If srcX = Int(xStart) Then weight *= Int(xStart + 1) - xStart
                            If srcX = Int(xEnd) Then weight *= xEnd - Int(xEnd)
                            If srcY = Int(yStart) Then weight *= Int(yStart + 1) - yStart
                            If srcY = Int(yEnd) Then weight *= yEnd - Int(yEnd)
                            With OutputData(0).pixRGB(nPixel)
                                sumR += .R * weight
                                sumG += .G * weight
                                sumB += .B * weight
                            End With
                            total += weight
                        Next srcY
                    Next srcX
                    sumR /= total
                    sumG /= total
                    sumB /= total
                    ' Channels are written in R, G, B order as unsigned 16-bit values, matching
                    ' PhotometricInterpretation 2 (RGB).
                    PutUShort(CUShort(sumR))
                    PutUShort(CUShort(sumG))
                    PutUShort(CUShort(sumB))
                Next nCol
            Next nRow

            My.Computer.FileSystem.WriteAllBytes(sFilename, BinaryData, False)
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.OkOnly, "An error occured during saving...")
            DisableButtons(False)
        End Try
    End Sub

    ''' <summary>
    ''' Computes ins times the inverse of (ins transposed times ins) for a size-by-3 matrix, which
    ''' is the transpose of its least-squares pseudoinverse. outs needs at least size rows and 3
    ''' columns. There is no row swapping, so each diagonal must be nonzero when reached; otherwise
    ''' the division yields infinity or NaN.
    ''' </summary>
    Public Sub pseudoinverse(ByRef ins(,) As Double, ByRef outs(,) As Double, ByVal size As Integer)
        Dim row, col, n As Integer
        Dim factor As Double
        Dim matrix(3, 6) As Double

        ' The left three columns receive the 3 by 3 normal matrix and the right three the
        ' identity.
        For row = 0 To 2
            For col = 0 To 5
                If col = row + 3 Then matrix(row, col) = 1
            Next col
            For col = 0 To 2
                For n = 0 To size - 1
                    matrix(row, col) += ins(n, row) * ins(n, col)
                Next n
            Next col
        Next row

        ' Gauss-Jordan step: normalize the pivot row, then eliminate its column from the other two
        ' rows; afterwards columns 3 to 5 hold the inverse.
        For row = 0 To 2
            factor = matrix(row, row)
            For col = 0 To 5
                matrix(row, col) /= factor
            Next col
            For n = 0 To 2
                If n <> row Then
                    factor = matrix(n, row)
                    For col = 0 To 5
                        matrix(n, col) -= matrix(row, col) * factor
                    Next col
                End If
            Next n
        Next row

        ' outs(row, col) sums ins(row, n) times inverse(col, n). The inverse of a symmetric matrix
        ' is symmetric, so this equals ins times the inverse.
        For row = 0 To size - 1
            For col = 0 To 2
                outs(row, col) = 0
                For n = 0 To 2
                    outs(row, col) += matrix(col, n + 3) * ins(row, n)
                Next n
            Next col
        Next row
    End Sub

    ''' <summary>
    ''' Returns the largest sum of the first three columns over rows 0 to size - 1, never below 0.
    ''' Rows (0.2, 0.3, 0.4) and (1, -1, 0.5) give 0.9; size 0 or all-negative sums give 0.
    ''' </summary>
    Public Function multiplier(ByRef a(,) As Double, ByVal size As Integer) As Double
        Dim maxSum As Double = 0
        Dim rowSum As Double
        Dim i, k As Integer
        For i = 0 To size - 1
            rowSum = 0
            For k = 0 To 2
                rowSum += a(i, k)
            Next k
            If rowSum > maxSum Then maxSum = rowSum
        Next i
        Return maxSum
    End Function

End Class
