' Stamps a text or bitmap watermark onto a strip along the bottom of an image, and holds
' program-wide watermark settings and a value-clamping helper. AddWatermark sizes the strip from
' the text or bitmap height and clones that strip from the target image into a 24-bit working
' bitmap. It then alters the working pixels according to a style number from 1 to 9 and draws the
' strip back over the same rectangle. Styles 4 and 6 to 9 first render the text onto a second
' scratch bitmap and use its red channel as a per-pixel mask for shading the working copy. Whether
' the call draws anything also depends on two check boxes on AdvancedOptions, and any exception is
' swallowed without notice.
Option Compare Text

Module SharedFunctions

    ''' <summary>
    ''' Substituted for each "&lt;version&gt;" token in the left and right watermark text by
    ''' AddWatermark.
    ''' </summary>
    Public sVersion As String = "v2.1.5"

    ''' <summary>
    ''' Per-side watermark settings shared across the program; AddWatermark receives its brush, font
    ''' and bitmaps as arguments and reads none of these fields itself. The Bmp fields hold loaded
    ''' images, and both Type fields start at 6.
    ''' </summary>
    Public LeftWatermarkBrush As Brush = Nothing
    Public LeftWatermarkColour As Color
    Public LeftWatermarkFont As Font = Nothing
    Public LeftWatermarkType As Integer = 6
    Public LeftWatermarkBitmap As String = "" ' just the filepath
    Public LeftWatermarkBmp As Bitmap = Nothing
    Public RightWatermarkBrush As Brush = Nothing
    Public RightWatermarkColour As Color
    Public RightWatermarkFont As Font = Nothing
    Public RightWatermarkType As Integer = 6
    Public RightWatermarkBitmap As String = "" ' just the filepath
    Public RightWatermarkBmp As Bitmap = Nothing

    ''' <summary>
    ''' Clamps n into the range nMin to nMax: capInt(15, 0, 10) gives 10, capInt(-3, 0, 10) gives 0
    ''' and capInt(4, 0, 10) gives 4. The arguments are passed ByRef but never assigned. If nMin
    ''' exceeds nMax, the lower test wins for values below nMin.
    ''' </summary>
    Function capInt(ByRef n As Int32, ByRef nMin As Int32, ByRef nMax As Int32) As Int32
        If n < nMin Then Return nMin
        If n > nMax Then Return nMax
        Return n
    End Function


    ' Add a watermark that fits at the bottom of the image. If the image does not
    ' have enough height then shift the watermark upwards as necessary.
    '
    ' nStyle        Style to use
    ' aBitmap       Bitmap to add to
    ' sLeft         String to add to the left side
    ' sRight        String  to add to the right side
    '               If both sLeft and sRight are empty string then add image
    ' aColour       Colour of text
    ' f             Font to use
    ' aLeftBmp      Bitmap to add to left side
    ' aRightBmp     Bitmap to add to right side
    Public Sub AddWatermark(ByVal nStyle As Integer, ByRef aBitmap As Bitmap, ByVal sLeft As String, ByVal sRight As String, ByRef aColour As Brush, ByRef f As Font, ByRef aLeftBmp As Bitmap, ByRef aRightBmp As Bitmap)

        ' aWatermarkBmp is the working copy of the strip that is finally drawn back onto aBitmap;
        ' aLayer2 is a same-sized scratch bitmap whose red channel serves as a text mask, so pixel
        ' (X, Y) in one lines up with (X, Y) in the other.
        Dim aWatermarkBmp As Bitmap
        Dim aLayer2 As Bitmap
        Dim nSourceRectangle As Rectangle
        Dim aCopyOfSection As Bitmap
        Dim aWMGraphics As Graphics
        Dim aLayer1Graphics As Graphics
        Dim aLayer2Graphics As Graphics
        Dim nHeight As Integer
        Dim aImageAttributes As System.Drawing.Imaging.ImageAttributes
        Dim nLeftLength As Integer
        Dim nRightLength As Integer
        Dim nRightRight As Integer
        Dim nPoint As Point
        Dim nWidth As Integer
        Dim nXOrigin As Integer
        Dim nYOrigin As Integer
        Dim nYOffset As Integer
        Dim nMargin As Integer
        Dim nPercent As Double

        ' Per-pixel scratch values: R, G and B hold one pixel's channels, X and Y walk the strip,
        ' dX and dY walk the halo around a mask pixel, and nFactor is the blend weight read from
        ' the mask.
        Dim R As Integer
        Dim G As Integer
        Dim B As Integer
        Dim X As Integer
        Dim Y As Integer
        Dim dX As Integer
        Dim dY As Integer
        Dim nFactor As Double

        Try

            ' Check to see if we need to do anything at all
            If sLeft = "" And sRight = "" And aLeftBmp Is Nothing And aRightBmp Is Nothing Then Exit Sub
            ' A side with no text and no bitmap ends the call unless the check box for the other
            ' side is ticked; for example, an empty sLeft with no left bitmap and WMRight unticked
            ' returns at once even when sRight has text. The next test applies the same rule to
            ' the right side.
            If sLeft = "" And aLeftBmp Is Nothing And Not AdvancedOptions.WMRight.Checked Then Exit Sub
            If sRight = "" And aRightBmp Is Nothing And Not AdvancedOptions.WMLeft.Checked Then Exit Sub

            ' This Graphics is used only to measure text and is disposed before any drawing; the
            ' target is reopened for the final draw-back.
            aWMGraphics = Graphics.FromImage(aBitmap)

            ' The strip is inset 10 pixels from both sides, so an 800-pixel-wide image gives a
            ' 780-pixel strip starting at x = 10. An image 20 pixels wide or less gives a width of
            ' zero or less, the Bitmap constructor below throws, and the call ends in the empty
            ' Catch with nothing drawn.
            nXOrigin = 10
            nWidth = aBitmap.Width - nXOrigin * 2

            ' Measure how big the string is using the requested font
            nHeight = 1 ' Remember to allow enough height if we're just drawing a line
            If sLeft & sRight <> "" Then
                ' Left and right text are measured as one string, so the combined line height sets
                ' the strip height, plus 10 pixels of padding; a font that measures 18 pixels high
                ' gives a 28-pixel strip.
                nHeight = aWMGraphics.MeasureString(sLeft & sRight, f).Height + 10
            Else
                ' Reached only when no text was given, and the first exit test guarantees at least
                ' one bitmap here, so the strip height comes from the bitmap.
                If Not aLeftBmp Is Nothing Then nHeight = aLeftBmp.Height
                ' When both bitmaps are given, the taller one sets the height.
                If Not aRightBmp Is Nothing Then nHeight = Math.Max(nHeight, aRightBmp.Height)
            End If
            ' The strip's bottom edge sits 10 pixels above the image's bottom edge: a
            ' 600-pixel-high image with a 28-pixel strip gives nYOrigin 562 and rows 562 to 589.
            nYOrigin = aBitmap.Height - nHeight - 10
            nYOffset = 0
            ' When the image is too short, the strip is pinned to the top and the shortfall
            ' becomes a negative nYOffset that each later draw adds to its y coordinate, pushing
            ' the text or bitmap up so its lower part stays visible. With an image 30 pixels high
            ' and a 28-pixel strip, nYOrigin is -8, so nYOffset becomes -8 and nYOrigin 0.
            If nYOrigin < 0 Then
                nYOffset = nYOrigin
                nYOrigin = 0
            End If
            ' Keeps the strip inside the image so the Clone below stays in range; in the 30-pixel
            ' example the height drops from 28 to 20, covering rows 0 to 19. An image 10 pixels
            ' high or less leaves a height of zero or less and the call ends in the Catch.
            If nHeight > aBitmap.Height - 10 Then nHeight = aBitmap.Height - 10

            aWMGraphics.Dispose()

            ' The 24-bit working bitmap has no alpha channel, so the GetPixel and SetPixel loops
            ' below read and write opaque colours.
            aWatermarkBmp = New Bitmap(nWidth, nHeight, Imaging.PixelFormat.Format24bppRgb)
            aLayer1Graphics = Graphics.FromImage(aWatermarkBmp)
            aLayer1Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            aLayer1Graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
            aLayer1Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            ' Pixel units make the draw offsets and MeasureString widths below directly comparable
            ' with strip pixel columns.
            aLayer1Graphics.PageUnit = GraphicsUnit.Pixel
            ' aLayer2 is made the same size as the working strip so its mask pixels index the same
            ' X and Y.
            aLayer2 = New Bitmap(nWidth, nHeight, Imaging.PixelFormat.Format32bppRgb)
            aLayer2Graphics = Graphics.FromImage(aLayer2)
            aLayer2Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            aLayer2Graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
            aLayer2Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            aLayer2Graphics.PageUnit = GraphicsUnit.Pixel

            ' Substitute version number for <version>
            sLeft = sLeft.Replace("<version>", sVersion)
            ' String.Replace matches the token by exact case, unaffected by Option Compare Text.
            ' The substitution comes after the strip height was measured but before the widths
            ' below, so the widths reflect the version text. A Nothing string passes the empty
            ' tests above, since VB treats it as equal to "", but makes Replace throw into the
            ' Catch.
            sRight = sRight.Replace("<version>", sVersion)

            ' One ImageAttributes object serves both the copy-in draw and the final draw-back, so
            ' the wrap mode set below applies to both.
            aImageAttributes = New System.Drawing.Imaging.ImageAttributes

            ' Make a copy of the region of the source bitmap to apply the watermark to.
            nPoint.X = nXOrigin
            nPoint.Y = Math.Max(nYOrigin, 0)
            ' nSourceRectangle starts as an empty rectangle at (0, 0), so Offset moves its corner
            ' to (10, nYOrigin); nPoint is then reused to carry the width and height into Size.
            nSourceRectangle.Offset(nPoint)
            nPoint.X = nWidth
            nPoint.Y = nHeight
            nSourceRectangle.Size = nPoint
            ' Clone keeps the strip's original pixels; the working bitmap is filled from it, and
            ' style 9 reads its colours from this copy rather than from the working bitmap.
            aCopyOfSection = aBitmap.Clone(nSourceRectangle, Imaging.PixelFormat.DontCare)

            ' First apply the base: the copied part of the original bitmap.
            aImageAttributes.SetWrapMode(Drawing2D.WrapMode.TileFlipXY)
            ' Source and destination are the same size, so this draw copies the strip one to one
            ' into the working bitmap; the TileFlipXY wrap mode mirrors edge pixels so
            ' high-quality sampling at the borders does not pull in outside colour.
            aLayer1Graphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            With aLayer1Graphics
                .DrawImage(aCopyOfSection, New Rectangle(0, 0, nWidth, nHeight), 0, 0, aCopyOfSection.Width, aCopyOfSection.Height, GraphicsUnit.Pixel, aImageAttributes)
            End With

            ' Work out how long the text is
            nLeftLength = aLayer1Graphics.MeasureString(sLeft, f).Width
            nRightLength = aLayer1Graphics.MeasureString(sRight, f).Width
            ' nRightRight is the x where the right text starts so that it ends 5 pixels inside the
            ' strip's right edge: a 780-pixel strip with 120-pixel text gives 655.
            nRightRight = nWidth - aLayer1Graphics.MeasureString(sRight, f).Width - 5

            nMargin = 1

            ' Styles 1 to 3 with text only first darken a band behind each string. In the left
            ' band, columns under the text are scaled to 75% brightness and the next 50 columns
            ' ramp back toward full brightness; with 100-pixel text, column 125 gets 0.75 + 0.25 ×
            ' 25 / 50 = 0.875. The loop end is capped at the strip's last column.
            If (nStyle = 1 Or nStyle = 2 Or nStyle = 3) And (aLeftBmp Is Nothing And aRightBmp Is Nothing) Then
                If sLeft <> "" Then
                    For X = 0 To Math.Min(nLeftLength + 50, nWidth - 1)
                        If X < nLeftLength Then
                            nPercent = 0.75
                        Else
                            nPercent = 0.75 + 0.25 * (X - nLeftLength) / 50
                        End If
                        For Y = 0 To nHeight - 1
                            Dim aColor As Color = aWatermarkBmp.GetPixel(X, Y)
                            R = aColor.R
                            G = aColor.G
                            B = aColor.B
                            ' RGB packs the scaled channels into an OLE colour value, rounding
                            ' each product to a whole number, and FromOle unpacks it into a Color;
                            ' a channel of 200 at 75% becomes 150.
                            aWatermarkBmp.SetPixel(X, Y, ColorTranslator.FromOle(RGB(R * nPercent, G * nPercent, B * nPercent)))
                        Next
                    Next
                End If

                If sRight <> "" Then
                    ' The right band mirrors the left: it starts 50 columns before the text's left
                    ' edge, clamped to 0. With a 780-pixel strip and 120-pixel text it starts at
                    ' 610, columns past 660 get 75%, and column 635 gets 1 - 0.25 × 25 / 50 =
                    ' 0.875, meeting 0.75 at column 660.
                    For X = Math.Max(nWidth - nRightLength - 50, 0) To nWidth - 1
                        If X > nWidth - nRightLength Then
                            nPercent = 0.75
                        Else
                            nPercent = 1 - 0.25 * (X - Math.Max(nWidth - nRightLength - 50, 0)) / 50
                        End If
                        For Y = 0 To nHeight - 1
                            Dim aColor As Color = aWatermarkBmp.GetPixel(X, Y)
                            R = aColor.R
                            G = aColor.G
                            B = aColor.B
                            aWatermarkBmp.SetPixel(X, Y, ColorTranslator.FromOle(RGB(R * nPercent, G * nPercent, B * nPercent)))
                        Next
                    Next
                End If
            End If

            ' Any bitmap takes priority over text: the text styles below run only when both
            ' bitmaps are Nothing, and bitmaps are drawn only for style 1, so with a bitmap and
            ' another style the strip is written back as copied.
            If Not aLeftBmp Is Nothing Or Not aRightBmp Is Nothing Then

                If nStyle = 1 Then

                    ' Each bitmap is drawn at its own size, the left one at the strip's left edge
                    ' and the right one flush with the strip's right edge, both lifted by nYOffset
                    ' when the image is short.
                    If Not aLeftBmp Is Nothing Then aLayer1Graphics.DrawImage(aLeftBmp, 0, nYOffset, aLeftBmp.Width, aLeftBmp.Height)
                    If Not aRightBmp Is Nothing Then aLayer1Graphics.DrawImage(aRightBmp, nWidth - aRightBmp.Width, nYOffset, aRightBmp.Width, aRightBmp.Height)

                End If

            Else

                ' Style 1 draws the text eight times in white at the eight one-pixel offsets
                ' around the centre (6, nYOffset + 1), giving a one-pixel white outline, then once
                ' in the caller's brush at the centre. The right side uses the same offsets from
                ' nRightRight.
                If nStyle = 1 Then

                    If sLeft <> "" Then
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.White, 5, nYOffset)
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.White, 7, nYOffset)
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.White, 7, nYOffset + 2)
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.White, 5, nYOffset + 2)
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.White, 6, nYOffset)
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.White, 5, nYOffset + 1)
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.White, 7, nYOffset + 1)
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.White, 6, nYOffset + 2)
                        aLayer1Graphics.DrawString(sLeft, f, aColour, 6, nYOffset + 1)
                    End If
                    If sRight <> "" Then
                        aLayer1Graphics.DrawString(sRight, f, Brushes.White, nRightRight + 0, nYOffset)
                        aLayer1Graphics.DrawString(sRight, f, Brushes.White, nRightRight + 2, nYOffset)
                        aLayer1Graphics.DrawString(sRight, f, Brushes.White, nRightRight + 2, nYOffset + 2)
                        aLayer1Graphics.DrawString(sRight, f, Brushes.White, nRightRight + 0, nYOffset + 2)
                        aLayer1Graphics.DrawString(sRight, f, Brushes.White, nRightRight + 1, nYOffset)
                        aLayer1Graphics.DrawString(sRight, f, Brushes.White, nRightRight + 0, nYOffset + 1)
                        aLayer1Graphics.DrawString(sRight, f, Brushes.White, nRightRight + 2, nYOffset + 1)
                        aLayer1Graphics.DrawString(sRight, f, Brushes.White, nRightRight + 1, nYOffset + 2)
                        aLayer1Graphics.DrawString(sRight, f, aColour, nRightRight + 1, nYOffset + 1)
                    End If
                    nMargin = 1

                ElseIf nStyle = 2 Then

                    ' Style 2 draws only the caller's text, at the same centre position the
                    ' outlined styles use.
                    If sLeft <> "" Then
                        aLayer1Graphics.DrawString(sLeft, f, aColour, 6, nYOffset + 1)
                    End If
                    If sRight <> "" Then
                        aLayer1Graphics.DrawString(sRight, f, aColour, nRightRight + 1, nYOffset + 1)
                    End If
                    nMargin = 1

                ElseIf nStyle = 3 Then

                    ' Style 3 is style 1 with a black outline instead of white.
                    If sLeft <> "" Then
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.Black, 5, nYOffset)
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.Black, 7, nYOffset)
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.Black, 7, nYOffset + 2)
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.Black, 5, nYOffset + 2)
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.Black, 6, nYOffset)
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.Black, 5, nYOffset + 1)
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.Black, 7, nYOffset + 1)
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.Black, 6, nYOffset + 2)
                        aLayer1Graphics.DrawString(sLeft, f, aColour, 6, nYOffset + 1)
                    End If
                    If sRight <> "" Then
                        aLayer1Graphics.DrawString(sRight, f, Brushes.Black, nRightRight + 0, nYOffset)
                        aLayer1Graphics.DrawString(sRight, f, Brushes.Black, nRightRight + 2, nYOffset)
                        aLayer1Graphics.DrawString(sRight, f, Brushes.Black, nRightRight + 2, nYOffset + 2)
                        aLayer1Graphics.DrawString(sRight, f, Brushes.Black, nRightRight + 0, nYOffset + 2)
                        aLayer1Graphics.DrawString(sRight, f, Brushes.Black, nRightRight + 1, nYOffset)
                        aLayer1Graphics.DrawString(sRight, f, Brushes.Black, nRightRight + 0, nYOffset + 1)
                        aLayer1Graphics.DrawString(sRight, f, Brushes.Black, nRightRight + 2, nYOffset + 1)
                        aLayer1Graphics.DrawString(sRight, f, Brushes.Black, nRightRight + 1, nYOffset + 2)
                        aLayer1Graphics.DrawString(sRight, f, aColour, nRightRight + 1, nYOffset + 1)
                    End If
                    nMargin = 1

                ElseIf nStyle = 4 Then

                    ' Style 4 renders the text black on white into the mask, then each mask pixel
                    ' whose red is not 255, including anti-aliased edges, darkens its 7 × 7
                    ' neighbourhood in the working strip by 10%. Neighbourhoods overlap and each
                    ' step reads the already darkened value, so a pixel near n text pixels ends at
                    ' 0.9 to the power n; five gives about 59%. The text is then drawn in the
                    ' caller's brush on top.
                    aLayer2Graphics.FillRectangle(Brushes.White, 0, 0, nWidth, nHeight)
                    If sLeft <> "" Then
                        aLayer2Graphics.DrawString(sLeft, f, Brushes.Black, 6, nYOffset + 1)
                    End If
                    If sRight <> "" Then
                        aLayer2Graphics.DrawString(sRight, f, Brushes.Black, nRightRight + 1, nYOffset + 1)
                    End If
                    For X = 0 To nWidth - 1
                        For Y = 0 To nHeight - 1
                            If aLayer2.GetPixel(X, Y).R <> 255 Then
                                For dX = -3 To 3
                                    For dY = -3 To 3
                                        ' Neighbours falling outside the strip are skipped, so
                                        ' text near an edge only shades the pixels that exist.
                                        If X + dX >= 0 And X + dX < nWidth And Y + dY >= 0 And Y + dY < nHeight Then
                                            ' Only the four corner offsets (±3, ±3) give a product
                                            ' of magnitude 9, so skipping them rounds the square
                                            ' halo.
                                            If Math.Abs(dX * dY) <> 9 Then
                                                Dim aColor As Color = aWatermarkBmp.GetPixel(X + dX, Y + dY)
                                                R = aColor.R
                                                G = aColor.G
                                                B = aColor.B
                                                aWatermarkBmp.SetPixel(X + dX, Y + dY, ColorTranslator.FromOle(RGB(R * 0.9, G * 0.9, B * 0.9)))
                                            End If
                                        End If
                                    Next
                                Next
                            End If
                        Next
                    Next
                    If sLeft <> "" Then
                        aLayer1Graphics.DrawString(sLeft, f, aColour, 6, nYOffset + 1)
                    End If
                    If sRight <> "" Then
                        aLayer1Graphics.DrawString(sRight, f, aColour, nRightRight + 1, nYOffset + 1)
                    End If

                ElseIf nStyle = 5 Then

                    If sLeft <> "" Then
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.White, 5, nYOffset)
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.LightGray, 6, nYOffset)
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.LightGray, 5, nYOffset + 1)
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.Gray, 7, nYOffset)
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.Gray, 5, nYOffset + 2)
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.DarkGray, 7, nYOffset + 1)
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.DarkGray, 6, nYOffset + 2)
                        aLayer1Graphics.DrawString(sLeft, f, Brushes.Black, 7, nYOffset + 2)
                        aLayer1Graphics.DrawString(sLeft, f, aColour, 6, nYOffset + 1)
                    End If
                    If sRight <> "" Then
                        aLayer1Graphics.DrawString(sRight, f, Brushes.White, nRightRight + 0, nYOffset)
                        aLayer1Graphics.DrawString(sRight, f, Brushes.LightGray, nRightRight + 1, nYOffset)
                        aLayer1Graphics.DrawString(sRight, f, Brushes.LightGray, nRightRight + 0, nYOffset + 1)
                        aLayer1Graphics.DrawString(sRight, f, Brushes.Gray, nRightRight + 2, nYOffset)
                        aLayer1Graphics.DrawString(sRight, f, Brushes.Gray, nRightRight + 0, nYOffset + 2)
                        aLayer1Graphics.DrawString(sRight, f, Brushes.DarkGray, nRightRight + 2, nYOffset + 1)
                        aLayer1Graphics.DrawString(sRight, f, Brushes.DarkGray, nRightRight + 1, nYOffset + 2)
                        aLayer1Graphics.DrawString(sRight, f, Brushes.Black, nRightRight + 2, nYOffset + 2)
                        aLayer1Graphics.DrawString(sRight, f, aColour, nRightRight + 1, nYOffset + 1)
                    End If
                    nMargin = 1

                ElseIf nStyle = 6 Then

                    ' Style 6 repeats style 4 but lightens: each pass moves every channel 10% of
                    ' the way toward 255, so a channel of 100 becomes 255 - 155 × 0.9 = 115.5,
                    ' rounded to 116.
                    aLayer2Graphics.FillRectangle(Brushes.White, 0, 0, nWidth, nHeight)
                    If sLeft <> "" Then
                        aLayer2Graphics.DrawString(sLeft, f, Brushes.Black, 6, nYOffset + 1)
                    End If
                    If sRight <> "" Then
                        aLayer2Graphics.DrawString(sRight, f, Brushes.Black, nRightRight + 1, nYOffset + 1)
                    End If
                    For X = 0 To nWidth - 1
                        For Y = 0 To nHeight - 1
                            If aLayer2.GetPixel(X, Y).R <> 255 Then
                                For dX = -3 To 3
                                    For dY = -3 To 3
                                        If X + dX >= 0 And X + dX < nWidth And Y + dY >= 0 And Y + dY < nHeight Then
                                            If Math.Abs(dX * dY) <> 9 Then
                                                Dim aColor As Color = aWatermarkBmp.GetPixel(X + dX, Y + dY)
                                                R = aColor.R
                                                G = aColor.G
                                                B = aColor.B
                                                aWatermarkBmp.SetPixel(X + dX, Y + dY, ColorTranslator.FromOle(RGB(255 - (255 - R) * 0.9, 255 - (255 - G) * 0.9, 255 - (255 - B) * 0.9)))
                                            End If
                                        End If
                                    Next
                                Next
                            End If
                        Next
                    Next
                    If sLeft <> "" Then
                        aLayer1Graphics.DrawString(sLeft, f, aColour, 6, nYOffset + 1)
                    End If
                    If sRight <> "" Then
                        aLayer1Graphics.DrawString(sRight, f, aColour, nRightRight + 1, nYOffset + 1)
                    End If

                ElseIf nStyle = 7 Then

                    ' Style 7 renders white text on black into the mask and uses the red value as
                    ' coverage; pixels with zero coverage are left alone, and covered ones move
                    ' toward white by coverage / 500. At full coverage the factor is 1 - 255 / 500
                    ' = 0.49, so a channel of 100 becomes 255 - 155 × 0.49, about 179. The text
                    ' shows only as this tint; the caller's brush is not used.
                    aLayer2Graphics.FillRectangle(Brushes.Black, 0, 0, nWidth, nHeight)
                    If sLeft <> "" Then
                        aLayer2Graphics.DrawString(sLeft, f, Brushes.White, 6, nYOffset + 1)
                    End If
                    If sRight <> "" Then
                        aLayer2Graphics.DrawString(sRight, f, Brushes.White, nRightRight + 1, nYOffset + 1)
                    End If
                    For X = 0 To nWidth - 1
                        For Y = 0 To nHeight - 1
                            nFactor = aLayer2.GetPixel(X, Y).R
                            If nFactor > 0 Then
                                nFactor = 1 - (nFactor / 500)
                                Dim aColor As Color = aWatermarkBmp.GetPixel(X, Y)
                                R = aColor.R
                                G = aColor.G
                                B = aColor.B
                                aWatermarkBmp.SetPixel(X, Y, ColorTranslator.FromOle(RGB(255 - (255 - R) * nFactor, 255 - (255 - G) * nFactor, 255 - (255 - B) * nFactor)))
                            End If
                        Next
                    Next

                ElseIf nStyle = 8 Then

                    ' Style 8 is the darkening counterpart of style 7: at full coverage a channel
                    ' of 200 is scaled by 0.49 to 98.
                    aLayer2Graphics.FillRectangle(Brushes.Black, 0, 0, nWidth, nHeight)
                    If sLeft <> "" Then
                        aLayer2Graphics.DrawString(sLeft, f, Brushes.White, 6, nYOffset + 1)
                    End If
                    If sRight <> "" Then
                        aLayer2Graphics.DrawString(sRight, f, Brushes.White, nRightRight + 1, nYOffset + 1)
                    End If
                    For X = 0 To nWidth - 1
                        For Y = 0 To nHeight - 1
                            nFactor = aLayer2.GetPixel(X, Y).R
                            If nFactor > 0 Then
                                nFactor = 1 - (nFactor / 500)
                                Dim aColor As Color = aWatermarkBmp.GetPixel(X, Y)
                                R = aColor.R
                                G = aColor.G
                                B = aColor.B
                                aWatermarkBmp.SetPixel(X, Y, ColorTranslator.FromOle(RGB(R * nFactor, G * nFactor, B * nFactor)))
                            End If
                        Next
                    Next

                ElseIf nStyle = 9 Then

                    ' Style 9 builds a mask that is white in a one-pixel ring around the glyphs
                    ' and black inside them: white copies at the centre and its eight neighbour
                    ' offsets, then the centre text again in black. In the pass below, factor 1 -
                    ' red / 255 turns fully white ring pixels pure white, reading original colours
                    ' from the cloned section.
                    aLayer2Graphics.FillRectangle(Brushes.Black, 0, 0, nWidth, nHeight)
                    If sLeft <> "" Then
                        aLayer2Graphics.DrawString(sLeft, f, Brushes.White, 6, nYOffset + 1)
                    End If
                    If sRight <> "" Then
                        aLayer2Graphics.DrawString(sRight, f, Brushes.White, nRightRight + 1, nYOffset + 1)
                    End If
                    If sLeft <> "" Then
                        aLayer2Graphics.DrawString(sLeft, f, Brushes.White, 5, nYOffset)
                        aLayer2Graphics.DrawString(sLeft, f, Brushes.White, 6, nYOffset)
                        aLayer2Graphics.DrawString(sLeft, f, Brushes.White, 5, nYOffset + 1)
                        aLayer2Graphics.DrawString(sLeft, f, Brushes.White, 7, nYOffset)
                        aLayer2Graphics.DrawString(sLeft, f, Brushes.White, 5, nYOffset + 2)
                        aLayer2Graphics.DrawString(sLeft, f, Brushes.White, 7, nYOffset + 1)
                        aLayer2Graphics.DrawString(sLeft, f, Brushes.White, 6, nYOffset + 2)
                        aLayer2Graphics.DrawString(sLeft, f, Brushes.White, 7, nYOffset + 2)
                    End If
                    If sRight <> "" Then
                        aLayer2Graphics.DrawString(sRight, f, Brushes.White, nRightRight + 0, nYOffset)
                        aLayer2Graphics.DrawString(sRight, f, Brushes.White, nRightRight + 1, nYOffset)
                        aLayer2Graphics.DrawString(sRight, f, Brushes.White, nRightRight + 0, nYOffset + 1)
                        aLayer2Graphics.DrawString(sRight, f, Brushes.White, nRightRight + 2, nYOffset)
                        aLayer2Graphics.DrawString(sRight, f, Brushes.White, nRightRight + 0, nYOffset + 2)
                        aLayer2Graphics.DrawString(sRight, f, Brushes.White, nRightRight + 2, nYOffset + 1)
                        aLayer2Graphics.DrawString(sRight, f, Brushes.White, nRightRight + 1, nYOffset + 2)
                        aLayer2Graphics.DrawString(sRight, f, Brushes.White, nRightRight + 2, nYOffset + 2)
                    End If
                    If sLeft <> "" Then
                        aLayer2Graphics.DrawString(sLeft, f, Brushes.Black, 6, nYOffset + 1)
                    End If
                    If sRight <> "" Then
                        aLayer2Graphics.DrawString(sRight, f, Brushes.Black, nRightRight + 1, nYOffset + 1)
                    End If
                    For X = 0 To nWidth - 1
                        For Y = 0 To nHeight - 1
                            nFactor = aLayer2.GetPixel(X, Y).R
                            If nFactor > 0 Then
                                nFactor = 1 - (nFactor / 255)
                                Dim aColor As Color = aCopyOfSection.GetPixel(X, Y)
                                R = aColor.R
                                G = aColor.G
                                B = aColor.B
                                aWatermarkBmp.SetPixel(X, Y, ColorTranslator.FromOle(RGB(255 - (255 - R) * nFactor, 255 - (255 - G) * nFactor, 255 - (255 - B) * nFactor)))
                            End If
                        Next
                    Next
                    ' The mask is rebuilt with only the centre text in white, and a second pass
                    ' lightens the glyph interiors by up to about 51% of the way to white, again
                    ' starting from the clone's original colours, so pixels touched by both passes
                    ' take the second result rather than compounding.
                    aLayer2Graphics.FillRectangle(Brushes.Black, 0, 0, nWidth, nHeight)
                    If sLeft <> "" Then
                        aLayer2Graphics.DrawString(sLeft, f, Brushes.White, 6, nYOffset + 1)
                    End If
                    If sRight <> "" Then
                        aLayer2Graphics.DrawString(sRight, f, Brushes.White, nRightRight + 1, nYOffset + 1)
                    End If
                    For X = 0 To nWidth - 1
                        For Y = 0 To nHeight - 1
                            nFactor = aLayer2.GetPixel(X, Y).R
                            If nFactor > 0 Then
                                nFactor = 1 - (nFactor / 500)
                                Dim aColor As Color = aCopyOfSection.GetPixel(X, Y)
                                R = aColor.R
                                G = aColor.G
                                B = aColor.B
                                aWatermarkBmp.SetPixel(X, Y, ColorTranslator.FromOle(RGB(255 - (255 - R) * nFactor, 255 - (255 - G) * nFactor, 255 - (255 - B) * nFactor)))
                            End If
                        Next
                    Next

                End If

            End If

            ' The working strip is drawn back into the same rectangle it was cloned from, at the
            ' same size, so it replaces those pixels one to one; this is the only step that
            ' changes aBitmap.
            aWMGraphics = Graphics.FromImage(aBitmap)
            aWMGraphics.DrawImage(aWatermarkBmp, nSourceRectangle, 0, 0, aWatermarkBmp.Width, aWatermarkBmp.Height, GraphicsUnit.Pixel, aImageAttributes)
            aWMGraphics.Dispose()

            ' This cleanup runs only when every earlier step succeeded; the empty Catch swallows
            ' any exception, so a failure before the draw-back leaves aBitmap unchanged, and the
            ' caller is not told.
            aLayer1Graphics.Dispose()
            aWatermarkBmp.Dispose()
            aLayer2Graphics.Dispose()
            aLayer2.Dispose()
            aCopyOfSection.Dispose()
            aImageAttributes.Dispose()

        Catch

        End Try

    End Sub

End Module
