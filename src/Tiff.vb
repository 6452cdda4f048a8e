Option Compare Text

''' <summary>
''' Module makes every member Shared, so there is one copy of each value for the whole program. Only
''' one raw file's metadata is held at a time, and reading another overwrites it.
''' </summary>
Module Tiff
    Public Enum TiffTag As Integer
        'Baseline TIFF, part 1
        NewSubfileType = 254
        SubfileType = 255
        ImageWidth = 256
        ImageLength = 257
        BitsPerSample = 258
        Compression = 259
        PhotometricInterpretation = 262 ' 2 for RGB
        Threshholding = 263
        CellWidth = 264
        CellLength = 265
        FillOrder = 266
        ImageDescription = 270
        Make = 271
        Model = 272
        StripOffsets = 273
        Orientation = 274
        SamplesPerPixel = 277
        RowsPerStrip = 278
        StripByteCounts = 279
        MinSampleValue = 280
        MaxSampleValue = 281
        XResolution = 282
        YResolution = 283
        PlanarConfiguration = 284
        FreeOffsets = 288
        FreeByteCounts = 289
        GrayResponseUnit = 290
        GrayResponseCurve = 291
        ResolutionUnit = 296
        Software = 305
        DateTime = 306
        Artist = 315
        HostComputer = 316
        ColorMap = 320
        ExtraSamples = 338

        ''' <summary>
        ''' Tag codes are given in hex as TIFF lists them. For example, &amp;H2BC is 700, &amp;H8769
        ''' is 34665 and &amp;HC612 is 50706.
        ''' </summary>
        XMP = &H2BC

        'Link to EXIF
        EXIF = &H8769

        Copyright = &H8298 'Baseline TIFF, part 2

        'DNG TIFF extension
        DNGVersion = &HC612
        DNGBackwardVersion = &HC613
        UniqueCameraModel = &HC614
        CFAPlaneColour = &HC616
        CFALayout = &HC617
        BlackLevelRepeatDim = &HC619
        BlackLevel = &HC61A
        ColourMatrix1 = &HC621
        ColourMatrix2 = &HC622
        CalibrationMatrix1 = &HC623
        CalibrationMatrix2 = &HC624
        AnalogueBalance = &HC627
        AsShotNeutral = &HC628
        BaselineExposure = &HC62A
        BaselineNoise = &HC62B
        BaselineSharpness = &HC62C
        LinearResponseLimit = &HC62E
        LensInfo = &HC630
        AntiAliasStrength = &HC632
        ShadowScale = &HC633
        DNGPrivateData = &HC634
        CalibrationIlluminant1 = &HC65A
        CalibrationIlluminant2 = &HC65B
        RawDataUniqueID = &HC65D
        OriginalRawFileName = &HC68B
        OriginalRawFileData = &HC68C
        CameraCalibrationSignature = &HC6F3
        ProfileCalibrationSignature = &HC6F4
        ProfileName = &HC6F8
        ProfileEmbedPolicy = &HC6FD
        ProfileCopyright = &HC6FE
        ForwardMatrix1 = &HC714
        ForwardMatrix2 = &HC715
        PreviewApplicationName = &HC716
        PreviewApplicationVersion = &HC717
        PreviewSettingsDigest = &HC719
        PreviewDateTime = &HC71B
        RawImageDigest = &HC71C
        ProfileLookTableDims = &HC725 ' Added to support camera profiles
        ProfileLookTableData = &HC726

    End Enum

    ' Light sources, used for encoding
    Public Enum LightSource As Integer
        ''' <summary>
        ''' These numbers are the stored codes, so members must keep them exactly. The gaps are
        ''' codes this enum does not name.
        ''' </summary>
        Unknown = 0
        Daylight = 1
        Fluorescent = 2
        Tungsten = 3
        Flash = 4
        FineWeather = 9
        CloudyWeather = 10
        Shade = 11
        DaylightFluorescent = 12
        DayWhiteFluorescent = 13
        CoolWhiteFluorescent = 14
        WhiteFluorescent = 15
        StandardLightA = 17
        StandardLightB = 18
        StandardLightC = 19
        D55 = 20
        D65 = 21
        D75 = 22
        D50 = 23
        ISOStudioTungsten = 24
        Other = 255
    End Enum

    Public Const nColourPlanes As Integer = 3

    ' Class variables for holding metadata
    Public sImageDescription As String
    Public sMake As String
    Public sModel As String
    Public nXResolution As Double ' rational
    Public nYResolution As Double ' rational
    Public nOrientation As Integer ' short
    Public nPlanarConfiguration As Integer ' short
    Public sSoftware As String
    Public sDateTime As String
    Public sXMP As String
    Public nEXIF As ULong 'unsigned long, used for file positions
    ''' <summary>
    ''' The four bytes are kept in file order, first byte most significant.
    ''' </summary>
    Public DNGVersion1 As Byte ' Set of 4 bytes - DNG Version
    Public DNGVersion2 As Byte
    Public DNGVersion3 As Byte
    Public DNGVersion4 As Byte
    Public DNGBackwardVersion1 As Byte ' Set of 4 bytes - DNG Backward Version
    Public DNGBackwardVersion2 As Byte
    Public DNGBackwardVersion3 As Byte
    Public DNGBackwardVersion4 As Byte
    Public sUniqueCameraModel As String

    Public nBaselineExposure As Double ' short ratio
    Public nBaselineNoise As Double ' short ratio
    Public nBaselineSharpness As Double ' short ratio
    Public nLinearResponseLimit As Double
    ''' <summary>
    ''' Arrays declared without bounds, as here and in nOriginalRawFileData, nProfileLookTableData
    ''' and nBlackLevel, are Nothing until ReDim or assignment, so check before indexing.
    ''' </summary>
    Public DNGPrivateData() As Byte ' Actual size is variable to be read from file
    Public nCalibrationIlluminant1 As LightSource ' short
    Public nCalibrationIlluminant2 As LightSource ' short
    Public sOriginalRawFileName As String
    Public nOriginalRawFileData() As Byte
    Public sCameraCalibrationSignature As String
    Public sProfileCalibrationSignature As String

    Public nHueDims As Long
    Public nSatDims As Long
    Public nValDims As Long
    ''' <summary>
    ''' Per DNG, this holds nHueDims × nSatDims × nValDims × 3 values. For example, 90 × 30 × 1
    ''' gives 8100.
    ''' </summary>
    Public nProfileLookTableData() As Double

    ' These could be arrays if necessary
    Public nBlackR As Integer ' short
    Public nBlackC As Integer ' short
    Public nBlackLevel(,) As Double

    Public nCFALayout As Integer ' short

    ''' <summary>
    ''' VB array bounds are upper indices, so (3, 3) allocates 4 by 4 elements, indices 0 to 3. With
    ''' nColourPlanes at 3, the last row and column are spare.
    ''' </summary>
    Public nColourMatrix1(3, 3) As Double ' 2d array of rationals
    Public nColourMatrix2(3, 3) As Double ' 2d array of rationals
    Public nForwardMatrix1(3, 3) As Double ' 2d array of rationals
    Public nForwardMatrix2(3, 3) As Double ' 2d array of rationals
    Public nCalibrationMatrix1(3, 3) As Double ' 2d array of rationals
    Public nCalibrationMatrix2(3, 3) As Double ' 2d array of rationals

    ' Allocation depends on nColourPlanes
    Public nAnalogueBalance(3) As Double
    Public nAsShotNeutral(3) As Double
    Public nLensInfo(4) As Double
    ''' <summary>
    ''' Starts at 1, the DNG default for this tag and for ShadowScale, so a value is set even if no
    ''' tag is read.
    ''' </summary>
    Public nAntiAliasStrength As Double = 1 ' rational
    Public nShadowScale As Double = 1 ' rational
    Public nRawDataUniqueID(16) As Byte ' 16 bytes
    Public nAsShotWhiteXY(3) As Double ' Keep 4 values for division in Array processing.vb
    Public nD65White(3) As Double
    Public xyz(3) As Double


End Module
