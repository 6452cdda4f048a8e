Option Compare Text

Imports System.Drawing.Imaging

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Shared Objects

    Public Const BITS_PER_LONG As Integer = 32
    Public Const MIN_GET_BITS As Integer = BITS_PER_LONG - 7

    Private mcuRow1() As MCU                     'Current and previous rows of MCUs used for prediction.
    Private mcuRow2() As MCU

    'Bit extraction from section 2.
    Public getBuffer As ULong 'Scanned data is stored in this buffer until enough bits are collected.

    Private nOBSmooth() As UShort, nMins() As UShort, nMaxs() As UShort
    Private px As Integer, py As Integer

    'Setting up stuff for spreading
    Private nSpreads As Integer
    Private SpreadWeights() As Single
    Private edgeMap(,) As Single
    Private edgeMapSmooth(,) As Single
    Private nSpread As UInt16

    'Avoiding doing pixels more than once.
    Private bDone() As Boolean
    Private nList() As UInt16
    Private nPosition() As UInt32

    'More indexes in the spreading routines
    Private SpreadOffsets() As Spreads, CurrentSpreads As Spreads
    Private nIdx As Integer, newB As UInt16
    Private nEdge As Single
#Region "Decoder Code from Visual C JPEG decompressor"

#Region "Huffman Decoding Routine"

    Public Sub HuffDecode(ByRef htbl As HuffmanTable, ByRef rv As Integer)
        Dim l As Integer, nextChar As Integer, numBits As Integer

        Call show_bits8(l)                                          'Look at the next 8 bits (the first byte of bitstream)

        If htbl.numbits(l) > 0 Then                                 'If the length is <= 8 bits, get value right away.
            Call flush_bits(htbl.numbits(l))
            rv = htbl.value(l)
        Else

            'The next 8 bits is not enough; slow working.
            Call flush_bits(8)
            numBits = 8

            While (l > htbl.maxcode(numBits))

                Call get_bit(nextChar)                              ' Get the next bit
                l = l << 1 Or nextChar                              ' and put it in the varible lookingAt as last bit
                numBits += 1
            End While

            If numBits > 16 Then
                rv = 0
            Else
                rv = htbl.huffval(htbl.valPtr(numBits) + (l - htbl.mincode(numBits)))
            End If

        End If


    End Sub
    Public Sub show_bits8(ByRef rv As Integer)
        If bitsLeft < 8 Then
            FillBitBuffer(8)
        End If

        rv = (getBuffer >> (bitsLeft - 8)) And &HFF
    End Sub
    Sub flush_bits(ByVal nbits As Integer)
        getBuffer = getBuffer And bitMask(BITS_PER_LONG - (bitsLeft - nbits))
        bitsLeft = bitsLeft - nbits
    End Sub
    Public Sub get_bits(ByVal nbits As Integer, ByRef rv As Integer)
        If bitsLeft < nbits Then
            FillBitBuffer(nbits)                                    'This will make sure there are enough bits
        End If

        bitsLeft = bitsLeft - nbits
        rv = (getBuffer >> bitsLeft) And bmask(nbits)  ' Do the bit extraction

        getBuffer = getBuffer And bitMask(BITS_PER_LONG - bitsLeft)
    End Sub
    Sub get_bit(ByRef rv As Integer)
        'If bits left is zero, then we need to get more bits
        If bitsLeft = 0 Then
            Call FillBitBuffer(1)
        End If
        bitsLeft = bitsLeft - 1                     ' flush the bit
        rv = getBuffer >> bitsLeft And 1                   ' Do the bit extraction

        getBuffer = getBuffer And bitMask(BITS_PER_LONG - bitsLeft)
    End Sub

    Public Sub FillBitBuffer(ByVal nbits As Integer)
        Dim c, secondByte As Byte

        While bitsLeft < MIN_GET_BITS                               'Keep going until there are enough bits in the buffer.
            c = GetUByte()

            If c = &HFF Then                                        ' If the byte is 255 flag, check for other possibility.

                secondByte = GetUByte()
                If secondByte <> 0 Then
                    'undo the last input and add an 8bit zero to getBuffer to compensate.
                    nPointer = nPointer - 2
                    If bitsLeft < nbits Then
                        c = CByte(0)
                    End If
                End If
            End If
            getBuffer = getBuffer << 8 Or c
            bitsLeft += 8
        End While


    End Sub
#End Region

    'This is the function EXTEND on page 105 of ITU standard.

    Public Sub HuffExtend(ByRef x As Integer, ByVal s As Integer)
        If x < extendTest(s) Then                                   'AKA JPEG_RECEIVE()
            x += extendOffset(s) - &H100000000L ' the offset read as a signed 32-bit value
        End If
    End Sub

    'Alternate method of accomplising HuffExtend

    Public Sub HuffExtend2(ByRef x As Integer, ByVal s As Integer)

        If x < ((1 << (s - 1))) Then
            x = x + (((-1) << s) + 1)
        End If

    End Sub
    Public Sub DecodeFirstRow(ByRef dcPtr As DecompressInfo, ByRef curRowBuf() As MCU)
        Dim pos, col, ci, nxtByte, result As Integer
        Dim compPtr As JpegComponentInfo
        Dim dcTblPtr As HuffmanTable
        Dim prec, Pt As Integer
        Dim compsInScan, imageWidth As Integer

        prec = dcPtr.dataPrecision
        Pt = dcPtr.Pt
        compsInScan = dcPtr.compsInScan
        imageWidth = dcPtr.imageWidth

        'Decode the first row of image
        'Scan the DC coeficcients in the MCU
        For ci = 0 To compsInScan - 1
            pos = dcPtr.MCUmembership(ci)
            compPtr = dcPtr.curCompInfo(pos)
            dcTblPtr = dcPtr.dcHuffTblPtrs(compPtr.dcTblNo)

            'Sequential Huffman Decoding
            Call HuffDecode(dcTblPtr, nxtByte)

            If nxtByte > 0 Then
                If nxtByte < 16 Then

                    Call get_bits(nxtByte, result)                  'Receive2 is under JPEG_RECEIVE macro in jdhuff.h'
                    Call HuffExtend(result, nxtByte)
                Else
                    result = 32768 '=32768=2^15.
                End If
            Else
                result = 0
            End If
            curRowBuf(0).ComponentType(ci) = result + (1 << (prec - Pt - 1))    ' This is the 'Point Transform linear prediction.' section 7.1.3 
        Next ci


        For col = 1 To imageWidth - 1            ' col the value for location in MCU 
            For ci = 0 To compsInScan - 1

                'Scan the DC coeficcients in the MCU
                pos = dcPtr.MCUmembership(ci)
                compPtr = dcPtr.curCompInfo(pos)
                dcTblPtr = dcPtr.dcHuffTblPtrs(compPtr.dcTblNo)

                'Sequential Huffman Decoding
                Call HuffDecode(dcTblPtr, nxtByte)

                If nxtByte > 0 Then
                    If nxtByte < 16 Then

                        Call get_bits(nxtByte, result)               'Receive2 is under JPEG_RECEIVE macro in jdhuff.h'
                        Call HuffExtend2(result, nxtByte)
                    Else
                        result = 32768
                    End If
                Else
                    result = 0
                End If

                'Predicts that the sample is the same as the prior sample of that component (section 7.1.1)

                curRowBuf(col).ComponentType(ci) = result + curRowBuf(col - 1).ComponentType(ci)


            Next ci
        Next col

        'Now take care of restart intervals
        If dcPtr.restartInRows > 0 Then
            dcPtr.restartRowsToGo = dcPtr.restartRowsToGo - 1
        End If

    End Sub
    Public Function DecodeImage(ByRef dcPtr As DecompressInfo) As Integer
        Dim pos2, col, ci, nxtByte, curRow, curPointer As Integer
        Dim compPtr As JpegComponentInfo
        Dim dcTblPtr As HuffmanTable
        Dim compsInScan, imageWidth, imageHeight, yOffset, prec As Integer
        Dim result, Pr As Integer
        Dim Pt, Ss As Integer

        imageWidth = dcPtr.imageWidth
        imageHeight = dcPtr.imageHeight
        compsInScan = dcPtr.compsInScan
        Pt = dcPtr.Pt
        Ss = dcPtr.Ss

        ' Parameter variable related to display precision and predictor
        yOffset = 2
        curPointer = 1

        prec = dcPtr.dataPrecision

        'Decode the first row of image
        If curPointer = 1 Then
            Call DecodeFirstRow(dcPtr, mcuRow1)

            Call PmPutRow(mcuRow1, compsInScan, imageWidth, Pt, prec)
        Else
            Call DecodeFirstRow(dcPtr, mcuRow2)

            Call PmPutRow(mcuRow2, compsInScan, imageWidth, Pt, prec)
        End If

        yOffset = 3 - yOffset
        curPointer = 3 - curPointer

        'Process each MCU row 
        For curRow = 1 To imageHeight - 1
            If dcPtr.restartInRows > 0 Then                         ' Process restart marker if needed

                If dcPtr.restartRowsToGo = 0 Then
                    Call ProcessRestart(dcPtr)

                    If curPointer = 1 Then
                        Call DecodeFirstRow(dcPtr, mcuRow1)

                        Call PmPutRow(mcuRow1, compsInScan, imageWidth, Pt, prec)
                    Else
                        Call DecodeFirstRow(dcPtr, mcuRow2)
                        Call PmPutRow(mcuRow2, compsInScan, imageWidth, Pt, prec)
                    End If

                    yOffset = 3 - yOffset
                    curPointer = 3 - curPointer
                    GoTo ContinueProcessing
                Else
                    dcPtr.restartRowsToGo = dcPtr.restartRowsToGo - 1
                End If
            End If

            ' Scan the DC coeficcients in the MCU
            For ci = 0 To compsInScan - 1
                pos2 = dcPtr.MCUmembership(ci)

                'Get appropriate Huff table
                'ci indicates color component location
                compPtr = dcPtr.curCompInfo(pos2)
                dcTblPtr = dcPtr.dcHuffTblPtrs(compPtr.dcTblNo)

                Call HuffDecode(dcTblPtr, nxtByte)

                If nxtByte > 0 Then
                    If nxtByte < 16 Then
                        Call get_bits(nxtByte, result)
                        Call HuffExtend(result, nxtByte)
                    Else
                        result = 32768
                    End If
                Else
                    result = 0
                End If

                'Fill in the DC term 
                If curPointer = 1 Then
                    mcuRow1(0).ComponentType(ci) = result + mcuRow2(0).ComponentType(ci)
                Else
                    mcuRow2(0).ComponentType(ci) = result + mcuRow1(0).ComponentType(ci)

                End If
            Next ci

            'Other columns
            For col = 1 To imageWidth - 1

                For ci = 0 To compsInScan - 1
                    pos2 = dcPtr.MCUmembership(ci)

                    compPtr = dcPtr.curCompInfo(pos2)
                    dcTblPtr = dcPtr.dcHuffTblPtrs(compPtr.dcTblNo)

                    Call HuffDecode(dcTblPtr, nxtByte)

                    If nxtByte > 0 Then
                        If nxtByte < 16 Then
                            Call get_bits(nxtByte, result)
                            Call HuffExtend(result, nxtByte)
                        Else
                            result = 32768
                        End If
                    Else
                        result = 0
                    End If

                    ' Make prediction 
                    If curPointer = 1 Then
                        Call QuickPredict(col, ci, mcuRow1, mcuRow2, Ss, Pr)
                        mcuRow1(col).ComponentType(ci) = result + Pr
                    Else
                        Call QuickPredict(col, ci, mcuRow2, mcuRow1, Ss, Pr)
                        mcuRow2(col).ComponentType(ci) = result + Pr
                    End If
                Next ci

            Next col

            'Finished with current MCU row (contains color information for a single row of MUCs)

            ' Put filled row
            If curPointer = 1 Then
                Call PmPutRow(mcuRow1, compsInScan, imageWidth, Pt, prec)
            Else
                Call PmPutRow(mcuRow2, compsInScan, imageWidth, Pt, prec)
            End If

            yOffset = 3 - yOffset
            curPointer = 3 - curPointer

ContinueProcessing:
        Next
        Return 0
    End Function
#End Region

#Region "SUBINPUTC CODE"

#Region "Supporting Setup and Structure Functions"
    'Huffman table setup 

    Public Function HuffDecoderInit(ByRef dcPtr As DecompressInfo) As Integer
        Dim ci As Integer
        Dim compPtr As JpegComponentInfo

        bitsLeft = 0

        'Make sure require huffman tables are available
        For ci = 0 To dcPtr.compsInScan - 1
            compPtr = dcPtr.curCompInfo(ci)

            If dcPtr.dcHuffTblPtrs(compPtr.dcTblNo) Is Nothing Then
                Return -1 ' No DC table for this one
            End If

            'Do further setup
            Call FixHuffTbl(dcPtr.dcHuffTblPtrs(compPtr.dcTblNo))
        Next ci

        'Initialize restart stuff
        dcPtr.restartInRows = dcPtr.restartInterval / dcPtr.imageWidth
        dcPtr.restartRowsToGo = dcPtr.restartInRows
        dcPtr.nextRestartNum = 0
        Return 0
    End Function

    Public Sub FixHuffTbl(ByRef htbl As HuffmanTable)
        Dim p, pj, li, si, nextCode As Integer
        Dim lookBits, firstCode, lastCode, symbol As Integer
        Dim NewDWord As UInteger, newHuffcode() As UInteger
        Dim newHuffsize(257) As Byte

        ReDim newHuffcode(257)

        ' Figure C.1: make table of Huffman code length for each symbol
        p = 0
        For li = 1 To 16
            For pj = 1 To htbl.bits(li)
                newHuffsize(p) = CByte(li)
                p += 1
            Next pj
        Next li
        newHuffsize(p) = 0
        nextCode = p
        ' Figure C.2: generate the codes themselves

        NewDWord = 0
        si = newHuffsize(0)
        p = 0

        While newHuffsize(p) > 0
            While newHuffsize(p) = si
                newHuffcode(p) = NewDWord
                p += 1
                NewDWord = NewDWord + 1
            End While
            'I'm not checking for newHuffCode to be too big, we could overflow without realizing it.
            NewDWord <<= 1
            si += 1
        End While


        ' Figure C.3: generate encoding tables
        ReDim htbl.ehufsi(256)     'the LUT
        For p = 0 To nextCode - 1
            htbl.ehufco(htbl.huffval(p)) = newHuffcode(p)
            htbl.ehufsi(htbl.huffval(p)) = newHuffsize(p)
        Next p
        ' Figure F.15: generate decoding tables for bit-sequential decoding
        p = 0
        For li = 1 To 16
            If htbl.bits(li) > 0 Then
                htbl.valPtr(li) = p      'huffval[] index of 1st symbol of code length li
                htbl.mincode(li) = newHuffcode(p)
                p += htbl.bits(li)
                htbl.maxcode(li) = newHuffcode(p - 1)
            Else
                htbl.maxcode(li) = -1    'Always Terminate decode for this length.
            End If
        Next li
        htbl.maxcode(17) = &HFFFFF '1 << 20 - 1

        ReDim htbl.numbits(256)
        '    Lookup table related stuff set up 
        For p = 0 To nextCode - 1
            lookBits = newHuffsize(p)

            If lookBits <= 8 Then
                ' Generate left-justified code followed by all possible bit sequences
                symbol = htbl.huffval(p)
                NewDWord = newHuffcode(p)
                firstCode = CInt(NewDWord) << 8 - lookBits
                If (lookBits < 8) Then lastCode = firstCode Or bitMask(24 + lookBits) Else lastCode = firstCode
                For pj = firstCode To lastCode
                    htbl.numbits(pj) = lookBits
                    htbl.value(pj) = symbol
                Next
            End If
        Next p
    End Sub

    Public Function DecoderStructInit(ByRef dcPtr As DecompressInfo) As Integer
        Dim ci As Integer
        Dim compPtr As JpegComponentInfo

        ' Check to make sure all the components are OK.

        For ci = 0 To dcPtr.numComponents - 1
            compPtr = dcPtr.compInfo(ci)

            ' For now make sure that there are no component sub samples.
            If compPtr.hSampFactor <> 1 Or compPtr.vSampFactor <> 1 Then
                Return -1
            End If
        Next ci

        ' Initialization to no interleaving.
        If dcPtr.compsInScan = 1 Then
            dcPtr.MCUmembership(0) = 0
        Else
            If dcPtr.compsInScan > 4 Then Return -2
            For ci = 0 To dcPtr.compsInScan - 1
                dcPtr.MCUmembership(ci) = ci
            Next ci
        End If

        'Prepare array describing MCU composition
        ReDim mcuRow1(dcPtr.imageWidth)
        ReDim mcuRow2(dcPtr.imageWidth)

        ' One MCU per column, each holding one value per component in the scan
        For ci = 0 To dcPtr.imageWidth - 1
            mcuRow1(ci) = New MCU
            mcuRow2(ci) = New MCU

            ReDim mcuRow1(ci).ComponentType(dcPtr.compsInScan)
            ReDim mcuRow2(ci).ComponentType(dcPtr.compsInScan)

        Next ci

        Return 0
    End Function
#End Region

#Region "Actual Header Reading Functions"
    Public Function ReadScanHeader(ByRef dcPtr As DecompressInfo) As Integer
        Dim c As Integer


        c = ProcessTables(dcPtr)
        If c = JpegMarker.M_SOS Then
            Call GetSos(dcPtr)
            Return 1
        End If

        'Otherwise, it's an unexpected marker 
        Return 0
    End Function

    Public Function GetSos(ByRef dcPtr As DecompressInfo) As Integer
        Dim pos2, nullByte, c, length, curPos As Integer
        Dim compsInScan As Integer

        length = GetUShort(False)

        If length < 4 Then Return (-1)              'Error checking
        compsInScan = GetUByte()

        dcPtr.compsInScan = compsInScan
        length = length - 3

        If length <> (compsInScan * 2 + 3) Or compsInScan < 1 Or compsInScan > 4 Then Return (-2)

        'Collect the component-spec parameters 
        For pos2 = 0 To compsInScan - 1
            c = GetUByte()
            nullByte = GetUByte()
            For curPos = 0 To dcPtr.numComponents - 1
                If c = dcPtr.compInfo(curPos).componentId Then
                    Exit For
                End If
            Next curPos

            If curPos >= dcPtr.numComponents Then Return (-3)

            dcPtr.curCompInfo(pos2) = dcPtr.compInfo(curPos)
            dcPtr.curCompInfo(pos2).dcTblNo = (nullByte >> 4) And &HF   ' This is the DC Huffman type
        Next pos2

        dcPtr.Ss = GetUByte()

        GetUByte()

        c = GetUByte()
        dcPtr.Pt = c And &HF

        Return 0
    End Function

    Public Function GetSoi(ByRef dcPtr As DecompressInfo) As Boolean
        Dim S, I As Byte

        ' First confirm that the SOI marker is FF D8
        S = GetUByte()
        I = GetUByte()

        If (S = &HFF And I = JpegMarker.M_SOI) Then
            dcPtr.restartInterval = 0
            Return True
        Else
            Return False
        End If

    End Function

    Public Function GetSof(ByRef dcPtr As DecompressInfo) As Integer
        Dim compId, c, length As Integer
        Dim compPtr As JpegComponentInfo
        compPtr = New JpegComponentInfo

        length = GetUShort(False)
        If length < 6 Then Return (-1)

        dcPtr.dataPrecision = GetUByte()            'dataPrecision value computed in SOF (17,page 85)

        dcPtr.imageHeight = GetUShort(False)
        dcPtr.imageWidth = GetUShort(False)
        dcPtr.numComponents = GetUByte()

        If dcPtr.imageHeight <= 0 Or dcPtr.imageWidth <= 0 Or dcPtr.numComponents <= 0 Then Return (-2)

        If dcPtr.dataPrecision < MinPrecisionBits Or dcPtr.dataPrecision > MaxPrecisionBits Then Return (-3)
        ' Check length
        If length <> ((dcPtr.numComponents * 3) + 8) Then Return (-4)

        'Read component-spec data
        ReDim dcPtr.compInfo(dcPtr.numComponents)                  'One component for grey scale, three for color

        For compId = 0 To dcPtr.numComponents - 1
            dcPtr.compInfo(compId) = New JpegComponentInfo
            dcPtr.compInfo(compId).componentIndex = compId
            dcPtr.compInfo(compId).componentId = GetUByte()

            ' Single byte for sampling factors
            c = GetUByte()
            dcPtr.compInfo(compId).hSampFactor = (c >> 4) And &HF
            dcPtr.compInfo(compId).vSampFactor = c And &HF

            'Quantization table selector, not used
            GetUByte()
        Next compId


        Return 0
    End Function

    Public Function GetDri(ByRef dcPtr As DecompressInfo) As Integer
        If GetUShort(False) <> 4 Then Return (-1)    'The length is supposed to be 4 bytes, thus we throw an error if this isn't the case

        dcPtr.restartInterval = GetUShort(False)    'Restart interval can be changed in the middle of the image, thus a DRI is inserted into the bistream

        Return 0
    End Function
    Public Sub GetApp0()
        Dim Length As Integer

        Length = GetUShort(False)
        Length = Length - 2

        'Skip the segment.
        nPointer += Length

        Exit Sub
    End Sub

    Public Function GetDht(ByRef dcPtr As DecompressInfo) As Integer
        Dim bits() As Byte
        Dim length, id, arraySize, c As Integer

        length = GetUShort(False)               ' Get the length and take off 2

        length = length - 2

        ReDim bits(256)

        If length < 1 Then Return -1

        'Several tables can follow one another in the segment
        Do While length > 0

            id = GetUByte()

            If (id And &H10) <> 0 Then Return (-3)   'Check Table class and return error if it is an AC table
            If id < 0 Or id >= 4 Then Return (-4)

            dcPtr.dcHuffTblPtrs(id) = New HuffmanTable

            'Read in bits[] Parameters
            arraySize = 0
            For c = 1 To 16
                dcPtr.dcHuffTblPtrs(id).bits(c) = GetUByte()
                arraySize += dcPtr.dcHuffTblPtrs(id).bits(c)
            Next

            If arraySize > 256 Then Return -2

            'Read in huffval[] Parameters
            For c = 0 To arraySize - 1
                dcPtr.dcHuffTblPtrs(id).huffval(c) = GetUByte()
            Next

            length = length - 1 - 16 - arraySize

        Loop

        Return 0
    End Function
#End Region

#Region "Marker Processor Function"
    Function NextMarker() As JpegMarker
        Dim ByteMarker As Integer, c As Integer
        'Get marker ID byte.
        ByteMarker = 0                    'This value starts the loop below.

        c = 0
        Do While ByteMarker = 0                       'A zero after FF is stuffing, keep looking.
            Do While ByteMarker <> &HFF                   'This only occurs when a marker is found.
                ByteMarker = GetUByte()

                c = c + 1
                If c > 50000 Then Return JpegMarker.M_ERROR
            Loop

            Do While ByteMarker = &HFF                    ' ByteMarker gets a new value if a marker is found and a different value if REALLY LONG FF byte is gotten.
                ByteMarker = GetUByte()

                c = c + 1
                If c > 50000 Then Return JpegMarker.M_ERROR
            Loop
        Loop

        Return CType(ByteMarker, JpegMarker)
    End Function

    Public Function ProcessTables(ByRef dcPtr As DecompressInfo) As JpegMarker
        Dim c As JpegMarker
        'Read Marker Identifiers until we come across a start of scan (SOS) or end of image (EOI).
        While True

            c = NextMarker()
            Select Case c
                Case JpegMarker.M_ERROR
                    Return JpegMarker.M_ERROR

                Case JpegMarker.M_SOF0,
                JpegMarker.M_SOF1,
                JpegMarker.M_SOF2,
                JpegMarker.M_SOF3,
                JpegMarker.M_SOF5,
                JpegMarker.M_SOF6,
                JpegMarker.M_SOF7,
                JpegMarker.M_JPG,
                JpegMarker.M_SOF9,
                JpegMarker.M_SOF10,
                JpegMarker.M_SOF11,
                JpegMarker.M_SOF13,
                JpegMarker.M_SOF14,
                JpegMarker.M_SOF15,
                JpegMarker.M_SOI,
                JpegMarker.M_EOI,
                JpegMarker.M_SOS
                    Return c
                Case JpegMarker.M_DHT
                    Call GetDht(dcPtr)

                Case JpegMarker.M_DQT
                    Return JpegMarker.M_ERROR              ' Quantization tables are not supported by this lossless decoder
                Case JpegMarker.M_DRI
                    Call GetDri(dcPtr)


                Case JpegMarker.M_APP0
                    Call GetApp0()


                Case JpegMarker.M_RST0,
                JpegMarker.M_RST1,
                JpegMarker.M_RST2,
                JpegMarker.M_RST3,
                JpegMarker.M_RST4,
                JpegMarker.M_RST5,
                JpegMarker.M_RST6,
                JpegMarker.M_RST7,
                JpegMarker.M_TEM


                Case Else
                    Call SkipVariable()

            End Select
        End While
    End Function

    Public Sub SkipVariable()
        Dim Length As Integer
        Length = GetUShort(False)

        Length = Length - 2

        'Skip the segment.

        nPointer += Length

        Exit Sub
    End Sub
#End Region

#Region "Miscellaneous Scans"
    Public Function GetDirName(ByVal ScanString As String) As String
        Dim sDirName As String, lastPosition As Integer
        Dim Position As Integer
        Position = 1                                                'to start loop


        Do
            Position = InStr(Position, ScanString, IO.Path.DirectorySeparatorChar, CompareMethod.Text)
            If Position = 0 Then Exit Do                             'Exit the loop if instr is zero
            Position = Position + 1                                  '  next instr is found at location after this one (starting location of next loop
            lastPosition = Position - 1
        Loop
        sDirName = ScanString.Substring(0, lastPosition)

        Return sDirName
    End Function

#End Region

#End Region


    Private Function PixelEdge(ByRef nPos As Long, ByRef nPosFrom As Long, ByRef nSpread As Integer) As Single
        If nOBSmooth(nPos) > nOBSmooth(nPosFrom) Then
            nIdx = nOBSmooth(nPos) - nOBSmooth(nPosFrom)
        Else
            nIdx = nOBSmooth(nPosFrom) - nOBSmooth(nPos)
        End If
        Return edgeMap(nSpread, nIdx)
    End Function

    Private Function PixelEdgeSmooth(ByRef nPos As Long, ByRef nPosFrom As Long, ByVal nSpread As Integer) As Single
        Dim nIdx As Integer ' its own: Smooth calls this from several threads at once
        With InputData(CurrentData)
            If .pixHSL(nPos).L > .pixHSL(nPosFrom).L Then
                nIdx = .pixHSL(nPos).L - .pixHSL(nPosFrom).L
            Else
                nIdx = .pixHSL(nPosFrom).L - .pixHSL(nPos).L
            End If
        End With
        Return edgeMapSmooth(nSpread, nIdx)
    End Function

    Public Function PixelMin(ByRef nPos As Long, ByRef nMinPos As UInt16, ByRef nPosFrom As Long, ByRef nMinPosFrom As UInt16, ByRef nSpread As Integer) As UInt16
        nEdge = PixelEdge(nPos, nPosFrom, nSpread)
        Return CUShort(nMinPos * nEdge + nMinPosFrom * (1 - nEdge))
    End Function
    Public Function PixelMax(ByRef nPos As Long, ByRef nMaxPos As UInt16, ByRef nPosFrom As Long, ByRef nMaxPosFrom As UInt16, ByRef nSpread As Integer) As UInt16
        nEdge = PixelEdge(nPos, nPosFrom, nSpread)
        Return CUShort(nMaxPos * nEdge + nMaxPosFrom * (1 - nEdge))
    End Function

    Public Sub CalculateMinima(ByRef x As Integer, ByRef y As Integer, ByRef nPos As Long)
        Dim nPosTo As Long, i As UInt16, nBFrom As UInt16, nBNew As UInt16
        bDone(nPos) = True
        nBFrom = nMins(nPos)
        For i = 1 To nSpreads - 1
            px = capIntBounce(x + CurrentSpreads.x(i), 0, InputData(CurrentData).W - 1)
            py = capIntBounce(y + CurrentSpreads.y(i), 0, InputData(CurrentData).H - 1)
            nPosTo = (py * InputData(CurrentData).W + px)

            If Not (bDone(nPosTo)) Then
                nBNew = nMins(nPosTo)
                If nBNew > nBFrom Then
                    newB = PixelMin(nPosTo, nBNew, nPos, nBFrom, i)
                    newB = nBNew - (nBNew - newB) * SpreadWeights(i)
                    nMins(nPosTo) = newB
                    AddPixel(newB, nPosTo)
                End If
            End If
        Next i
        nSpread = (nSpread + nRotationStep) Mod nRotations
        CurrentSpreads = SpreadOffsets(nSpread)
    End Sub
    Public Sub CalculateMaxima(ByRef x As Integer, ByRef y As Integer, ByRef nPos As Long)
        Dim nPosTo As Long, i As UInt16, nBFrom As UInt16, nBNew As UInt16
        bDone(nPos) = True
        nBFrom = nMaxs(nPos)
        For i = 1 To nSpreads - 1
            px = capIntBounce(x + CurrentSpreads.x(i), 0, InputData(CurrentData).W - 1)
            py = capIntBounce(y + CurrentSpreads.y(i), 0, InputData(CurrentData).H - 1)
            nPosTo = py * InputData(CurrentData).W + px

            If Not (bDone(nPosTo)) Then
                nBNew = nMaxs(nPosTo)
                If nBNew < nBFrom Then
                    newB = PixelMax(nPosTo, nBNew, nPos, nBFrom, i)
                    newB = nBNew + (newB - nBNew) * SpreadWeights(i)
                    nMaxs(nPosTo) = newB
                    AddPixel(newB, nPosTo)
                End If
            End If
        Next i
        nSpread = (nSpread + nRotationStep) Mod nRotations
        CurrentSpreads = SpreadOffsets(nSpread)
    End Sub
    Public Sub AddPixel(ByVal nB As UInt16, ByVal nPos As ULong) 'nB has to be unsigned to catch negative nexts
        With PixelLists(nB)
            If .Length = .ListEnd Then
                .ListEnd = capInt(.ListEnd * 2, .ListEnd + 1000, .ListEnd + 1000000) 'Exponential reallocation (memory manager could be overloaded without this)
                ReDim Preserve .Pixels(.ListEnd)
            End If
            If nList(nPos) <> 0 Then 'nList holds the bucket + 1, so 0 means in no list
                'Take the pixel out of the list it is in now
                With PixelLists(nList(nPos) - 1)
                    If nPosition(nPos) = .Length - 1 Then
                        .Length = .Length - 1
                    Else
                        .Pixels(nPosition(nPos)) = .Pixels(.Length - 1)
                        nPosition(.Pixels(.Length - 1)) = nPosition(nPos)
                        .Length = .Length - 1
                    End If
                End With
            End If
            nList(nPos) = nB + 1
            nPosition(nPos) = .Length
            .Pixels(.Length) = nPos
            .Length = .Length + 1
        End With
    End Sub

    Public Function CalculateHDR(ByRef Item As HDRFile) As Boolean
        Dim nBucket As Integer

        Dim nPercentTotal As Double 'This is important for control even when interface is turned off, not much cost because its elsewhere
        Dim nTrigger As Double, nPixel As Integer, nIndex As Integer
        Dim nPercentAdd As Double
        Dim nPos As UInteger, pixelX As Integer, pixelY As Integer
        Dim sText As String = "(Image " & Trim(Str(HDRFiles.IndexOf(Item) + 1)) & " of " & Trim(Str(HDRFiles.Count)) & ") "

        'PixelLists is just one big array, quick on memory 
        ReDim bDone(InputData(CurrentData).PixCount)
        ReDim nList(InputData(CurrentData).PixCount)
        ReDim nPosition(InputData(CurrentData).PixCount)

        Parallel.For(0, nArraySize + 1, Sub(i As Integer) 'keeping the room the list had and starting it empty
                                            Dim nLength As Integer = PixelLists(i).Length
                                            ReDim PixelLists(i).Pixels(nLength)
                                            PixelLists(i).ListEnd = nLength : PixelLists(i).Length = 0
                                        End Sub)
        For nIndex = 0 To InputData(CurrentData).PixCount - 1
            bDone(nIndex) = False
            nList(nIndex) = 0
            nPosition(nIndex) = 0
            AddPixel(nOBSmooth(nIndex), nIndex)
        Next
        ProgressLabel.Text = "Mapping shadows"
        ProgressLabel.Invalidate()

        Dim nWidth As Integer = InputData(CurrentData).W
        Dim nHeight As Integer = InputData(CurrentData).H

        nPercentAdd = 50.0# / InputData(CurrentData).PixCount
        nTrigger = 1
        nPercentTotal = 0
        For nBucket = 0 To nArraySize 'Do the dark pixels first
            If nPercentTotal >= nTrigger Then
                OneProgress.Value = nPercentTotal
                Application.DoEvents()
                nTrigger = nTrigger + 1
                If m_BitmapData Is Nothing Then
                    Application.DoEvents()
                End If
            End If
            nPixel = 0
            With PixelLists(nBucket)
                Do While nPixel < .Length 'The list can grow while it is worked through
                    nPos = .Pixels(nPixel)
                    pixelX = nPos Mod nWidth
                    pixelY = nPos \ nWidth
                    CalculateMinima(pixelX, pixelY, nPos)
                    nPixel += 1
                Loop
                If m_BitmapData Is Nothing Then
                    Application.DoEvents()
                End If
                nPercentTotal = nPercentTotal + (nPercentAdd * nPixel)
                ReDim .Pixels(1)
            End With
            If bAborted Then
                AcceptAbort()
                Return False
            End If
        Next
        GC.Collect()
        ProgressLabel.Text = "Mapping highlights"
        ProgressLabel.Invalidate()
        Parallel.For(0, nArraySize + 1, Sub(i As Integer) 'keeping the room the list had and starting it empty
                                            Dim nLength As Integer = PixelLists(i).Length
                                            ReDim PixelLists(i).Pixels(nLength)
                                            PixelLists(i).ListEnd = nLength : PixelLists(i).Length = 0
                                        End Sub)
        For nIndex = 0 To InputData(CurrentData).PixCount - 1
            bDone(nIndex) = False
            nList(nIndex) = 0
            nPosition(nIndex) = 0
            AddPixel(nOBSmooth(nIndex), nIndex)
        Next

        For nBucket = nArraySize To 0 Step -1
            If nPercentTotal >= nTrigger Then
                OneProgress.Value = nPercentTotal
                Application.DoEvents()
                nTrigger = nTrigger + 1
                ProgressLabel.Invalidate()
            End If
            nPixel = 0
            With PixelLists(nBucket)
                Do While nPixel < .Length
                    nPos = .Pixels(nPixel)
                    'The modulus and the result of the division below are never negative
                    pixelX = nPos Mod nWidth
                    pixelY = nPos \ nWidth
                    CalculateMaxima(pixelX, pixelY, nPos)
                    nPixel += 1
                Loop
                If m_BitmapData Is Nothing Then
                    Application.DoEvents()
                End If
                nPercentTotal = nPercentTotal + (nPercentAdd * nPixel)
                ReDim .Pixels(1)
            End With
            If bAborted Then
                AcceptAbort()
                Return False
            End If
        Next 'nArraySize to 0 lightness sort
        GC.Collect()
        OneProgress.Value = 100
        Application.DoEvents()
        Return True
    End Function

End Class
