' Draws the working canvas around the displayed image, with rulers, size labels and a scrollable
' thumbnail strip, and turns mouse, slider, preset, clipboard and button events into calls on the
' shared image state. Paint records a vertical span on each file in HDRFiles, and
' CanvasArea_MouseDown later hit-tests clicks against those spans. The sliders write the nUser*
' fields and reprocess through DoPreview. DecodePreset sets bSuppressPreview so those slider
' handlers stay silent while a preset is loaded. ClearFiles trims HDRFiles before a pasted image
' is appended, and ResizeControls and BuildHistograms keep the layout and the histograms in step
' with the current image or preview. Option Compare Text makes every string comparison here
' case-insensitive, so "custom" or "a" match as "Custom" and "A" do.
Option Compare Text

Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.Math
Imports System.Drawing.Drawing2D

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Paints the canvas frame, then the width and height rulers with their labels around
    ''' OriginalBox, then the thumbnail strip. Along the way it sets the Up and Down buttons'
    ''' enabled state from the scroll position and from whether the last thumbnail overflows.
    ''' </summary>
    Private Sub CanvasArea_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles CanvasArea.Paint

        ' With no files nothing is drawn, not even the frame, and the Up and Down buttons keep
        ' whatever state they had.
        If HDRFiles.Count = 0 Then Exit Sub

        Dim bShowDown As Boolean
        Dim aPen = New Pen(Color.DarkGray, 1)
        Dim aRect As Rectangle
        Dim aSizeW As SizeF
        Dim aSizeH As SizeF
        Dim sDimW As String
        Dim sDimH As String

        ' Subtracting CanvasArea's position puts OriginalBox into CanvasArea's drawing
        ' coordinates, and x1..x2 is its inclusive pixel span. For example, Left 300,
        ' CanvasArea.Left 10 and Width 600 give x1 = 290, x2 = 889, and mx = CInt(589.5) = 590,
        ' since CInt rounds halves to even.
        Dim x1 As Integer = OriginalBox.Left - CanvasArea.Left
        Dim x2 As Integer = x1 + OriginalBox.Width - 1
        Dim mx As Integer = CInt((x1 + x2) / 2)
        Dim y1 As Integer = OriginalBox.Top - CanvasArea.Top
        Dim y2 As Integer = y1 + OriginalBox.Height - 1
        Dim midY As Integer = CInt((y1 + y2) / 2)

        e.Graphics.DrawLine(aPen, 0, 0, CanvasArea.Width - 1, 0)
        e.Graphics.DrawLine(aPen, 0, 0, 0, CanvasArea.Height - 1)
        e.Graphics.DrawLine(aPen, 0, CanvasArea.Height - 1, CanvasArea.Width - 1, CanvasArea.Height - 1)
        e.Graphics.DrawLine(aPen, CanvasArea.Width - 1, 0, CanvasArea.Width - 1, CanvasArea.Height - 1)

        ' The width ruler sits ExpPoints above the image and leaves a 100-pixel gap around mx for
        ' the label, with 10-pixel end ticks drawn from y1 - 15 to y1 - 5.
        e.Graphics.DrawLine(aPen, x1, y1 - ExpPoints, mx - 50, y1 - ExpPoints)
        e.Graphics.DrawLine(aPen, mx + 50, y1 - ExpPoints, x2, y1 - ExpPoints)
        e.Graphics.DrawLine(aPen, x1, y1 - 15, x1, y1 - 5)
        e.Graphics.DrawLine(aPen, x2, y1 - 15, x2, y1 - 5)

        ' The height ruler mirrors the width ruler on the left side, with its gap centred on midY.
        e.Graphics.DrawLine(aPen, x1 - ExpPoints, y1, x1 - ExpPoints, midY - 50)
        e.Graphics.DrawLine(aPen, x1 - ExpPoints, midY + 50, x1 - ExpPoints, y2)
        e.Graphics.DrawLine(aPen, x1 - 15, y1, x1 - 5, y1)
        e.Graphics.DrawLine(aPen, x1 - 15, y2, x1 - 5, y2)

        ' Each label reads as working size followed by original size, such as "1500 (3000)"; Trim
        ' removes the leading space that Str puts before non-negative numbers.
        sDimW = Trim(Str(nResizedW)) + " (" + Trim(Str(nOriginalWidth)) + ")"
        sDimH = Trim(Str(nResizedH)) + " (" + Trim(Str(nOriginalHeight)) + ")"

        aSizeW = e.Graphics.MeasureString(sDimW, aFont)
        aSizeH = e.Graphics.MeasureString(sDimH, aFont)

        TextFormat.Alignment = StringAlignment.Center
        e.Graphics.RotateTransform(0)
        ' Centring is done by hand, by starting the text half its measured width left of mx.
        e.Graphics.DrawString(sDimW, aFont, Brushes.Black, mx - aSizeW.Width / 2, y1 - 18)
        ' Moving the origin to the left of the image, half the text length below midY, and
        ' rotating by -90 makes the label run upward and end up centred on midY.
        e.Graphics.TranslateTransform(x1 - 18, midY + aSizeH.Width / 2)
        e.Graphics.RotateTransform(-90)
        e.Graphics.DrawString(sDimH, aFont, Brushes.Black, 0, 0)

        If nFirstThumbnail = 1 Then
            UpButton.Enabled = False
        Else
            UpButton.Enabled = True
        End If

        bShowDown = False

        ' The transform must be reset here, otherwise the thumbnails would be drawn rotated and
        ' offset like the height label.
        e.Graphics.ResetTransform()

        ' The clip starts ExpPoints below UpButton and leaves room for both buttons, so thumbnails
        ' scrolled past the bottom are cut off rather than drawn over DownButton.
        aRect = New Rectangle(ExpPoints, UpButton.Top - CanvasArea.Top + UpButton.Height + ExpPoints, nThumbnailWidth, CanvasArea.Height - 2 * (15 + UpButton.Height))
        e.Graphics.SetClip(aRect)

        If bThumbs Then
            Dim yPosition As Integer = UpButton.Top - CanvasArea.Top + UpButton.Height + ExpPoints
            ' Files scrolled above the strip get an empty span (0 to 0), so the test in
            ' CanvasArea_MouseDown can never select a thumbnail that is not shown; nFirstThumbnail
            ' is 1-based.
            For i = 0 To nFirstThumbnail - 2
                With HDRFiles.Item(i)
                    .yTop = 0
                    .yBottom = 0
                End With
            Next
            ' Thumbnails are stacked with an ExpPoints gap. A file with no bitmap yet takes a
            ' square nThumbnailWidth slot drawn as an outline, and yBottom excludes the gap, so
            ' clicks between thumbnails match no file.
            For i = nFirstThumbnail - 1 To HDRFiles.Count - 1
                With HDRFiles.Item(i)
                    .yTop = yPosition
                    If Not .ThumbnailBitmap Is Nothing Then
                        e.Graphics.DrawImageUnscaled(.ThumbnailBitmap, ExpPoints, yPosition)
                        yPosition += (.ThumbnailBitmap.Height + ExpPoints)
                    Else
                        e.Graphics.DrawRectangle(Pens.Black, ExpPoints, yPosition, nThumbnailWidth - 1, nThumbnailWidth - 1)
                        yPosition += (nThumbnailWidth + ExpPoints)
                    End If
                    .yBottom = yPosition - ExpPoints
                    ' DownButton is enabled once any thumbnail ends below the clip rectangle,
                    ' including all those after the first one that overflows.
                    If yPosition - ExpPoints > aRect.Top + aRect.Height Then bShowDown = True
                    ' A thumbnail shows at most one badge, in its lower-right corner, and the
                    ' unprocessed badge takes precedence over the unsaved one.
                    If Not .Processed Then
                        e.Graphics.DrawImageUnscaled(My.Resources.NotProcessed, ExpPoints + nThumbnailWidth - 20, yPosition - 20)
                    ElseIf Not .Saved Then
                        e.Graphics.DrawImageUnscaled(My.Resources.NotSaved, ExpPoints + nThumbnailWidth - 20, yPosition - 20)
                    End If
                End With
            Next i
        End If
        If bShowDown Then
            DownButton.Enabled = True
        Else
            DownButton.Enabled = False
        End If
        aPen.Dispose()

    End Sub

    Private Sub CropBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' ResizeControls runs first so that the two UpdateView calls see OriginalBox at its new
        ' size.
        ResizeControls()
        UpdateView(False, -1, 0)
        UpdateView(False, 0, 0)
    End Sub

    ''' <summary>
    ''' Mouse positions go to UpdateView as fractions of the box: X = 150 in a 600-wide box gives
    ''' 0.25. The flag is True while any button is held, and nothing happens unless zoom is on and
    ''' no processing is running.
    ''' </summary>
    Private Sub OriginalBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles OriginalBox.MouseMove
        If bProcessing Then Exit Sub
        If Not bZoom Then Exit Sub
        If e.Button = Windows.Forms.MouseButtons.None Then
            UpdateView(False, e.X / OriginalBox.Width, e.Y / OriginalBox.Height)
        Else
            UpdateView(True, e.X / OriginalBox.Width, e.Y / OriginalBox.Height)
        End If
    End Sub

    ''' <summary>
    ''' The position is rebuilt from the screen cursor rather than from the event arguments: the
    ''' screen point shifted by OriginalBox's offset and 1, then mapped through the form's
    ''' PointToClient. Releasing the button shows the result histogram, undoing the swap made in
    ''' OriginalBox_MouseDown.
    ''' </summary>
    Private Sub OriginalBox_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles OriginalBox.MouseUp
        Dim aPoint As Point
        Dim aScreenPoint As Point

        If HDRFiles.Count = 0 Then Exit Sub

        aScreenPoint.X = MousePosition.X - OriginalBox.Left - 1
        aScreenPoint.Y = MousePosition.Y - OriginalBox.Top - 1
        aPoint = PointToClient(aScreenPoint)

        UpdateView(False, aPoint.X / OriginalBox.Width, aPoint.Y / OriginalBox.Height)
        OriginalHistogram.Visible = False
        NewHistogram.Visible = True

    End Sub

    ''' <summary>
    ''' Pressing the button passes True to UpdateView and shows the original's histogram in place of
    ''' the result's, until the button is released.
    ''' </summary>
    Private Sub OriginalBox_MouseDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles OriginalBox.MouseDown
        Dim aPoint As Point
        Dim aScreenPoint As Point

        If HDRFiles.Count = 0 Then Exit Sub

        aScreenPoint.X = MousePosition.X - OriginalBox.Left - 1
        aScreenPoint.Y = MousePosition.Y - OriginalBox.Top - 1
        aPoint = PointToClient(aScreenPoint)

        UpdateView(True, aPoint.X / OriginalBox.Width, aPoint.Y / OriginalBox.Height)
        OriginalHistogram.Visible = True
        NewHistogram.Visible = False

    End Sub

    Private Sub OriginalBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles OriginalBox.MouseLeave
        ' Leaving the box resets the view to the 0,0 corner, with no button held.
        UpdateView(False, 0, 0)
    End Sub

    Private Sub UserContrast_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserContrast.ValueChanged
        ' DecodePreset sets bSuppressPreview while it writes slider values. Without this exit,
        ' each of its seven writes would rename the preset to Custom and reprocess.
        If bSuppressPreview Then Exit Sub
        ' If this selects the Custom item and raises PresetBox_SelectedIndexChanged, that handler
        ' returns at its Custom test, so no preset is decoded over the user's values.
        PresetBox.Text = "Custom"
        nUserContrast = UserContrast.Value
        ' The contrast lookup is rebuilt before DoPreview so that Process uses the new value; the
        ' other sliders only update their field.
        UpdateContrastLookup()
        DoPreview()
    End Sub

    Private Sub UserSaturation_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserSaturation.ValueChanged
        If bSuppressPreview Then Exit Sub
        PresetBox.Text = "Custom"
        nUserSaturation = UserSaturation.Value
        DoPreview()
    End Sub

    Private Sub UserDetail_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserDetail.ValueChanged
        If bSuppressPreview Then Exit Sub
        PresetBox.Text = "Custom"
        nUserDetail = UserDetail.Value
        ' Only the detail slider clears bPreviewProcessed before reprocessing; the other sliders
        ' leave it as it is.
        bPreviewProcessed = False
        DoPreview()
    End Sub

    Private Sub PreviewButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreviewButton.Click
        DisableButtons(True)
        Process(1)
        PreviewWindow.Show()
        ResizeControls()
        ' On Error Resume Next covers the rest of the procedure, so an error raised while
        ' repainting cannot keep the buttons disabled.
        On Error Resume Next
        Refresh()
        DisableButtons(False)
    End Sub

    ''' <summary>
    ''' Runs only when exactly one file is open. With auto preview on, it sizes the preview, copies
    ''' a centred crop of InputData(0) into InputData(1), builds both preview bitmaps and processes
    ''' them. With auto preview off, it reloads the file and hides the preview window.
    ''' </summary>
    Sub AutoPreviewChanged()

        Dim x As Integer, y As Integer

        Dim xShift As UInt16
        Dim yShift As UInt16
        Dim r As UInt16
        Dim g As UInt16
        Dim b As UInt16

        If HDRFiles.Count <> 1 Then Exit Sub

        If AdvancedOptions.AutoPreview.Checked Then
            nPreviewH = Val(AdvancedOptions.PreviewSize.Text)
            ' Preview100 makes a square of PreviewSize. Otherwise the longer side gets PreviewSize
            ' and the other keeps the aspect: a size of 600 on a 3000 x 2000 image gives 600 x
            ' 400.
            If AdvancedOptions.Preview100.Checked Then
                nPreviewW = Int(AdvancedOptions.PreviewSize.Text)
                nPreviewH = Int(AdvancedOptions.PreviewSize.Text)
            Else
                If nResizedW > nResizedH Then
                    nPreviewW = Int(AdvancedOptions.PreviewSize.Text)
                    nPreviewH = Int(AdvancedOptions.PreviewSize.Text) * (nResizedH / nResizedW)
                Else
                    nPreviewH = Int(AdvancedOptions.PreviewSize.Text)
                    nPreviewW = Int(AdvancedOptions.PreviewSize.Text) * (nResizedW / nResizedH)
                End If
            End If
            ' A 400 x 300 image with a size of 600 would come out as 600 x 450 above, and is cut
            ' here to 400 x 300.
            nPreviewW = Math.Min(nPreviewW, nResizedW)
            nPreviewH = Math.Min(nPreviewH, nResizedH)

            InputData(1).Resize(nPreviewW, nPreviewH)
            InputData(1).ResizeRGB()
            OutputData(1).Resize(nPreviewW, nPreviewH)
            OutputData(1).ResizeRGB()

            ' The crop is centred: (3000 \ 2) - (600 \ 2) = 1200. The shifts are UInt16; the
            ' preview was cut to the resized image above, so they cannot go negative.
            xShift = nResizedW \ 2 - nPreviewW \ 2
            yShift = nResizedH \ 2 - nPreviewH \ 2
            ' Both buffers are row-major. The source row stride is nResizedW and the target's is
            ' nPreviewW, so pixels are copied one-to-one; in both modes the preview is a crop at
            ' working resolution, not a scaled-down image.
            For x = 0 To nPreviewW - 1
                For y = 0 To nPreviewH - 1
                    With InputData(0).pixRGB((yShift + y) * nResizedW + xShift + x)
                        r = .R
                        g = .G
                        b = .B
                    End With
                    With InputData(1).pixRGB(y * nPreviewW + x)
                        .R = r
                        .G = g
                        .B = b
                    End With
                Next y
            Next x

            ' Both preview bitmaps start as the same unprocessed crop, and BuildHistograms reads
            ' them while CurrentData is not 0.
            MemToBmp(InputData(1), aOriginalPreviewBitmap)
            MemToBmp(InputData(1), aPreviewBitmap)
            bPreviewProcessed = False
            PreProcess(True)

            Process(1)
            PreviewWindow.Show()
        Else
            ' With auto preview off, reloading the only file restores the main view in place of
            ' the crop.
            LoadItem(HDRFiles(0))
            PreviewWindow.Hide()
        End If
        ResizeControls()
        On Error Resume Next
        Refresh()
        DisableButtons(False)

    End Sub

    ''' <summary>
    ''' Reads a seven-character preset, one character per slider, in the order detail, contrast,
    ''' saturation, shadow, highlight, noise, sharpen. "A" stands for 10 and any other character
    ''' goes through Val, so "5A3..." sets detail to 5, contrast to 10 and saturation to 3. A short
    ''' string leaves the missing positions as "", which Val turns into 0.
    ''' </summary>
    Private Sub DecodePreset(ByVal sPreset As String)

        Dim s1 As String
        Dim s2 As String
        Dim s3 As String
        Dim s4 As String
        Dim s5 As String
        Dim s6 As String
        Dim s7 As String

        bSuppressPreview = True

        s1 = Mid(sPreset, 1, 1)
        s2 = Mid(sPreset, 2, 1)
        s3 = Mid(sPreset, 3, 1)
        s4 = Mid(sPreset, 4, 1)
        s5 = Mid(sPreset, 5, 1)
        s6 = Mid(sPreset, 6, 1)
        s7 = Mid(sPreset, 7, 1)

        If s1 = "A" Then
            UserDetail.Value = 10
        Else
            UserDetail.Value = Val(s1)
        End If
        If s2 = "A" Then
            UserContrast.Value = 10
        Else
            UserContrast.Value = Val(s2)
        End If
        If s3 = "A" Then
            UserSaturation.Value = 10
        Else
            UserSaturation.Value = Val(s3)
        End If
        If s4 = "A" Then
            UserShadow.Value = 10
        Else
            UserShadow.Value = Val(s4)
        End If
        If s5 = "A" Then
            UserHighlight.Value = 10
        Else
            UserHighlight.Value = Val(s5)
        End If
        If s6 = "A" Then
            UserNoise.Value = 10
        Else
            UserNoise.Value = Val(s6)
        End If
        If s7 = "A" Then
            UserSharpen.Value = 10
        Else
            UserSharpen.Value = Val(s7)
        End If

        ' The fields are copied here because the suppressed ValueChanged handlers did not copy
        ' them.
        nUserDetail = UserDetail.Value
        nUserContrast = UserContrast.Value
        nUserSaturation = UserSaturation.Value
        nUserShadow = UserShadow.Value
        nUserHighlight = UserHighlight.Value
        nUserNoise = UserNoise.Value
        nUserSharpen = UserSharpen.Value

        bSuppressPreview = False

    End Sub

    ''' <summary>
    ''' Builds the inverse of DecodePreset, in the same slider order, with 10 written as "A". The
    ''' round trip keeps seven characters only while every slider holds a value from 0 to 10, since
    ''' any other value takes more than one character and shifts the later fields.
    ''' </summary>
    Private Function CodePreset() As String

        Dim s1 As String
        Dim s2 As String
        Dim s3 As String
        Dim s4 As String
        Dim s5 As String
        Dim s6 As String
        Dim s7 As String

        CodePreset = PresetDefault

        If UserDetail.Value = 10 Then
            s1 = "A"
        Else
            s1 = Trim(Str(UserDetail.Value))
        End If

        If UserContrast.Value = 10 Then
            s2 = "A"
        Else
            s2 = Trim(Str(UserContrast.Value))
        End If

        If UserSaturation.Value = 10 Then
            s3 = "A"
        Else
            s3 = Trim(Str(UserSaturation.Value))
        End If

        If UserShadow.Value = 10 Then
            s4 = "A"
        Else
            s4 = Trim(Str(UserShadow.Value))
        End If

        If UserHighlight.Value = 10 Then
            s5 = "A"
        Else
            s5 = Trim(Str(UserHighlight.Value))
        End If

        If UserNoise.Value = 10 Then
            s6 = "A"
        Else
            s6 = Trim(Str(UserNoise.Value))
        End If

        If UserSharpen.Value = 10 Then
            s7 = "A"
        Else
            s7 = Trim(Str(UserSharpen.Value))
        End If

        CodePreset = s1 + s2 + s3 + s4 + s5 + s6 + s7

    End Function

    Private Sub PresetBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PresetBox.SelectedIndexChanged

        ' The icon is updated only when the selected index has a matching image in PresetIcons.
        If PresetBox.SelectedIndex < PresetIcons.Images.Count Then
            CurrentPreset.Image = PresetIcons.Images.Item(PresetBox.SelectedIndex)
        End If

        ' Custom keeps the current slider values and does not reprocess. Text matching none of the
        ' names, such as a "---" separator, decodes nothing but still reaches the processing step
        ' below.
        If PresetBox.Text = "Custom" Then
            Exit Sub
        ElseIf PresetBox.Text = "Default" Then
            DecodePreset(PresetDefault)
        ElseIf PresetBox.Text = "Sharp" Then
            DecodePreset(PresetSharp)
        ElseIf PresetBox.Text = "Very Sharp" Then
            DecodePreset(PresetVerySharp)
        ElseIf PresetBox.Text = "Architecture" Then
            DecodePreset(PresetArchitecture)
        ElseIf PresetBox.Text = "Landscape" Then
            DecodePreset(PresetLandscape)
        ElseIf PresetBox.Text = "Macro" Then
            DecodePreset(PresetMacro)
        ElseIf PresetBox.Text = "People" Then
            DecodePreset(PresetPeople)
        ElseIf PresetBox.Text = "Transport" Then
            DecodePreset(PresetTransport)
        ElseIf PresetBox.Text = "Wildlife" Then
            DecodePreset(PresetWildlife)
        ElseIf PresetBox.Text = "Artistic" Then
            DecodePreset(PresetArtistic)
        ElseIf PresetBox.Text = "Detailed" Then
            DecodePreset(PresetDetailed)
        ElseIf PresetBox.Text = "Natural" Then
            DecodePreset(PresetNatural)
        ElseIf PresetBox.Text = "Bold" Then
            DecodePreset(PresetBold)
        ElseIf PresetBox.Text = "Tinted" Then
            DecodePreset(PresetTinted)
        ElseIf PresetBox.Text = "Black&White" Then
            DecodePreset(PresetBlackWhite)

        ElseIf PresetBox.Text = "User Preset 1" Then
            DecodePreset(sPreset1)
        ElseIf PresetBox.Text = "User Preset 2" Then
            DecodePreset(sPreset2)
        ElseIf PresetBox.Text = "User Preset 3" Then
            DecodePreset(sPreset3)
        End If

        ' Unlike DoPreview, this reprocesses only when auto preview is on; a visible preview
        ' window alone is not enough.
        DisableButtons(True)
        If AdvancedOptions.AutoPreview.Checked Then
            Process(1)
            PreviewWindow.Show()
        End If
        DisableButtons(False)

    End Sub

    Private Sub SettingsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingsButton.Click
        ' The preview window is hidden first because ShowDialog blocks until the options dialog
        ' closes.
        PreviewWindow.Hide()
        AdvancedOptions.ShowDialog()
    End Sub

    ''' <summary>
    ''' Returns False only when a prompt is cancelled, and True otherwise. When not closing and not
    ''' cancelled, the files left are the unprocessed, unsaved files the user chose to keep.
    ''' </summary>
    Private Function ClearFiles(Optional Closing As Boolean = False) As Boolean

        Dim bUnprocessedFiles As Boolean = False
        Dim bUnsavedFiles As Boolean = False

        ClearFiles = False
        ' The list is not changed while the thumbnail task still walks it.
        If tskThumbnails IsNot Nothing Then tskThumbnails.Wait()

        ' Both flags are taken before any removal, so each prompt reflects the list as it was on
        ' entry.
        For Each aFile In HDRFiles
            If Not aFile.Processed Then bUnprocessedFiles = True
            If aFile.Processed AndAlso Not aFile.Saved Then bUnsavedFiles = True
        Next

        If bUnsavedFiles Then
            Select Case MsgBox("Some images have been processed but not saved." + vbCrLf + "Do you want to save them now?", MsgBoxStyle.YesNoCancel, "Unsaved Images")
                Case MsgBoxResult.Cancel
                    Exit Function
                Case MsgBoxResult.Yes
                    ' The loops run from the last index down, so Remove does not shift the items
                    ' still to be visited. The With block keeps its reference to the removed item,
                    ' which lets its thumbnail be disposed after removal.
                    For n = HDRFiles.Count - 1 To 0 Step -1
                        With HDRFiles.Item(n)
                            If .Processed Then
                                If Not .Saved Then
                                    Save()
                                    ' Saved is set after Save(), so the final loop below removes
                                    ' these files as well.
                                    .Saved = True
                                End If
                            End If
                        End With
                    Next n
                Case MsgBoxResult.No
                    For n = HDRFiles.Count - 1 To 0 Step -1
                        With HDRFiles.Item(n)
                            If .Processed Then
                                If Not .Saved Then
                                    HDRFiles.Remove(HDRFiles.Item(n))
                                    If .ThumbnailBitmap IsNot Nothing Then
                                        .ThumbnailBitmap.Dispose()
                                        .ThumbnailBitmap = Nothing
                                    End If
                                End If
                            End If
                        End With
                    Next n
            End Select
        End If

        ' When closing, the unprocessed-files prompt and the removal of saved files are both
        ' skipped.
        If Closing Then GoTo 100

        If bUnprocessedFiles Then
            Select Case MsgBox("You have unprocessed files." + vbCrLf + "Do you want to keep them open?", MsgBoxStyle.YesNoCancel, "Unprocessed files")
                Case MsgBoxResult.Cancel
                    Exit Function
                Case MsgBoxResult.No
                    For n = HDRFiles.Count - 1 To 0 Step -1
                        With HDRFiles.Item(n)
                            If Not .Processed Then
                                If Not .Saved Then
                                    HDRFiles.Remove(HDRFiles.Item(n))
                                    If .ThumbnailBitmap IsNot Nothing Then
                                        .ThumbnailBitmap.Dispose()
                                        .ThumbnailBitmap = Nothing
                                    End If
                                End If
                            End If
                        End With
                    Next n
            End Select
        End If

        ' Every file marked as saved is dropped, whether it was saved just now or earlier.
        For n = HDRFiles.Count - 1 To 0 Step -1
            With HDRFiles.Item(n)
                If .Saved Then
                    HDRFiles.Remove(HDRFiles.Item(n))
                    If .ThumbnailBitmap IsNot Nothing Then
                        .ThumbnailBitmap.Dispose()
                        .ThumbnailBitmap = Nothing
                    End If
                End If
            End With
        Next n

100:    ClearFiles = True

    End Function

    Private Sub PasteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasteToolStripMenuItem.Click

        If bProcessing Then Exit Sub

        If My.Computer.Clipboard.ContainsImage Then
            ' Cancelling the prompt about the open files leaves them and the shown image as they are.
            If Not ClearFiles() Then Exit Sub

            Dim aTempImage As Bitmap
            Dim aGraphics As Graphics
            Dim imgAttributes As ImageAttributes

            aTempImage = My.Computer.Clipboard.GetImage

            ' The pasted image becomes the full-size source: its size is recorded, FullImageData
            ' is sized to it, the bitmap is shown, and BmpToRGB fills FullImageData before the
            ' file entry, thumbnail and PreResize that depend on it.
            nOriginalWidth = aTempImage.Width
            nOriginalHeight = aTempImage.Height

            If FullImageData Is Nothing Then FullImageData = New ImageData
            FullImageData.Resize(nOriginalWidth, nOriginalHeight)
            FullImageData.ResizeRGB()

            ' The previous original bitmap is disposed before being replaced.
            If Not aOriginalBitmap Is Nothing Then aOriginalBitmap.Dispose()

            aOriginalBitmap = New Bitmap(aTempImage)
            aGraphics = Graphics.FromImage(aOriginalBitmap)
            imgAttributes = New ImageAttributes()

            aGraphics.SmoothingMode = SmoothingMode.HighQuality
            aGraphics.PixelOffsetMode = PixelOffsetMode.HighQuality
            aGraphics.CompositingQuality = CompositingQuality.HighQuality
            aGraphics.DrawImageUnscaled(aTempImage, 0, 0)
            aGraphics.Dispose()
            aTempImage.Dispose() : imgAttributes.Dispose()

            OriginalBox.Image = aOriginalBitmap
            IntroBox.Visible = False
            ImageNumber.Text = "Image 1 of 1"

            BmpToRGB(aOriginalBitmap, FullImageData)

            ' Unprocessed files the user kept stay ahead of the pasted image, the last item.
            HDRFiles.Add(New HDRFile("Untitled.bmp"))
            HDRFiles.Item(HDRFiles.Count - 1).BuildThumbnail(True)

            PreResize(HDRFiles.Item(HDRFiles.Count - 1))

            If AdvancedOptions.AutoPreview.Checked Then
                PreProcess(True)
                Process(1)
                PreviewWindow.Show()
            End If

            DisableButtons(False)

        End If

    End Sub

    Private Sub CopyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToolStripMenuItem.Click
        If bProcessing Then Exit Sub
        ' The clipboard gets the result bitmap, not the original.
        My.Computer.Clipboard.SetImage(aNewBitmap)
    End Sub

    Private Sub UserShadow_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserShadow.ValueChanged
        If bSuppressPreview Then Exit Sub
        PresetBox.Text = "Custom"
        nUserShadow = UserShadow.Value
        DoPreview()
    End Sub

    Private Sub UserHighlight_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserHighlight.ValueChanged
        If bSuppressPreview Then Exit Sub
        PresetBox.Text = "Custom"
        nUserHighlight = UserHighlight.Value
        DoPreview()
    End Sub

    Private Sub SavePreset1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SavePreset1.Click
        ' Declining leaves the stored preset unchanged; accepting replaces it with the current
        ' sliders encoded by CodePreset.
        If MsgBox("This will overwrite 'User Preset 1'. Are you sure?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            sPreset1 = CodePreset()
        End If
    End Sub

    Private Sub SavePreset2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SavePreset2.Click
        If MsgBox("This will overwrite 'User Preset 2'. Are you sure?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            sPreset2 = CodePreset()
        End If
    End Sub

    Private Sub SavePreset3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SavePreset3.Click
        If MsgBox("This will overwrite 'User Preset 3'. Are you sure?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            sPreset3 = CodePreset()
        End If
    End Sub

    Private Sub HelpLink_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        System.Diagnostics.Process.Start("http://www.photo-help.example/help.html")
    End Sub

    Private Sub HDRIButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HDRIButton.Click
        LoadExposures()
    End Sub

    Private Sub OriginalBox_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub

    Private Sub OriginalBox_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub

    Private Sub PresetBox_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles PresetBox.DrawItem

        Dim aIcon As Bitmap

        ' An index of -1 means there is no item to draw.
        If e.Index = -1 Then Exit Sub

        aIcon = PresetIcons.Images.Item(e.Index)

        e.Graphics.FillRectangle(Brushes.White, e.Bounds)
        e.Graphics.DrawImageUnscaled(aIcon, e.Bounds.Left + 1, e.Bounds.Top)

        If PresetBox.Items.Item(e.Index) = "---" Then
            e.Graphics.DrawLine(Pens.SteelBlue, e.Bounds.Left + ExpPoints, e.Bounds.Top + e.Bounds.Height \ 2, e.Bounds.Left + e.Bounds.Width - ExpPoints, e.Bounds.Top + e.Bounds.Height \ 2)
        Else
            e.Graphics.DrawString(PresetBox.Items.Item(e.Index), controlFont, Brushes.Black, e.Bounds.Left + PresetIcons.ImageSize.Width + 1, e.Bounds.Top + 1)
        End If

    End Sub

    Private Sub PresetBox_MeasureItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles PresetBox.MeasureItem
        ' Every entry is given a fixed height of 16 pixels.
        e.ItemHeight = 16
        e.ItemWidth = 16
    End Sub

    Private Sub UpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpButton.Click

        ' nFirstThumbnail is 1-based and stops at 1. Refresh repaints at once, and Paint then
        ' recomputes which buttons are enabled.
        If nFirstThumbnail > 1 Then
            nFirstThumbnail -= 1
            On Error Resume Next
            Refresh()
        End If

    End Sub

    Private Sub DownButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DownButton.Click

        ' Scrolling can go as far as the last file alone at the top of the strip.
        If nFirstThumbnail < HDRFiles.Count Then
            nFirstThumbnail += 1
            On Error Resume Next
            Refresh()
        End If

    End Sub

    Private Sub ThumbButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ThumbButton.Click
        ' ResizeControls moves the image right or left by the strip width, and Paint skips the
        ' thumbnails when they are hidden.
        bThumbs = Not bThumbs
        ResizeControls()
        On Error Resume Next
        Refresh()
    End Sub

    Private Sub ZoomButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoomButton.Click
        bZoom = Not bZoom
        CurrentData = 0 ' the zoomed view crops the main image
        ' Toggling zoom either way re-centres the view at the middle of the image.
        UpdateView(False, 0.5, 0.5)
    End Sub

    ''' <summary>
    ''' A click on a thumbnail in the strip loads that file.
    ''' </summary>
    Private Sub CanvasArea_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CanvasArea.MouseDown
        ' Only clicks inside the strip's horizontal band are tested, against the spans recorded by
        ' the last Paint. The first file whose span contains Y is loaded.
        If bProcessing Or Not bThumbs Or e.X < ExpPoints Or e.X >= ExpPoints + nThumbnailWidth Then Exit Sub
        For Each aFile As HDRFile In HDRFiles
            If e.Y >= aFile.yTop AndAlso e.Y < aFile.yBottom Then
                LoadItem(aFile)
                DisableButtons(False)
                Exit Sub
            End If
        Next
    End Sub

    Private Sub UserNoise_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserNoise.ValueChanged
        If bSuppressPreview Then Exit Sub
        PresetBox.Text = "Custom"
        nUserNoise = UserNoise.Value
        DoPreview()
    End Sub

    Private Sub UserSharpen_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserSharpen.ValueChanged
        If bSuppressPreview Then Exit Sub
        PresetBox.Text = "Custom"
        nUserSharpen = UserSharpen.Value
        DoPreview()
    End Sub

    Private Sub InfoButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InfoButton.Click
        ' Values are read from the labels and size fields as they currently stand.
        MsgBox(FileNameLbl.Text & vbCrLf & "Original size: " & nOriginalWidth & " x " & nOriginalHeight & vbCrLf & "Working size: " & nResizedW & " x " & nResizedH & vbCrLf & _
               "ISO: " & ISOLbl.Text.Trim() & vbCrLf & "Aperture: " & ApertureLbl.Text & vbCrLf & "Shutter: " & ShutterLbl.Text & vbCrLf & "Compensation: " & CompensationLbl.Text, MsgBoxStyle.OkOnly, "More Info")
    End Sub

    ''' <summary>
    ''' Reprocesses the preview when it is showing or auto preview is on.
    ''' </summary>
    Public Sub DoPreview()
        ' With no files, nothing is processed.
        If HDRFiles.Count = 0 Then Exit Sub
        If PreviewWindow.Visible Or AdvancedOptions.AutoPreview.Checked Then
            Process(1)
            PreviewWindow.Show()
        End If
    End Sub

    ''' <summary>
    ''' Lays out the thumbnail strip and its buttons at the left of CanvasArea, and OriginalBox and
    ''' IntroBox in the rest of it, leaving room for the rulers; the image keeps its aspect.
    ''' </summary>
    Public Sub ResizeControls()
        ' nLeft moves along the canvas: an ExpPoints margin, then the strip when shown, then
        ' ThumbButton 6 pixels further on at full canvas height. The image area starts 25 pixels
        ' right of ThumbButton and 25 pixels below the canvas top, leaving room for the rulers
        ' Paint draws, and ZoomButton sits in that corner.
        Dim nLeft As Integer = CanvasArea.Left + ExpPoints
        UpButton.Visible = bThumbs
        DownButton.Visible = bThumbs
        UpButton.Location = New Point(nLeft, CanvasArea.Top + 4)
        DownButton.Location = New Point(nLeft, CanvasArea.Bottom - 4 - DownButton.Height)
        If bThumbs Then nLeft += nThumbnailWidth
        ThumbButton.SetBounds(nLeft + 6, CanvasArea.Top, ThumbButton.Width, CanvasArea.Height)
        nLeft = ThumbButton.Right + 25
        Dim nTop As Integer = CanvasArea.Top + 25
        ' Math.Max keeps both sizes at least 1 when the canvas is too small for the margins.
        Dim nW As Integer = Math.Max(1, CanvasArea.Right - ExpPoints - nLeft)
        Dim nH As Integer = Math.Max(1, CanvasArea.Bottom - ExpPoints - nTop)
        ZoomButton.Location = New Point(nLeft - 25, nTop - 25)
        IntroBox.SetBounds(nLeft, nTop, nW, nH)
        OriginalBox.SetBounds(nLeft, nTop, nW, nH)
        If nResizedW > 0 AndAlso nResizedH > 0 Then
            ' The scale fits the whole working image into the area: 800 x 600 with a 3000 x 2000
            ' image gives Min(0.267, 0.3), so 800 x 533, anchored top-left while IntroBox keeps
            ' the full area.
            Dim nScale As Double = Math.Min(nW / nResizedW, nH / nResizedH)
            OriginalBox.Size = New Size(Math.Max(1, CInt(nResizedW * nScale)), Math.Max(1, CInt(nResizedH * nScale)))
        End If
        ' The preview window's client area and picture box follow the current preview size.
        PreviewWindow.ClientSize = New Size(nPreviewW, nPreviewH)
        PreviewWindow.PreviewBox.Size = New Size(nPreviewW, nPreviewH)
        ' Invalidate makes Paint redraw the rulers at the new OriginalBox position.
        CanvasArea.Invalidate()
    End Sub

    ''' <summary>
    ''' Draws the luminance histograms of the current original and of the result (a copy of the
    ''' original until it has been processed), for the main image or for the preview, and shows them.
    ''' </summary>
    Private Sub BuildHistograms()
        If CurrentData = 0 Then
            DrawHistogram(aOriginalBitmap, aHistogramOriginalBitmap)
            DrawHistogram(aNewBitmap, aHistogramBitmap)
        Else
            DrawHistogram(aOriginalPreviewBitmap, aHistogramOriginalBitmap)
            DrawHistogram(aPreviewBitmap, aHistogramBitmap)
        End If
        OriginalHistogram.Image = aHistogramOriginalBitmap
        NewHistogram.Image = aHistogramBitmap
        ' Refresh repaints both boxes straight away instead of waiting for the next paint cycle.
        OriginalHistogram.Refresh()
        NewHistogram.Refresh()
    End Sub

    ''' <summary>
    ''' Counts the 24-bit aSource's pixels by luminance into nBigHistogram and draws them as columns.
    ''' </summary>
    Private Sub DrawHistogram(ByVal aSource As Bitmap, ByVal aBitmap As Bitmap)
        ' There is one column per pixel of the target bitmap. nBigHistogram is shared and cleared
        ' on every call.
        Dim nColumns(aBitmap.Width - 1) As Double
        Dim nPos As Long
        Array.Clear(nBigHistogram, 0, nBigHistogram.Length)
        LockBitmap(aSource)
        For y As Integer = 0 To aSource.Height - 1
            ' Rows are g_RowSizeBytes apart and pixels 3 bytes apart, in blue, green, red order,
            ' so nPos + 2 is red. Weighted luminance from 0 to 255 times nScaleResolution selects
            ' the bin, so nBigHistogram must reach index 255 * nScaleResolution.
            nPos = y * g_RowSizeBytes
            For x As Integer = 0 To aSource.Width - 1
                nBigHistogram(CInt((0.299 * g_PixBytes(nPos + 2) + 0.587 * g_PixBytes(nPos + 1) + 0.114 * g_PixBytes(nPos)) * nScaleResolution)) += 1
                nPos += 3
            Next
        Next
        UnlockBitmap(aSource)
        ' BigTotal starts at 1, so the division below never divides by zero, even when every
        ' column is empty.
        BigTotal = 1
        For i As Integer = 0 To nArraySize
            ' Bins are spread evenly over the columns: with nArraySize 1023 and a 256-wide bitmap,
            ' bin i goes to column i * 256 \ 1024, so four bins per column.
            nColumns(i * aBitmap.Width \ (nArraySize + 1)) += nBigHistogram(i)
        Next
        For Each nCount As Double In nColumns
            BigTotal = Math.Max(BigTotal, nCount)
        Next
        Dim aGraphics As Graphics = Graphics.FromImage(aBitmap)
        aGraphics.Clear(Color.White)
        For x As Integer = 0 To aBitmap.Width - 1
            ' Each column is drawn upward from the bottom row. The fullest column reaches row 0,
            ' and an empty column is a single pixel on the bottom row.
            aGraphics.DrawLine(Pens.DimGray, x, aBitmap.Height - 1, x, CInt((aBitmap.Height - 1) * (1 - nColumns(x) / BigTotal)))
        Next
        aGraphics.Dispose()
    End Sub

End Class
