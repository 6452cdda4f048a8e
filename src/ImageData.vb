''' <summary>
''' An image held as 16-bit channels, row-major (index = y * W + x). 8-bit values are stored
''' times 256.
''' </summary>
Public Class ImageData
    Public Structure RGB16
        Public R As UInt16
        Public G As UInt16
        Public B As UInt16
    End Structure
    Public Structure HSL16
        Public H As UInt16 ' hue in degrees * 128
        Public S As UInt16 ' 0 to 65280
        Public L As UInt16 ' 0 to 65280
    End Structure

    Public W As Integer
    Public H As Integer
    Public PixCount As Integer
    Public pixRGB() As RGB16
    Public pixHSL() As HSL16

    Public Sub Resize(ByVal nWidth As Integer, ByVal nHeight As Integer)
        W = nWidth
        H = nHeight
        PixCount = W * H
    End Sub

    Public Sub ResizeRGB()
        ReDim pixRGB(PixCount)
    End Sub

    Public Sub Dispose()
        Erase pixRGB, pixHSL
    End Sub
End Class

''' <summary>
''' The pixel positions waiting in one brightness bucket. Pixels holds ListEnd + 1 places, of
''' which the first Length are used.
''' </summary>
Public Class PixList
    Public Length As Integer
    Public ListEnd As Integer
    Public Pixels() As UInt32
End Class

''' <summary>
''' One rotation of spreading offsets: entry i is the step (x(i), y(i)).
''' </summary>
Public Structure Spreads
    Public x() As Single
    Public y() As Single
End Structure
