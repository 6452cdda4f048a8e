' Stand-in for the image members of My.Computer.Clipboard (ContainsImage, GetImage, SetImage):
' under Mono, Clipboard.GetImage hands back Nothing even for an image the program itself put there.
' The image travels through the clipboard as PNG bytes under the "PNG" format, which Mono's
' clipboard does hand back.
Namespace My
    Partial Friend Class MyComputer
        Public Shadows ReadOnly Property Clipboard As New ClipboardImages
    End Class

    Friend Class ClipboardImages
        Public Function ContainsImage() As Boolean
            Return Windows.Forms.Clipboard.ContainsData("PNG")
        End Function

        Public Function GetImage() As Image
            Return Image.FromStream(New IO.MemoryStream(CType(Windows.Forms.Clipboard.GetData("PNG"), Byte())))
        End Function

        Public Sub SetImage(ByVal aImage As Image)
            Dim aStream As New IO.MemoryStream
            aImage.Save(aStream, Imaging.ImageFormat.Png)
            Windows.Forms.Clipboard.SetData("PNG", aStream.ToArray())
        End Sub
    End Class
End Namespace
