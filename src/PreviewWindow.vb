' Lets the user choose which part of the full-size image the preview shows, and switches between
' the unprocessed and processed preview. MoveButton enters selection mode and draws the whole
' image scaled into the box. MouseMove records the cursor, and Paint draws a red frame there and
' stores its corner in x0 and y0. MouseUp copies that region from InputData(0) into InputData(1)
' and reruns the preview. Outside selection mode, pressing shows the original preview, and
' releasing or leaving shows the processed one.
Option Strict On
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging


Public Class PreviewWindow
    Private selecting As Boolean = False
    ''' <summary>
    ''' Cursor position in box pixels (x, y) and the size of the scaled whole image drawn by
    ''' MoveButton (w, h).
    ''' </summary>
    Private x, y, w, h As UInt16
    ''' <summary>
    ''' Frame corner relative to the scaled image, written by Paint and read by MouseUp.
    ''' </summary>
    Private x0, y0 As UInt16


    Private Sub PreviewWindow_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        AdvancedOptions.AutoPreview.Checked = False
        Form1.ResizeControls()
        Form1.PreviewClosed()
    End Sub

    Private Sub PreviewBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PreviewBox.MouseDown
        ' While a region is being picked, presses are ignored so the scaled whole image stays
        ' visible.
        If selecting Then Exit Sub
        PreviewBox.Image = Form1.aOriginalPreviewBitmap
        On Error Resume Next
        Refresh()
    End Sub

    Private Sub PreviewBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PreviewBox.MouseLeave
        If selecting Then Exit Sub
        PreviewBox.Image = Form1.aPreviewBitmap
        On Error Resume Next
        Refresh()
    End Sub

    Private Sub PreviewBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PreviewBox.MouseUp
        If selecting Then
            ' z is the fit scale. A 400x300 preview of a 1600x1000 image gives z = 0.25, so a
            ' frame corner x0 = 150 maps to column 600, and columns 600 to 999 are copied into the
            ' preview buffer.
            Dim z As Double = Math.Min(Form1.nPreviewW / Form1.nResizedW, Form1.nPreviewH / Form1.nResizedH)
            Dim xStart As UInt16 = CType(x0 / z, UInt16)
            Dim yStart As UInt16 = CType(y0 / z, UInt16)
            For x As Int32 = 0 To Form1.nPreviewW - 1
                For y As Int32 = 0 To Form1.nPreviewH - 1
                    Form1.InputData(1).pixRGB(y * Form1.nPreviewW + x).R = Form1.InputData(0).pixRGB((yStart + y) * Form1.nResizedW + (xStart + x)).R
                    Form1.InputData(1).pixRGB(y * Form1.nPreviewW + x).G = Form1.InputData(0).pixRGB((yStart + y) * Form1.nResizedW + (xStart + x)).G
                    Form1.InputData(1).pixRGB(y * Form1.nPreviewW + x).B = Form1.InputData(0).pixRGB((yStart + y) * Form1.nResizedW + (xStart + x)).B
                Next
            Next

            selecting = False
            ' Both bitmaps are refilled from the new region before the original is shown and the
            ' preview is rerun.
            Form1.MemToBmp(Form1.InputData(1), Form1.aOriginalPreviewBitmap)
            Form1.MemToBmp(Form1.InputData(1), Form1.aPreviewBitmap)

            PreviewBox.Image = Form1.aOriginalPreviewBitmap
            On Error Resume Next
            Refresh()

            Form1.bPreviewProcessed = False
            Form1.DoPreview()
        End If
        ' This runs in both modes, so after a selection the processed bitmap is shown again.
        PreviewBox.Image = Form1.aPreviewBitmap
        On Error Resume Next
        Refresh()
    End Sub

    Private Sub MoveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MoveButton.Click
        selecting = True
        Dim rBM As New Bitmap(Form1.nPreviewW, Form1.nPreviewH, PixelFormat.Format24bppRgb)
        Dim gR As Graphics

        Dim iAt As New ImageAttributes
        ' Mirrored tiling keeps edge pixels from blending with the empty area when the image is
        ' scaled down.
        iAt.SetWrapMode(WrapMode.TileFlipXY)
        gR = Graphics.FromImage(rBM)

        gR.InterpolationMode = Drawing2D.InterpolationMode.Default
        ' With the example above, this is 400x250, centred with offsets 0 and 25.
        w = CType(Form1.nResizedW * Math.Min(Form1.nPreviewW / Form1.nResizedW, Form1.nPreviewH / Form1.nResizedH), UInt16)
        h = CType(Form1.nResizedH * Math.Min(Form1.nPreviewW / Form1.nResizedW, Form1.nPreviewH / Form1.nResizedH), UInt16)


        gR.DrawImage(Form1.aOriginalBitmap, New Rectangle((Form1.nPreviewW - w) \ 2, (Form1.nPreviewH - h) \ 2, w, h), 0, 0, Form1.aOriginalBitmap.Width, Form1.aOriginalBitmap.Height, GraphicsUnit.Pixel, iAt)

        gR.Dispose()
        iAt.Dispose()
        PreviewBox.Image = rBM

    End Sub

    Private Sub PreviewBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PreviewBox.MouseMove
        If Not selecting Then Exit Sub
        ' A drag past the left or top edge gives negative positions; Paint clamps the frame anyway.
        x = CType(Math.Max(e.X, 0), UShort)
        y = CType(Math.Max(e.Y, 0), UShort)
        PreviewBox.Invalidate()
    End Sub

    Dim x1, x2, y1, y2 As UInt16
    Private Sub PreviewBox_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PreviewBox.Paint
        If Not selecting Then Exit Sub
        Dim myPen As Pen
        myPen = New Pen(System.Drawing.Color.Red, 1)
        ' The frame is the preview size times F, centred on the cursor. With F = 0.25 and a
        ' 400x300 box it is 100x75, so a cursor at x = 200 gives x1 = 150 and x2 = 250.
        Dim F As Double = Math.Min(Form1.nPreviewW / Form1.nResizedW, Form1.nPreviewH / Form1.nResizedH)
        x1 = CType(capInt(CType(x - (Form1.nPreviewW / 2) * F, Int32), (Form1.nPreviewW - w) \ 2, CType(Form1.nPreviewW * (1 - F) - 1 - (Form1.nPreviewW - w) \ 2, Int32)), UInt16)
        x2 = CType(capInt(CType(x + (Form1.nPreviewW / 2) * F, Int32), CType((Form1.nPreviewW - w) \ 2 + Form1.nPreviewW * F, Int32), Form1.nPreviewW - 1 - (Form1.nPreviewW - w) \ 2), UInt16)

        y1 = CType(capInt(CType(y - (Form1.nPreviewH / 2) * F, Int32), (Form1.nPreviewH - h) \ 2, CType(Form1.nPreviewH * (1 - F) - 1 - (Form1.nPreviewH - h) \ 2, Int32)), UInt16)
        y2 = CType(capInt(CType(y + (Form1.nPreviewH / 2) * F, Int32), CType((Form1.nPreviewH - h) \ 2 + Form1.nPreviewH * F, Int32), Form1.nPreviewH - 1 - (Form1.nPreviewH - h) \ 2), UInt16)
        ' Subtracting the centring offset makes the corner relative to the scaled image, as
        ' MouseUp expects.
        x0 = CType(x1 - (Form1.nPreviewW - w) \ 2, UInt16)
        y0 = CType(y1 - (Form1.nPreviewH - h) \ 2, UInt16)
        e.Graphics.DrawLine(myPen, x1, y1, x2, y1)
        e.Graphics.DrawLine(myPen, x2, y1, x2, y2)
        e.Graphics.DrawLine(myPen, x2, y2, x1, y2)
        e.Graphics.DrawLine(myPen, x1, y2, x1, y1)
        myPen.Dispose()
    End Sub
End Class
