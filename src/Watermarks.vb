' Lets the user pick a watermark style for one side, left or right as set by bLeft, by showing the
' same preview image drawn in each style with the current text, font, colour and bitmap. Each
' settings handler writes that side's shared values (colour, brush, font, image, path) and then
' calls UpdateWatermarks to redraw the previews. Clicking a preview calls Choose, which stores
' that style number with the side's text and bitmap path and closes the form. Option Compare Text
' makes string comparisons in this file ignore case.
Option Compare Text
Public Class Watermarks
    ''' <summary>
    ''' Picks which side's shared settings the handlers read and write, and True means the left
    ''' side. It is public so code outside the form can switch it to the right side.
    ''' </summary>
    Public bLeft As Boolean = True
    Private Sub Foreground2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Foreground2.Click
        ' The dialog starts from the swatch's colour and its result is not checked, so cancelling
        ' keeps that colour and only rebuilds the brush from it.
        ColorDialog1.Color = Me.Foreground2.BackColor
        ColorDialog1.ShowDialog()
        Me.Foreground2.BackColor = ColorDialog1.Color
        If bLeft Then
            LeftWatermarkColour = ColorDialog1.Color
            ' A new brush is made because drawing uses the brush, not the stored colour, and the
            ' redraw below depends on it.
            LeftWatermarkBrush = New SolidBrush(LeftWatermarkColour)
        Else
            RightWatermarkColour = ColorDialog1.Color
            RightWatermarkBrush = New SolidBrush(RightWatermarkColour)

        End If
        UpdateWatermarks()
    End Sub
    ''' <summary>
    ''' Passes the loop counter to AddWatermark as the style number, so styles 1 to 12 are drawn,
    ''' and styles 1 to 9 have a preview box to receive their image. It then sets the font button
    ''' label and colour swatch from the side's stored values, so a call also brings those controls
    ''' in line with the current side.
    ''' </summary>
    Public Sub UpdateWatermarks()
        Dim tmpImg As Bitmap
        For n As Integer = 1 To 12
            ' Clone gives each style its own copy of the preview image to draw on.
            tmpImg = My.Resources.Resources.PreviewLeft.Clone()
            If bLeft Then
                ' Only the edited side's text, brush, font and image are passed, and the other
                ' side gets an empty string and Nothing, so each preview shows one watermark.
                AddWatermark(n, tmpImg, WatermarkText.Text, "", LeftWatermarkBrush, LeftWatermarkFont, LeftWatermarkBmp, Nothing)
            Else
                AddWatermark(n, tmpImg, "", WatermarkText.Text, RightWatermarkBrush, RightWatermarkFont, Nothing, RightWatermarkBmp)
            End If
            If n = 1 Then
                Me.Preview1.Image = tmpImg
            End If
            If n = 2 Then
                Me.Preview2.Image = tmpImg
            End If
            If n = 3 Then
                Me.Preview3.Image = tmpImg
            End If
            If n = 4 Then
                Me.Preview4.Image = tmpImg
            End If
            If n = 5 Then
                Me.Preview5.Image = tmpImg
            End If
            If n = 6 Then
                Me.Preview6.Image = tmpImg
            End If
            If n = 7 Then
                Me.Preview7.Image = tmpImg
            End If
            If n = 8 Then
                Me.Preview8.Image = tmpImg
            End If
            If n = 9 Then
                Me.Preview9.Image = tmpImg
            End If
        Next
        If bLeft Then
            ' The label gives the size and then the name, so a 12-point Arial font reads "12pt
            ' Arial".
            FontBtn.Text = LeftWatermarkFont.SizeInPoints & "pt " & LeftWatermarkFont.Name
            Foreground2.BackColor = LeftWatermarkColour
        Else
            FontBtn.Text = RightWatermarkFont.SizeInPoints & "pt " & RightWatermarkFont.Name
            Foreground2.BackColor = RightWatermarkColour
        End If

    End Sub
    ''' <summary>
    ''' n is the style number of the clicked preview. The side's text goes into the AdvancedOptions
    ''' form and its bitmap path into the shared setting, and each is emptied when its box is
    ''' unchecked, so only the enabled kind of watermark is kept.
    ''' </summary>
    Private Sub Choose(ByVal n As Integer)

        If bLeft Then
            LeftWatermarkType = n
        Else
            RightWatermarkType = n
        End If
        If bLeft Then
            If TextCheck.Checked = False Then
                AdvancedOptions.WMTextLeft.Text = ""
            Else
                AdvancedOptions.WMTextLeft.Text = WatermarkText.Text
            End If
            If CheckBitmap.Checked = False Then
                LeftWatermarkBitmap = ""
            Else
                LeftWatermarkBitmap = WatermarkBitmap.Text
            End If
        Else
            If TextCheck.Checked = False Then
                AdvancedOptions.WMTextRight.Text = ""
            Else
                AdvancedOptions.WMTextRight.Text = WatermarkText.Text
            End If
            If CheckBitmap.Checked = False Then
                RightWatermarkBitmap = ""
            Else
                RightWatermarkBitmap = WatermarkBitmap.Text
            End If
        End If


        Me.Close()
    End Sub
    Private Sub Preview1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Preview1.Click
        Choose(1)
    End Sub

    Private Sub Preview2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Preview2.Click
        Choose(2)
    End Sub

    Private Sub Preview3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Preview3.Click
        Choose(3)
    End Sub

    Private Sub Preview4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Preview4.Click
        Choose(4)
    End Sub

    Private Sub Preview5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Preview5.Click
        Choose(5)
    End Sub

    Private Sub Preview6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Preview6.Click
        Choose(6)
    End Sub

    Private Sub Preview7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Preview7.Click
        Choose(7)
    End Sub

    Private Sub Preview8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Preview8.Click
        Choose(8)
    End Sub

    Private Sub Preview9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Preview9.Click
        Choose(9)
    End Sub


    Private Sub Preview10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Choose(10)
    End Sub

    Private Sub Preview11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Choose(11)
    End Sub

    Private Sub Preview12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Choose(12)
    End Sub

    Private Sub WatermarkText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WatermarkText.TextChanged
        ' Keeps the text checkbox in step with whether there is text. A change to it raises
        ' TextCheck_CheckedChanged, which also redraws.
        If WatermarkText.Text = "" Then
            TextCheck.Checked = False
        Else
            TextCheck.Checked = True
        End If
        UpdateWatermarks()
    End Sub

    Private Sub FontBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FontBtn.Click
        ' The dialog starts from this side's font; cancelling it changes nothing.
        FontDialog1.Font = If(bLeft, LeftWatermarkFont, RightWatermarkFont)
        If FontDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        If bLeft Then
            LeftWatermarkFont = FontDialog1.Font
        Else
            RightWatermarkFont = FontDialog1.Font
        End If
        FontBtn.Text = FontDialog1.Font.SizeInPoints & "pt " & FontDialog1.Font.Name
        UpdateWatermarks()
    End Sub

    Private Sub TextCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextCheck.CheckedChanged
        ' Unchecking clears the text, and that raises TextChanged. That handler finds the box
        ' already unchecked, so the two handlers don't call each other again.
        If TextCheck.Checked = False Then
            WatermarkText.Text = ""
        End If
        If TextCheck.Checked = True Then
            ' Text and bitmap exclude each other: checking text unchecks the bitmap box, whose
            ' handler clears its path and redraws.
            CheckBitmap.Checked = False
        End If
        If TextCheck.Checked = True Then
            WatermarkBitmap.Text = ""
        End If
        ' The side's loaded image is dropped whether the box was just checked or unchecked.
        If bLeft Then
            LeftWatermarkBmp = Nothing
        Else
            RightWatermarkBmp = Nothing
        End If

        UpdateWatermarks()
    End Sub
    Private Sub SelectBitmap()
        ' The dialog opens with a file name that matches every file.
        OpenWatermarkFile.FileName = "*.*"
        If OpenWatermarkFile.ShowDialog() <> DialogResult.OK Then
            Exit Sub
        End If
        ' The chosen path is shown at once, and the catch below puts back the side's previous path
        ' if loading fails.
        WatermarkBitmap.Text = OpenWatermarkFile.FileName
        Try
            ' The image is loaded before its path is kept, so a file that is not an image leaves
            ' this side's bitmap and path as they were.
            If bLeft Then
                LeftWatermarkBmp = Image.FromFile(WatermarkBitmap.Text)
                LeftWatermarkBitmap = WatermarkBitmap.Text
            Else
                RightWatermarkBmp = Image.FromFile(WatermarkBitmap.Text)
                RightWatermarkBitmap = WatermarkBitmap.Text
            End If
        Catch ex As Exception
            MsgBox(OpenWatermarkFile.FileName & " could not be read as an image.", MsgBoxStyle.OkOnly, "Not an image")
            WatermarkBitmap.Text = If(bLeft, LeftWatermarkBitmap, RightWatermarkBitmap)
        End Try

    End Sub
    Private Sub CheckBitmap_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBitmap.CheckedChanged
        ' Unchecking clears the shown path, and checking opens the file dialog.
        If CheckBitmap.Checked = False Then
            WatermarkBitmap.Text = ""
        Else
            SelectBitmap()
        End If
        UpdateWatermarks()
    End Sub


    Private Sub SelectBmp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectBmp.Click
        ' Unchecking text first drops the text watermark and, if text was on, the loaded image.
        ' The file dialog then opens once: directly when the bitmap box is already checked, or
        ' through CheckBitmap_CheckedChanged when the box becomes checked.
        TextCheck.Checked = False
        If CheckBitmap.Checked = True Then
            SelectBitmap()
        Else
            CheckBitmap.Checked = True
        End If
    End Sub
End Class
