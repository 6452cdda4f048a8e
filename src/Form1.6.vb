' Turns each image's luminosity into a tone-mapped 24-bit display bitmap and a 16-bit RGB buffer,
' and manages the buttons, cancelling and output file names around that work. Smooth fills
' nOBSmooth with an edge-aware average. UpdateImage then runs StretchRow, which maps each smoothed
' value through LookupContrast into nOBHDR, applies a 3x3 local sharpen to nOBHDR, and renders
' rows with RenderRow. CurrentData picks the data set for every step: 0 is the full image and any
' other value is the preview. UpdateFunctions must run before rendering, because it builds
' LookupContrast, RadiusSteps, the spread offsets and the edge maps from the user settings.
Option Compare Text
Option Explicit On
Imports System.Threading

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Upper index of RadiusSteps as filled in UpdateFunctions, so steps 0 to 10 exist. SmoothRow
    ''' reads RadiusSteps(1 To nUserSmoothing), so smoothing above this count reaches entries this
    ''' code never sets.
    ''' </summary>
    Private Const ExpPoints As Integer = 10

    Dim nOBHDR() As UInt16      'Array containing 'final' luminosity values

    ''' <summary>
    ''' Radius of each spread slot. Slots 0 to 7 are 1, and the rest spread linearly up to 1 +
    ''' nMaxSpread.
    ''' </summary>
    Dim nRadii() As Single
    Dim nMaxSpread As Integer
    ''' <summary>
    ''' Current slider settings. PreProcess copies them into the nLast fields, and DisableButtons
    ''' compares the two sets.
    ''' </summary>
    Dim nUserContrast As Integer
    Dim nUserSaturation As Integer
    Dim nUserStrength As Integer
    Dim nUserDetail As Integer
    Dim nUserNoise As Integer
    Dim nUserSmoothing As Integer
    Dim nUserShadow As Integer
    Dim nUserHighlight As Integer
    Dim nUserSharpen As Integer

    ''' <summary>
    ''' Settings in force at the last PreProcess.
    ''' </summary>
    Dim nLastContrast As Integer
    Dim nLastSaturation As Integer
    Dim nLastStrength As Integer
    Dim nLastDetail As Integer
    Dim nLastNoise As Integer
    Dim nLastShadow As Integer
    Dim nLastHighlight As Integer
    Dim nLastSharpen As Integer

    ''' <summary>
    ''' Image pixels per radius step, from resized width / 500.
    ''' </summary>
    Dim nScale As Double

    ''' <summary>
    ''' Writes only row y of nOBSmooth, so Parallel.For can run rows at the same time without
    ''' overlapping writes.
    ''' </summary>
    Private Sub SmoothRow(ByVal y As Integer)
        Dim nMinWeight As Double, nWeight As Double, nWeightSum As Single, nCentreWeight As Double, nLumSum As Single
        Dim x As Integer, nDirection As Integer, nX As Integer, nY As Integer
        Dim nPos As Long, nPosFrom As Long

        nPos = y * InputData(CurrentData).W
        ' The centre weight is 5 - smoothing. With smoothing 2 the centre weighs 3 and nMinWeight is
        ' 0.8/3, so a neighbour counts only when PixelEdgeSmooth is below 0.2, and then adds at
        ' most 1/3.
        nCentreWeight = 5 - nUserSmoothing
        nMinWeight = (1 - nUserSmoothing * 0.1) / nCentreWeight
        With InputData(CurrentData)
            For x = 0 To .W - 1
                nWeightSum = nCentreWeight
                nLumSum = nCentreWeight * .pixHSL(nPos).L
                ' Samples 16 directions at nUserSmoothing radius steps each; neighbours across an
                ' edge fall under nMinWeight and are left out of the average.
                For nDirection = 0 To 15
                    For iR As Integer = 1 To nUserSmoothing
                        ' The reach is direction offset times RadiusSteps(iR), so it grows with
                        ' image width through nScale.
                        nX = capIntBounce(x + OffsetX(nDirection) * RadiusSteps(iR), 0, InputData(CurrentData).W - 1)
                        nY = capIntBounce(y + OffsetY(nDirection) * RadiusSteps(iR), 0, InputData(CurrentData).H - 1)
                        nPosFrom = nY * InputData(CurrentData).W + nX
                        ' PixelEdgeSmooth 0 gives a neighbour the full 1/nCentreWeight. Larger
                        ' edge values shrink it until it drops below nMinWeight.
                        nWeight = (1 - PixelEdgeSmooth(nPos, nPosFrom, 0)) / nCentreWeight
                        If nWeight > nMinWeight Then
                            nLumSum = nLumSum + .pixHSL(nPosFrom).L * nWeight
                            nWeightSum = nWeightSum + nWeight
                        End If
                    Next
                Next

                ' With smoothing 0 the radius loop never runs, so the result is 5L/5 = L, a plain
                ' copy of luminosity.
                nOBSmooth(nPos) = nLumSum / nWeightSum
                nPos = nPos + 1
            Next
        End With
    End Sub

    ''' <summary>
    ''' The label changes only when smoothing is on, but the rows always run, so nOBSmooth is filled
    ''' even at smoothing 0.
    ''' </summary>
    Private Sub Smooth(ByRef Item As HDRFile)
        If nUserSmoothing > 0 Then
            If CurrentData = 0 Then ProgressLabel.Text = "(Image " & Trim(Str(HDRFiles.IndexOf(Item) + 1)) & " of " & Trim(Str(HDRFiles.Count)) & ") Applying edge-safe smoothing..." Else ProgressLabel.Text = "Generating Preview..."
            ProgressLabel.Invalidate()
        End If

        Parallel.For(0, InputData(CurrentData).H, AddressOf SmoothRow)

    End Sub

    ''' <summary>
    ''' Places each smoothed value within its own nMins..nMaxs range, scales that to 0..nArraySize
    ''' and looks up the contrast curve. A value a quarter of the way up its range reads
    ''' LookupContrast at nArraySize/4.
    ''' </summary>
    Private Sub StretchRow(ByVal y As Integer)
        Dim nValue As UInt32, nMax As UInt32, nMin As UInt32, nNew As UInt32
        Dim nPos As Long

        With InputData(CurrentData)
            nPos = y * .W
            For x As Integer = 0 To .W - 1
                nValue = nOBSmooth(nPos)
                nMin = nMins(nPos)
                nMax = nMaxs(nPos)
                ' Equal bounds would divide by zero, so the raw smoothed value is kept.
                If nMax = nMin Then
                    nNew = nValue
                Else
                    ' The differences are widened to Long before multiplying, and \ truncates to
                    ' an integer index. The index reaches nArraySize only when the value equals
                    ' the maximum.
                    nNew = LookupContrast(nArraySize * CLng(nValue - nMin) \ CLng(nMax - nMin))
                End If
                nOBHDR(nPos) = nNew
                nPos = nPos + 1
            Next
        End With
    End Sub

    ''' <summary>
    ''' Builds row y's output from nOBHDR, nOBSmooth and the HSL hue and saturation. It writes
    ''' blue-green-red bytes into g_PixBytes at y * stride and 0..1 values scaled to 65535 into
    ''' pixRGB.
    ''' </summary>
    Private Sub RenderRow(ByVal y As Integer)
        Dim x As Integer, nStride As Integer
        Dim nSmooth As UInt16
        Dim nHue As Single, nLight As Single
        Dim nBlend As Double, nSmoothDistance As Double, nDistance As Double
        Dim nPos As Long, nByte As Long
        Dim r As Single, g As Single, b As Single
        Dim nSat As Single

        nStride = InputData(CurrentData).W * 3
        ' Bitmap rows are padded to a multiple of 4 bytes. For example, W = 5 gives 15 bytes,
        ' rounded up to 16.
        While (nStride Mod 4 <> 0)
            nStride = nStride + 1
        End While
        nByte = y * nStride
        With InputData(CurrentData)
            For x = 0 To .W - 1
                nPos = y * .W + x
                nSmooth = nOBSmooth(nPos)
                ' S is normalised by nInvArraySize and scaled by saturation/5, so a setting of 5
                ' keeps it as is, capped to 0..1.
                nSat = cap(.pixHSL(nPos).S * nInvArraySize * nUserSaturation * 0.2, 0, 1, False)
                nHue = .pixHSL(nPos).H / 128
                ' A soft knee: anything above 90% of nArraySize keeps half its excess. nArraySize
                ' itself becomes 95%.
                If nOBHDR(nPos) > nArraySize * 0.9 Then nOBHDR(nPos) = nArraySize * 0.9 + (nOBHDR(nPos) - nArraySize * 0.9) * 0.5
                'shadows
                If nOBHDR(nPos) > nSmooth + 1000 Then
                    nLight = (nSmooth + (nOBHDR(nPos) - nSmooth) * nUserShadow / 10) * nInvArraySize
                'highlights
                ElseIf nOBHDR(nPos) > nSmooth Then
                    nBlend = (nOBHDR(nPos) - nSmooth) / 1000
                    nLight = (nSmooth + (nOBHDR(nPos) - nSmooth) * (nBlend * nUserShadow + (1 - nBlend) * nUserHighlight) / 10) * nInvArraySize
                Else
                    nLight = (nSmooth - (nSmooth - nOBHDR(nPos)) * nUserHighlight / 10) * nInvArraySize
                End If
                ' Saturation drops when the result sits nearer mid-grey than the smoothed value,
                ' and rises when it moves away. Smooth at 0.9 of range (distance 0.4) and result
                ' at 0.6 (distance 0.1) leave 0.7 of nSat.
                nSmoothDistance = Math.Abs(0.5 - nSmooth * nInvArraySize)
                nDistance = Math.Abs(0.5 - nOBHDR(nPos) * nInvArraySize)
                nSat = cap(nSat - (nSat * (nSmoothDistance - nDistance)), 0, 1, False)
                HSLtoRGB(r, g, b, nHue, nSat, nLight)
                If r >= 0 AndAlso g >= 0 AndAlso b >= 0 Then
                    ' Blue goes in the lowest byte, matching the 24-bit BGR layout of bitmap
                    ' memory.
                    g_PixBytes(nByte + 2) = r * 255
                    g_PixBytes(nByte + 1) = g * 255
                    g_PixBytes(nByte) = b * 255
                    OutputData(CurrentData).pixRGB(nPos).R = r * 65535
                    OutputData(CurrentData).pixRGB(nPos).G = g * 65535
                    OutputData(CurrentData).pixRGB(nPos).B = b * 65535
                    nByte = nByte + 3
                End If
            Next
        End With
        ' Zero-fills the row's tail up to the 4-byte stride boundary.
        While (nByte Mod 4 <> 0)
            g_PixBytes(nByte) = 0
            nByte = nByte + 1
        End While
    End Sub

    ''' <summary>
    ''' Does nothing until the matching processed flag is set. It then stretches, sharpens, renders
    ''' into the locked bitmap, refreshes the view and rebuilds the histograms.
    ''' </summary>
    Private Sub UpdateImage(ByRef Item As HDRFile)
        Dim nNeighbour As UInt16, nLow As UInt16, nHigh As UInt16
        Dim nLocalMin() As UInt16, nLocalMax() As UInt16
        Dim nPlace As Double
        Dim nPos As Long, nPosFrom As Long
        Dim nExponent As Double

        If CurrentData = 0 Then
            If bFullProcessed = False Then Exit Sub

            ProgressLabel.Text = "(Image " & Trim(Str(HDRFiles.IndexOf(Item) + 1)) & _
                                             " of " & Trim(Str(HDRFiles.Count)) & _
                                             ") Updating Display... Please Wait "
        Else
            If bPreviewProcessed = False Then Exit Sub

            ProgressLabel.Text = "Generating Preview..."
        End If
        ProgressLabel.Invalidate()
        With InputData(CurrentData)
            Parallel.For(0, .H, AddressOf StretchRow)
            ' ReDim takes an upper bound, so each array holds PixCount + 1 entries.
            ReDim nLocalMin(.PixCount), nLocalMax(.PixCount)
            Const nRadius As Integer = 1
            ' Sharpen 0 gives exponent 1, which is the identity. Sharpen 3 gives 0.25.
            nExponent = 1 / (1 + nUserSharpen)
            For x As Integer = 0 To .W - 1
                For y As Integer = 0 To .H - 1
                    ' Neighbours outside the image are skipped, so a corner pixel's range comes
                    ' from 4 pixels and an edge pixel's from 6.
                    nPos = (y * .W) + x
                    nLow = nOBHDR(nPos)
                    nHigh = nLow
                    For xx As Integer = (-nRadius) To nRadius
                        For yy As Integer = (-nRadius) To nRadius
                            If x + xx >= 0 AndAlso y + yy >= 0 AndAlso x + xx < .W AndAlso y + yy < .H Then
                                nPosFrom = ((y + yy) * .W) + (x + xx)
                                nNeighbour = nOBHDR(nPosFrom)
                                If nNeighbour < nLow Then nLow = nNeighbour
                                If nNeighbour > nHigh Then nHigh = nNeighbour
                            End If
                        Next
                    Next
                    nLocalMin(nPos) = nLow
                    nLocalMax(nPos) = nHigh
                Next
            Next
            ' Minimum and maximum were buffered in nLocalMin and nLocalMax first, so every pixel's
            ' 3x3 range comes from the unmodified nOBHDR. Rewriting inside the scan above would let
            ' changed pixels feed their neighbours.
            For nPos = 0 To .PixCount - 1
                nLow = nLocalMin(nPos)
                nHigh = nLocalMax(nPos)
                If nHigh > nLow Then
                    ' nPlace puts the pixel on -1..1 across its local range and raises it to
                    ' 1/(1+sharpen). With sharpen 1, a pixel a quarter up the range gives -0.5,
                    ' then -0.707, and ends at 0.146 of the range, pushed away from the middle.
                    ' Sharpen 0 leaves it unchanged.
                    nPlace = ((nOBHDR(nPos) - nLow) / (nHigh - nLow) - 0.5) * 2
                    If nPlace < 0 Then
                        nPlace = 0.5 + (-((-nPlace) ^ nExponent)) / 2
                    Else
                        nPlace = 0.5 + (nPlace ^ nExponent) / 2
                    End If
                    ' nPlace stays within 0..1, so the new value always stays inside the pixel's
                    ' own local min..max.
                    nOBHDR(nPos) = nLow + (nPlace * (nHigh - nLow))
                Else
                    ' A flat 3x3 neighbourhood takes the smoothed value, not the contrast-curve
                    ' value from StretchRow.
                    nOBHDR(nPos) = nOBSmooth(nPos)
                End If

            Next

            ' Frees the two full-image buffers before rendering.
            Erase nLocalMin, nLocalMax

            ' The bitmap is locked and the RGB output sized before RenderRow writes g_PixBytes and
            ' pixRGB.
            If CurrentData = 0 Then
                LockBitmap(aNewBitmap)
            Else
                LockBitmap(aPreviewBitmap)
            End If
            ' pixRGB must be sized before RenderRow indexes it by pixel position.
            OutputData(CurrentData).ResizeRGB()

            Parallel.For(0, .H, AddressOf RenderRow)
            If CurrentData = 0 Then
                UnlockBitmap(aNewBitmap)
            Else
                UnlockBitmap(aPreviewBitmap)
            End If
            ' Cleared before UpdateView and BuildHistograms run, so controls that check
            ' bProcessing see the work as finished.
            bProcessing = False

            UpdateView(False, 0, 0)


            BuildHistograms()

            If CurrentData = 0 Then ProgressLabel.Text = "(Image " & Trim(Str(HDRFiles.IndexOf(Item) + 1)) & " of " & Trim(Str(HDRFiles.Count)) & ") Display updated" Else ProgressLabel.Text = "Preview complete."
            ProgressLabel.Invalidate()
        End With
    End Sub

    ''' <summary>
    ''' Re-enables the controls only when no processing is running.
    ''' </summary>
    Public Sub PreviewClosed()
        If bProcessing = False Then DisableButtons(False)
    End Sub

    ''' <summary>
    ''' True disables the settings and file controls and False enables them. The Process, Preview,
    ''' Zoom and HDRI buttons follow their own rules.
    ''' </summary>
    Private Sub DisableButtons(ByVal bValue As Boolean)

        OpenButton.Enabled = Not bValue
        SettingsButton.Enabled = Not bValue
        UserDetail.Enabled = Not bValue : DetailLbl.Enabled = Not bValue
        UserNoise.Enabled = Not bValue : NoiseLbl.Enabled = Not bValue
        ContrastLbl.Enabled = Not bValue : UserContrast.Enabled = Not bValue
        SharpenLbl.Enabled = Not bValue : UserSharpen.Enabled = Not bValue
        SatLbl.Enabled = Not bValue : UserSaturation.Enabled = Not bValue
        ShadowLbl.Enabled = Not bValue : UserShadow.Enabled = Not bValue
        HighlightLbl.Enabled = Not bValue : UserHighlight.Enabled = Not bValue
        SavePreset1.Enabled = Not bValue : SavePreset2.Enabled = Not bValue : SavePreset3.Enabled = Not bValue
        PresetBox.Enabled = Not bValue
        ' With no files loaded, bValue is forced True, so Zoom, Save and the format options stay
        ' disabled even on an enable request.
        If HDRFiles.Count = 0 Then bValue = True

        If HDRFiles.Count = 0 Then
            ProcessButton.Enabled = False
        ElseIf bProcessing = False AndAlso HDRFiles.Count > 0 Then
            ProcessButton.Enabled = True : ProcessButton.Text = "Process" : ProcessButton.Image = My.Resources.Process
        Else
            ' While processing, the same button is relabelled as the way to cancel.
            ProcessButton.Text = "Stop!" : ProcessButton.Image = My.Resources.NotProcessed
        End If

        ' Manual preview is offered only when auto preview is off and nothing is running.
        If bProcessing = False AndAlso HDRFiles.Count > 0 AndAlso AdvancedOptions.AutoPreview.Checked = False Then PreviewButton.Enabled = True Else PreviewButton.Enabled = False

        If bProcessing Then ZoomButton.Enabled = False Else ZoomButton.Enabled = Not bValue

        Dim bRefresh As Boolean = False
        If nUserDetail <> nLastDetail Then bRefresh = True
        If nUserNoise <> nLastNoise Then bRefresh = True
        If nUserStrength <> nLastStrength Then bRefresh = True
        If nUserContrast <> nLastContrast Then bRefresh = True
        If nUserSaturation <> nLastSaturation Then bRefresh = True
        If nUserShadow <> nLastShadow Then bRefresh = True
        If nUserHighlight <> nLastHighlight Then bRefresh = True
        If nUserSharpen <> nLastSharpen Then bRefresh = True

        If HDRFiles.Count > 1 Then HDRIButton.Enabled = Not bValue Else HDRIButton.Enabled = False
        SaveButton.Enabled = Not bValue
        JpegOption.Enabled = Not bValue : PngOption.Enabled = Not bValue : TiffOption.Enabled = Not bValue : Tiff48Lbl.Enabled = Not bValue : GifOption.Enabled = Not bValue
        If bFullProcessed = False AndAlso HDRFiles.Count = 1 Then bValue = True

        ' Errors raised while the form repaints are ignored.
        On Error Resume Next
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Polls every 50 ms until bProcessing turns False, pumping messages with DoEvents in between.
    ''' </summary>
    Public Sub WaitForAbort()
        Do While bProcessing
            Application.DoEvents()
            Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>
    ''' Sets bAborted and waits on a separate thread, so the click handler returns at once.
    ''' </summary>
    Private Sub AbortProcessing()
        If bProcessing Then
            bAborted = True
            Dim oThread As System.Threading.Thread
            Dim ts As System.Threading.ThreadStart

            ts = New System.Threading.ThreadStart(AddressOf WaitForAbort)
            oThread = New System.Threading.Thread(ts)
            oThread.Start()

        End If
    End Sub

    ''' <summary>
    ''' Clears both flags, then restores the controls.
    ''' </summary>
    Public Sub AcceptAbort()
        bAborted = False : bProcessing = False
        DisableButtons(False)
    End Sub


    ''' <summary>
    ''' The one button both starts a run with Process(0) and cancels a running one. Any exception is
    ''' shown and the controls are re-enabled.
    ''' </summary>
    Private Sub ProcessButton_Click(sender As Object, e As EventArgs) Handles ProcessButton.Click
        Try
            If bProcessing Then

                AbortProcessing()
                ProgressLabel.Text = "Processing cancelled by user."
                ProgressLabel.Invalidate()
            Else

                Process(0)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, "An error occured during processing...")
            DisableButtons(False)

        End Try


    End Sub

    ''' <summary>
    ''' Builds the output path from the MainName or ThumbName template, replacing &lt;name&gt; and
    ''' &lt;n&gt; without regard to case.
    ''' </summary>
    Private Function GetNewFilename(ByRef Item As HDRFile, bThumb As Boolean) As String
        Dim FileName As String
        Dim InDir As String
        Dim InputFN As String
        Dim FileNameOnly As String
        Dim newDir As String

        InputFN = Item.InputFile
        ' Drops characters from the end until the path ends with a dot. For example, shot.tif
        ' becomes shot. with the dot kept, and the next step removes that dot.
        While InputFN.Substring(InputFN.Length - 1, 1) <> "."
            InputFN = InputFN.Substring(0, InputFN.Length - 1)
        End While
        InDir = GetDirName(InputFN)
        ' Takes the text after InDir's length, minus the trailing dot.
        FileNameOnly = InputFN.Substring(InDir.Length, InputFN.Length - InDir.Length - 1)
        If bThumb Then
            FileName = AdvancedOptions.ThumbName.Text
        Else
            FileName = AdvancedOptions.MainName.Text
        End If
        FileName = Replace(FileName, "<name>", FileNameOnly, , , CompareMethod.Text)
        FileName = Replace(FileName, "<n>", Trim(Str(HDRFiles.IndexOf(Item) + 1)), , , CompareMethod.Text)
        newDir = AdvancedOptions.MainDir.Text
        ' An empty MainDir keeps the input file's directory. A path that starts with a separator
        ' or contains ':' replaces it, and any other path is appended to it.
        If newDir = "" Then

        Else
            newDir = Replace(newDir, IO.Path.AltDirectorySeparatorChar, IO.Path.DirectorySeparatorChar)
            If Mid(newDir, Len(newDir), 1) <> IO.Path.DirectorySeparatorChar Then newDir = newDir & IO.Path.DirectorySeparatorChar
            If Mid(newDir, 1, 1) = IO.Path.DirectorySeparatorChar Or InStr(newDir, ":") > 0 Then
                InDir = newDir
            Else
                InDir = InDir & newDir
            End If
        End If
        ' Creates the target directory if it is missing, so saving into a new subfolder works.
        If InDir <> "" AndAlso FileIO.FileSystem.DirectoryExists(InDir) = False Then FileIO.FileSystem.CreateDirectory(InDir)

        FileName = InDir & FileName
        Return FileName
    End Function

    ''' <summary>
    ''' Fills LookupContrast(0..nArraySize) with a curve symmetric about nHalfArraySize, using
    ''' exponent contrast * 0.15. At contrast 10 the exponent is 1.5, so the quarter point (half of
    ''' nHalfArraySize) maps to about 0.354 of nHalfArraySize and is pushed away from the middle. An
    ''' exponent below 1 pulls values toward the middle.
    ''' </summary>
    Private Sub UpdateContrastLookup()
        Dim t As Integer
        For t = 0 To nArraySize
            If t > nHalfArraySize Then
                LookupContrast(t) = nArraySize - nHalfArraySize * ((nArraySize - t) / nHalfArraySize) ^ (nUserContrast * 0.15)
            ElseIf t < nHalfArraySize Then
                LookupContrast(t) = nHalfArraySize * (t / nHalfArraySize) ^ (nUserContrast * 0.15)
            Else
                LookupContrast(t) = t
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds every lookup table that depends on image width and on the detail, noise and
    ''' contrast settings. Smoothing and rendering read these tables.
    ''' </summary>
    Private Sub UpdateFunctions()
        Dim x As Integer, y As Integer, t As Integer, r As Integer

        Dim i1 As Double
        Dim x0 As Single
        Dim tx As Single

        UpdateContrastLookup()

        ' A resized width of 1000 gives nScale 2, so RadiusSteps(x) = 2x.
        nScale = nResizedW / 500
        For x = 0 To ExpPoints
            RadiusSteps(x) = x * nScale
        Next
        nMaxSpread = 100
        nSpreads = 12
        ' The bound is nSpreads, so each array has 13 slots, and slots 0 to 11 are filled below.
        ReDim nRadii(nSpreads), SpreadWeights(nSpreads)
        ReDim edgeMap(nSpreads, nArraySize + 1)
        ReDim edgeMapSmooth(nSpreads, nArraySize + 1)
        ReDim SpreadOffsets(nRotations)
        For t = 0 To nRotations
            ReDim SpreadOffsets(t).x(nSpreads)
            ReDim SpreadOffsets(t).y(nSpreads)
        Next

        ' Slots 0 to 3 are the four direct neighbours and slots 4 to 7 the four diagonals, all at
        ' radius 1.
        SpreadOffsets(0).x(0) = 0 : SpreadOffsets(0).y(0) = -1
        SpreadOffsets(0).x(1) = 1 : SpreadOffsets(0).y(1) = 0
        SpreadOffsets(0).x(2) = 0 : SpreadOffsets(0).y(2) = 1
        SpreadOffsets(0).x(3) = -1 : SpreadOffsets(0).y(3) = 0

        SpreadOffsets(0).x(4) = 1 : SpreadOffsets(0).y(4) = 1
        SpreadOffsets(0).x(5) = 1 : SpreadOffsets(0).y(5) = -1
        SpreadOffsets(0).x(6) = -1 : SpreadOffsets(0).y(6) = -1
        SpreadOffsets(0).x(7) = -1 : SpreadOffsets(0).y(7) = 1

        nRadii(0) = 1
        nRadii(1) = 1
        nRadii(2) = 1
        nRadii(3) = 1

        nRadii(4) = 1
        nRadii(5) = 1
        nRadii(6) = 1
        nRadii(7) = 1

        nSpread = 0
        CurrentSpreads = SpreadOffsets(0)
        ' Slots 8 to 11 get radii 1, about 34.3, about 67.7 and 101.
        For t = 8 To nSpreads - 1
            nRadii(t) = 1 + nMaxSpread * ((t - 8) / (nSpreads - 9))
        Next
        For t = 0 To nSpreads - 1
            ' Noise 20 gives weight 0.8 at radius 1. At radius 101 it divides by 101^0.05 ≈ 1.26,
            ' giving about 0.635.
            If nRadii(t) = 1 Then SpreadWeights(t) = 1 - (nUserNoise / 100) Else SpreadWeights(t) = (1 - (nUserNoise / 100)) / (nRadii(t)) ^ 0.05
        Next

        For t = 8 To nSpreads - 1

            ' The angle runs from 0 to 12.56 radians in three equal steps, placing the far slots
            ' at their radii.
            x0 = 12.56 * (t - 8) / (nSpreads - 9)
            SpreadOffsets(0).x(t) = nRadii(t) * Math.Sin(x0)
            SpreadOffsets(0).y(t) = nRadii(t) * Math.Cos(x0)
        Next
        ' The radius-1 neighbours are the same in every rotation.
        For t = 0 To 7
            For r = 1 To nRotations - 1
                SpreadOffsets(r).x(t) = SpreadOffsets(0).x(t)
                SpreadOffsets(r).y(t) = SpreadOffsets(0).y(t)
            Next
        Next
        For t = 8 To nSpreads - 1
            For r = 1 To nRotations - 1
                ' A standard 2D rotation of each far offset. The angle shifts by 6.28 * r /
                ' nRotations per rotation.
                x0 = 6.28 * (t - 8) / (nSpreads - 9) + 6.28 * r / nRotations
                SpreadOffsets(r).x(t) = (SpreadOffsets(0).x(t) * Math.Cos(x0)) - (SpreadOffsets(0).y(t) * Math.Sin(x0))
                SpreadOffsets(r).y(t) = (SpreadOffsets(0).x(t) * Math.Sin(x0)) + (SpreadOffsets(0).y(t) * Math.Cos(x0))
            Next
        Next

        ' Detail 10 gives tx 0.5, which halves the zero threshold nScaleResolution * tx.
        tx = 1 - (nUserDetail / 20)

        ' edgeMap is 0 below threshold T. Between T and 2T it is a power curve (exponent 1/detail)
        ' scaled by the linear ramp (x - T)/T. Above 2T it is the power curve alone. Each spread
        ' then raises it to 1/r^0.25, which lifts values for large radii: about 0.315 at radius
        ' 101.
        For x = 0 To nArraySize
            For y = 0 To nSpreads - 1
                If x < nScaleResolution * tx Then
                    i1 = 0
                ElseIf x < 2 * nScaleResolution * tx Then
                    i1 = (1.0 * cap((x - (nScaleResolution * tx)) / (nArraySize - (nScaleResolution * tx)), 0, 1, False)) ^ (1 / (1 * nUserDetail))
                    i1 = i1 * (x - nScaleResolution * tx) / (nScaleResolution * tx)
                Else
                    i1 = (1.0 * cap((x - (nScaleResolution * tx)) / (nArraySize - (nScaleResolution * tx)), 0, 1, False)) ^ (1 / (1 * nUserDetail))
                End If
                edgeMap(y, x) = i1 ^ (1 / (nRadii(y) ^ 0.25))
            Next
        Next

        ' edgeMapSmooth has the same shape with tx fixed at 2, curve exponent 1/5 and per-spread
        ' exponent 1/sqrt(r).
        tx = 2
        For x = 0 To nArraySize
            For y = 0 To nSpreads - 1
                If x < nScaleResolution * tx Then
                    i1 = 0
                ElseIf x < 2 * nScaleResolution * tx Then
                    i1 = (1.0 * cap((x - (nScaleResolution * tx)) / (nArraySize - (nScaleResolution * tx)), 0, 1, False)) ^ (1 / (5))
                    i1 = i1 * (x - nScaleResolution * tx) / (nScaleResolution * tx)
                Else
                    i1 = (1.0 * cap((x - (nScaleResolution * tx)) / (nArraySize - (nScaleResolution * tx)), 0, 1, False)) ^ (1 / (5))
                End If
                edgeMapSmooth(y, x) = (i1 ^ (1 / (nRadii(y) ^ 0.5)))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Stores the current settings as the last used and updates the controls. When files are
    ''' loaded, it shows the first image's size as not yet processed.
    ''' </summary>
    Private Sub PreProcess(bPreview As Boolean)

        bProcessing = True
        DisableButtons(True)

        nLastDetail = nUserDetail
        nLastNoise = nUserNoise
        nLastStrength = nUserStrength
        nLastContrast = nUserContrast
        nLastSaturation = nUserSaturation
        nLastShadow = nUserShadow
        nLastHighlight = nUserHighlight
        nLastSharpen = nUserSharpen

        If HDRFiles.Count = 0 Then
            bProcessing = False
            Exit Sub
        End If
        bProcessing = False
        DisableButtons(False)
        With InputData(CurrentData)
            ' Megapixels are rounded half up. For example, 4000x3000 shows 12MP.
            ProgressLabel.Text = "Image 1 of " & HDRFiles.Count & " - " & HDRFiles(0).InputFile & " (" & Trim(Str(.W)) & "x" & Trim(Str(.H)) & ")" & " " & Trim(Str(Int((CDbl(.W) * .H) / 1000000 + 0.5))) & "MP not processed"
            ProgressLabel.Invalidate()
        End With

    End Sub

End Class
