' Shared helpers for a WPF program that reads photo metadata: they pull EXIF and IPTC values out
' of JPEG files through WIC BitmapMetadata queries, turn raw EXIF numbers into readable words,
' load a phrase table for the chosen language and flatten a metadata tree into a list. One EXIF
' value travels from GetDecodedEXIFValue to GetEXIFValue, which opens the file, queries one tag
' and formats rationals through FormatTagRational or dates through Main.GetDateFormatFromMacro and
' LangCulture, and then to GetExifValueFromCode, which looks the id up in ExifTags and maps known
' codes to words. Module-level state ties the parts together: InitializeExifTags must fill
' ExifTags before any decoding, ReadLanguage sets Lang and Phrases, LangCulture must hold a
' culture name before dates are formatted, and AllMetadataItems must exist before CaptureMetadata
' appends to it. DoEvents and ExitFrame let the WPF dispatcher work through pending messages in
' the middle of a long task on the UI thread.
Imports System.Windows.Media.Imaging
Imports System.IO

Module General

#Region "VARIABLES"
    Public SettingsWindowLeft As Integer
    Public SettingsWindowTop As Integer
    Public PreviewImage As String
    ''' <summary>
    ''' Two-letter language key set by ReadLanguage from the registry, with "en" as the fallback; it
    ''' names the folder the phrase file is loaded from, and GetLangCultureFromLang maps it to a
    ''' culture name.
    ''' </summary>
    Public Lang As String
    ''' <summary>
    ''' Tag id to tag name, built by InitializeExifTags. GetExifValueFromCode indexes it with Item,
    ''' so it must be filled first, and an id missing from it makes decoding throw.
    ''' </summary>
    Public ExifTags As Dictionary(Of Integer, String)
    ''' <summary>
    ''' Phrase id attribute to trimmed phrase text, rebuilt on every ReadLanguage call. After a load
    ''' failure it keeps only the entries added before the failure, possibly none.
    ''' </summary>
    Public Phrases As Hashtable
    ''' <summary>
    ''' Culture name that GetEXIFValue and GetIPTCValue pass to CultureInfo.GetCultureInfo when
    ''' formatting dates; this module never assigns it, and GetLangCultureFromLang only returns the
    ''' value to store here.
    ''' </summary>
    Public LangCulture As String
    ''' <summary>
    ''' Flat list that CaptureMetadata appends to. This module never creates or clears it, so it
    ''' must exist before a capture, and items from successive captures pile up unless it is reset
    ''' between them.
    ''' </summary>
    Public AllMetadataItems As List(Of RawMetadataItem)
#End Region

    ''' <summary>
    ''' One delegate to ExitFrame, created once with the module and reused by every DoEvents call.
    ''' </summary>
    Private exitFrameCallback As New System.Windows.Threading.DispatcherOperationCallback(AddressOf ExitFrame)

    ''' <summary>
    ''' Runs a nested dispatcher loop on the current thread until the queued ExitFrame call
    ''' executes, so pending dispatcher work is processed before control comes back. Event handlers
    ''' can run during this call, so module fields and UI state may change across it. The frame and
    ''' the queued call belong to CurrentDispatcher, so it must be called on a thread that has a
    ''' dispatcher.
    ''' </summary>
    Public Sub DoEvents()
        Dim frame As New System.Windows.Threading.DispatcherFrame()
        ' Background priority ranks below input and rendering, so the dispatcher handles that
        ' pending work first and only then runs ExitFrame on this frame.
        Dim op As System.Windows.Threading.DispatcherOperation = _
        System.Windows.Threading.Dispatcher.CurrentDispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background, exitFrameCallback, frame)
        ' Blocks here while the nested loop pumps messages; it returns once ExitFrame has set
        ' frame.Continue to False.
        System.Windows.Threading.Dispatcher.PushFrame(frame)
        ' If the nested loop ended before the queued call ran, the call is aborted so it is
        ' removed from the dispatcher queue instead of running later.
        If op.Status <> System.Windows.Threading.DispatcherOperationStatus.Completed Then
            op.Abort()
        End If
    End Sub

    ''' <summary>
    ''' Dispatcher callback that ends the nested loop started by DoEvents by clearing Continue on
    ''' the frame passed in as state. It expects a DispatcherFrame; any other state leaves frame as
    ''' Nothing, and the assignment then throws.
    ''' </summary>
    Public Function ExitFrame(ByVal state As Object) As Object
        Dim frame As System.Windows.Threading.DispatcherFrame = TryCast(state, System.Windows.Threading.DispatcherFrame)
        frame.Continue = False
        Return Nothing
    End Function

    ''' <summary>
    ''' Maps the Lang key to a culture name, for example "de" to "de-DE"; the Spanish key is "sp"
    ''' while its culture is "es-ES". A key not listed here returns an empty string. No return type
    ''' is declared, so the result is typed Object and the caller converts it.
    ''' </summary>
    Public Function GetLangCultureFromLang()
        Dim CultureTemp As String = ""
        Select Case Lang
            Case "en"
                CultureTemp = "en-US"
            Case "nl"
                CultureTemp = "nl-NL"
            Case "fr"
                CultureTemp = "fr-FR"
            Case "de"
                CultureTemp = "de-DE"
            Case "it"
                CultureTemp = "it-IT"
            Case "pt"
                CultureTemp = "pt-PT"
            Case "sp"
                CultureTemp = "es-ES"
            Case "tr"
                CultureTemp = "tr-TR"
        End Select
        Return CultureTemp
    End Function

    ''' <summary>
    ''' Builds a fresh ExifTags dictionary of numeric tag id to tag name, replacing any earlier one.
    ''' Ids are written in hex; for example &amp;H829A is 33434 and &amp;H9201 is 37377, the two ids
    ''' GetEXIFValue formats as fractions. Keys must stay unique, because Dictionary.Add throws on a
    ''' repeated key and the method would stop there with only the earlier entries present. Names
    ''' may repeat across ids, and since GetExifValueFromCode switches on the name, every id sharing
    ''' a name shares its decoding table.
    ''' </summary>
    Public Sub InitializeExifTags()
        ExifTags = New Dictionary(Of Integer, String)
        With ExifTags
            .Add(1, "InteropIndex")
            .Add(2, "InteropVersion")
            .Add(&HB, "ProcessingSoftware")
            .Add(&HFE, "SubfileType")
            .Add(&HFF, "OldSubfileType")
            .Add(&H100, "ImageWidth")
            .Add(&H101, "ImageHeight")
            .Add(&H102, "BitsPerSample")
            .Add(&H103, "Compression")
            .Add(&H106, "PhotometricInterpretation")
            .Add(&H107, "Thresholding")
            .Add(&H108, "CellWidth")
            .Add(&H109, "CellLength")
            .Add(&H10A, "FillOrder")
            .Add(&H10D, "DocumentName")
            .Add(&H10E, "ImageDescription")
            .Add(&H10F, "Make")
            .Add(&H110, "Model")
            .Add(&H111, "StripOffsets")
            .Add(&H112, "Orientation")
            .Add(&H115, "SamplesPerPixel")
            .Add(&H116, "RowsPerStrip")
            .Add(&H117, "StripByteCounts")
            .Add(&H118, "MinSampleValue")
            .Add(&H119, "MaxSampleValue")
            .Add(&H11A, "XResolution")
            .Add(&H11B, "YResolution")
            .Add(&H11C, "PlanarConfiguration")
            .Add(&H11D, "PageName")
            .Add(&H11E, "XPosition")
            .Add(&H11F, "YPosition")
            .Add(&H120, "FreeOffsets")
            .Add(&H121, "FreeByteCounts")
            .Add(&H122, "GrayResponseUnit")
            .Add(&H123, "GrayResponseCurve")
            .Add(&H124, "T4Options")
            .Add(&H125, "T6Options")
            .Add(&H128, "ResolutionUnit")
            .Add(&H129, "PageNumber")
            .Add(&H12C, "ColorResponseUnit")
            .Add(&H12D, "TransferFunction")
            .Add(&H131, "Software")
            ' &H132 is 306, the first id on GetEXIFValue's list of date tags.
            .Add(&H132, "ModifyDate")
            .Add(&H13B, "Artist")
            .Add(&H13C, "HostComputer")
            .Add(&H13D, "Predictor")
            .Add(&H13E, "WhitePoint")
            .Add(&H13F, "PrimaryChromaticities")
            .Add(&H140, "ColorMap")
            .Add(&H141, "HalftoneHints")
            .Add(&H142, "TileWidth")
            .Add(&H143, "TileLength")
            .Add(&H144, "TileOffsets")
            .Add(&H145, "TileByteCounts")
            .Add(&H146, "BadFaxLines")
            .Add(&H147, "CleanFaxData")
            .Add(&H148, "ConsecutiveBadFaxLines")
            .Add(&H14A, "SubIFD")
            .Add(&H14C, "InkSet")
            .Add(&H14D, "InkNames")
            .Add(&H14E, "NumberofInks")
            .Add(&H150, "DotRange")
            .Add(&H151, "TargetPrinter")
            .Add(&H152, "ExtraSamples")
            .Add(&H153, "SampleFormat")
            .Add(&H154, "SMinSampleValue")
            .Add(&H155, "SMaxSampleValue")
            .Add(&H156, "TransferRange")
            .Add(&H157, "ClipPath")
            .Add(&H158, "XClipPathUnits")
            .Add(&H159, "YClipPathUnits")
            .Add(&H15A, "Indexed")
            .Add(&H15B, "JPEGTables")
            .Add(&H15F, "OPIProxy")
            .Add(&H190, "GlobalParametersIFD")
            .Add(&H191, "ProfileType")
            .Add(&H192, "FaxProfile")
            .Add(&H193, "CodingMethods")
            .Add(&H194, "VersionYear")
            .Add(&H195, "ModeNumber")
            .Add(&H1B1, "Decode")
            .Add(&H1B2, "DefaultImageColor")
            .Add(&H1B3, "T82Options")
            .Add(&H1B5, "JPEGTables")
            .Add(&H200, "JPEGProc")
            .Add(&H201, "ThumbnailOffset")
            .Add(&H202, "ThumbnailLength")
            .Add(&H203, "JPEGRestartInterval")
            .Add(&H205, "JPEGLosslessPredictors")
            .Add(&H206, "JPEGPointTransforms")
            .Add(&H207, "JPEGQTables")
            .Add(&H208, "JPEGDCTables")
            .Add(&H209, "JPEGACTables")
            .Add(&H211, "YCbCrCoefficients")
            .Add(&H212, "YCbCrSubSampling")
            .Add(&H213, "YCbCrPositioning")
            .Add(&H214, "ReferenceBlackWhite")
            .Add(&H22F, "StripRowCounts")
            .Add(&H2BC, "ApplicationNotes")
            .Add(&H3E7, "USPTOMiscellaneous")
            .Add(&H1000, "RelatedImageFileFormat")
            .Add(&H1001, "RelatedImageWidth")
            .Add(&H1002, "RelatedImageHeight")
            .Add(&H4746, "Rating")
            .Add(&H4747, "XP_DIP_XML")
            .Add(&H4748, "StitchInfo")
            .Add(&H4749, "RatingPercent")
            .Add(&H800D, "ImageID")
            .Add(&H80A3, "WangTag1")
            .Add(&H80A4, "WangAnnotation")
            .Add(&H80A5, "WangTag3")
            .Add(&H80A6, "WangTag4")
            .Add(&H80E3, "Matteing")
            .Add(&H80E4, "DataType")
            .Add(&H80E5, "ImageDepth")
            .Add(&H80E6, "TileDepth")
            .Add(&H827D, "Model2")
            .Add(&H828D, "CFARepeatPatternDim")
            .Add(&H828E, "CFAPattern2")
            .Add(&H828F, "BatteryLevel")
            .Add(&H8290, "KodakIFD")
            .Add(&H8298, "Copyright")
            ' &H829A is 33434; GetEXIFValue formats this tag through UFraction instead of as a
            ' decimal.
            .Add(&H829A, "ExposureTime")
            .Add(&H829D, "FNumber")
            .Add(&H82A5, "MDFileTag")
            .Add(&H82A6, "MDScalePixel")
            .Add(&H82A7, "MDColorTable")
            .Add(&H82A8, "MDLabName")
            .Add(&H82A9, "MDSampleInfo")
            ' &H82AA is 33450, another id on GetEXIFValue's date list.
            .Add(&H82AA, "MDPrepDate")
            .Add(&H82AB, "MDPrepTime")
            .Add(&H82AC, "MDFileUnits")
            .Add(&H830E, "PixelScale")
            .Add(&H8335, "AdventScale")
            .Add(&H8336, "AdventRevision")
            .Add(&H835C, "UIC1Tag")
            .Add(&H835D, "UIC2Tag")
            .Add(&H835E, "UIC3Tag")
            .Add(&H835F, "UIC4Tag")
            .Add(&H83BB, "IPTC-NAA")
            .Add(&H847E, "IntergraphPacketData")
            .Add(&H847F, "IntergraphFlagRegisters")
            .Add(&H8480, "IntergraphMatrix")
            .Add(&H8481, "INGRReserved")
            .Add(&H8482, "ModelTiePoint")
            .Add(&H84E0, "Site")
            .Add(&H84E1, "ColorSequence")
            .Add(&H84E2, "IT8Header")
            .Add(&H84E3, "RasterPadding")
            .Add(&H84E4, "BitsPerRunLength")
            .Add(&H84E5, "BitsPerExtendedRunLength")
            .Add(&H84E6, "ColorTable")
            .Add(&H84E7, "ImageColorIndicator")
            .Add(&H84E8, "BackgroundColorIndicator")
            .Add(&H84E9, "ImageColorValue")
            .Add(&H84EA, "BackgroundColorValue")
            .Add(&H84EB, "PixelIntensityRange")
            .Add(&H84EC, "TransparencyIndicator")
            .Add(&H84ED, "ColorCharacterization")
            .Add(&H84EE, "HCUsage")
            .Add(&H84EF, "TrapIndicator")
            .Add(&H84F0, "CMYKEquivalent")
            .Add(&H8546, "SEMInfo")
            .Add(&H8568, "AFCP_IPTC")
            .Add(&H85B8, "PixelMagicJBIGOptions")
            .Add(&H85D8, "ModelTransform")
            .Add(&H8602, "WB_GRGBLevels")
            .Add(&H8606, "LeafData")
            .Add(&H8649, "PhotoshopSettings")
            .Add(&H8769, "ExifOffset")
            .Add(&H8773, "ICC_Profile")
            .Add(&H877F, "TIFF_FXExtensions")
            .Add(&H8780, "MultiProfiles")
            .Add(&H8781, "SharedData")
            .Add(&H8782, "T88Options")
            .Add(&H87AC, "ImageLayer")
            .Add(&H87AF, "GeoTiffDirectory")
            .Add(&H87B0, "GeoTiffDoubleParams")
            .Add(&H87B1, "GeoTiffAsciiParams")
            .Add(&H8822, "ExposureProgram")
            .Add(&H8824, "SpectralSensitivity")
            .Add(&H8825, "GPSInfo")
            .Add(&H8827, "ISO")
            .Add(&H8828, "Opto-ElectricConvFactor")
            .Add(&H8829, "Interlace")
            .Add(&H882A, "TimeZoneOffset")
            .Add(&H882B, "SelfTimerMode")
            .Add(&H8830, "SensitivityType")
            .Add(&H8831, "StandardOutputSensitivity")
            .Add(&H8832, "RecommendedExposureIndex")
            .Add(&H8833, "ISOSpeed")
            .Add(&H8834, "ISOSpeedLatitudeyyy")
            .Add(&H8835, "ISOSpeedLatitudezzz")
            .Add(&H885C, "FaxRecvParams")
            .Add(&H885D, "FaxSubAddress")
            .Add(&H885E, "FaxRecvTime")
            .Add(&H888A, "LeafSubIFD")
            .Add(&H9000, "ExifVersion")
            ' &H9003 and &H9004 are 36867 and 36868, both on GetEXIFValue's date list.
            .Add(&H9003, "DateTimeOriginal")
            .Add(&H9004, "CreateDate")
            .Add(&H9101, "ComponentsConfiguration")
            .Add(&H9102, "CompressedBitsPerPixel")
            ' &H9201 is 37377, the second id that GetEXIFValue formats as a fraction.
            .Add(&H9201, "ShutterSpeedValue")
            .Add(&H9202, "ApertureValue")
            .Add(&H9203, "BrightnessValue")
            .Add(&H9204, "ExposureCompensation")
            .Add(&H9205, "MaxApertureValue")
            .Add(&H9206, "SubjectDistance")
            .Add(&H9207, "MeteringMode")
            .Add(&H9208, "LightSource")
            ' Decoded by the Flash case of GetExifValueFromCode, which compares the code with
            ' BooleanFlashMode members.
            .Add(&H9209, "Flash")
            .Add(&H920A, "FocalLength")
            .Add(&H920B, "FlashEnergy")
            .Add(&H920C, "SpatialFrequencyResponse")
            .Add(&H920D, "Noise")
            .Add(&H920E, "FocalPlaneXResolution")
            .Add(&H920F, "FocalPlaneYResolution")
            .Add(&H9210, "FocalPlaneResolutionUnit")
            .Add(&H9211, "ImageNumber")
            .Add(&H9212, "SecurityClassification")
            .Add(&H9213, "ImageHistory")
            .Add(&H9214, "SubjectArea")
            .Add(&H9215, "ExposureIndex")
            .Add(&H9216, "TIFF-EPStandardID")
            .Add(&H9217, "SensingMethod")
            .Add(&H923A, "CIP3DataFile")
            .Add(&H923B, "CIP3Sheet")
            .Add(&H923C, "CIP3Side")
            .Add(&H923F, "StoNits")
            .Add(&H927C, "MakerNoteCanon")
            .Add(&H9286, "UserComment")
            .Add(&H9290, "SubSecTime")
            .Add(&H9291, "SubSecTimeOriginal")
            .Add(&H9292, "SubSecTimeDigitized")
            .Add(&H932F, "MSDocumentText")
            .Add(&H9330, "MSPropertySetStorage")
            .Add(&H9331, "MSDocumentTextPosition")
            .Add(&H935C, "ImageSourceData")
            .Add(&H9C9B, "XPTitle")
            .Add(&H9C9C, "XPComment")
            .Add(&H9C9D, "XPAuthor")
            .Add(&H9C9E, "XPKeywords")
            .Add(&H9C9F, "XPSubject")
            .Add(&HA000, "FlashpixVersion")
            .Add(&HA001, "ColorSpace")
            .Add(&HA002, "ExifImageWidth")
            .Add(&HA003, "ExifImageHeight")
            .Add(&HA004, "RelatedSoundFile")
            .Add(&HA005, "InteropOffset")
            ' From here through &HA217 the names repeat those at &H920B through &H9217, so both
            ' ranges decode the same way, for example SensingMethod at &H9217 and at &HA217.
            .Add(&HA20B, "FlashEnergy")
            .Add(&HA20C, "SpatialFrequencyResponse")
            .Add(&HA20D, "Noise")
            .Add(&HA20E, "FocalPlaneXResolution")
            .Add(&HA20F, "FocalPlaneYResolution")
            .Add(&HA210, "FocalPlaneResolutionUnit")
            .Add(&HA211, "ImageNumber")
            .Add(&HA212, "SecurityClassification")
            .Add(&HA213, "ImageHistory")
            .Add(&HA214, "SubjectLocation")
            .Add(&HA215, "ExposureIndex")
            .Add(&HA216, "TIFF-EPStandardID")
            .Add(&HA217, "SensingMethod")
            .Add(&HA300, "FileSource")
            .Add(&HA301, "SceneType")
            .Add(&HA302, "CFAPattern")
            .Add(&HA401, "CustomRendered")
            .Add(&HA402, "ExposureMode")
            .Add(&HA403, "WhiteBalance")
            .Add(&HA404, "DigitalZoomRatio")
            .Add(&HA405, "FocalLengthIn35mmFormat")
            .Add(&HA406, "SceneCaptureType")
            .Add(&HA407, "GainControl")
            .Add(&HA408, "Contrast")
            .Add(&HA409, "Saturation")
            .Add(&HA40A, "Sharpness")
            .Add(&HA40B, "DeviceSettingDescription")
            .Add(&HA40C, "SubjectDistanceRange")
            .Add(&HA420, "ImageUniqueID")
            .Add(&HA430, "OwnerName")
            .Add(&HA431, "SerialNumber")
            .Add(&HA432, "LensInfo")
            .Add(&HA433, "LensMake")
            .Add(&HA434, "LensModel")
            .Add(&HA435, "LensSerialNumber")
            .Add(&HA480, "GDALMetadata")
            .Add(&HA481, "GDALNoData")
            .Add(&HA500, "Gamma")
            .Add(&HAFC0, "ExpandSoftware")
            .Add(&HAFC1, "ExpandLens")
            .Add(&HAFC2, "ExpandFilm")
            .Add(&HAFC3, "ExpandFilterLens")
            .Add(&HAFC4, "ExpandScanner")
            .Add(&HAFC5, "ExpandFlashLamp")
            .Add(&HBC01, "PixelFormat")
            .Add(&HBC02, "Transformation")
            .Add(&HBC03, "Uncompressed")
            .Add(&HBC04, "ImageType")
            .Add(&HBC80, "ImageWidth")
            .Add(&HBC81, "ImageHeight")
            .Add(&HBC82, "WidthResolution")
            .Add(&HBC83, "HeightResolution")
            .Add(&HBCC0, "ImageOffset")
            .Add(&HBCC1, "ImageByteCount")
            .Add(&HBCC2, "AlphaOffset")
            .Add(&HBCC3, "AlphaByteCount")
            .Add(&HBCC4, "ImageDataDiscard")
            .Add(&HBCC5, "AlphaDataDiscard")
            .Add(&HC427, "OceScanjobDesc")
            .Add(&HC428, "OceApplicationSelector")
            .Add(&HC429, "OceIDNumber")
            .Add(&HC42A, "OceImageLogic")
            .Add(&HC44F, "Annotations")
            .Add(&HC4A5, "PrintIM")
            .Add(&HC580, "USPTOOriginalContentType")
            .Add(&HC612, "DNGVersion")
            .Add(&HC613, "DNGBackwardVersion")
            .Add(&HC614, "UniqueCameraModel")
            .Add(&HC615, "LocalizedCameraModel")
            .Add(&HC616, "CFAPlaneColor")
            .Add(&HC617, "CFALayout")
            .Add(&HC618, "LinearizationTable")
            .Add(&HC619, "BlackLevelRepeatDim")
            .Add(&HC61A, "BlackLevel")
            .Add(&HC61B, "BlackLevelDeltaH")
            .Add(&HC61C, "BlackLevelDeltaV")
            .Add(&HC61D, "WhiteLevel")
            .Add(&HC61E, "DefaultScale")
            .Add(&HC61F, "DefaultCropOrigin")
            .Add(&HC620, "DefaultCropSize")
            .Add(&HC621, "ColorMatrix1")
            .Add(&HC622, "ColorMatrix2")
            .Add(&HC623, "CameraCalibration1")
            .Add(&HC624, "CameraCalibration2")
            .Add(&HC625, "ReductionMatrix1")
            .Add(&HC626, "ReductionMatrix2")
            .Add(&HC627, "AnalogBalance")
            .Add(&HC628, "AsShotNeutral")
            .Add(&HC629, "AsShotWhiteXY")
            .Add(&HC62A, "BaselineExposure")
            .Add(&HC62B, "BaselineNoise")
            .Add(&HC62C, "BaselineSharpness")
            .Add(&HC62D, "BayerGreenSplit")
            .Add(&HC62E, "LinearResponseLimit")
            .Add(&HC62F, "CameraSerialNumber")
            .Add(&HC630, "DNGLensInfo")
            .Add(&HC631, "ChromaBlurRadius")
            .Add(&HC632, "AntiAliasStrength")
            .Add(&HC633, "ShadowScale")
            .Add(&HC634, "SR2Private")
            .Add(&HC635, "MakerNoteSafety")
            .Add(&HC640, "RawImageSegmentation")
            .Add(&HC65A, "CalibrationIlluminant1")
            .Add(&HC65B, "CalibrationIlluminant2")
            .Add(&HC65C, "BestQualityScale")
            .Add(&HC65D, "RawDataUniqueID")
            .Add(&HC660, "AliasLayerMetadata")
            .Add(&HC68B, "OriginalRawFileName")
            .Add(&HC68C, "OriginalRawFileData")
            .Add(&HC68D, "ActiveArea")
            .Add(&HC68E, "MaskedAreas")
            .Add(&HC68F, "AsShotICCProfile")
            .Add(&HC690, "AsShotPreProfileMatrix")
            .Add(&HC691, "CurrentICCProfile")
            .Add(&HC692, "CurrentPreProfileMatrix")
            .Add(&HC6BF, "ColorimetricReference")
            .Add(&HC6D2, "PanasonicTitle")
            .Add(&HC6D3, "PanasonicTitle2")
            .Add(&HC6F3, "CameraCalibrationSig")
            .Add(&HC6F4, "ProfileCalibrationSig")
            .Add(&HC6F5, "ProfileIFD")
            .Add(&HC6F6, "AsShotProfileName")
            .Add(&HC6F7, "NoiseReductionApplied")
            .Add(&HC6F8, "ProfileName")
            .Add(&HC6F9, "ProfileHueSatMapDims")
            .Add(&HC6FA, "ProfileHueSatMapData1")
            .Add(&HC6FB, "ProfileHueSatMapData2")
            .Add(&HC6FC, "ProfileToneCurve")
            .Add(&HC6FD, "ProfileEmbedPolicy")
            .Add(&HC6FE, "ProfileCopyright")
            .Add(&HC714, "ForwardMatrix1")
            .Add(&HC715, "ForwardMatrix2")
            .Add(&HC716, "PreviewApplicationName")
            .Add(&HC717, "PreviewApplicationVersion")
            .Add(&HC718, "PreviewSettingsName")
            .Add(&HC719, "PreviewSettingsDigest")
            .Add(&HC71A, "PreviewColorSpace")
            ' &HC71B is 50971, the last id on GetEXIFValue's date list.
            .Add(&HC71B, "PreviewDateTime")
            .Add(&HC71C, "RawImageDigest")
            .Add(&HC71D, "OriginalRawFileDigest")
            .Add(&HC71E, "SubTileBlockSize")
            .Add(&HC71F, "RowInterleaveFactor")
            .Add(&HC725, "ProfileLookTableDims")
            .Add(&HC726, "ProfileLookTableData")
            .Add(&HC740, "OpcodeList1")
            .Add(&HC741, "OpcodeList2")
            .Add(&HC74E, "OpcodeList3")
            .Add(&HC761, "NoiseProfile")
            .Add(&HEA1C, "Padding")
            .Add(&HEA1D, "OffsetSchema")
            ' OwnerName and SerialNumber repeat the names already used at &HA430 and &HA431.
            .Add(&HFDE8, "OwnerName")
            .Add(&HFDE9, "SerialNumber")
            .Add(&HFDEA, "Lens")
            .Add(&HFE00, "KDC_IFD")
            .Add(&HFE4C, "RawFile")
            .Add(&HFE4D, "Converter")
            ' WhiteBalance, Contrast, Saturation and Sharpness here reuse names from the &HA403 to
            ' &HA40A range, so GetExifValueFromCode applies the same tables to these ids as well.
            .Add(&HFE4E, "WhiteBalance")
            .Add(&HFE51, "Exposure")
            .Add(&HFE52, "Shadows")
            .Add(&HFE53, "Brightness")
            .Add(&HFE54, "Contrast")
            .Add(&HFE55, "Saturation")
            .Add(&HFE56, "Sharpness")
            .Add(&HFE57, "Smoothness")
            .Add(&HFE58, "MoireFilter")
        End With
    End Sub

    ''' <summary>
    ''' Reads one EXIF tag from frame 0 of a .jpg or .jpeg file and returns it as text; any other
    ''' extension, an absent tag or any failure gives an empty string. ExifTagID is a string that
    ''' gets compared with numbers, so a non-numeric id throws and ends in the outer Catch. The
    ''' value's type picks the formatting: 64-bit integers go through FormatTagRational, arrays are
    ''' joined with spaces, five date ids are reformatted when DateFormat is given, and everything
    ''' else goes through ToString.
    ''' </summary>
    Public Function GetEXIFValue(ByVal ExifTagID As String, ImageName As String, Optional ByVal DateFormat As String = "") As String
        'ExifTagID: IFD 1 tag id (check  MSDN->WindowsSDK->tags->exif tag Property ID)
        Try
            ' Trim and ToLower make the match case-insensitive, so "photo.JPG" takes the JPEG
            ' branch.
            Dim ImageExtension As String = Path.GetExtension(ImageName).Trim.ToLower
            Select Case ImageExtension
                Case ".jpg", ".jpeg"

                    ' Opened read-only with FileShare.Read, so other readers are not blocked; the
                    ' Using block disposes the stream on every Return inside it.
                    Using ImageFile As New FileStream(ImageName, FileMode.Open, FileAccess.Read, FileShare.Read)
                        ' With BitmapCacheOption.None the decoder reads from the open stream on
                        ' demand, so every metadata read below has to stay inside the Using block.
                        Dim ImageDecode As BitmapDecoder = BitmapDecoder.Create(ImageFile, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.None)

                        ' Metadata comes from frame 0 only; if the decoder yields no frame,
                        ' Frames(0) throws and the outer Catch returns an empty string.
                        Dim ImageFrame As BitmapFrame = CType(ImageDecode.Frames(0).Clone, BitmapFrame)
                        ' Metadata may be Nothing; the GetQuery call below then throws and the
                        ' inner Catch returns an empty string.
                        Dim ExifData As BitmapMetadata = CType(ImageFrame.Metadata, BitmapMetadata)

                        Dim ifd As String
                        ' Ids below 1000, such as 306, are queried at the exif level of the APP1
                        ' IFD, and larger ids, such as 33434, one level deeper under exif/subifd.
                        ' The string id is converted to a number for this comparison.
                        If ExifTagID < 1000 Then
                            ifd = "/app1/ifd/exif:{uint=" & ExifTagID & "}"
                        Else
                            ifd = "/app1/ifd/exif/subifd:{uint=" & ExifTagID & "}"
                        End If
                        Try
                            ' GetQuery returns Nothing for an absent tag; Nothing fails every type
                            ' test below and reaches a ToString call that throws, so an absent tag
                            ' also ends as an empty string through a Catch.
                            Dim ExifValue As Object = ExifData.GetQuery(ifd)
                            ' A ULong is split into its eight bytes for FormatTagRational;
                            ' FRACTION is used only for ids 33434 and 37377, and every other id
                            ' gets the decimal form.
                            If TypeOf (ExifValue) Is ULong Then

                                If ExifTagID = 33434 Or ExifTagID = 37377 Then 'exposure time in sec or shutterspeed: should be a fraction
                                    Return FormatTagRational(BitConverter.GetBytes(Convert.ToUInt64(ExifValue)), FormatInstr.FRACTION) 'EXIF Store exposure time as a fraction in two elements of ULONG
                                Else
                                    Return FormatTagRational(BitConverter.GetBytes(Convert.ToUInt64(ExifValue)), FormatInstr.NO_OP)
                                End If

                            ElseIf TypeOf (ExifValue) Is Long Then
                                ' A Long takes the same route after conversion to UInt64; a
                                ' negative Long makes Convert.ToUInt64 throw, and the inner Catch
                                ' then returns an empty string.
                                If ExifTagID = 33434 Or ExifTagID = 37377 Then 'exposure time in sec or shutterspeed: should be a fraction
                                    Return FormatTagRational(BitConverter.GetBytes(Convert.ToUInt64(ExifValue)), FormatInstr.FRACTION) 'EXIF Store exposure time as a fraction in two elements of ULONG
                                Else
                                    Return FormatTagRational(BitConverter.GetBytes(Convert.ToUInt64(ExifValue)), FormatInstr.NO_OP)
                                End If
                            ElseIf IsArray(ExifValue) Then
                                ' Each element is followed by one space, so an array of 1 and 2
                                ' gives "1 2 " with a trailing space, and an empty array gives an
                                ' empty string.
                                Dim ExifValueArray As Array = CType(ExifValue, Array)
                                Dim strValue As String = ""
                                For Each item In ExifValueArray
                                    strValue = strValue + item.ToString + " "
                                Next
                                Return strValue
                            Else
                                ' These are the date ids 306, 33450, 36867, 36868 and 50971 from
                                ' ExifTags (&H132, &H82AA, &H9003, &H9004 and &HC71B). Their text
                                ' is reformatted only when DateFormat is not blank; otherwise it
                                ' is returned as stored.
                                If ExifTagID = 306 Or ExifTagID = 33450 Or ExifTagID = 36867 Or ExifTagID = 36868 Or ExifTagID = 50971 Then
                                    Dim strOut As String = ""
                                    Try
                                        If Not String.IsNullOrEmpty(ExifValue.ToString.Trim) Then
                                            If Not String.IsNullOrEmpty(DateFormat.Trim) Then
                                                ' Splitting on colons and spaces turns text shaped
                                                ' year:month:day hour:minute:second into exactly six
                                                ' parts; any other number of parts leaves strOut
                                                ' empty.
                                                Dim parts() As String = ExifValue.ToString.Split(New Char() {":"c, " "c})
                                                If parts.Length = 6 Then
                                                    ' A part that is not numeric stays 0; a zero year,
                                                    ' month or day skips the formatting below, and the
                                                    ' result is then an empty string.
                                                    Dim year As Integer = 0
                                                    If IsNumeric(parts(0)) Then year = CType(parts(0), Integer)
                                                    Dim month As Integer = 0
                                                    If IsNumeric(parts(1)) Then month = CType(parts(1), Integer)
                                                    Dim day As Integer = 0
                                                    If IsNumeric(parts(2)) Then day = CType(parts(2), Integer)
                                                    Dim hour As Integer = 0
                                                    If IsNumeric(parts(3)) Then hour = CType(parts(3), Integer)
                                                    Dim minute As Integer = 0
                                                    If IsNumeric(parts(4)) Then minute = CType(parts(4), Integer)
                                                    Dim sec As Integer = 0
                                                    If IsNumeric(parts(5)) Then sec = CType(parts(5), Integer)
                                                    ' The trimmed format goes through
                                                    ' Main.GetDateFormatFromMacro before it reaches
                                                    ' Date.ToString.
                                                    DateFormat = Main.GetDateFormatFromMacro(DateFormat.Trim)
                                                    If year > 0 And month > 0 And day > 0 Then
                                                        ' An out-of-range part, such as month 13 or hour 25,
                                                        ' makes the Date constructor throw, and the Catch
                                                        ' below leaves strOut empty.
                                                        Dim dateTaken As New Date(year, month, day, hour, minute, sec)
                                                        ' Month and day names in the output follow the
                                                        ' culture named by LangCulture; a name
                                                        ' GetCultureInfo rejects, or Nothing, throws and the
                                                        ' Catch leaves strOut empty.
                                                        strOut = dateTaken.ToString(DateFormat, System.Globalization.CultureInfo.GetCultureInfo(General.LangCulture).DateTimeFormat)
                                                    End If
                                                End If
                                            Else
                                                strOut = ExifValue.ToString()
                                            End If
                                        End If
                                    Catch ex As Exception
                                    End Try
                                    Return strOut
                                Else
                                    Return ExifValue.ToString()
                                End If
                            End If
                        Catch ex As Exception
                            Return ""
                        End Try
                    End Using
                Case Else
                    Return ""
            End Select
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reads the bytes as consecutive 8-byte pairs of 32-bit unsigned values and joins the
    ''' formatted pairs with single spaces. BitConverter reads in machine byte order, so for bytes
    ''' from BitConverter.GetBytes of a UInt64 on a little-endian machine the low 32 bits land in
    ''' uiDenominator and the high 32 bits in uiNumerator. GetEXIFValue always passes 8 bytes, so
    ''' the loop runs once there. Any exception, such as a byte count that is not a multiple of 8,
    ''' returns an empty string, and an empty array also returns an empty string.
    ''' </summary>
    Private Function FormatTagRational(ByVal Fraction As Byte(), formatMode As FormatInstr) As String
        Dim Outvalue As String = ""
        Try
            Dim idx As Integer = 0
            While idx < Fraction.Length
                Dim uiDenominator As UInt32 = BitConverter.ToUInt32(Fraction, idx)
                Dim uiNumerator As UInt32 = BitConverter.ToUInt32(Fraction, idx + 4)
                If formatMode = FormatInstr.FRACTION Then
                    ' FRACTION mode hands the pair to UFraction in the same order and appends its
                    ' text.
                    Dim Ufrac As New UFraction(uiDenominator, uiNumerator)
                    Outvalue = Outvalue + Ufrac.ToString
                Else
                    ' A zero second value yields 0 instead of a division result, whatever the
                    ' first value holds.
                    Dim ratio As Double
                    If uiNumerator = 0 Then '0 / 0 happens also
                        ratio = 0
                    Else
                        ' VB's / operator produces a Double; for example a first value of 28 and a
                        ' second value of 10 give 2.8.
                        ratio = uiDenominator / uiNumerator
                    End If
                    ' The format always shows at least one and at most five decimals: 5 becomes
                    ' "5.0", 2.8 stays "2.8" and one third becomes "0.33333"; the decimal
                    ' separator follows the current culture.
                    Outvalue = Outvalue + ratio.ToString("0.0####")
                End If
                idx += 8
                ' A space goes only between pairs, never after the last one.
                If idx < Fraction.Length Then
                    Outvalue = Outvalue + " "
                End If
            End While
            Return Outvalue
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reads one IPTC field, named by its text tag, from frame 0 of a .jpg or .jpeg file; other
    ''' extensions and an absent field give an empty string. Unlike GetEXIFValue it has no Try, so a
    ''' missing file, an undecodable image or absent metadata raises an exception to the caller.
    ''' Arrays are joined with spaces, six date fields are reformatted when DateFormat is not blank,
    ''' and everything else is returned through ToString.
    ''' </summary>
    Public Function GetIPTCValue(ByVal IPTCTag As String, ByVal ImageName As String, ByVal DateFormat As String) As String
        Dim IPTCOut As String = ""
        Dim ImageExtension As String = Path.GetExtension(ImageName).Trim.ToLower
        Select Case ImageExtension
            ' The empty Case lets JPEG extensions fall through to the reading code after the
            ' Select.
            Case ".jpg", ".jpeg"
            Case Else
                Return ""
        End Select
        Using ImageFile As New FileStream(ImageName, FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim ImageDecode As BitmapDecoder = BitmapDecoder.Create(ImageFile, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.None)
            Dim ImageFrame As BitmapFrame = CType(ImageDecode.Frames(0).Clone, BitmapFrame)
            Dim ImageMetadata As BitmapMetadata = CType(ImageFrame.Metadata, BitmapMetadata)
            ' The tag name is placed in the final {str=...} segment of the query path; GetQuery
            ' returns Nothing when that field is absent.
            Dim Result As Object = ImageMetadata.GetQuery("/app13/{ushort=0}/{ulonglong=61857348781060}/iptc/{str=" & IPTCTag & "}")
            If Result Is Nothing Then
                Return ""
            End If
            ' Spaces are removed only for the date check, so "Date Created" and "DateCreated" both
            ' count as date tags, while the query above used the name exactly as given.
            Dim cleanTag As String = IPTCTag.Replace(" ", "")
            If IsArray(Result) Then
                Dim resultAR As Array = CType(Result, Array)
                For Each item In resultAR
                    ' Same joining as in GetEXIFValue: each element followed by one space, leaving
                    ' a trailing space.
                    IPTCOut = IPTCOut + item.ToString + " "
                Next
            ElseIf cleanTag = "DateSent" Or cleanTag = "ReleaseDate" Or cleanTag = "ExpirationDate" Or cleanTag = "ReferenceDate" Or cleanTag = "DateCreated" Or cleanTag = "DigitalCreationDate" Then
                ' Starts as the stored text so that a blank DateFormat, a value that is not 8
                ' characters long or a failed parse all return it unchanged.
                Dim DateText As String = Result.ToString
                If Not String.IsNullOrEmpty(DateFormat.Trim) Then
                    ' An 8-character value is read as four year digits, two month digits and two
                    ' day digits and rebuilt with hyphens for DateTime.TryParse, so digits
                    ' yyyymmdd become yyyy-mm-dd.
                    If Result.ToString.Length = 8 Then
                        Dim _Year As String = Result.ToString.Substring(0, 4)
                        Dim _Month As String = Result.ToString.Substring(4, 2)
                        Dim _Day As String = Result.ToString.Substring(6, 2)
                        DateFormat = Main.GetDateFormatFromMacro(DateFormat.Trim) '%d-%m-%Y
                        Dim dateTaken As DateTime
                        ' TryParse uses the current culture and does not throw; when it fails,
                        ' DateText keeps the stored text.
                        If DateTime.TryParse(_Year + "-" + _Month + "-" + _Day, dateTaken) Then
                            ' Formatting uses the culture named by LangCulture; an unknown name or
                            ' Nothing makes GetCultureInfo throw out of this method.
                            DateText = dateTaken.ToString(DateFormat, System.Globalization.CultureInfo.GetCultureInfo(General.LangCulture).DateTimeFormat)
                        End If
                    End If
                End If
                IPTCOut = DateText
            Else
                IPTCOut = Result.ToString
            End If
            Return IPTCOut
        End Using
    End Function

    ''' <summary>
    ''' GetEXIFValue with a coded value put into words by GetExifValueFromCode, as the tag list shows
    ''' it and a watermark prints it. A value that can't be decoded stays as GetEXIFValue gives it.
    ''' </summary>
    Public Function GetDecodedEXIFValue(ByVal ExifTagID As String, ByVal ImageName As String, Optional ByVal DateFormat As String = "") As String
        ' Read with the same date handling as GetEXIFValue; date tags have no case in
        ' GetExifValueFromCode, so a formatted date comes back from it unchanged.
        Dim Value As String = GetEXIFValue(ExifTagID, ImageName, DateFormat)
        Try
            ' CInt throws for a non-numeric id, and GetExifValueFromCode throws for an id missing
            ' from ExifTags or a code that cannot become an Integer, such as a space-joined array;
            ' each of these falls back to the undecoded Value.
            Return GetExifValueFromCode(CInt(ExifTagID), Value)
        Catch ex As Exception
            Return Value
        End Try
    End Function

    ''' <summary>
    ''' Turns a raw EXIF value into words by looking up the id's name in ExifTags and matching the
    ''' value against a table for that name. Blank input returns an empty string before the lookup.
    ''' A name with no case, or a code missing from a table that has no Case Else, returns the input
    ''' unchanged, while tables with a Case Else return a fixed word such as "reserved" instead. The
    ''' lookup and the Integer conversions throw on an unknown id or a non-numeric code, so callers
    ''' must handle exceptions.
    ''' </summary>
    Public Function GetExifValueFromCode(ByVal ExifTagID As Integer, ByVal ExifCode As String) As String
        Dim deCodedValue As String = ExifCode
        If ExifCode.Trim = "" Then
            Return ""
        End If

        ' Item throws KeyNotFoundException for an id that ExifTags does not hold, and it fails
        ' outright if InitializeExifTags has not run.
        Dim ExifTagName As String = ExifTags.Item(ExifTagID)
        Select Case ExifTagName
            Case "LightSource"
                ' Implicit String-to-Integer conversion; a non-numeric code throws here and leaves
                ' the method.
                Dim LightsourceCode As Integer = ExifCode
                ' Codes that are not listed, such as 4, become "reserved".
                Select Case LightsourceCode
                    Case 0
                        deCodedValue = "unknown"
                    Case 1
                        deCodedValue = "Daylight"
                    Case 2
                        deCodedValue = "Fluorescent"
                    Case 3
                        deCodedValue = "Tungsten"
                    Case 17
                        deCodedValue = "Standard light A"
                    Case 18
                        deCodedValue = "Standard light B"
                    Case 19
                        deCodedValue = "Standard light C"

                    Case 20
                        deCodedValue = "D55"
                    Case 21
                        deCodedValue = "D65"
                    Case 22
                        deCodedValue = "D75"
                    Case 255
                        deCodedValue = "other"
                    Case Else
                        deCodedValue = "reserved"
                End Select
            Case "MeteringMode"
                Dim MeteringModeCode As Integer = ExifCode
                Select Case MeteringModeCode
                    Case 0
                        deCodedValue = "unknown"
                    Case 1
                        deCodedValue = "Average"
                    Case 2
                        deCodedValue = "CenterWeightedAverage"
                    Case 3
                        deCodedValue = "Spot"
                    Case 4
                        deCodedValue = "MultiSpot"
                    Case 5
                        deCodedValue = "Pattern"
                    Case 6
                        deCodedValue = "Partial"
                    Case 255
                        deCodedValue = "Other"
                    Case Else
                        deCodedValue = "reserved"
                End Select
            ' Matched against BooleanFlashMode members; any other code becomes "reserved".
            Case "Flash"
                Select Case CType(ExifCode, Integer)
                    Case BooleanFlashMode.noFire
                        deCodedValue = "Flash did not fire"
                    Case BooleanFlashMode.Fired
                        deCodedValue = "Flash fired"
                    Case BooleanFlashMode.StrobeRetureNotDetected
                        deCodedValue = "Strobe return light not detected"
                    Case BooleanFlashMode.StrobeRetureDetected
                        deCodedValue = "Strobe return light detected"
                    Case BooleanFlashMode.ComulsaryFlashFired
                        deCodedValue = "Flash fired, compulsory flash mode"
                    Case BooleanFlashMode.ComulsaryFlashFiredStrobeReturnNotDetected
                        deCodedValue = "Flash fired, compulsory flash mode, return light not detected"
                    Case BooleanFlashMode.ComulsaryFlashFiredStrobeReturnDetected
                        deCodedValue = "Flash fired, compulsory flash mode, return light detected"
                    Case BooleanFlashMode.ComulsaryFlashNoFire
                        deCodedValue = "Flash did not fire, compulsory flash mode"
                    Case Else
                        deCodedValue = "reserved"
                End Select
            Case "ExposureProgram"
                Dim ExposureProgramCode As Integer = ExifCode
                Select Case ExposureProgramCode
                    Case 0
                        deCodedValue = "Not defined"
                    Case 1
                        deCodedValue = "Manual"
                    Case 2
                        deCodedValue = "Normal program"
                    Case 3
                        deCodedValue = "Aperture priority"
                    Case 4
                        deCodedValue = "Shutter priority"
                    Case 5
                        deCodedValue = "Creative program (biased toward depth of field)"
                    Case 6
                        deCodedValue = "Action program (biased toward fast shutter speed)"
                    Case 7
                        deCodedValue = "Portrait mode (for closeup photos with the background out of focus)"
                    Case 8
                        deCodedValue = "Landscape mode (for landscape photos with the background in focus)"
                    Case Else
                        deCodedValue = "reserved"
                End Select
            Case "SensingMethod"
                Dim SensingMethodCode As Integer = ExifCode
                Select Case SensingMethodCode
                    Case 1
                        deCodedValue = "Not defined"
                    Case 2
                        deCodedValue = "One-chip color area sensor"
                    Case 3
                        deCodedValue = "Two-chip color area sensor"
                    Case 4
                        deCodedValue = "Three-chip color area sensor"
                    Case 5
                        deCodedValue = "Color sequential area sensor"
                    Case 7
                        deCodedValue = "Trilinear sensor"
                    Case 8
                        deCodedValue = "Color sequential linear sensor"
                    Case Else
                        deCodedValue = " reserved"
                End Select
            ' Only 1 counts as directly photographed; every other code, including 0, gives the
            ' negative text.
            Case "SceneType"
                Dim SceneTypeCode As Integer = ExifCode
                Select Case SceneTypeCode
                    Case 1
                        deCodedValue = "A directly photographed image"
                    Case Else
                        deCodedValue = "Not a directly photographed image"
                End Select
            ' No Case Else here, so an unlisted code such as 4 is returned as the input text "4".
            Case "SceneCaptureType"
                Dim SceneTypeCode As Integer = ExifCode
                Select Case SceneTypeCode
                    Case 0
                        deCodedValue = "Standard"
                    Case 1
                        deCodedValue = "Landscape"
                    Case 2
                        deCodedValue = "Portrait"
                    Case 3
                        deCodedValue = "Night scene"
                End Select
            Case "CFAPattern"
                Dim CFAPatternCode As Integer = ExifCode
                Select Case CFAPatternCode
                    Case 0
                        deCodedValue = "Red"
                    Case 1
                        deCodedValue = "Green"
                    Case 2
                        deCodedValue = "Blue"
                    Case 3
                        deCodedValue = "Cyan"
                    Case 4
                        deCodedValue = "Magenta"
                    Case 5
                        deCodedValue = "Yellow"
                    Case 6
                        deCodedValue = "White"
                End Select
            Case "CustomRendered"
                Dim CustomRenderedCode As Integer = ExifCode
                Select Case CustomRenderedCode
                    Case 0
                        deCodedValue = "Normal process"
                    Case 1
                        deCodedValue = "Custom process"
                End Select
            Case "ExposureMode"
                Dim ExposureModeCode As Integer = ExifCode
                Select Case ExposureModeCode
                    Case 0
                        deCodedValue = "Auto exposure"
                    Case 1
                        deCodedValue = "Manual exposure"
                    Case 2
                        deCodedValue = "Auto bracket"
                End Select
            Case "WhiteBalance"
                Dim WhiteBalanceCode As Integer = ExifCode
                Select Case WhiteBalanceCode
                    Case 0
                        deCodedValue = "Auto white balance"
                    Case 1
                        deCodedValue = "Manual white balance"
                End Select
            Case "GainControl"
                Dim GainModeCode As Integer = ExifCode
                Select Case GainModeCode
                    Case 0
                        deCodedValue = "None"
                    Case 1
                        deCodedValue = "Low gain up"
                    Case 2
                        deCodedValue = "High gain up"
                    Case 3
                        deCodedValue = "Low gain down"
                    Case 4
                        deCodedValue = "High gain down"
                End Select
            ' Contrast and Sharpness share one table, so code 1 reads "Soft" for both.
            Case "Contrast", "Sharpness"
                Dim ContrastCode As Integer = ExifCode
                Select Case ContrastCode
                    Case 0
                        deCodedValue = "Normal"
                    Case 1
                        deCodedValue = "Soft"
                    Case 2
                        deCodedValue = "Hard"
                End Select
            Case "Saturation"
                Dim SaturationCode As Integer = ExifCode
                Select Case SaturationCode
                    Case 0
                        deCodedValue = "Normal"
                    Case 1
                        deCodedValue = "Low saturation"
                    Case 2
                        deCodedValue = "High saturation"
                End Select
            Case "SubjectDistanceRange"
                Dim SubjectDistanceCode As Integer = CType(ExifCode, Integer)
                Select Case SubjectDistanceCode
                    Case 0
                        deCodedValue = "Unknown"
                    Case 1
                        deCodedValue = "Macro"
                    Case 2
                        deCodedValue = "Close view"
                    Case 3
                        deCodedValue = "Distant view"
                End Select
            Case "OldSubfileType"
                Select Case CType(ExifCode, Integer)
                    Case 1
                        deCodedValue = "Full-resolution image data"
                    Case 2
                        deCodedValue = "Reduced-resolution image data"
                    Case 3
                        deCodedValue = "A single page of a multi-page image"
                End Select
            Case "Thresholding"
                'it states : CCITT Group 3 or 4 or compression -> 2 is not used at all!
                Select Case CType(ExifCode, Integer)
                    Case 1
                        deCodedValue = "No dithering or halftoning has been applied to the image data."
                    Case 2
                        deCodedValue = "An ordered dither or halftone technique has been applied to the image data."
                    Case 3
                        deCodedValue = "A randomized process such as error diffusion has been applied to the image data."
                End Select
            ' Codes outside 1 to 8 have no case and return the input unchanged.
            Case "Orientation"
                Select Case CType(ExifCode, Integer)
                    Case 1
                        deCodedValue = "Top Left"
                    Case 2
                        deCodedValue = "Top RIght"
                    Case 3
                        deCodedValue = "Bottom Right"
                    Case 4
                        deCodedValue = "Bottom Left"
                    Case 5
                        deCodedValue = "Left Top"
                    Case 6
                        deCodedValue = "Right Top"
                    Case 7
                        deCodedValue = "Right Bottom"
                    Case 8
                        deCodedValue = "Left Bottom"
                End Select
            Case "PlanarConfiguration"
                Select Case CType(ExifCode, Integer)
                    Case 1
                        deCodedValue = "Chunky format"
                    Case 2
                        deCodedValue = "Planar format"
                End Select
            Case "ResolutionUnit"
                Select Case CType(ExifCode, Integer)
                    Case 1
                        deCodedValue = "No-Unit"
                    Case 2
                        deCodedValue = "Inch"
                    Case 3
                        deCodedValue = "Centimeter"
                End Select
            Case "Predictor"
                Select Case CType(ExifCode, Integer)
                    Case 1
                        deCodedValue = "None"
                    Case 2
                        deCodedValue = "Horizontal differencing"
                End Select
            Case "CleanFaxData"
                Select Case CType(ExifCode, Integer)
                    Case 0
                        deCodedValue = "Clean"
                    Case 1
                        deCodedValue = "Regenerated"
                    Case 2
                        deCodedValue = "Unclean"
                End Select
            Case "InkSet"
                Select Case CType(ExifCode, Integer)
                    Case 1
                        deCodedValue = "CMYK"
                    Case 2
                        deCodedValue = "Not CMYK"
                End Select
            Case "ExtraSamples"
                Select Case CType(ExifCode, Integer)
                    Case 0
                        deCodedValue = "Unspecified data"
                    Case 1
                        deCodedValue = "Associated alpha data"
                    Case 2
                        deCodedValue = "Unassociated alpha data"
                End Select
            Case "SampleFormat"
                Select Case CType(ExifCode, Integer)
                    Case 1
                        deCodedValue = "Unsigned"
                    Case 2
                        deCodedValue = "Signed"
                    Case 3
                        deCodedValue = "Float"
                    Case 4
                        deCodedValue = "Undefined"
                    Case 5
                        deCodedValue = "Complex int"
                    Case 6
                        deCodedValue = "Complex float"
                End Select
            Case "Indexed"
                Select Case CType(ExifCode, Integer)
                    Case 0
                        deCodedValue = "Not Indexed"
                    Case 1
                        deCodedValue = "Indexed"
                End Select
            Case "OPIProxy"
                Select Case CType(ExifCode, Integer)
                    Case 0
                        deCodedValue = "Higher resolution image does not exist"
                    Case 1
                        deCodedValue = "Higher resolution image exists"
                End Select
            Case "ProfileType"
                Select Case CType(ExifCode, Integer)
                    Case 0
                        deCodedValue = "Unspecified"
                    Case 1
                        deCodedValue = "Group 3 fax"
                End Select
            Case "FaxProfile"
                Select Case CType(ExifCode, Integer)
                    Case 0
                        deCodedValue = "Unknown"
                    Case 1
                        deCodedValue = "Minimal Black & White lossless, Profile S"
                    Case 2
                        deCodedValue = "Extended Black & White lossless, Profile F"
                    Case 3
                        deCodedValue = "Lossless JBIG Black & White, Profile J"
                    Case 4
                        deCodedValue = "Lossy Color and Grayscale, Profile C"
                    Case 5
                        deCodedValue = "Lossless Color and Grayscale, Profile L"
                    Case 6
                        deCodedValue = "Mixed Raster Content, Profile M"
                    Case 7
                        deCodedValue = "Profile T"
                    Case 255
                        deCodedValue = "Multi Profiles"
                End Select
            Case "CodingMethods"
                Select Case CType(ExifCode, Integer)
                    Case 0
                        deCodedValue = "Unspecified compression"
                    Case 1
                        deCodedValue = "Modified Huffman"
                    Case 2
                        deCodedValue = "Modified Read"
                    Case 3
                        deCodedValue = "Modified MR"
                    Case 4
                        deCodedValue = "JBIG"
                    Case 5
                        deCodedValue = "Baseline JPEG"
                    Case 6
                        deCodedValue = "JBIG color"
                End Select
            Case "JPEGProc"
                Select Case CType(ExifCode, Integer)
                    Case 1
                        deCodedValue = "Baseline Sequential Process"
                    Case 14
                        deCodedValue = "Lossless Process with Huffman coding"
                End Select
            Case "YCbCrPositioning"
                Select Case CType(ExifCode, Integer)
                    Case 1
                        deCodedValue = "Centered"
                    Case 2
                        deCodedValue = "Co-sited"
                End Select
            Case "MDFileTag"
                Select Case CType(ExifCode, Integer)
                    Case 2
                        deCodedValue = "Squary root data format"
                    Case 128
                        deCodedValue = "Linear data format"
                End Select
            Case "RasterPadding"
                Select Case CType(ExifCode, Integer)
                    Case 0
                        deCodedValue = "Byte"
                    Case 1
                        deCodedValue = "Word"
                    Case 2
                        deCodedValue = "Long Word"
                    Case 9
                        deCodedValue = "Sector"
                    Case 10
                        deCodedValue = "Long Sector"
                End Select
            Case "ImageColorIndicator"
                Select Case CType(ExifCode, Integer)
                    Case 0
                        deCodedValue = "Unspecified Image Color"
                    Case 1
                        deCodedValue = "Specified Image Color"
                End Select
            Case "BackgroundColorIndicator"
                Select Case CType(ExifCode, Integer)
                    Case 0
                        deCodedValue = "Unspecified Background Color"
                    Case 1
                        deCodedValue = "Specified Background Color"
                End Select
            Case "HCUsage"
                Select Case CType(ExifCode, Integer)
                    Case 0
                        deCodedValue = "CT"
                    Case 1
                        deCodedValue = "Line Art"
                    Case 2
                        deCodedValue = "Trap"
                End Select
            Case "ExposureProgram"
                Select Case CType(ExifCode, Integer)
                    Case 0
                        deCodedValue = "Not Defined"
                    Case 1
                        deCodedValue = "Manual"
                    Case 2
                        deCodedValue = "Program AE"
                    Case 3
                        deCodedValue = "Aperture-priority AE"
                    Case 4
                        deCodedValue = "Shutter speed priority AE"
                    Case 5
                        deCodedValue = "Creative (Slow speed)"
                    Case 6
                        deCodedValue = "Action (High speed)"
                    Case 7
                        deCodedValue = "Portrait"
                    Case 8
                        deCodedValue = "Landscape"
                    Case 9
                        deCodedValue = "Bulb"
                End Select
            Case "SensitivityType"
                Select Case CType(ExifCode, Integer)
                    Case 0
                        deCodedValue = "Unknown"
                    Case 1
                        deCodedValue = "Standard Output Sensitivity"
                    Case 2
                        deCodedValue = "Recommended Exposure Index"
                    Case 3
                        deCodedValue = "ISO Speed"
                    Case 4
                        deCodedValue = "Standard Output Sensitivity and Recommended Exposure Index"
                    Case 5
                        deCodedValue = "Standard Output Sensitivity and ISO Speed"
                    Case 6
                        deCodedValue = "Recommended Exposure Index and ISO Speed"
                    Case 7
                        deCodedValue = "Standard Output Sensitivity, Recommended Exposure Index and ISO Speed"
                End Select
            Case "FocalPlaneResolutionUnit"
                Select Case CType(ExifCode, Integer)
                    Case 1
                        deCodedValue = "None"
                    Case 2
                        deCodedValue = "Inches"
                    Case 3
                        deCodedValue = "Centimeter"
                    Case 4
                        deCodedValue = "Millimeter"
                    Case 5
                        deCodedValue = "um"
                End Select
            Case "Transformation"
                Select Case CType(ExifCode, Integer)
                    Case 0
                        deCodedValue = "Horizontal"
                    Case 1
                        deCodedValue = "Mirror vertical"
                    Case 2
                        deCodedValue = "Mirror horizontal"
                    Case 3
                        deCodedValue = "Rotate 180"
                    Case 4
                        deCodedValue = "Rotate 90 CW"
                    Case 5
                        deCodedValue = "Mirror horizontal and rotate 90 CW"
                    Case 6
                        deCodedValue = "Mirror horizontal and rotate 270 CW"
                    Case 7
                        deCodedValue = "Rotate 270 CW"
                End Select
            Case "Uncompressed"
                Select Case CType(ExifCode, Integer)
                    Case 0
                        deCodedValue = "No"
                    Case 1
                        deCodedValue = "Yes"
                End Select
            ' Both discard tags share one table, so code 1 reads "Flexbits Discarded" for either.
            Case "ImageDataDiscard", "AlphaDataDiscard"
                Select Case CType(ExifCode, Integer)
                    Case 0
                        deCodedValue = "Full Resolution "
                    Case 1
                        deCodedValue = "Flexbits Discarded"
                    Case 2
                        deCodedValue = "HighPass Frequency Data Discarded"
                    Case 3
                        deCodedValue = "Highpass and LowPass Frequency Data Discarded"
                End Select
            Case "CFALayout"
                Select Case CType(ExifCode, Integer)
                    Case 1
                        deCodedValue = "Rectangular"
                    Case 2
                        deCodedValue = "Even columns offset down 1/2 row"
                    Case 3
                        deCodedValue = "Even columns offset up 1/2 row"
                    Case 4
                        deCodedValue = "Even rows offset right 1/2 column"
                    Case 5
                        deCodedValue = "Even rows offset left 1/2 column"
                    Case 6
                        deCodedValue = "Even rows offset up by 1/2 row, even columns offset left by 1/2 column"
                    Case 7
                        deCodedValue = "Even rows offset up by 1/2 row, even columns offset right by 1/2 column"
                    Case 8
                        deCodedValue = "Even rows offset down by 1/2 row, even columns offset left by 1/2 column"
                    Case 9
                        deCodedValue = "Even rows offset down by 1/2 row, even columns offset right by 1/2 column"
                End Select
            Case "MakerNoteSafety"
                Select Case CType(ExifCode, Integer)
                    Case 0
                        deCodedValue = "Unsafe"
                    Case 1
                        deCodedValue = "Safe"
                End Select
            Case "ProfileEmbedPolicy"
                Select Case CType(ExifCode, Integer)
                    Case 0
                        deCodedValue = "Allow Copying"
                    Case 1
                        deCodedValue = "Embed if Used"
                    Case 2
                        deCodedValue = "Never Embed"
                    Case 3
                        deCodedValue = "No Restrictions"
                End Select
            Case "PreviewColorSpace"
                Select Case CType(ExifCode, Integer)
                    Case 0
                        deCodedValue = "Unknown"
                    Case 1
                        deCodedValue = "Gray Gamma 2.2"
                    Case 2
                        deCodedValue = "sRGB"
                    Case 3
                        deCodedValue = "Adobe RGB"
                    Case 4
                        deCodedValue = "ProPhoto RGB"
                End Select
            ' Only 1 and 65535 have names; every other code becomes "Reserved".
            Case "ColorSpace"
                Select Case CType(ExifCode, Integer)
                    Case 1
                        deCodedValue = "sRGB"
                    Case 65535
                        deCodedValue = "Uncalibrated"
                    Case Else
                        deCodedValue = "Reserved"
                End Select
            ' Names with no table, including every date tag and ExposureTime, return the input
            ' text as it came.
            Case Else
                deCodedValue = ExifCode
        End Select
        Return deCodedValue
    End Function
    ''' <summary>
    ''' Sets Lang from the registry and loads the matching phrase file into Phrases. An empty
    ''' registry value or Main.Mode equal to "Free" forces "en". A failure while reading the file,
    ''' parsing the XML or adding a single phrase sets Lang to "en" without loading the English
    ''' file, so Phrases may then be empty or partial. LangCulture is not touched here.
    ''' </summary>
    Public Sub ReadLanguage()
        Try
            Dim doc As System.Xml.XmlDocument
            Dim PhrasesNode As System.Xml.XmlNode
            Dim PhraseElement As Xml.XmlElement
            Lang = Main.GetRegValue(Microsoft.Win32.Registry.CurrentUser, "Software\Landaren\uMark 5", "Lang")
            Main.CheckLicense()
            If String.IsNullOrEmpty(Lang) Then
                Lang = "en"
            End If
            If Main.Mode = "Free" Then
                Lang = "en"
            End If

            ' The file is phrases.lr inside a folder named after Lang under Languages in the
            ' application base directory, so Lang "de" reads Languages\de\phrases.lr.
            Dim LangFile As String = System.AppDomain.CurrentDomain.BaseDirectory & "\Languages\" & Lang & "\phrases.lr"
            ' Phrases is replaced before loading, so earlier phrases are gone even if the load
            ' below fails.
            Phrases = New Hashtable
            doc = New Xml.XmlDocument()
            doc.Load(LangFile)
            ' Phrases are the children of the Phrases element under a LanguagePhrases root; if
            ' that path is missing, PhrasesNode is Nothing and the loop throws into the outer
            ' Catch.
            PhrasesNode = doc.SelectSingleNode("LanguagePhrases/Phrases")
            ' The loop casts each child to XmlElement itself, so a non-element child such as an
            ' XML comment throws outside the inner Try and stops loading at that point.
            For Each PhraseElement In PhrasesNode.ChildNodes
                Try
                    ' The key is the id attribute and the value the trimmed inner text; a
                    ' duplicate id or a missing id attribute throws, sets Lang to "en", and the
                    ' loop moves on to the next phrase.
                    Phrases.Add(PhraseElement.Attributes("id").Value, PhraseElement.InnerText.Trim)
                Catch ex As Exception
                    Lang = "en"
                End Try
            Next
            PhrasesNode = Nothing
            doc = Nothing
        Catch ex As Exception
            Lang = "en"
        End Try
    End Sub

    ''' <summary>
    ''' Walks a WIC metadata block depth-first and appends one RawMetadataItem per query name to
    ''' AllMetadataItems, tagging each with Type. Nested blocks are walked with their full location
    ''' as the new prefix, so a name "/ifd" inside a block at "/app1" is stored as "/app1/ifd".
    ''' Errors are swallowed: a failure inside a nested block ends only that block's walk, and any
    ''' other failure ends this level with the items added so far kept.
    ''' </summary>
    Public Sub CaptureMetadata(ByVal imageMetadata As System.Windows.Media.ImageMetadata, ByVal query As String, ByVal Type As Integer)
        Try
            ' Only BitmapMetadata can be enumerated by query name; any other kind of ImageMetadata
            ' is skipped without adding anything.
            Dim bitmapMetadata = TryCast(imageMetadata, System.Windows.Media.Imaging.BitmapMetadata)
            If Not IsNothing(bitmapMetadata) Then
                For Each name In bitmapMetadata
                    Dim location As String = System.String.Concat(query, name)
                    ' GetQuery takes the name relative to this block, not the concatenated
                    ' location that is stored.
                    Dim value = bitmapMetadata.GetQuery(name)
                    Dim NewRawMetadataItem As New RawMetadataItem
                    NewRawMetadataItem.location = location
                    NewRawMetadataItem.value = value
                    NewRawMetadataItem.type = Type
                    ' AllMetadataItems must already exist; if it is Nothing, Add throws and the
                    ' outer Catch ends the walk without recording anything.
                    AllMetadataItems.Add(NewRawMetadataItem)

                    ' A nested block is recorded as an item itself and then walked as well, so
                    ' both the block and its contents appear in the list.
                    Dim subMetadata = TryCast(value, System.Windows.Media.Imaging.BitmapMetadata)
                    If Not subMetadata Is Nothing Then
                        Try
                            CaptureMetadata(subMetadata, location, Type)
                        Catch ex As Exception

                        End Try
                    End If
                Next

            End If
        Catch ex As Exception

        End Try
    End Sub

End Module
