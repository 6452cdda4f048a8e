''' <summary>
''' Checks that TIFF and DNG files open into the 16-bit-a-channel pixels the program holds, and that
''' a saved TIFF reopens with the same picture. Most tests open files through Load, which puts an
''' HDRFile into the form's private HDRFiles list and calls LoadItem, then read pixels back with
''' Pixel from InputData(0). The DNG tests build their file in memory. MakeDng fills a 16x16 raw
''' grid and encodes each 8x8 tile with LosslessJpeg. It writes the tiles first and the IFDs after
''' them with Ifd, then patches the first IFD's offset at byte 4.
''' </summary>
Public Class TiffTests
    ''' <summary>
    ''' Test files are looked up in a data folder under the test assembly's base directory.
    ''' </summary>
    Private Shared Function Data(ByVal sName As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", sName)
    End Function

    ''' <summary>Opens a file as OpenButton does, without the PreProcess that smooths InputData(0).</summary>
    Private Shared Sub Load(ByVal f As AutoHDR.Form1, ByVal sFile As String)
        f.Show()
        Dim aFile As New AutoHDR.Form1.HDRFile(sFile)
        ' Field returns Object, so Add binds late on the private list; the file joins the list
        ' before LoadItem reads it.
        Field(f, "HDRFiles").Add(aFile)
        f.LoadItem(aFile)
    End Sub

    ''' <summary>Pixel (x, y) of the loaded image as the program holds it (16 bits a channel).</summary>
    Private Shared Function Pixel(ByVal f As AutoHDR.Form1, ByVal x As Integer, ByVal y As Integer) As Integer()
        With f.InputData(0)
            ' pixRGB is one row-major array, so pixel (3, 2) of a 5-wide image sits at index 2 * 5
            ' + 3 = 13.
            Dim p = .pixRGB(y * .W + x)
            Return {p.R, p.G, p.B}
        End With
    End Function

    <Fact>
    Public Sub OpenTiff8BitShowsItsPixels()
        ' rgb8.tif: 5x4, "II", made by ImageMagick from R = 40x, G = 60y, B = 20(x + y) + 10
        OnUI(Sub()
                 Dim f As AutoHDR.Form1 = MainForm()
                 Load(f, Data("rgb8.tif"))
                 Assert.Equal(5, f.InputData(0).W)
                 Assert.Equal(4, f.InputData(0).H)
                 For y = 0 To 3
                     For x = 0 To 4
                         ' 8-bit values are expected scaled by 256: at (2, 1), R = 80 * 256 =
                         ' 20480, G = 60 * 256 = 15360, B = 70 * 256 = 17920.
                         Assert.Equal({x * 40 * 256, y * 60 * 256, ((x + y) * 20 + 10) * 256}, Pixel(f, x, y))
                     Next
                 Next
                 ' The file carries no ISO, so the label keeps its placeholder.
                 Assert.Equal("---", f.ISOLbl.Text)
             End Sub)
    End Sub

    <Fact>
    Public Sub OpenTiff16BitBigEndianShowsItsPixels()
        ' rgb16.tif: 5x4, "MM", from R = 12000x + 123, G = 15000y + 45, B = 65535 - 3000xy
        OnUI(Sub()
                 Dim f As AutoHDR.Form1 = MainForm()
                 Load(f, Data("rgb16.tif"))
                 For y = 0 To 3
                     For x = 0 To 4
                         ' 16-bit values compare unscaled: at (4, 3), R = 48123, G = 45045, B =
                         ' 65535 - 36000 = 29535.
                         Assert.Equal({x * 12000 + 123, y * 15000 + 45, 65535 - x * y * 3000}, Pixel(f, x, y))
                     Next
                 Next
             End Sub)
    End Sub

    <Fact>
    Public Sub SavedTiffOpensWithTheSamePicture()
        OnUI(Sub()
                 Dim f As AutoHDR.Form1 = MainForm()
                 CoreTests.Open(f, Data("rgb16.tif"))
                 f.ProcessButton.PerformClick()
                 ' The processed pixels are kept before the save, to compare with what the saved
                 ' file loads back as.
                 Dim aResult = f.OutputData(0).pixRGB.Take(20).ToArray()
                 Dim sFile As String = Path.Combine(TempDir(), "saved.tif")
                 f.SaveFileDialog1.FilterIndex = 4
                 f.SaveImage(sFile, "")
                 Load(f, sFile)
                 Assert.Equal(aResult, f.InputData(0).pixRGB.Take(20).ToArray())
                 ' This keeps the round trip from passing on a flat picture where every pixel is
                 ' the same.
                 Assert.NotEqual(aResult, Enumerable.Repeat(aResult(0), 20).ToArray())
             End Sub)
    End Sub

    <Fact>
    Public Sub OpenDngShowsItsColoursAndExif()
        OnUI(Sub()
                 Dim sFile As String = Path.Combine(TempDir(), "test.dng")
                 File.WriteAllBytes(sFile, MakeDng())
                 Dim f As AutoHDR.Form1 = MainForm()
                 Load(f, sFile)
                 ' The ISO label can carry spaces and line breaks, so both are trimmed; the four
                 ' values are the Exif entries MakeDng writes: 400, 5.6, 1/250 and -2/3.
                 Assert.Equal({"400", "f/5.6", "1/250", "-0.67"}, {Trim(f.ISOLbl.Text).Trim(vbCr, vbLf), f.ApertureLbl.Text, f.ShutterLbl.Text, f.CompensationLbl.Text})
                 ' Rows start at 2 because the grey check reads the row above; column 3 lies in
                 ' the red half and column 12 in the grey ramp.
                 For y = 2 To 13
                     Dim nRed = Pixel(f, 3, y), nGrey = Pixel(f, 12, y), nGreyAbove = Pixel(f, 12, y - 1)
                     Assert.True(nRed(0) > 150 * 256 AndAlso nRed(1) < nRed(0) \ 3 AndAlso nRed(2) < nRed(0) \ 3, String.Join(",", nRed))
                     ' Grey must stay grey after AsShotNeutral is balanced out: channels within 6
                     ' * 256 of each other.
                     Assert.True(nGrey.Max() - nGrey.Min() < 6 * 256, String.Join(",", nGrey))
                     ' The ramp grows downwards, so green rises from each row to the next.
                     Assert.True(nGrey(1) > nGreyAbove(1), String.Join(",", nGrey))
                 Next
             End Sub)
    End Sub

    <Fact>
    Public Sub DngTilesWithRestartMarkersOrOneComponentDecodeAsPlainOnes()
        ' A DNG is "II" while the JPEG fields in its tiles, the DRI length among them, are big-endian
        OnUI(Sub()
                 Dim sDir As String = TempDir(), f As AutoHDR.Form1 = MainForm()
                 File.WriteAllBytes(Path.Combine(sDir, "plain.dng"), MakeDng())
                 File.WriteAllBytes(Path.Combine(sDir, "restart.dng"), MakeDng(2))
                 File.WriteAllBytes(Path.Combine(sDir, "single.dng"), MakeDng(0, 1))
                 Load(f, Path.Combine(sDir, "plain.dng"))
                 ' Cloned so the later loads cannot change the array that is compared against.
                 Dim aPlain = f.InputData(0).pixRGB.Clone()
                 Load(f, Path.Combine(sDir, "restart.dng"))
                 Assert.Equal(aPlain, f.InputData(0).pixRGB)
                 Load(f, Path.Combine(sDir, "single.dng"))
                 Assert.Equal(aPlain, f.InputData(0).pixRGB)
             End Sub)
    End Sub

    ''' <summary>
    ''' A 16x16 DNG: RGGB CFA in four 8x8 tiles, lossless JPEG (predictor 1, two components a row
    ''' of MCUs, as DNG writers store CFA data, or nComps 1), 12 bits over a black level per CFA
    ''' site. The left half is a red patch, the right half a grey ramp downwards; the camera space
    ''' is linear sRGB seen through AsShotNeutral (0.5, 1, 0.8).
    ''' </summary>
    Public Shared Function MakeDng(Optional ByVal nRestartRows As Integer = 0, Optional ByVal nComps As Integer = 2) As Byte()
        ' Black levels are per CFA site, indexed (y Mod 2) * 2 + x Mod 2, the same four values the
        ' raw IFD declares.
        Dim nBlack() As Integer = {256, 250, 260, 240}, nNeutral() As Double = {0.5, 1, 0.8}
        Dim nRaw(15, 15) As Integer ' (y, x)
        For y = 0 To 15
            For x = 0 To 15
                ' Even row and even column gives 0 (red), odd row and odd column gives 2 (blue),
                ' the mixed sites 1 (green): the RGGB layout.
                Dim c As Integer = (x Mod 2) + (y Mod 2) ' 0 R, 1 G, 2 B
                Dim nLinear As Double = If(x < 8, {0.8, 0.05, 0.05}(c), 0.1 + 0.05 * y)
                ' Red site (0, 0): 256 + CInt(0.8 * 0.5 * 3835) = 1790; blue site (9, 3): 240 +
                ' CInt(0.25 * 0.8 * 3835) = 1007. Scaling by 4095 - 260 keeps every sample within
                ' 4095.
                nRaw(y, x) = nBlack((y Mod 2) * 2 + x Mod 2) + CInt(nLinear * nNeutral(c) * (4095 - 260))
            Next
        Next
        Dim m As New MemoryStream, w As New BinaryWriter(m)
        ' The first-IFD offset is written as zero here and patched once IFD0's position is known.
        w.Write({73, 73, 42, 0, 0, 0, 0, 0}.Select(Function(b) CByte(b)).ToArray())
        Dim nTiles As New List(Of Object), nCounts As New List(Of Object)
        For t = 0 To 3
            nTiles.Add(CUInt(m.Position))
            ' Tile t starts at x = (t Mod 2) * 8, y = (t \ 2) * 8, so tile 3 covers (8, 8) to (15,
            ' 15).
            Dim aTile() As Byte = LosslessJpeg(nRaw, (t Mod 2) * 8, (t \ 2) * 8, nRestartRows, nComps)
            w.Write(aTile)
            nCounts.Add(aTile.Length)
        Next
        ' Each Ifd call appends at the stream's end and returns its offset, so the Exif and raw
        ' IFDs are written before IFD0, which points to them.
        Dim nExif = Ifd(w, {33434, 5, 1 / 250}, {33437, 5, 5.6}, {34855, 3, 400}, {37380, 10, -2 / 3})
        Dim nRawIfd = Ifd(w, {254, 4, 0}, {256, 4, 16}, {257, 4, 16}, {258, 3, 16}, {259, 3, 7}, {262, 3, 32803}, {277, 3, 1},
                          {322, 3, 8}, {323, 3, 8}, New Object() {324, 4}.Concat(nTiles).ToArray(), New Object() {325, 4}.Concat(nCounts).ToArray(),
                          {33421, 3, 2, 2}, {33422, 1, 0, 1, 1, 2}, {50713, 3, 2, 2}, {50714, 3, 256, 250, 260, 240}, {50717, 3, 4095})
        Dim nToXyz() As Object = {0.4360747, 0.3850649, 0.1430804, 0.2225045, 0.7168786, 0.0606169, 0.0139322, 0.0971045, 0.7141733}
        Dim nFromXyz() As Object = {3.1338561, -1.6168667, -0.4906146, -0.9787684, 1.9161415, 0.033454, 0.0719453, -0.2289914, 1.4052427}
        Dim nLook As New List(Of Object)
        For i = 1 To 8 ' 4 hues x 2 saturations x 1 value: saturation doubled, which keeps grey grey
            nLook.AddRange({0, 2, 1})
        Next
        Dim nIfd0 = Ifd(w, {254, 4, 1}, {330, 4, nRawIfd}, {34665, 4, nExif}, {50706, 1, 1, 4, 0, 0},
                        New Object() {50721, 10}.Concat(nFromXyz).ToArray(), New Object() {50722, 10}.Concat(nFromXyz).ToArray(),
                        {50728, 5, 0.5, 1, 0.8}, {50778, 3, 17}, {50779, 3, 21}, {50931, 2, "Test"}, {50932, 2, "Test"},
                        New Object() {50964, 10}.Concat(nToXyz).ToArray(), New Object() {50965, 10}.Concat(nToXyz).ToArray(),
                        {50981, 4, 4, 2, 1}, New Object() {50982, 11}.Concat(nLook).ToArray())
        ' Position 4 holds the placeholder offset; overwriting it links the header to IFD0.
        m.Position = 4
        w.Write(nIfd0)
        Return m.ToArray()
    End Function

    ''' <summary>Writes an IFD (entries: tag, type, values) and its data at the end; returns its offset.</summary>
    Private Shared Function Ifd(ByVal w As BinaryWriter, ParamArray aEntries() As Array) As UInteger
        ' Each entry's values are encoded on their own first, so their byte length decides whether
        ' they fit in the entry or go after the IFD.
        Dim aData As New List(Of Byte())
        For Each e In aEntries
            Dim m As New MemoryStream, b As New BinaryWriter(m)
            For i = 2 To e.Length - 1
                Dim v As Object = e.GetValue(i)
                Select Case CInt(e.GetValue(1))
                    Case 1 : b.Write(CByte(v))
                    Case 2 : b.Write(Text.Encoding.ASCII.GetBytes(v & ChrW(0)))
                    Case 3 : b.Write(CUShort(v))
                    Case 4 : b.Write(CUInt(v))
                    ' Rationals are written as round(v * 10000) over 10000: 1/250 becomes 40/10000
                    ' and -2/3 becomes -6667/10000.
                    Case 5, 10 : b.Write(CInt(Math.Round(v * 10000))) : b.Write(10000)
                    Case 11 : b.Write(CSng(v))
                End Select
            Next
            aData.Add(m.ToArray())
        Next
        ' Out-of-line data starts after the 2-byte count, 12 bytes for each entry and the 4-byte
        ' next-IFD offset, hence the 6.
        Dim nStart As UInteger = w.BaseStream.Position, nAt As UInteger = nStart + 6 + 12 * aEntries.Length
        w.Write(CUShort(aEntries.Length))
        For i = 0 To aEntries.Length - 1
            Dim nType As Integer = aEntries(i).GetValue(1)
            w.Write(CUShort(aEntries(i).GetValue(0))) : w.Write(CUShort(nType))
            ' ASCII counts bytes including the trailing zero; other types count values, the
            ' array's length minus tag and type.
            w.Write(CUInt(If(nType = 2, aData(i).Length, aEntries(i).Length - 2)))
            If aData(i).Length <= 4 Then
                ' Data of four bytes or fewer sits in the value field, padded with zeros to four
                ' bytes.
                w.Write(aData(i)) : w.Write(New Byte(3 - aData(i).Length) {})
            Else
                ' Offsets are handed out in entry order, the same order the loop below writes the
                ' data in.
                w.Write(nAt) : nAt += aData(i).Length
            End If
        Next
        ' A zero next-IFD offset ends the chain.
        w.Write(0UI)
        For Each aBytes In aData.Where(Function(d) d.Length > 4)
            w.Write(aBytes)
        Next
        Return nStart
    End Function

    ''' <summary>
    ''' The 8x8 tile at (x0, y0) as a lossless JPEG of 8 / nComps columns x 8 rows, nComps components,
    ''' 16-bit precision, predictor 1; one Huffman table with a 5-bit code k for each difference
    ''' category k.
    ''' </summary>
    Private Shared Function LosslessJpeg(ByVal nRaw(,) As Integer, ByVal x0 As Integer, ByVal y0 As Integer, ByVal nRestartRows As Integer, ByVal nComps As Integer) As Byte()
        Dim aOut As New List(Of Byte)
        ' Take keeps 12 + 3 * nComps bytes, so a single component drops the second component's
        ' spec; the row has 8 \ nComps MCUs, 4 with two components. The table part declares 17
        ' codes of length 5.
        Dim aHead = {&HFF, &HD8, &HFF, &HC3, 0, 8 + 3 * nComps, 16, 0, 8, 0, 8 \ nComps, nComps, 1, &H11, 0, 2, &H11, 0}.Take(12 + 3 * nComps).Concat({&HFF, &HC4, 0, 36, 0, 0, 0, 0, 0, 17})
        ' The restart interval counts MCUs: two rows of four MCUs with two components gives 8.
        Dim aRestart() As Integer = If(nRestartRows > 0, {&HFF, &HDD, 0, 4, 0, nRestartRows * 8 \ nComps}, {})
        Dim aScan = {&HFF, &HDA, 0, 6 + 2 * nComps, nComps, 1, 0, 2, 0}.Take(5 + 2 * nComps).Concat({1, 0, 0})
        ' Eleven zero counts fill the code lengths after 5, then symbols 0 to 16 follow in order,
        ' so category k gets the 5-bit code k.
        aOut.AddRange(aHead.Concat(New Integer(10) {}).Concat(Enumerable.Range(0, 17)).Concat(aRestart).Concat(aScan).Select(Function(b) CByte(b)))
        Dim nAcc, nBits As Integer
        ' Bits go out most significant first; a byte equal to &HFF gets a zero after it so that it
        ' is not read as a marker.
        Dim Put = Sub(nValue As Integer, nLength As Integer)
                      For nBit = nLength - 1 To 0 Step -1
                          nAcc = nAcc * 2 + ((nValue >> nBit) And 1) : nBits += 1
                          If nBits = 8 Then
                              aOut.Add(CByte(nAcc))
                              If nAcc = &HFF Then aOut.Add(0)
                              nAcc = 0 : nBits = 0
                          End If
                      Next
                  End Sub
        For y = y0 To y0 + 7
            ' A row starts fresh prediction at the tile's first row and at every restart boundary.
            Dim bFirstRow As Boolean = y = y0 OrElse (nRestartRows > 0 AndAlso (y - y0) Mod nRestartRows = 0)
            If y > y0 AndAlso bFirstRow Then ' restart marker RSTn, n = 0, 1, ...
                ' A partial byte is filled with one bits before the marker.
                If nBits > 0 Then Put(&HFF, 8 - nBits)
                ' Markers count from &HD0 and wrap after 8: with nRestartRows 2, rows y0 + 2, + 4
                ' and + 6 get &HD0, &HD1 and &HD2.
                aOut.AddRange({CByte(&HFF), CByte(&HD0 + ((y - y0) \ nRestartRows - 1) Mod 8)})
            End If
            For x = x0 To x0 + 7 ' with two components, columns alternate between them
                ' The predictor is the sample nComps columns to the left, which is always the same
                ' component. The first columns of a row take the sample above, or 32768 in a row
                ' that starts fresh.
                Dim nPredict As Integer = If(x - x0 >= nComps, nRaw(y, x - nComps), If(Not bFirstRow, nRaw(y - 1, x), 32768))
                Dim nDiff As Integer = nRaw(y, x) - nPredict, nSize As Integer = 0
                ' nSize is the bit length of the difference's magnitude: 5 gives 3, 0 gives 0, and
                ' then no value bits follow.
                While Math.Abs(nDiff) >> nSize > 0
                    nSize += 1
                End While
                Put(nSize, 5)
                ' A negative difference is written as diff + 2^size - 1: -5 becomes 2, bits 010.
                Put(If(nDiff < 0, nDiff + (1 << nSize) - 1, nDiff), nSize)
            Next
        Next
        ' The last partial byte is filled with one bits before the end marker.
        If nBits > 0 Then Put(&HFF, 8 - nBits)
        aOut.AddRange({CByte(&HFF), CByte(&HD9)})
        Return aOut.ToArray()
    End Function
End Class
