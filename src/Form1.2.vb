Option Compare Text

Imports System.Drawing.Drawing2D

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public FullImageData As ImageData
    Public CurrentItem As HDRFile ' the files currently loaded into the form
    Public bPreviewProcessed As Boolean 'Flag to say that the preview image has changed
    Private bFullProcessed As Boolean 'Flag to say that the full image has changed
    Private a100Bitmap As Bitmap 'Bitmap to hold the current image resized to 100% for zooming
    Public aPreviewBitmap As Bitmap 'Bitmap to hold the current image resized to the chosen preview size
    Public aOriginalPreviewBitmap As Bitmap 'Bitmap to hold the resized original image.  For zooming purposes
    Public nPreviewW As Integer 'Data typing is a mess!
    Public nPreviewH As Integer
    Public nResizedW As UInt16 'Decreased from MaximumDefault.
    Public nResizedH As UInt16 'Decreased from MaximumDefault.
    Private nOriginalWidth As Integer 'Original Image size from the bitmap
    Private nOriginalHeight As Integer 'Original Image size from the bitmap

    Private bIsTiff As Boolean 'flag set if the file is a TIFF
    Private bIsDNG As Boolean 'flag set if the file is a DNG

    Public Sub PreResize(ByRef Item As HDRFile) 'Need to be changed so that preview is upsampled, then proper preview data comes from there
        'The preview will be upsampled first from the original for resizing, then for color correcting the CR2 is processed through from the start

        '========================================================================================================
        'Find out if we need to resize the image.
        Dim B As UInt16, G As UInt16, R As UInt16 'holds the RGB colors of interest
        '========================================================================================================
        'Show the data in the image box
        Dim aNewGraphic As Graphics
        Dim nMaximumWidth As Integer
        Dim nMaximumHeight As Integer

        nMaximumWidth = Val(AdvancedOptions.MaximumWidthBefore.Text) 'find the maximum width of an image
        nMaximumHeight = Val(AdvancedOptions.MaximumHeightBefore.Text) 'find the maximum height of an image
        nResizedW = FullImageData.W
        nResizedH = FullImageData.H

        If AdvancedOptions.Resize2Before.Checked AndAlso AdvancedOptions.Resize3Before.Checked Then
            'this code is for maximum pixels case
            If (FullImageData.H / nMaximumHeight) > (FullImageData.W / nMaximumWidth) Then
                nResizedW = Math.Min(FullImageData.W, (nMaximumHeight * FullImageData.W) / FullImageData.H)
                nResizedH = Math.Min(FullImageData.H, nMaximumHeight)
            Else
                nResizedH = Math.Min(FullImageData.H, (nMaximumWidth * FullImageData.H) / FullImageData.W)
                nResizedW = Math.Min(FullImageData.W, nMaximumWidth)
            End If
        ElseIf AdvancedOptions.Resize2Before.Checked Then
            'This code is for maximum pixels case
            If FullImageData.W > nMaximumWidth Then
                nResizedH = Math.Min(FullImageData.H, (FullImageData.H * nMaximumWidth) / FullImageData.W)
                nResizedW = Math.Min(FullImageData.W, nMaximumWidth)
            End If
        ElseIf AdvancedOptions.Resize3Before.Checked Then
            'The code for maximum height
            If FullImageData.H > nMaximumHeight Then
                nResizedW = Math.Min(FullImageData.W, (FullImageData.W * nMaximumHeight) / FullImageData.H)
                nResizedH = Math.Min(FullImageData.H, nMaximumHeight)
            End If
        End If
        'This is where everything is resized.
        '========================================================================================================
        'Now, if needed, we resize the bitmap (both preview and full size) to display.  The data is left as is for Now and will be resized again to the same
        'aDNGBitmap, or changed by an HDR effect, with the preview bitmap being picked up in a loop.
        If AdvancedOptions.Preview100.Checked Then
            nPreviewW = Int(AdvancedOptions.PreviewSize.Text)
            nPreviewH = Int(AdvancedOptions.PreviewSize.Text)
        ElseIf nResizedW > nResizedH Then
            nPreviewW = Int(AdvancedOptions.PreviewSize.Text)
            ' Only the longer side gets the full preview size. A size of 800 with a 1500x1000
            ' image gives 800x533, the fraction rounded on conversion to Integer. With Preview100
            ' checked the preview is square.
            nPreviewH = Int(AdvancedOptions.PreviewSize.Text) * (nResizedH / nResizedW)
        Else
            nPreviewH = Int(AdvancedOptions.PreviewSize.Text)
            nPreviewW = Int(AdvancedOptions.PreviewSize.Text) * (nResizedW / nResizedH)
        End If
        SizeAllArrays() 'Change the size of the arrays 1 through nChoice to the correct preview or resized size
        '========================================================================================================
        'Now resize the picture and place results in arrangement.
        ' The full-size data is resampled into InputData(0) before it is disposed. FullImageData
        ' is left Nothing, so LoadItem creates a fresh one each time.
        ResampleMem(FullImageData, InputData(0))
        FullImageData.Dispose()
        FullImageData = Nothing
        ' Forcing a collection frees the full-size pixel buffer before the bitmaps below are
        ' allocated.
        System.GC.Collect()
        'Exposure 1 uses this data, so we resize the original image to work with.  The preview bitmap is also created from the original data through this function
        InputData(1).ResizeRGB()

        'Make the bitmap used for previews, then load hte preview routines
        Dim nTempPWidth As Integer = Math.Min(InputData(0).W, nPreviewW) 'temporary value for storing the preview width
        Dim nTempPHeight As Integer = Math.Min(InputData(0).H, nPreviewH) 'temporary value for storing the preview height
        ' Centres the preview on the resized image by cropping, not scaling. With a 1500x1000
        ' image and an 800x533 preview the offsets are 350 and 234. UInt16 cannot go negative, so
        ' the preview must not be larger than the image; the Math.Min calls above cap it at
        ' InputData(0).
        Dim nOffW As UInt16 = nResizedW \ 2 - nTempPWidth \ 2 'An offset so that the preview box is approximately centered on the original as the original image was cropped
        Dim nOffH As UInt16 = nResizedH \ 2 - nTempPHeight \ 2
        For i As Integer = 0 To nTempPWidth - 1
            For j As Integer = 0 To nTempPHeight - 1
                ' Source rows are nResizedW pixels wide, so InputData(0) must be laid out at the
                ' resized width; the destination uses nPreviewW as its row stride.
                R = InputData(0).pixRGB((nOffH + j) * nResizedW + (nOffW + i)).R
                G = InputData(0).pixRGB((nOffH + j) * nResizedW + (nOffW + i)).G
                B = InputData(0).pixRGB((nOffH + j) * nResizedW + (nOffW + i)).B
                InputData(1).pixRGB(j * nPreviewW + i).R = R
                InputData(1).pixRGB(j * nPreviewW + i).G = G 'Save the preview as the ImageData held in location 1
                InputData(1).pixRGB(j * nPreviewW + i).B = B
            Next
        Next
        MemToBmp(InputData(1), aOriginalPreviewBitmap) 'Used in zooming and color correction. Makes the original bitmap for zooming purposes

        '==========================================================================================================
        'Reload the image box with the resized image
        MemToBmp(InputData(1), aPreviewBitmap) 'Refresh the preview image based on the current data in array 1

        'We have two bitmaps going on here.  We first save the image in the preview area.
        'The full size is then the bitmap used for building the full sized image.  Since we are working with full size "primary" resized coming
        'back later, the new BMP we are now working with is "secondary" resized going in.

        'Copy all Properties of Bitmap into new collection. Code from vb.net heavy duty, page 337
        Dim aColl As Microsoft.VisualBasic.Collection
        aColl = New Microsoft.VisualBasic.Collection() 'Acollection to save ppty items
        Dim aProp As System.Drawing.Imaging.PropertyItem
        ' PropertyItems must be read before the bitmap is disposed and replaced. The skipped tags
        ' are the EXIF thumbnail offset, thumbnail length and GDI+ thumbnail data.
        If aOriginalBitmap IsNot Nothing Then 'Loop thru the properties while skipping the three that cause an access violation on image writing
            For Each aProp In aOriginalBitmap.PropertyItems
                Select Case aProp.Id
                    Case &H201, &H202, &H501B 'skip these properties
                    Case Else
                        aColl.Add(aProp)
                End Select
            Next
            aOriginalBitmap.Dispose() 'dispose of the original bitmap now
        End If
        MemToBmp(InputData(0), aOriginalBitmap)

        ' Re-attaching the saved items keeps the photo's metadata on the rebuilt bitmap.
        ' Mono's System.Drawing refuses properties on a bitmap made in memory; the photo then loads without them.
        On Error Resume Next
        For Each aProp In aColl
            aOriginalBitmap.SetPropertyItem(aProp) 'Restore the missed properties to the bitmap
        Next
        On Error GoTo 0
        aColl.Clear() 'Reset the collection

        ' aNewBitmap is Shared, so the previous one is disposed before it is replaced.
        If aNewBitmap IsNot Nothing Then aNewBitmap.Dispose() 'Make this the same format as the original bitmap so it can be written to without memory problems
        aNewBitmap = New Bitmap(nResizedW, nResizedH, Imaging.PixelFormat.Format24bppRgb) 'Should be the same format as the OrginalBMP

        aNewGraphic = Graphics.FromImage(aNewBitmap)
        aNewGraphic.DrawImageUnscaled(aOriginalBitmap, 0, 0)
        aNewGraphic.Dispose()

        OriginalBox.Image = aOriginalBitmap
        BuildHistograms() 'Used to create two new histograms to display for the original image
        ResizeControls() 'Reposition text boxes and histograms so that they do not overlap based on the new size of the preview

        If a100Bitmap IsNot Nothing Then a100Bitmap.Dispose() 'Remove the 100% display bitmap from memory
        a100Bitmap = New Bitmap(nResizedW, nResizedH, Imaging.PixelFormat.Format24bppRgb) 'Make a bitmap of resized size for the zoomed view

        bFullProcessed = False 'An extra step to restart all the flags as needed
        bPreviewProcessed = False
        UpdateView(False, -1, 0) 'Restart the view
        UpdateView(False, 0, 0)
        ' Covers only the refresh, the last statement of this procedure, so an error there is
        ' ignored.
        On Error Resume Next
        Me.Refresh()
    End Sub

    Public Sub LoadOneExposure(ByRef Item As HDRFile) 'Made as a subroutine to load one exposure (original bitmap) for further processing
        Dim aLocation As Integer = HDRFiles.IndexOf(Item)
        LoadItem(Item) 'Sets the namespace for working with the bitmap, preview is resized
        ' Copies the resized original that LoadItem leaves in aOriginalBitmap, so each exposure
        ' keeps its own bitmap at the resized size.
        Item.ResizedBitmap = New Bitmap(nResizedW, nResizedH, Imaging.PixelFormat.Format24bppRgb) 'Make this the same format as the original bitmap so it can be written to without memory problems
        Dim aNewGraphic As Graphics
        aNewGraphic = Graphics.FromImage(Item.ResizedBitmap)
        aNewGraphic.DrawImageUnscaled(aOriginalBitmap, 0, 0)
        aNewGraphic.Dispose()
    End Sub

    Public Sub LoadItem(ByVal Item As HDRFile)
        'When an HDRFile is loaded here the name space for working with the bitmap used to build the HDR image is set, and the preview bitmap is built
        IntroBox.Visible = False
        ZoomButton.Visible = True
        InfoButton.Visible = True : InfoButton.Enabled = True
        ' Option Compare Text makes this path comparison case-insensitive. Reloading the same file
        ' only restores the display from InputData(0); labels, resizing and preview are not
        ' redone.
        If CurrentItem IsNot Nothing AndAlso Item.InputFile = CurrentItem.InputFile Then
            'We already have this file so skip the reload
            ProgressLabel.Text = "Restoring original..." 'Tell the user what is going on
            ProgressLabel.Invalidate()
            MemToBmp(InputData(0), aNewBitmap) 'go back to the original bitmap
            OriginalBox.Image = aNewBitmap
            System.GC.Collect()
            ProgressLabel.Text = "Ready"
            ProgressLabel.Invalidate()
            Exit Sub
        End If
        ProgressLabel.Text = "Opening file..." 'Tell the user what is going on
        ProgressLabel.Invalidate()

        CurrentItem = Item
        If FullImageData IsNot Nothing Then FullImageData = Nothing 'Empty the sub file
        FullImageData = New ImageData()
        ImageNumber.Text = "Image " & HDRFiles.IndexOf(Item) + 1 & " of " & HDRFiles.Count
        ' Shows how far through the list this image is. The second of three gives 66.67, stored as
        ' 67.
        AllProgress.Value = 100 * ((HDRFiles.IndexOf(Item) + 1) / HDRFiles.Count)
        FileNameLbl.Text = Item.InputFile
        Me.Refresh()

        bIsDNG = False
        bIsTiff = False
        ' UCase is needed because Option Compare Text does not affect String.EndsWith. ".TIF" and
        ' ".TIFF" are tested separately because neither is a suffix of the other.
        If UCase(Item.InputFile).EndsWith(".DNG") Then bIsDNG = True
        If UCase(Item.InputFile).EndsWith(".TIF") Or UCase(Item.InputFile).EndsWith(".TIFF") Then bIsTiff = True
        ' Zeroing first means a file without readable EXIF ends with ISO 0, which makes the labels
        ' show "---".
        Item.ISO = 0 'Set the ISO information to 0 and get it from the file
        Item.EC = 0
        Item.f = 0
        Item.shutter = 0
        If bIsDNG Or bIsTiff Then
            LoadTiffInformation(Item)
        Else
            'We load the bitmap as the non-resized image.  It will be resized laster, and color corrected from the temporary sub here
            If Not Item.InputFile = "Untitled.bmp" Then
                If aOriginalBitmap IsNot Nothing Then aOriginalBitmap.Dispose() 'Empty this file
                aOriginalBitmap = New Bitmap(Item.InputFile)
            End If
            FullImageData.Resize(aOriginalBitmap.Width, aOriginalBitmap.Height) 'first resize the full image to keep everyting in sync
            nOriginalWidth = aOriginalBitmap.Width 'Get the image size
            nOriginalHeight = aOriginalBitmap.Height 'Get the image size
            BmpToRGB(aOriginalBitmap, FullImageData) 'transfer the data to the array
            ' Any failure in the EXIF reads, such as a missing tag, jumps to NEF and resets ISO to
            ' 0, so all four labels show "---" even if some values were already read. The handler
            ' ends at GOOD, so a later error, such as one from PreResize, reaches the caller.
            On Error GoTo NEF 'If there are not EXIF properties jump to the code for Nikon NEF
            Dim aProp As System.Drawing.Imaging.PropertyItem
            Dim f1 As Short
            Dim f2 As Short
            aProp = aOriginalBitmap.GetPropertyItem(34855) 'Get the ISO
            Item.ISO = BitConverter.ToUInt16(aProp.Value, 0)
            aProp = aOriginalBitmap.GetPropertyItem(37380) 'Get the EC
            ' A signed rational: numerator at byte 0, denominator at byte 4; 67/100 and 2/3 both
            ' give 0.67.
            Item.EC = Math.Round(BitConverter.ToInt32(aProp.Value, 0) / BitConverter.ToInt32(aProp.Value, 4), 2)
            aProp = aOriginalBitmap.GetPropertyItem(33437) 'Get the f number
            ' The numerator is at byte 0 and the denominator at byte 4, reading the low 16 bits of
            ' each; 28 over 10 gives f/2.8.
            Item.f = BitConverter.ToInt16(aProp.Value, 0) / BitConverter.ToInt16(aProp.Value, 4) 'Getting the fstop
            aProp = aOriginalBitmap.GetPropertyItem(33434) 'Get the shutter speed
            f1 = BitConverter.ToInt16(aProp.Value, 0) 'Get the numerator part of the shutter speed
            f2 = BitConverter.ToInt16(aProp.Value, 4) 'Get the denominator part of the shutter speed
            ' A denominator of 1 shows whole seconds, so 2/1 becomes "2". Otherwise the value is
            ' shown as one over denominator/numerator, so 10/2500 becomes "1/250".
            If f2 = 1 Then 'Omitting zero speeds and the like (eg 1/1)
                Item.shutter = f1.ToString
            Else
                Item.shutter = "1/" & (f2 / f1).ToString
            End If
            GoTo GOOD
NEF:        Item.ISO = 0 'We got to this spot with either a NEF file or a regular photo file that does not have EXIF info
GOOD:       On Error GoTo 0 'The EXIF information has been recorded, we set the properties:
        End If
        If Item.ISO > 0 Then
            ' Positive compensation gets an explicit "+". Negative values carry their own sign,
            ' and zero shows as "0".
            If Item.EC > 0 Then
                CompensationLbl.Text = "+" & Item.EC.ToString
            Else
                CompensationLbl.Text = Item.EC.ToString
            End If
            ISOLbl.Text = Item.ISO.ToString & vbCrLf
            ApertureLbl.Text = ("f/" & Item.f.ToString)
            ShutterLbl.Text = Item.shutter
            ' Right-aligns each label with the right edge of the histogram.
            ISOLbl.Left = NewHistogram.Left + NewHistogram.Width - ISOLbl.Width
            ApertureLbl.Left = NewHistogram.Left + NewHistogram.Width - ApertureLbl.Width
            ShutterLbl.Left = NewHistogram.Left + NewHistogram.Width - ShutterLbl.Width
            CompensationLbl.Left = NewHistogram.Left + NewHistogram.Width - CompensationLbl.Width
        Else
            ISOLbl.Text = "---"
            ApertureLbl.Text = "---"
            ShutterLbl.Text = "---"
            CompensationLbl.Text = "---"
        End If
        'This generates the preview of the chosen preview size
        PreResize(Item)
    End Sub

    Private Sub Threshold(ByRef v(,,) As Double, ByVal i As Integer, ByVal w As Integer, ByVal h As Integer)
        Dim z As Double = 0.25 'initial threshold factor
        Dim up As Long 'number of pixles over guess
        Dim down As Long 'number of pixels under
        Dim thresh As Double = 1.0 / 2.0 'the first guess
        Dim x As Integer, y As Integer
        ' Binary search for a balance point. The step halves from 0.25 to about 0.002, giving
        ' eight passes over plane i, and the threshold can only end between about 0.002 and 0.998.
        ' Each pass moves it toward the side with more pixels, approaching the median.
        While z > 0.001
            up = 0
            down = 0
            For y = 0 To h - 1
                For x = 0 To w - 1
                    If v(i, x, y) > thresh Then up += 1
                    If v(i, x, y) < thresh Then down += 1
                Next
            Next
            If up > down Then thresh += z
            If up < down Then thresh -= z

            z /= 2
        End While
        ' Plane i is overwritten in place: values below the threshold become 0, values above
        ' become 1, and values exactly equal to it become 0.5.
        For y = 0 To h - 1
            For x = 0 To w - 1
                If v(i, x, y) < thresh Then
                    v(i, x, y) = 0
                ElseIf v(i, x, y) > thresh Then
                    v(i, x, y) = 1
                Else
                    v(i, x, y) = 0.5
                End If
            Next
        Next
    End Sub

End Class
