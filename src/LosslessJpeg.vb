' Types of the lossless JPEG (ITU T.81 process 14) decoder in Form1.5.vb that reads DNG tiles.

Public Enum JpegMarker As Integer
    M_TEM = &H1
    M_SOF0 = &HC0
    M_SOF1 = &HC1
    M_SOF2 = &HC2
    M_SOF3 = &HC3
    M_DHT = &HC4
    M_SOF5 = &HC5
    M_SOF6 = &HC6
    M_SOF7 = &HC7
    M_JPG = &HC8
    M_SOF9 = &HC9
    M_SOF10 = &HCA
    M_SOF11 = &HCB
    M_SOF13 = &HCD
    M_SOF14 = &HCE
    M_SOF15 = &HCF
    M_RST0 = &HD0
    M_RST1 = &HD1
    M_RST2 = &HD2
    M_RST3 = &HD3
    M_RST4 = &HD4
    M_RST5 = &HD5
    M_RST6 = &HD6
    M_RST7 = &HD7
    M_SOI = &HD8
    M_EOI = &HD9
    M_SOS = &HDA
    M_DQT = &HDB
    M_DRI = &HDD
    M_APP0 = &HE0
    M_ERROR = &H100 ' not a marker: NextMarker found none
End Enum

Public Class JpegComponentInfo
    Public componentId As Integer
    Public componentIndex As Integer
    Public hSampFactor As Integer
    Public vSampFactor As Integer
    Public dcTblNo As Integer
End Class

Public Class HuffmanTable
    Public bits(16) As Byte ' bits(n): number of codes of length n, 1 to 16
    Public huffval(256) As Byte
    Public ehufco(256) As UInteger
    Public ehufsi(256) As Byte
    Public mincode(17) As Integer
    Public maxcode(17) As Integer ' maxcode(17) is the end-of-search sentinel
    Public valPtr(17) As Integer
    Public numbits(256) As Integer ' lookup on the next 8 bits: code length, 0 if longer
    Public value(256) As Integer
End Class

Public Class MCU
    Public ComponentType() As Integer ' one sample per component in the scan
End Class

Public Class DecompressInfo
    Public imageWidth As Integer
    Public imageHeight As Integer
    Public dataPrecision As Integer
    Public numComponents As Integer
    Public compInfo() As JpegComponentInfo
    Public compsInScan As Integer
    Public curCompInfo(3) As JpegComponentInfo
    Public MCUmembership(3) As Integer
    Public dcHuffTblPtrs(3) As HuffmanTable
    Public Ss As Integer ' predictor selection value
    Public Pt As Integer ' point transform
    Public restartInterval As Integer
    Public restartInRows As Integer
    Public restartRowsToGo As Integer
    Public nextRestartNum As Integer
End Class
