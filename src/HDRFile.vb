Partial Public Class Form1
    ''' <summary>
    ''' One image in the list of loaded files, with its EXIF values, state and thumbnail.
    ''' </summary>
    Public Class HDRFile
        Public InputFile As String
        Public OutputFile As String = ""
        Public Processed As Boolean = False
        Public Saved As Boolean = False
        Public ISO As Integer
        Public EC As Double
        Public f As Double
        Public shutter As String
        Public ResizedBitmap As Bitmap
        Public ThumbnailBitmap As Bitmap
        Public yTop As Integer
        Public yBottom As Integer
        Public _avgXOffset As Double
        Public _avgYOffset As Double
        Public _subXOffset(1, 1) As Double
        Public _subYOffset(1, 1) As Double

        Public Sub New(ByVal sFile As String)
            InputFile = sFile
        End Sub

        ''' <summary>
        ''' Builds a thumbnail nThumbnailWidth wide, keeping the aspect, from the file or, with
        ''' bFromMemory, from the image in memory (the result once processed, else the original).
        ''' </summary>
        Public Sub BuildThumbnail(ByVal bFromMemory As Boolean)
            Dim aSource As Bitmap
            If Not bFromMemory Then
                aSource = New Bitmap(InputFile)
            ElseIf Processed Then
                aSource = aNewBitmap
            Else
                aSource = aOriginalBitmap
            End If
            Dim nHeight As Integer = Math.Max(1, CInt(nThumbnailWidth * aSource.Height / aSource.Width))
            Dim aThumb As New Bitmap(nThumbnailWidth, nHeight, Imaging.PixelFormat.Format24bppRgb)
            Dim aGraphics As Graphics = Graphics.FromImage(aThumb)
            aGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            aGraphics.DrawImage(aSource, New Rectangle(0, 0, nThumbnailWidth, nHeight))
            aGraphics.Dispose()
            If Not bFromMemory Then aSource.Dispose()
            ThumbnailBitmap = aThumb
        End Sub
    End Class
End Class
