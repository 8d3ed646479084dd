/*
 * Collects the shared enumerations for capture, tuning, encoding, streaming and player settings.
 * Most set explicit values, and several give a second name to an existing value, so two names can
 * compare equal and a switch may use only one of them as a case label. Four enums carry XmlType,
 * which sets their XML type name for XmlSerializer, and DTTRecordFormat alone is marked Flags. The
 * tuning enums share a pattern of NOT_SET = -1, NOT_DEFINED = 0 and a trailing MAX.
 */
namespace CaptureAndConvert
{
    using System;
    using System.Xml.Serialization;

    /// <summary>
    /// Values are explicit from 0 to 9, so reordering the members does not change any member's
    /// number.
    /// </summary>
    public enum AnalogueVideoQuality
    {
        Brightness = 0,
        Contrast = 1,
        Hue = 2,
        Saturation = 3,
        Sharpness = 4,
        Gamma = 5,
        ColorEnable = 6,
        WhiteBalance = 7,
        BacklightCompensation = 8,
        Gain = 9
    }

    /// <summary>
    /// Values are explicit and not contiguous: 23 to 25 and 32 to 39 have no name. Recorder,
    /// ExternalSource and CaptureEncoder equal OBLETRA (3), Publisher equals CVPublisher (29), and
    /// DEFAULT equals Unknown (0). Enum.Parse("Recorder") therefore yields a value equal to
    /// OBLETRA, and ToString on 3 returns only one of its four names.
    /// </summary>
    public enum ApplicationSource
    {
        Unknown = 0,
        ALROTIAService = 1,
        ALROTIA = 2,
        OBLETRA = 3,
        CV247Cloud = 4,
        CV247Manager = 5,
        CV247ManagerStandAlone = 6,
        CVOnline = 7,
        CVLive = 8,
        CVPlayer = 9,
        CVMediaStore = 10,
        CVPro = 11,
        CVStudio = 12,
        CVService = 13,
        CVScheduler = 14,
        CVConvertOnly = 15,
        CVCaptureOnly = 16,
        CVCaptureAndConvert = 17,
        CVCaptureAndCloudConvert = 18,
        CV247Mobile = 19,
        EnterpriseEdition = 20,
        ClickUtility = 21,
        Uploader = 22,
        Recorder = OBLETRA,
        ExternalSource = OBLETRA,
        CaptureEncoder = OBLETRA,
        SubtitleCreator = 26,
        IntegratedUnlicensed = 27,
        StandaloneUnlicensed = 28,
        CVPublisher = 29,
        Publisher = CVPublisher,
        Provider = 30,
        LibraryApplication = 31,
        DvrCaptureAndEdit = 40,
        DVRService = 41,
        ScheduleAdd = 42,
        ElvaRiaDVBWTV2SRT = 43,
        /// <summary>
        /// DVR is defined from ALROTIA and the next two from DVR, so changing ALROTIA's value moves
        /// all three with it.
        /// </summary>
        DVR = ALROTIA,
        DigitalVideoRecorder = DVR,
        ElvaRiaDigitalVideoRecorder = DVR,
        DEFAULT = Unknown
    }

    public enum AspectRatio
    {
        otherAR = 0,
        _16_by_9 = 1,
        _4_by_3 = 2,
        _14_by_9 = 3
    }

    /// <summary>
    /// The first four members use the same values as AspectRatio, so casting between the two enums
    /// keeps its meaning only for 0 to 3.
    /// </summary>
    public enum AspectRatio_Pixel
    {
        otherAR = 0,
        _16_by_9 = 1,
        _4_by_3 = 2,
        _14_by_9 = 3,
        AVI_1_by_1 = 4,
        AVI_12_by_11 = 5,
        AVI_10_by_11 = 6,
        AVI_16_by_11 = 7,
        AVI_40_by_33 = 8,
        AVI_Ext_Par = 9
    }

    /// <summary>
    /// NO_AUDIO, Aac and PCM_uncompressed reuse 14, 3 and 5. Aac differs from aac only in case, so
    /// Enum.Parse with ignoreCase may match either name, and both give 3.
    /// </summary>
    [XmlType("AudioEncodingType")]
    public enum AudioEncodingType
    {
        mpeg1 = 0,
        mpeg2 = 1,
        ac3 = 2,
        aac = 3,
        mp3 = 4,
        pcm = 5,
        adpcm = 6,
        ieee_float = 7,
        drm = 8,
        alaw = 9,
        mulaw = 10,
        tagged = 11,
        tagged_wtv = 12,
        other = 13,
        none = 14,
        OGG = 15,
        AAC_LDDuration = 16,
        Unknown = 17,
        NO_AUDIO = none,
        Aac = aac,
        PCM_uncompressed = pcm
    }

    public enum BinaryConvolutionCodeRate_CV
    {
        /// <summary>
        /// NOT_SET (-1) and NOT_DEFINED (0) are distinct, so a zero default reads as NOT_DEFINED,
        /// not NOT_SET. BCC_RATE_MAX (15) lies one past the last rate, so a real rate is from 1 to
        /// 14.
        /// </summary>
        BCC_RATE_NOT_SET = -1,
        BCC_RATE_NOT_DEFINED = 0,
        BCC_RATE_1_2 = 1,
        BCC_RATE_2_3 = 2,
        BCC_RATE_3_4 = 3,
        BCC_RATE_3_5 = 4,
        BCC_RATE_4_5 = 5,
        BCC_RATE_5_6 = 6,
        BCC_RATE_5_11 = 7,
        BCC_RATE_7_8 = 8,
        BCC_RATE_1_4 = 9,
        BCC_RATE_1_3 = 10,
        BCC_RATE_2_5 = 11,
        BCC_RATE_6_7 = 12,
        BCC_RATE_8_9 = 13,
        BCC_RATE_9_10 = 14,
        BCC_RATE_MAX = 15
    }

    public enum CV_WMV_RECOMPRESS_STATUS
    {
        CV_WMT_INIT = 0,
        CV_WMT_ERROR = 1,
        CV_WMT_OPENED = 2,
        CV_WMT_STARTED = 3,
        CV_WMT_STOPPED = 4,
        CV_WMT_CLOSED = 5,
        CV_WMT_EOF = 6
    }

    /// <summary>
    /// Each member is a separate bit, so formats combine: ts | mp3 is 10, and HasFlag(ts) on it is
    /// true. No member has the value 0, so an empty set prints as "0".
    /// </summary>
    [Flags]
    public enum DTTRecordFormat
    {
        dvrms = 1,
        ts = 2,
        wtv = 4,
        mp3 = 8,
        ES = 16,
        MPEG2Program = 32,
        TransportStream = 64
    }

    public enum DVBTTeletextAction
    {
        none = 0,
        decode = 1,
        dump = 2
    }

    public enum DVB_SI_SECTION
    {
        PAT = 0,
        NIT = 1,
        SDT = 2,
        BAT = 3,
        EIT = 4,
        RNT = 5,
        Other = 6
    }

    /// <summary>
    /// NotInitialised is 0, so a field of this type that is never set reads as NotInitialised.
    /// </summary>
    public enum EITUpdateStatus
    {
        NotInitialised = 0,
        NotRunning = 1,
        ProcessedNoMatch = 2,
        Processsed = 3,
        Updated = 4,
        Timeout = 5,
        Failed = 6,
        IrrelevantService = 7
    }

    public enum EM2VD_DeinterlaceModeEnum
    {
        Weave = 0,
        Vertical = 1,
        FieldInterpolation = 2,
        VMR = 3,
        Auto = 4,
        On = 5,
        Off = 6,
        DoubleRate = 7,
        DoubleWeave = 8
    }

    public enum H264Encoder
    {
        Elecard = 0,
        Mainconcept = 1,
        Intel_SW = 2,
        Intel_HW = 3
    }

    public enum H264EncoderPerformance
    {
        Custom = 0,
        Highest_Quality = 1,
        High_Quality = 2,
        Optimal = 3,
        Fast_Speed = 4,
        Fastest_Speed = 5
    }

    public enum H264EncoderRateControlMode
    {
        ConstQ = 0,
        VBR = 1,
        CBR = 2,
        ABR = 3
    }

    public enum InfiniteTeeType
    {
        video = 0,
        audio = 1,
        teletext = 2,
        subtitle = 3,
        srt = 4,
        ts = 5
    }

    /// <summary>
    /// After the first three members the values are powers of two, but without Flags a combination
    /// such as NoStreaming | Disabled (12) prints as "12". AudioVideo is 0, so HasFlag(AudioVideo)
    /// is true for every value.
    /// </summary>
    public enum LiveStreamingModes
    {
        AudioVideo = 0,
        AudioOnly = 1,
        VideoOnly = 2,
        NoStreaming = 4,
        Disabled = 8,
        None = 16,
        Shared = 32,
        CVLive = 64,
        CVLiveStreamingServer = 128,
        CVMP4Server = 256,
        RecordedVideo = 512
    }

    public enum LiveStreamingQuality
    {
        Low = 0,
        Medium = 1,
        High = 2,
        VeryGood = 3,
        Best = 4
    }

    public enum MCE_Filters
    {
        SectionsAndTables = 0,
        TIF = 1,
        MPEG2Demux = 2,
        DVBTNetworkProvider = 3,
        SBE = 4,
        MPEGVideoStreamAnalyzer = 5
    }

    public enum MP4Profiles
    {
        CVAudioImage = 0,
        CV247ManagerStandalone_SD = 1,
        CV247ManagerStandalone_HD = 2,
        CVLow_144p_BL = 3,
        CVLow_240p_BL = 4,
        CVLow_360p_BL = 5,
        CVLow_480p_BL = 6,
        CVLow_576p_MP = 7,
        CVLow_720p_MP = 8,
        CVLow_1080p_MP = 9,
        CVHigh_240p_BL = 10,
        CVHigh_360p_BL = 11,
        CVHigh_480p_BL = 12,
        CVHigh_576p_MP = 13,
        CVHigh_576p_MP_15 = 14,
        CVHigh_720p_MP = 15,
        CVHigh_1080p_MP = 16,
        CVLibrary_SD = 17,
        CVLibrary_HD = 18,
        Baseline = 19
    }

    /// <summary>
    /// UNDEFINED_PROFILE is 4 here and 5 in MPEG2Profile, so an undefined value can't be carried
    /// between the two enums by number.
    /// </summary>
    public enum MPEG2Level
    {
        LOW_LEVEL = 0,
        MAIN_LEVEL = 1,
        HIGH_1440_LEVEL = 2,
        HIGH_LEVEL = 3,
        UNDEFINED_PROFILE = 4
    }

    public enum MPEG2Profile
    {
        SIMPLE_PROFILE = 0,
        MAIN_PROFILE = 1,
        SNR_SCALABLE_PROFILE = 2,
        SPATIALLY_SCALABLE_PROFILE = 3,
        HIGH_PROFILE = 4,
        UNDEFINED_PROFILE = 5
    }

    public enum MPEG2_OUTPUT_PINS
    {
        VIDEO_MPEG2 = 0,
        VIDEO_AVC = 1,
        AUDIO_MPEG1 = 2,
        AUDIO_MPEG2 = 3,
        AUDIO_AC3 = 4,
        AUDIO_AAC = 5,
        TIF = 6,
        SAT = 7,
        PSI = 8,
        FIFTH = 9,
        AAC_LATM = 10,
        DVBTELETEXT = 11,
        DVBBITMAP = 12,
        TS_CAPTURE = 13,
        Other = 14
    }

    public enum MPEGVideoDecoder
    {
        Elecard_V34 = 0,
        Elecard_V41_SD = 1,
        Elecard_V41_HD = 2,
        MS_MPEG_NATIVE = 3,
        IntelMediaSDKMPEG2 = 4,
        IntelMediaSDKAVC = 5,
        Elecard_AVC = 6,
        Elecard_AVC_HD = 7,
        Divx_H264 = 8,
        LAV_Video_Decoder = 9,
        CYBERLINK = 10,
        ELECARD = 11,
        VPType4 = 12
    }

    public enum ModulationType_CV
    {
        /// <summary>
        /// Same layout as the rate enum: real modulations are 1 to 35, and MOD_MAX (36) is one past
        /// them.
        /// </summary>
        MOD_NOT_SET = -1,
        MOD_NOT_DEFINED = 0,
        MOD_16QAM = 1,
        MOD_32QAM = 2,
        MOD_64QAM = 3,
        MOD_80QAM = 4,
        MOD_96QAM = 5,
        MOD_112QAM = 6,
        MOD_128QAM = 7,
        MOD_160QAM = 8,
        MOD_192QAM = 9,
        MOD_224QAM = 10,
        MOD_256QAM = 11,
        MOD_320QAM = 12,
        MOD_384QAM = 13,
        MOD_448QAM = 14,
        MOD_512QAM = 15,
        MOD_640QAM = 16,
        MOD_768QAM = 17,
        MOD_896QAM = 18,
        MOD_1024QAM = 19,
        MOD_QPSK = 20,
        MOD_BPSK = 21,
        MOD_OQPSK = 22,
        MOD_8VSB = 23,
        MOD_16VSB = 24,
        MOD_ANALOG_AMPLITUDE = 25,
        MOD_ANALOG_FREQUENCY = 26,
        MOD_8PSK = 27,
        MOD_RF = 28,
        MOD_16APSK = 29,
        MOD_32APSK = 30,
        MOD_NBC_QPSK = 31,
        MOD_NBC_8PSK = 32,
        MOD_DIRECTV = 33,
        MOD_ISDB_T_TMCC = 34,
        MOD_ISDB_S_TMCC = 35,
        MOD_MAX = 36
    }

    /// <summary>
    /// Invalid_mpeg is 0, so an unset field reads as invalid, and mpeg1 and mpeg2 equal their
    /// version numbers.
    /// </summary>
    public enum MpegFormat
    {
        Invalid_mpeg = 0,
        mpeg1 = 1,
        mpeg2 = 2
    }

    public enum OscilloscopeViews
    {
        MonoOnly = 0,
        StereoIfAvailable = 1
    }

    /// <summary>
    /// Values rise from E = 0 to R = 8, so a numeric comparison such as rating &gt;= M follows this
    /// declaration order.
    /// </summary>
    public enum PARENTAL_RATING_AUS
    {
        E = 0,
        P = 1,
        C = 2,
        G = 3,
        PG = 4,
        M = 5,
        MA = 6,
        AV = 7,
        R = 8
    }

    public enum Polarisation_CV
    {
        /// <summary>
        /// Real polarisations are 1 to 4; POLARISATION_MAX (5) is one past them.
        /// </summary>
        POLARISATION_NOT_SET = -1,
        POLARISATION_NOT_DEFINED = 0,
        POLARISATION_LINEAR_H = 1,
        POLARISATION_LINEAR_V = 2,
        POLARISATION_CIRCULAR_L = 3,
        POLARISATION_CIRCULAR_R = 4,
        POLARISATION_MAX = 5
    }

    public enum SBEMode
    {
        SameProcessMemory = 0,
        SameProcessLoadProfile = 1,
        SeparateProcessLoadProfile = 2,
        SeperateProcessLoadRecordedFile = 3
    }

    /// <summary>
    /// UNDEFINED is 0, so an unset field reads as UNDEFINED rather than NOT_RUNNING.
    /// </summary>
    public enum ServiceRunningStatus
    {
        UNDEFINED = 0,
        NOT_RUNNING = 1,
        STARTS_SOON = 2,
        PAUSING = 3,
        RUNNING = 4,
        OFF_AIR = 5,
        RESERVED = 6
    }

    public enum StreamContent
    {
        Audio = 0,
        Video = 1,
        AudioVideo = 2,
        None = 3
    }

    [XmlType("SubtitleEncodingType")]
    public enum SubtitleEncodingType
    {
        text = 0,
        bitmap = 1,
        none = 2,
        other = 3,
        unknow = 4
    }

    /// <summary>
    /// SubChannelID and DigitalTV are aliases of DVBT (2), so Enum.Parse on either name gives a
    /// value equal to DVBT.
    /// </summary>
    [XmlType("TunerInput")]
    public enum TunerInput
    {
        Unknown = 0,
        Composite = 1,
        DVBT = 2,
        DABT = 3,
        SVideo = 4,
        HDMI = 5,
        Component = 6,
        AnalogueTV = 7,
        DVBS = 8,
        SubChannelID = DVBT,
        DigitalTV = DVBT
    }

    public enum VMR
    {
        VMR7 = 0,
        VMR9 = 1,
        EVR = 2
    }

    /// <summary>
    /// MP4 aliases MP4Part14 (6). The values otherwise run from 0 to 19 without gaps, with other at
    /// 16 sitting between MP3 and MOV.
    /// </summary>
    public enum VideoContainerType
    {
        AVI = 0,
        MPEG = 1,
        ASF = 2,
        DVRMS = 3,
        WTV = 4,
        TS = 5,
        MP4Part14 = 6,
        AVCFrameGrab = 7,
        INDEX = 8,
        SUB2SRT = 9,
        TS2SUB = 10,
        TS2SRT = 11,
        WTV2SUB = 12,
        WTVTeletext2SRT = 13,
        WTVSubtitle2SRT = 14,
        MP3 = 15,
        other = 16,
        MP4 = MP4Part14,
        MOV = 17,
        WMV = 18,
        wsx = 19
    }

    public enum VideoDecoder
    {
        mpeg4sDecoderDMO = 0,
        mpeg4DecoderDMO = 1,
        mpeg43DecoderDMO = 2,
        ffdshow = 3,
        divx6 = 4,
        xvid = 5,
        divx5 = 6,
        other = 7
    }

    /// <summary>
    /// mpeg1 and mpeg2 have the same values, 0 and 1, as in AudioEncodingType, but other shared
    /// names differ: other is 7 here and 13 there, and tagged_wtv is 8 here and 12 there.
    /// </summary>
    [XmlType("VideoEncodingType")]
    public enum VideoEncodingType
    {
        mpeg1 = 0,
        mpeg2 = 1,
        h264 = 2,
        divx = 3,
        xvid = 4,
        wmv3 = 5,
        wvc1 = 6,
        other = 7,
        tagged_wtv = 8
    }

    public enum WMVProfiles
    {
        WMProfile_56 = 0,
        WMProfile_100 = 1,
        WMProfile_256 = 2,
        WMProfile_384 = 3,
        WMProfile_768 = 4,
        CVSD_1pass = 5,
        CVSD_2pass = 6,
        CVHD = 7,
        CVOnline = 8,
        CVLiveDVBTTV = 9,
        CVLiveAnalogue = 10
    }
}
