Option Compare Text
Option Explicit On
Imports System.IO
Imports System.Drawing
Imports System.Math
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Drawing.Imaging

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Row of the image where the tile being decoded starts, set to DNGTileY * nTileLength;
    ''' PmPutRow writes each decoded row to row DNGRow + DNGsubrow.
    ''' </summary>
    Public DNGRow As Integer
    ''' <summary>
    ''' Number of rows PmPutRow has already written into the current tile; reset to 0 before each
    ''' tile and raised by one on each PmPutRow call.
    ''' </summary>
    Public DNGsubrow As Integer
    ''' <summary>
    ''' Column of the image where the current tile starts, set to DNGTileX * nTileWidth.
    ''' </summary>
    Public DNGCol As Integer
    ''' <summary>
    ''' Tile position counted in tiles rather than pixels; it moves left to right and wraps to the
    ''' next tile row once TilesAcross is reached.
    ''' </summary>
    Public DNGTileX As Integer
    Public DNGTileY As Integer
    ''' <summary>
    ''' Raw white level from the WhiteLevel tag. For DNG data, the black level is subtracted from
    ''' each sample and the result is scaled by 65535 / DNGWhite. SetDefaultIFDEntries resets it to
    ''' 65535 before each non-EXIF IFD.
    ''' </summary>
    Public DNGWhite As Integer
    ''' <summary>
    ''' 2 x 2 colour filter repeat indexed (column Mod 2, row Mod 2); the value 0, 1 or 2 names the
    ''' R, G or B channel that a pixel at that site keeps.
    ''' </summary>
    Public nCFA(,) As Byte
    ''' <summary>
    ''' Cleared by ProcessRestart at each restart marker.
    ''' </summary>
    Public bitsLeft As Integer
    ''' <summary>
    ''' Queue of SubIFD offsets: ReadIFDEntries appends to the end and LoadTiffInformation takes
    ''' item 1, the oldest, since a Collection is indexed from 1.
    ''' </summary>
    Public IFDs As Collection

    ''' <summary>
    ''' The whole input file, read once by LoadTiffInformation; every Get reader indexes it through
    ''' nPointer.
    ''' </summary>
    Private nFileBytes() As Byte
    ''' <summary>
    ''' -1 means no IFD has been read yet, which makes ReadIFDEntries set the file-wide defaults; 0
    ''' after an IFD marks the full-resolution image and ends the IFD walk.
    ''' </summary>
    Private nNewSubFileType As Short
    Private nPhotometricInterpretation As UShort
    Private nCompression As UShort
    Private nStripOffsets() As ULong
    Private nBitsPerSample() As UShort
    Private nSamplesPerPixel As UShort
    Private nTileOffsets() As ULong

    ''' <summary>
    ''' Per-IFD defaults, reset before each non-EXIF IFD so that a photometric, compression or white
    ''' value from an earlier IFD does not carry into the next one.
    ''' </summary>
    Sub SetDefaultIFDEntries()
        nPhotometricInterpretation = 0
        DNGWhite = 65535
        nCompression = 1
    End Sub

    ' Byte readers on nFileBytes and writers on BinaryData at nPointer. bTiffOrder True follows
    ' sByteOrder ("II" low byte first, "MM" high byte first); False is high byte first, as in JPEG.
    Function GetUByte() As Byte
        GetUByte = nFileBytes(nPointer)
        nPointer += 1
    End Function

    Function GetUShort(ByVal bTiffOrder As Boolean) As UShort
        ' Example: bytes 34 12 give &H1234 with "II" and &H3412 with "MM" or with bTiffOrder
        ' False.
        Dim nFirst As UShort = GetUByte(), nSecond As UShort = GetUByte()
        If bTiffOrder AndAlso sByteOrder = "II" Then Return nFirst Or (nSecond << 8)
        Return (nFirst << 8) Or nSecond
    End Function

    Function GetULong(ByVal bTiffOrder As Boolean) As ULong
        ' Built from two 16-bit halves, each already put in order by GetUShort. With "II" the
        ' first half is the low word, so bytes 78 56 34 12 give &H12345678.
        Dim nFirst As ULong = GetUShort(bTiffOrder), nSecond As ULong = GetUShort(bTiffOrder)
        If bTiffOrder AndAlso sByteOrder = "II" Then Return nFirst Or (nSecond << 16)
        Return (nFirst << 16) Or nSecond
    End Function

    Function GetString(ByVal nLength As Integer) As String
        ' Takes exactly nLength bytes, trailing NULs included; the signature tags trim those off
        ' afterwards.
        GetString = System.Text.Encoding.ASCII.GetString(nFileBytes, CInt(nPointer), nLength)
        nPointer += nLength
    End Function

    Sub PutUShort(ByVal nValue As UShort)
        ' Example: &H1234 is written as 34 12 when sByteOrder is "II" and as 12 34 otherwise.
        Dim nLow As Byte = CByte(nValue And &HFFUS), nHigh As Byte = CByte(nValue >> 8)
        BinaryData(nPointer) = If(sByteOrder = "II", nLow, nHigh)
        BinaryData(nPointer + 1) = If(sByteOrder = "II", nHigh, nLow)
        nPointer += 2
    End Sub

    Sub PutULong(ByVal nValue As ULong)
        ' The value is split into 16-bit words, and the low word goes first for "II". Each word is
        ' then byte-ordered by PutUShort, so &H12345678 comes out as 78 56 34 12 for "II" and as
        ' 12 34 56 78 otherwise.
        Dim nLow As UShort = CUShort(nValue And &HFFFFUL), nHigh As UShort = CUShort((nValue >> 16) And &HFFFFUL)
        PutUShort(If(sByteOrder = "II", nLow, nHigh))
        PutUShort(If(sByteOrder = "II", nHigh, nLow))
    End Sub

    Sub PutString(ByVal sText As String)
        For Each sLetter As Char In sText
            ' Each character becomes one byte of its code, and no terminator is written; a
            ' character code above 255 makes CByte raise an overflow.
            BinaryData(nPointer) = CByte(AscW(sLetter))
            nPointer += 1
        Next
    End Sub

    ' One value of an IFD entry of the given TIFF field type, at nPointer.
    Private Function GetIFDValue(ByVal nType As Integer) As Double
        ' TIFF field type codes decide the width: single-byte types, then 16-bit types, the two
        ' rationals, float, and 32 bits for any other code.
        Dim nValue As Double
        Select Case nType
            Case 1, 2, 6, 7
                nValue = GetUByte()
            Case 3, 8
                nValue = GetUShort(True)
                ' Signed 16-bit values: a raw 65535 (&HFFFF) becomes -1.
                If nType = 8 AndAlso nValue > Short.MaxValue Then nValue -= 65536
            Case 5
                ' Numerator first, then denominator, because VB evaluates the operands left to
                ' right. Division of the two integers yields a Double, so a zero denominator gives
                ' infinity or NaN rather than an error.
                Return GetULong(True) / GetULong(True)
            Case 10
                ' Signed rational: both parts are read through the signed 32-bit case, so
                ' &HFFFFFFFF / 2 gives -0.5.
                Return GetIFDValue(9) / GetIFDValue(9)
            Case 11
                ' The 32 bits are reinterpreted as a single-precision float. GetBytes and ToSingle
                ' use the same machine byte order, so the bit pattern passes through unchanged.
                Return BitConverter.ToSingle(BitConverter.GetBytes(CUInt(GetULong(True))), 0)
            Case Else
                nValue = GetULong(True)
                ' Signed 32-bit values: &HFFFFFFFF (4294967295) becomes -1.
                If nType = 9 AndAlso nValue > Integer.MaxValue Then nValue -= 4294967296.0
        End Select
        Return nValue
    End Function

    ''' <summary>
    ''' Fills the matrix row by row, with value i going to row i \ 3 and column i Mod 3, so value 5
    ''' lands at (1, 2). The array is a reference type, so the writes reach the caller's matrix even
    ''' though it is passed ByVal.
    ''' </summary>
    Private Sub ReadMatrix(ByVal nMatrix(,) As Double, ByVal nCount As Long, ByVal nType As Integer)
        For i = 0 To nCount - 1
            nMatrix(i \ 3, i Mod 3) = GetIFDValue(nType)
        Next
    End Sub

    ' Reads the IFD at nPointer. bExif: the EXIF IFD, whose values go into Item.
    Sub ReadIFDEntries(ByRef Item As HDRFile, Optional ByVal bExif As Boolean = False)
        ' Bytes per value for each TIFF type code, indexed by the code. Type 3 with count 2 is 4
        ' bytes and sits inline in the entry; count 3 is 6 bytes, so the entry holds an offset to
        ' the values instead.
        Dim nSizes() As Integer = {0, 1, 1, 2, 4, 8, 1, 1, 2, 4, 8, 4, 8, 4}
        Dim nEntries, nTag, nType As Integer, nCount, nNext, i As Long
        If nNewSubFileType = -1 Then ' first IFD of the file: DNG defaults of the file-wide tags
            ' AnalogueBalance defaults to 1 per channel, so the diagonal balance matrix built
            ' later is the identity when the tag is absent.
            For i = 0 To 3
                Tiff.nAnalogueBalance(i) = 1
            Next
            ' Colour and forward matrices start at zero and calibration matrices at the identity,
            ' so a missing calibration tag leaves Product equal to the analogue balance alone.
            For Each aMatrix As Double(,) In {Tiff.nColourMatrix1, Tiff.nColourMatrix2, Tiff.nForwardMatrix1, Tiff.nForwardMatrix2, Tiff.nCalibrationMatrix1, Tiff.nCalibrationMatrix2}
                Array.Clear(aMatrix, 0, aMatrix.Length)
                If aMatrix Is Tiff.nCalibrationMatrix1 OrElse aMatrix Is Tiff.nCalibrationMatrix2 Then aMatrix(0, 0) = 1 : aMatrix(1, 1) = 1 : aMatrix(2, 2) = 1
            Next
            ' With unknown illuminants, LoadTiffInformation falls back to 2865 and 6500 for the
            ' two matrix sets.
            Tiff.nCalibrationIlluminant1 = LightSource.Unknown
            Tiff.nCalibrationIlluminant2 = LightSource.Unknown
            ' Cleared so the look-table checks in LoadTiffInformation fail unless this file
            ' supplies the table.
            Tiff.nProfileLookTableData = Nothing
        End If
        ' The EXIF IFD skips these resets so that the parent IFD's image fields survive the nested
        ' call.
        If Not bExif Then
            SetDefaultIFDEntries()
            nNewSubFileType = 0
            nSamplesPerPixel = 1
            ' Defaults are one sample of 1 bit, a single strip at offset 0, a 1 x 1 black repeat
            ' and a 2 x 2 table of zero black levels.
            ReDim nBitsPerSample(0)
            nBitsPerSample(0) = 1
            ReDim nStripOffsets(0)
            Tiff.nBlackR = 1
            Tiff.nBlackC = 1
            ReDim Tiff.nBlackLevel(1, 1)
        End If
        ' The entry count comes first, followed by that many 12-byte entries.
        nEntries = GetUShort(True)
        For nEntry = 1 To nEntries
            nTag = GetUShort(True)
            nType = GetUShort(True)
            nCount = CLng(GetULong(True))
            ' Each entry holds a 2-byte tag, a 2-byte type, a 4-byte count and a 4-byte value or
            ' offset. nNext is the start of the following entry, and it is restored after the
            ' Select however many bytes a case consumed or wherever it jumped.
            nNext = nPointer + 4
            ' Values longer than 4 bytes are stored elsewhere, at the offset held in the field;
            ' shorter values and type codes of 14 or more are read in place.
            If nType < nSizes.Length AndAlso nCount * nSizes(nType) > 4 Then nPointer = CLng(GetULong(True))
            Select Case nTag
                Case TiffTag.NewSubfileType
                    ' 0 marks the full-resolution image, which ends the loop in
                    ' LoadTiffInformation.
                    nNewSubFileType = GetIFDValue(nType)
                Case TiffTag.ImageWidth
                    nOriginalWidth = GetIFDValue(nType)
                Case TiffTag.ImageLength
                    nOriginalHeight = GetIFDValue(nType)
                Case TiffTag.BitsPerSample
                    ReDim nBitsPerSample(nCount - 1)
                    For i = 0 To nCount - 1
                        nBitsPerSample(i) = GetIFDValue(nType)
                    Next
                Case TiffTag.Compression
                    nCompression = GetIFDValue(nType)
                Case TiffTag.PhotometricInterpretation
                    nPhotometricInterpretation = GetIFDValue(nType)
                Case TiffTag.StripOffsets
                    ReDim nStripOffsets(nCount - 1)
                    For i = 0 To nCount - 1
                        nStripOffsets(i) = GetIFDValue(nType)
                    Next
                Case TiffTag.SamplesPerPixel
                    nSamplesPerPixel = GetIFDValue(nType)
                Case 322 ' TileWidth
                    nTileWidth = GetIFDValue(nType)
                Case 323 ' TileLength
                    nTileLength = GetIFDValue(nType)
                Case 324 ' TileOffsets
                    ' The tile count is taken from the TileOffsets count; LoadTiffInformation
                    ' decodes exactly this many tiles.
                    nTiles = nCount
                    ReDim nTileOffsets(nCount - 1)
                    For i = 0 To nCount - 1
                        nTileOffsets(i) = GetIFDValue(nType)
                    Next
                Case 330 ' SubIFDs
                    For i = 0 To nCount - 1
                        ' Offsets queue up in the order they are found. Only SubIFD offsets are
                        ' followed; the next-IFD link after the entries is never read.
                        IFDs.Add(GetIFDValue(nType))
                    Next
                Case 33422 ' CFAPattern of a 2 x 2 repeat, row by row; nCFA(column, row)
                    ReDim nCFA(1, 1)
                    For i = 0 To 3
                        ' Read as raw bytes whatever the field type. Example: pattern bytes 0 1 1
                        ' 2 give nCFA(0,0)=0, nCFA(1,0)=1, nCFA(0,1)=1 and nCFA(1,1)=2.
                        nCFA(i Mod 2, i \ 2) = GetUByte()
                    Next
                Case TiffTag.BlackLevelRepeatDim
                    ' Repeat rows first, then columns; the BlackLevel case below depends on these
                    ' having been read earlier in the IFD, or on the 1 x 1 default.
                    Tiff.nBlackR = GetIFDValue(nType)
                    Tiff.nBlackC = GetIFDValue(nType)
                Case TiffTag.BlackLevel
                    Dim nValues(nCount - 1) As Double
                    For i = 0 To nCount - 1
                        nValues(i) = GetIFDValue(nType)
                    Next
                    For i = 0 To 3
                        ' Expands the levels into a 2 x 2 table indexed (column, row), as nCFA is.
                        ' Entry i uses source index (row Mod nBlackR) * nBlackC + (column Mod
                        ' nBlackC), where the column is i Mod 2 and the row is i \ 2. With a 2 x 2
                        ' repeat, i = 2 (column 0, row 1) takes nValues(2); with a 1 x 1 repeat,
                        ' all four entries take nValues(0).
                        Tiff.nBlackLevel(i Mod 2, i \ 2) = nValues(((i \ 2) Mod Tiff.nBlackR) * Tiff.nBlackC + (i Mod 2) Mod Tiff.nBlackC)
                    Next
                Case 50717 ' WhiteLevel
                    DNGWhite = GetIFDValue(nType)
                Case TiffTag.ColourMatrix1
                    ReadMatrix(Tiff.nColourMatrix1, nCount, nType)
                Case TiffTag.ColourMatrix2
                    ReadMatrix(Tiff.nColourMatrix2, nCount, nType)
                Case TiffTag.CalibrationMatrix1
                    ReadMatrix(Tiff.nCalibrationMatrix1, nCount, nType)
                Case TiffTag.CalibrationMatrix2
                    ReadMatrix(Tiff.nCalibrationMatrix2, nCount, nType)
                Case TiffTag.ForwardMatrix1
                    ReadMatrix(Tiff.nForwardMatrix1, nCount, nType)
                Case TiffTag.ForwardMatrix2
                    ReadMatrix(Tiff.nForwardMatrix2, nCount, nType)
                Case TiffTag.AnalogueBalance
                    For i = 0 To nCount - 1
                        Tiff.nAnalogueBalance(i) = GetIFDValue(nType)
                    Next
                Case TiffTag.AsShotNeutral
                    For i = 0 To nCount - 1
                        Tiff.nAsShotNeutral(i) = GetIFDValue(nType)
                    Next
                Case TiffTag.CalibrationIlluminant1
                    Tiff.nCalibrationIlluminant1 = GetIFDValue(nType)
                Case TiffTag.CalibrationIlluminant2
                    Tiff.nCalibrationIlluminant2 = GetIFDValue(nType)
                Case TiffTag.CameraCalibrationSignature
                    ' NULs are trimmed so that the two signatures compare equal when they carry
                    ' the same text.
                    Tiff.sCameraCalibrationSignature = GetString(nCount).TrimEnd(ChrW(0))
                Case TiffTag.ProfileCalibrationSignature
                    Tiff.sProfileCalibrationSignature = GetString(nCount).TrimEnd(ChrW(0))
                Case TiffTag.ProfileLookTableDims
                    Tiff.nHueDims = GetIFDValue(nType)
                    Tiff.nSatDims = GetIFDValue(nType)
                    Tiff.nValDims = GetIFDValue(nType)
                Case TiffTag.ProfileLookTableData
                    ReDim Tiff.nProfileLookTableData(nCount - 1)
                    For i = 0 To nCount - 1
                        Tiff.nProfileLookTableData(i) = GetIFDValue(nType)
                    Next
                Case TiffTag.EXIF
                    ' Jumps to the EXIF IFD and reads it recursively; nPointer is reset to nNext
                    ' afterwards, so the outer loop carries on.
                    nPointer = GetIFDValue(nType)
                    ReadIFDEntries(Item, True)
                Case 33434 ' ExposureTime, shown as LoadItem shows a JPEG's
                    ' The rational is read directly, ignoring nType. 1/250 gives "1/250", 10/1
                    ' gives "10", and 10/2500 gives "1/" followed by 2500/10, that is "1/250".
                    Dim nNumerator As Long = GetULong(True), nDenominator As Long = GetULong(True)
                    Item.shutter = If(nDenominator = 1, nNumerator.ToString, "1/" & (nDenominator / nNumerator).ToString)
                Case 33437 ' FNumber
                    Item.f = GetIFDValue(nType)
                Case 34855 ' ISOSpeedRatings
                    Item.ISO = GetIFDValue(nType)
                Case 37380 ' ExposureBiasValue
                    ' Rounded to two decimals, so a signed rational of -2/3 is stored as -0.67.
                    Item.EC = Round(GetIFDValue(nType), 2)
            End Select
            nPointer = nNext
        Next
    End Sub

    ''' <summary>
    ''' Reads the whole file and walks the IFDs until it reaches the full-resolution image. It then
    ''' decodes either uncompressed RGB samples or lossless-JPEG tiles into FullImageData. For DNG
    ''' data it goes on to subtract black, scale, demosaic, convert colour and tone-map. Each failed
    ''' check jumps to DecodeFailed, which may leave FullImageData partly filled.
    ''' </summary>
    Sub LoadTiffInformation(ByRef Item As HDRFile)
        Dim nPos As ULong, H As Double, S As Double, L As Double
        Dim sInput As String = Item.InputFile
        nFileBytes = Microsoft.VisualBasic.FileIO.FileSystem.ReadAllBytes(sInput)
        nPointer = 0
        ' The byte-order mark must be read before any 16-bit read, because GetUShort(True)
        ' consults sByteOrder.
        sByteOrder = GetString(2)
        ' Skips the 16-bit number that follows the byte-order mark.
        GetUShort(True)
        nPointer = GetULong(True)

        ' -1 makes the first ReadIFDEntries call set the file-wide defaults.
        nNewSubFileType = -1
        IFDs = New Collection
        ' When an IFD is not the main image, the oldest queued SubIFD offset is read next and
        ' removed from the queue.
        While nNewSubFileType <> 0
            ReadIFDEntries(Item)
            If Not nNewSubFileType = 0 Then
                nPointer = CLng(IFDs.Item(1))
                IFDs.Remove(1)
            End If
        End While

        ' Negative sizes can only come from the signed 16-bit or 32-bit cases of GetIFDValue.
        If nOriginalWidth < 0 OrElse nOriginalHeight < 0 Then GoTo DecodeFailed
        FullImageData.Resize(nOriginalWidth, nOriginalHeight)
        FullImageData.ResizeRGB()

        ' Uncompressed data is read as one continuous run starting at the first strip offset.
        nPointer = CLng(nStripOffsets(0))

        ProgressLabel.Text = "Decoding additional 48-bit image data... "
        ProgressLabel.Invalidate()
        ' DoEvents, which lets the label repaint, is called only when no bitmap data is held yet.
        If m_BitmapData Is Nothing Then
            Application.DoEvents()
        End If

        If nCompression = 1 Then
            ' Interleaved 16-bit samples; in four-sample pixels the fourth value is read and
            ' discarded.
            If nBitsPerSample(0) = 16 Then
                For i = 0 To FullImageData.PixCount - 1
                    FullImageData.pixRGB(i).R = GetUShort(True)
                    FullImageData.pixRGB(i).G = GetUShort(True)
                    FullImageData.pixRGB(i).B = GetUShort(True)
                    If nSamplesPerPixel = 4 Then
                        GetUShort(True)
                    End If
                Next
            Else
                For i = 0 To FullImageData.PixCount - 1
                    ' 8-bit samples are multiplied by nScaleResolution to fill the 16-bit
                    ' channels.
                    FullImageData.pixRGB(i).R = CUShort(nScaleResolution * GetUByte())
                    FullImageData.pixRGB(i).G = CUShort(nScaleResolution * GetUByte())
                    FullImageData.pixRGB(i).B = CUShort(nScaleResolution * GetUByte())
                    If nSamplesPerPixel = 4 Then
                        GetUByte()
                    End If
                Next
            End If
        ElseIf nCompression = 7 Then
            DNGTileX = 0
            DNGTileY = 0

            If nTileWidth <= 0 OrElse nTileLength <= 0 Then GoTo DecodeFailed
            ' Every tile index below nTiles must have an offset, because the loop reads
            ' nTileOffsets(0 to nTiles - 1).
            If nTiles > 0 AndAlso (nTileOffsets Is Nothing OrElse nTiles > nTileOffsets.Length) Then GoTo DecodeFailed

            ' Ceiling division: a width of 1000 with 256-pixel tiles gives (1000 + 255) \ 256 = 4
            ' tiles across.
            Dim TilesAcross As Integer = (nOriginalWidth + nTileWidth - 1) \ nTileWidth
            Dim TilesDown As Integer = (nOriginalHeight + nTileLength - 1) \ nTileLength

            For i = 0 To nTiles - 1
                If nTileOffsets(i) >= CULng(nFileBytes.Length) Then GoTo DecodeFailed
                nPointer = CLng(nTileOffsets(i))
                Dim di As New DecompressInfo
                ' Each tile is a separate JPEG stream. It must start with SOI and then have its
                ' tables processed up to a frame marker; only SOF0, SOF1 and SOF3 frames go on to
                ' be decoded.
                If Not GetSoi(di) Then GoTo DecodeFailed
                Select Case ProcessTables(di)
                    Case JpegMarker.M_ERROR
                        GoTo DecodeFailed
                    Case JpegMarker.M_SOF0, JpegMarker.M_SOF1, JpegMarker.M_SOF3
                        GetSof(di)
                    Case JpegMarker.M_SOF2
                        GoTo DecodeFailed
                    Case Else
                        GoTo DecodeFailed
                End Select
                If ReadScanHeader(di) < 0 Then GoTo DecodeFailed
                If DecoderStructInit(di) < 0 Then GoTo DecodeFailed
                If HuffDecoderInit(di) < 0 Then GoTo DecodeFailed
                ' PmPutRow places rows relative to this tile origin, with DNGsubrow starting at 0.
                DNGRow = DNGTileY * nTileLength
                DNGCol = DNGTileX * nTileWidth
                DNGsubrow = 0
                If DecodeImage(di) <> 0 Then GoTo DecodeFailed

                DNGTileX = DNGTileX + 1
                ' With 4 tiles across, the fourth tile (DNGTileX 3) is followed by DNGTileX 0 and
                ' DNGTileY 1, so tiles are taken row by row.
                If DNGTileX >= TilesAcross Then DNGTileX = 0 : DNGTileY = DNGTileY + 1
            Next

            If bIsDNG Then
                Dim nValue As Double
                ' Each value becomes (raw - black) / DNGWhite * 65535, clamped to 0..65535.
                ' Example: raw 1024, black 64 and white 4095 give about 15363.5, stored as 15364.
                For j = 0 To FullImageData.W - 1
                    For k = 0 To FullImageData.H - 1
                        nPos = CULng((k * FullImageData.W) + j)
                        With FullImageData
                            nValue = cap(CSng((.pixRGB(nPos).R - Tiff.nBlackLevel(j Mod 2, k Mod 2)) / DNGWhite * &HFFFFL), 0, &HFFFF, False)
                            .pixRGB(nPos).R = 0
                            .pixRGB(nPos).G = 0
                            .pixRGB(nPos).B = 0
                            ' Only the channel of this pixel's CFA site keeps the value; the other
                            ' two stay 0 until the demosaic fills them.
                            Select Case nCFA(j Mod 2, k Mod 2)
                                Case 0
                                    .pixRGB(nPos).R = CUShort(nValue)
                                Case 1
                                    .pixRGB(nPos).G = CUShort(nValue)
                                Case 2
                                    .pixRGB(nPos).B = CUShort(nValue)
                            End Select
                        End With
                    Next
                Next

                Dim bCCM As Boolean = False
                If Tiff.sCameraCalibrationSignature = Tiff.sProfileCalibrationSignature Then bCCM = True

                ' Normalise and convert As Shot Neutral coordinates to xyY
                Dim ASX As Double = Tiff.nAsShotNeutral(0) * -0.14282 + Tiff.nAsShotNeutral(1) * 1.55924 + Tiff.nAsShotNeutral(2) * -0.95641
                Dim ASY As Double = Tiff.nAsShotNeutral(0) * -0.32466 + Tiff.nAsShotNeutral(1) * 1.57837 + Tiff.nAsShotNeutral(2) * -0.73192
                Dim ASZ As Double = Tiff.nAsShotNeutral(0) * -0.68202 + Tiff.nAsShotNeutral(1) * 0.77073 + Tiff.nAsShotNeutral(2) * 0.56332

                ' Chromaticity x and y are X and Y each divided by X + Y + Z.
                Dim ASxChrom As Double = ASX / (ASX + ASY + ASZ)
                Dim ASyChrom As Double = ASY / (ASX + ASY + ASZ)

                ' A cubic in n = (x - 0.332) / (0.1858 - y) approximates correlated colour
                ' temperature in kelvin from the chromaticity; Stim holds that temperature.
                Dim CCT As Double = (ASxChrom - 0.332) / (0.1858 - ASyChrom)
                Dim Stim As Double = 449 * CCT ^ 3 + 3525 * CCT ^ 2 + 6823.3 * CCT + 5520.33

                ' These defaults stand when an illuminant is not in the list below.
                Dim CCT1 As Double = 2865
                Dim CCT2 As Double = 6500
                If Tiff.nCalibrationIlluminant1 = Tiff.LightSource.StandardLightA Then CCT1 = 2865
                If Tiff.nCalibrationIlluminant1 = Tiff.LightSource.StandardLightB Then CCT1 = 4874
                If Tiff.nCalibrationIlluminant1 = Tiff.LightSource.StandardLightC Then CCT1 = 6774
                If Tiff.nCalibrationIlluminant1 = Tiff.LightSource.D55 Then CCT1 = 5500
                If Tiff.nCalibrationIlluminant1 = Tiff.LightSource.D65 Then CCT1 = 6500
                If Tiff.nCalibrationIlluminant1 = Tiff.LightSource.D75 Then CCT1 = 7500
                If Tiff.nCalibrationIlluminant1 = Tiff.LightSource.D50 Then CCT1 = 5000
                If Tiff.nCalibrationIlluminant2 = Tiff.LightSource.StandardLightA Then CCT2 = 2865
                If Tiff.nCalibrationIlluminant2 = Tiff.LightSource.StandardLightB Then CCT2 = 4874
                If Tiff.nCalibrationIlluminant2 = Tiff.LightSource.StandardLightC Then CCT2 = 6774
                If Tiff.nCalibrationIlluminant2 = Tiff.LightSource.D55 Then CCT2 = 5500
                If Tiff.nCalibrationIlluminant2 = Tiff.LightSource.D65 Then CCT2 = 6500
                If Tiff.nCalibrationIlluminant2 = Tiff.LightSource.D75 Then CCT2 = 7500
                If Tiff.nCalibrationIlluminant2 = Tiff.LightSource.D50 Then CCT2 = 5000

                ' The weight of the second matrix set is linear in inverse temperature and clamped
                ' to 0..1. Example: with CCT1 2865, CCT2 6500 and Stim 5000, (0.0002 - 0.000349) /
                ' (0.0001538 - 0.000349) gives about 0.76.
                Dim k1 As Double = cap(CSng((1 / Stim - 1 / CCT1) / (1 / CCT2 - 1 / CCT1)), 0, 1, False)

                ' Interpolate between the two sets of colour and calibration matrices
                Dim ColorMatrix(3, 3) As Double
                Dim CalibrationMatrix(3, 3) As Double
                Dim ForwardMatrix(3, 3) As Double
                For i = 0 To 2
                    For j = 0 To 2
                        ' Each element mixes set 1 by (1 - k1) and set 2 by k1; the calibration
                        ' and forward matrices below are blended the same way.
                        ColorMatrix(i, j) = Tiff.nColourMatrix1(i, j) * (1 - k1) + Tiff.nColourMatrix2(i, j) * k1
                    Next
                Next
                For i = 0 To 2
                    For j = 0 To 2
                        CalibrationMatrix(i, j) = Tiff.nCalibrationMatrix1(i, j) * (1 - k1) + Tiff.nCalibrationMatrix2(i, j) * k1
                    Next
                Next
                For i = 0 To 2
                    For j = 0 To 2
                        ForwardMatrix(i, j) = Tiff.nForwardMatrix1(i, j) * (1 - k1) + Tiff.nForwardMatrix2(i, j) * k1
                    Next
                Next

                Dim AnalogueBalanceMatrix(3, 3) As Double
                For i = 0 To 2
                    ' Diagonal matrix built from the first three AnalogueBalance values.
                    AnalogueBalanceMatrix(i, i) = Tiff.nAnalogueBalance(i)
                Next

                Dim XYZtoCamera(3, 3) As Double : Dim Product(3, 3) As Double
                For i = 0 To 2
                    For j = 0 To 2
                        For k = 0 To 2
                            ' Product is AnalogueBalance times CalibrationMatrix, and XYZtoCamera
                            ' below is Product times ColorMatrix.
                            Product(i, j) = Product(i, j) + AnalogueBalanceMatrix(i, k) * CalibrationMatrix(k, j)
                        Next
                    Next
                Next

                For i = 0 To 2
                    For j = 0 To 2
                        For k = 0 To 2
                            XYZtoCamera(i, j) = XYZtoCamera(i, j) + Product(i, k) * ColorMatrix(k, j)
                        Next
                    Next
                Next

                Dim AsShotNeutral2(3) As Double
                For i = 0 To 2
                    For j = 0 To 2
                        AsShotNeutral2(i) = AsShotNeutral2(i) + XYZtoCamera(i, j) * Tiff.nAsShotNeutral(j)
                    Next
                Next

                Dim CameraNeutral(3) As Double

                Dim ProductInverse(3, 3) As Double
                ' ProductInverse is filled by pseudoinverse from Product. CameraNeutral below is
                ' ProductInverse applied to the AsShotNeutral vector.
                pseudoinverse(Product, ProductInverse, 3)

                For i = 0 To 2
                    For j = 0 To 2
                        CameraNeutral(i) = CameraNeutral(i) + ProductInverse(i, j) * Tiff.nAsShotNeutral(j)
                    Next
                Next

                Dim CameraNeutralMatrix(3, 3) As Double
                For i = 0 To 2
                    CameraNeutralMatrix(i, i) = CameraNeutral(i)
                Next

                Dim inv(3, 3) As Double
                ' inv is computed from the diagonal matrix of CameraNeutral.
                pseudoinverse(CameraNeutralMatrix, inv, 3)

                ' Calculate the camera to XYZ D50 matrix
                Dim ForwardNeutral(3, 3) As Double
                For i = 0 To 2
                    For j = 0 To 2
                        For k = 0 To 2
                            ' CameraToXYZ is ForwardMatrix times inv times ProductInverse, built
                            ' in two steps; it maps camera RGB to XYZ D50 for every pixel later
                            ' on.
                            ForwardNeutral(i, j) = ForwardNeutral(i, j) + ForwardMatrix(i, k) * inv(k, j)
                        Next
                    Next
                Next

                Dim CameraToXYZ(3, 3) As Double
                For i = 0 To 2
                    For j = 0 To 2
                        For k = 0 To 2
                            CameraToXYZ(i, j) = CameraToXYZ(i, j) + ForwardNeutral(i, k) * ProductInverse(k, j)
                        Next
                    Next
                Next

                Dim mInverse(3, 3) As Double
                pseudoinverse(XYZtoCamera, mInverse, 3)

                ' Demosaic using bilinear interpolation
                Dim PixelCount As Double
                ' Bilinear demosaic: each channel missing at a site becomes the mean of that
                ' channel's samples in the 3 x 3 neighbourhood that lie inside the image. This
                ' step only writes channels that are absent at a site, so the neighbours it reads
                ' always still hold raw values. With RGGB, a blue site averages its four diagonal
                ' red neighbours.
                For j = 0 To FullImageData.W - 1
                    For k = 0 To FullImageData.H - 1
                        PixelCount = 0
                        Dim Ravg As Double
                        Ravg = 0
                        If nCFA(j Mod 2, k Mod 2) <> 0 Then
                            ' Red channel
                            For m = -1 To 1
                                For n = -1 To 1
                                    ' Adding 2 keeps the Mod operand non-negative when j + m or k
                                    ' + n is -1; the bounds checks that follow then drop those
                                    ' out-of-image neighbours.
                                    If nCFA((j + m + 2) Mod 2, (k + n + 2) Mod 2) = 0 Then
                                        If j + m >= 0 Then
                                            If k + n >= 0 Then
                                                If j + m < FullImageData.W Then
                                                    If k + n < FullImageData.H Then
                                                        Ravg = Ravg + FullImageData.pixRGB(((k + n) * FullImageData.W) + (j + m)).R
                                                        PixelCount = PixelCount + 1
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            Next
                            FullImageData.pixRGB((k * FullImageData.W) + j).R = CUShort(Ravg / PixelCount)
                        End If
                        PixelCount = 0
                        Dim Gavg As Double
                        Gavg = 0
                        If nCFA(j Mod 2, k Mod 2) <> 1 Then
                            ' Green channel
                            For m = -1 To 1
                                For n = -1 To 1
                                    If nCFA((j + m + 2) Mod 2, (k + n + 2) Mod 2) = 1 Then
                                        If j + m >= 0 Then
                                            If k + n >= 0 Then
                                                If j + m < FullImageData.W Then
                                                    If k + n < FullImageData.H Then
                                                        Gavg = Gavg + FullImageData.pixRGB(((k + n) * FullImageData.W) + (j + m)).G
                                                        PixelCount = PixelCount + 1
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            Next
                            FullImageData.pixRGB((k * FullImageData.W) + j).G = CUShort(Gavg / PixelCount)
                        End If
                        PixelCount = 0
                        Dim Bavg As Double
                        Bavg = 0
                        If nCFA(j Mod 2, k Mod 2) <> 2 Then
                            ' Blue channel
                            For m = -1 To 1
                                For n = -1 To 1
                                    If nCFA((j + m + 2) Mod 2, (k + n + 2) Mod 2) = 2 Then
                                        If j + m >= 0 Then
                                            If k + n >= 0 Then
                                                If j + m < FullImageData.W Then
                                                    If k + n < FullImageData.H Then
                                                        Bavg = Bavg + FullImageData.pixRGB(((k + n) * FullImageData.W) + (j + m)).B
                                                        PixelCount = PixelCount + 1
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            Next
                            FullImageData.pixRGB((k * FullImageData.W) + j).B = CUShort(Bavg / PixelCount)
                        End If
                    Next
                Next

                Dim HueIndex(2) As Integer
                Dim SatIndex(2) As Integer
                Dim ValIndex(2) As Integer

                Dim CameraRGB(3) As Double : Dim XYZD50(3) As Double : Dim ProPhotoRGB(3) As Double : Dim sRGB(3) As Double
                Dim index As ULong
                Dim LookIndex As Integer

                ' The look table must hold hueDims * satDims * valDims cells of 3 values each
                ' before any pixel indexes into it.
                If FullImageData.PixCount > 0 Then
                    If Tiff.nHueDims <= 0 OrElse Tiff.nSatDims <= 0 OrElse Tiff.nValDims <= 0 Then GoTo DecodeFailed
                    If Tiff.nProfileLookTableData Is Nothing Then GoTo DecodeFailed
                    If CLng(Tiff.nHueDims) * CLng(Tiff.nSatDims) * CLng(Tiff.nValDims) * 3L > CLng(UBound(Tiff.nProfileLookTableData)) + 1L Then GoTo DecodeFailed
                End If

                For index = 0 To CULng(FullImageData.PixCount - 1)
                    With FullImageData
                        ' Each pixel runs through the chain camera RGB → XYZ D50 → ProPhoto → HSL
                        ' look-table adjustment → ProPhoto → XYZ → linear sRGB → gamma → HSV tone
                        ' curve. The /255 and later *255 steps move values between a 0 to 255
                        ' scale and the 0 to 1 range used by the colour-space conversions.
                        CameraRGB(0) = .pixRGB(index).R / nScaleResolution
                        CameraRGB(1) = .pixRGB(index).G / nScaleResolution
                        CameraRGB(2) = .pixRGB(index).B / nScaleResolution
                    End With
                    XYZD50(0) = CameraRGB(0) * CameraToXYZ(0, 0) + CameraRGB(1) * CameraToXYZ(0, 1) + CameraRGB(2) * CameraToXYZ(0, 2)
                    XYZD50(1) = CameraRGB(0) * CameraToXYZ(1, 0) + CameraRGB(1) * CameraToXYZ(1, 1) + CameraRGB(2) * CameraToXYZ(1, 2)
                    XYZD50(2) = CameraRGB(0) * CameraToXYZ(2, 0) + CameraRGB(1) * CameraToXYZ(2, 1) + CameraRGB(2) * CameraToXYZ(2, 2)
                    ProPhotoRGB(0) = XYZD50(0) * 1.3459433009 + XYZD50(1) * -0.2556075093 + XYZD50(2) * -0.0511117659
                    ProPhotoRGB(1) = XYZD50(0) * -0.5445988695 + XYZD50(1) * 1.5081673177 + XYZD50(2) * 0.0205351416
                    ProPhotoRGB(2) = XYZD50(0) * 0 + XYZD50(1) * 0 + XYZD50(2) * 1.2118127507

                    ' Convert ProPhoto RGB to HSL
                    RGBtoHSL(cap(CSng(ProPhotoRGB(0) / 255), 0, 1, False), cap(CSng(ProPhotoRGB(1) / 255), 0, 1, False), cap(CSng(ProPhotoRGB(2) / 255), 0, 1, False), H, S, L)

                    ' H is in degrees. With 90 hue divisions, H = 100 gives index 25 and neighbour
                    ' 26; H = 360 wraps to 0 through the Mod.
                    HueIndex(0) = CInt(Floor(H / 360 * Tiff.nHueDims) Mod Tiff.nHueDims)
                    HueIndex(1) = CInt((HueIndex(0) + 1) Mod Tiff.nHueDims)
                    SatIndex(0) = CInt(cap(CSng(S * Tiff.nSatDims), 0, Tiff.nSatDims - 1, False))
                    SatIndex(1) = CInt(cap(CSng(SatIndex(0) + 1), 0, Tiff.nSatDims - 1, False))
                    ValIndex(0) = CInt(cap(CSng(L * Tiff.nValDims), 0, Tiff.nValDims - 1, False))
                    ValIndex(1) = CInt(cap(CSng(ValIndex(0) + 1), 0, Tiff.nValDims - 1, False))

                    Dim LookCorners(2, 2, 2, 3) As Double
                    For i = 0 To 1
                        For j = 0 To 1
                            For k = 0 To 1
                                For c = 0 To 2
                                    ' Table layout: value index outermost, then hue, then
                                    ' saturation, with three entries per cell. With sat dims 4 and
                                    ' hue dims 6, the cell (val 1, hue 2, sat 3) starts at (24 + 8
                                    ' + 3) * 3 = 105.
                                    LookIndex = CInt((ValIndex(k) * Tiff.nSatDims * Tiff.nHueDims + HueIndex(i) * Tiff.nSatDims + SatIndex(j)) * 3 + c)
                                    LookCorners(i, j, k, c) = Tiff.nProfileLookTableData(LookIndex)
                                Next
                            Next
                        Next
                    Next

                    ' The fractional positions within the cell; each one weights the two
                    ' neighbouring table entries along its own axis.
                    Dim hueDelta As Double = H / 360 * Tiff.nHueDims - Floor(H / 360 * Tiff.nHueDims)
                    Dim satDelta As Double = S * Tiff.nSatDims - Floor(S * Tiff.nSatDims)
                    Dim valDelta As Double = L * Tiff.nValDims - Floor(L * Tiff.nValDims)

                    Dim hueShift As Double = 0
                    For j = 0 To 1
                        For k = 0 To 1
                            ' The hue shift is interpolated along hue only, then averaged over the
                            ' four saturation/value corner pairs; the saturation and value scales
                            ' below are handled the same way along their own axes.
                            Dim diff As Double = LookCorners(0, j, k, 0) + (LookCorners(1, j, k, 0) - LookCorners(0, j, k, 0)) * hueDelta
                            hueShift += diff / 4
                        Next
                    Next

                    Dim satScale As Double = 0
                    For i = 0 To 1
                        For k = 0 To 1
                            Dim diff As Double = LookCorners(i, 0, k, 1) + (LookCorners(i, 1, k, 1) - LookCorners(i, 0, k, 1)) * satDelta
                            satScale += diff / 4
                        Next
                    Next

                    Dim valScale As Double = 0
                    For i = 0 To 1
                        For j = 0 To 1
                            Dim diff As Double = LookCorners(i, j, 0, 2) + (LookCorners(i, j, 1, 2) - LookCorners(i, j, 0, 2)) * valDelta
                            valScale += diff / 4
                        Next
                    Next

                    ' The shifted hue is wrapped back into 0..360.
                    H = H + hueShift
                    If H < 0 Then H = H + 360
                    If H > 360 Then H = H - 360
                    S = cap(CSng(S * satScale), 0, 1, False)
                    L = cap(CSng(L * valScale), 0, 1, False)

                    ' Convert ProPhoto RGB HSL to RGB
                    HSLtoRGB(ProPhotoRGB(0), ProPhotoRGB(1), ProPhotoRGB(2), H, S, L)

                    ProPhotoRGB(0) = ProPhotoRGB(0) * 255 : ProPhotoRGB(1) = ProPhotoRGB(1) * 255 : ProPhotoRGB(2) = ProPhotoRGB(2) * 255

                    XYZD50(0) = ProPhotoRGB(0) * 0.797675 + ProPhotoRGB(1) * 0.135192 + ProPhotoRGB(2) * 0.0313534
                    XYZD50(1) = ProPhotoRGB(0) * 0.28804 + ProPhotoRGB(1) * 0.711874 + ProPhotoRGB(2) * 0.00086
                    XYZD50(2) = ProPhotoRGB(0) * 0 + ProPhotoRGB(1) * 0 + ProPhotoRGB(2) * 0.82521

                    sRGB(0) = XYZD50(0) * 3.1338561 + XYZD50(1) * -1.6168667 + XYZD50(2) * -0.4906146
                    sRGB(1) = XYZD50(0) * -0.9787684 + XYZD50(1) * 1.91614154 + XYZD50(2) * 0.033454
                    sRGB(2) = XYZD50(0) * 0.0719453 + XYZD50(1) * -0.2289914 + XYZD50(2) * 1.4052427

                    ' Convert output from range 0-255 to 0-1
                    sRGB(0) = sRGB(0) / 255 : sRGB(1) = sRGB(1) / 255 : sRGB(2) = sRGB(2) / 255

                    ' Apply sRGB gamma correction
                    For i = 0 To 2
                        ' Standard sRGB transfer curve: linear below 0.0031308, otherwise a 1/2.4
                        ' power with offset.
                        If sRGB(i) <= 0.0031308 Then
                            sRGB(i) = sRGB(i) * 12.92
                        Else
                            sRGB(i) = 1.055 * (sRGB(i) ^ (1 / 2.4)) - 0.055
                        End If
                    Next

                    ' Convert sRGB RGB To HSV
                    RGBtoHSV(sRGB(0), sRGB(1), sRGB(2), H, S, L)
                    ' Raising to 1/1.1 brightens mid-tones: 0.25 becomes about 0.284.
                    L = L ^ 0.9090909090909091

                    ' Apply adaptive tone-mapping
                    Dim NewL As Double
                    NewL = L
                    ' The curve pushes values away from 0.5: L = 0.75 gives 0.5 + 0.5^(7/8) * 0.5
                    ' ≈ 0.773, and L = 0.5 is unchanged.
                    If L > 0.5 Then
                        NewL = 0.5 + (((L - 0.5) * 2) ^ (7 / 8)) * 0.5
                    ElseIf L < 0.5 Then
                        NewL = 0.5 - (((0.5 - L) * 2) ^ (7 / 8)) * 0.5
                    End If

                    Dim Distance As Double
                    Distance = Abs(0.5 - L)
                    Dim NewDistance As Double
                    NewDistance = Abs(0.5 - NewL)

                    ' When the tone curve moves L away from 0.5, Distance - NewDistance is
                    ' negative, so saturation rises. Example: L 0.75 and S 0.5 give about 0.511,
                    ' and the 9/8 power then lifts that to about 0.553.
                    Dim NewS As Double = cap(CSng(S - S * (Distance - NewDistance)), 0, 1, False)
                    NewS = 1 - ((1 - NewS) ^ (9 / 8))

                    ' Convert sRGB HSV To RGB
                    HSVtoRGB(sRGB(0), sRGB(1), sRGB(2), H, NewS, NewL)

                    ' The result is scaled to nArraySize and clamped to 0..nArraySize before being
                    ' stored as UShort.
                    sRGB(0) = sRGB(0) * nArraySize : sRGB(1) = sRGB(1) * nArraySize : sRGB(2) = sRGB(2) * nArraySize

                    With FullImageData.pixRGB(index)
                        .R = CUShort(cap(sRGB(0), 0, nArraySize, False))
                        .G = CUShort(cap(sRGB(1), 0, nArraySize, False))
                        .B = CUShort(cap(sRGB(2), 0, nArraySize, False))
                    End With
                Next

            End If
        Else
            ' Compression codes other than 1 and 7 only produce this message; the image data is
            ' left unread.
            MsgBox("Compression = " & Trim(Str(nCompression)))
        End If
        Exit Sub
' Reached by GoTo from any failed check above.
DecodeFailed:
        MsgBox("Sorry, AutoHDR failed to decode a TIFF/DNG file.")
    End Sub

    ''' <summary>
    ''' Lossless JPEG predictor from the left (Ra), above (Rb) and upper-left (Rc) neighbours of the
    ''' same component; it reads col - 1, so col must be at least 1. Example with Ra 100, Rb 120, Rc
    ''' 110: psv 4 gives 110, psv 5 gives 105, psv 6 gives 115 (the shift of -10 yields -5), and psv
    ''' 7 gives 110.
    ''' </summary>
    Sub QuickPredict(ByVal col As Integer, ByVal curComp As Integer, ByRef curRowBuf() As MCU, ByRef prevRowBuf() As MCU,
        ByVal psv As Integer, ByRef predictor As Integer)
        Dim Ra, Rb, Rc As Integer
        Rc = prevRowBuf(col - 1).ComponentType(curComp) ' Upper left
        Ra = curRowBuf(col - 1).ComponentType(curComp) ' Left
        Rb = prevRowBuf(col).ComponentType(curComp) ' Above

        Select Case psv
            Case 0
                predictor = 0
            Case 1
                predictor = Ra ' Left
            Case 2
                predictor = Rb ' Above
            Case 3
                predictor = Rc ' Upper Left
            Case 4
                predictor = Ra + Rb - Rc
            Case 5
                predictor = Ra + ((Rb - Rc) >> 1)
            Case 6
                predictor = Rb + ((Ra - Rc) >> 1)
            Case 7
                predictor = (Ra + Rb) >> 1
            Case Else ' Should never happen
                predictor = 0
        End Select
    End Sub

    Function ProcessRestart(ByRef dcPtr As DecompressInfo) As Integer
        Dim data As Integer
        bitsLeft = 0
        ' Scans forward to a marker: it reads up to an FF, skips any further FF fill bytes, and
        ' starts over if the byte after them is 00 (stuffed data).
        Do While data = 0 ' Repeat if it was a stuffed FF/00
            Do While data <> 255 ' Get marker type byte, skipping any fill bytes
                data = GetUByte()
            Loop

            Do While data = 255 ' Eat any repeated 0xFF fill bytes
                data = GetUByte()
            Loop
        Loop
        ' Restart markers must arrive in the cycle RST0..RST7; any other marker byte returns -1.
        If data <> JpegMarker.M_RST0 + dcPtr.nextRestartNum Then Return -1 ' Something's messed up: need a warm boot
        ' OK, set up for the new interval
        dcPtr.restartRowsToGo = dcPtr.restartInRows
        ' The expected number wraps after 7: with nextRestartNum 7 the marker RST7 is expected,
        ' and the next one is RST0.
        dcPtr.nextRestartNum = (dcPtr.nextRestartNum + 1) And 7
        Return 0
    End Function

    ''' <summary>
    ''' Writes one decoded row of the current tile into the R channel of FullImageData at row DNGRow
    ''' + DNGsubrow, with each sample shifted left by Pt.
    ''' </summary>
    Sub PmPutRow(ByRef RowBuf() As MCU, ByVal numComp As Integer, ByVal numCol As Integer, ByVal Pt As Integer, ByVal Pr As Integer)

        Dim Col As Integer, Pel2 As Integer, Pel1 As Integer

        ' With one component, each column is one pixel. Otherwise component 0 and component 1 of
        ' each entry become two adjacent pixels, so 128 entries fill 256 pixels.
        If numComp = 1 Then
            For Col = 0 To numCol - 1
                If Pr > 8 Then
                    Pel2 = RowBuf(Col).ComponentType(0) << Pt
                    Pel1 = Pel2 >> 8
                Else
                    Pel2 = RowBuf(Col).ComponentType(0) << Pt
                End If
                ' Pixels past the image's right or bottom edge are dropped, which handles tiles
                ' that overhang the image.
                If DNGRow + DNGsubrow < FullImageData.H AndAlso DNGCol + Col < FullImageData.W Then FullImageData.pixRGB((DNGRow + DNGsubrow) * FullImageData.W + DNGCol + Col).R = CUShort(Pel2)
            Next
        Else
            With FullImageData
                If DNGRow + DNGsubrow < .H Then
                    For Col = 0 To numCol - 1
                        Pel2 = RowBuf(Col).ComponentType(0) << Pt
                        Pel1 = RowBuf(Col).ComponentType(1) << Pt
                        If DNGCol + Col * 2 < .W Then
                            .pixRGB((DNGRow + DNGsubrow) * .W + (DNGCol + Col * 2)).R = CUShort(Pel2)
                        End If
                        If DNGCol + Col * 2 + 1 < .W Then
                            .pixRGB((DNGRow + DNGsubrow) * .W + (DNGCol + Col * 2 + 1)).R = CUShort(Pel1)
                        End If
                    Next
                End If
            End With
        End If
        ' Moves the next call down one row within the tile.
        DNGsubrow = DNGsubrow + 1
    End Sub

End Class
