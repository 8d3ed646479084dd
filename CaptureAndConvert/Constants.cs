/*
 * Holds the program's shared settings as members of one class with no methods: tuner
 * frequency-table sizes and per-country data, DirectShow filter display names with their module
 * file names, pin names, registry paths and value names, XML element and attribute names,
 * encoding-profile numbers and transport-stream identifiers. Other code reads these members
 * directly by name, so the class works as a lookup table. Most strings are public static fields
 * rather than const or readonly. They are set by static initializers, which run in textual order
 * no later than the first access to a static field, and any caller can later reassign them for the
 * whole process. A few initializers build on earlier fields, on other classes' fields, on the
 * current date or on unmanaged memory, so their values are fixed at that first initialization.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;

namespace CaptureAndConvert
{
  /// <summary>
  /// Two kinds of member follow different rules. A const value is copied into every assembly that
  /// compiles against it, so changing one means rebuilding those assemblies. A static field is read
  /// at run time, so a new value reaches all readers, but any caller can also overwrite it.
  /// </summary>
  public class Constants
  {

    #region Frequency table definines.
    //This number needs to be updated when new countries are added to speed up tuning search algorithm.
    public const short DAB_FREQ_TABLE_SIZE = 40;

    /// <summary>
    /// Each country block pairs a display name, a culture name in the form CultureInfo accepts,
    /// three- and two-letter codes, and a short numeric code. The strings are mutable statics,
    /// while the numeric code and table sizes are compile-time constants.
    /// </summary>
    public static String ZAF_COUNTRY_NAME                   = "South Africa";
    public static String ZAF_CULTURE                        = "en-ZA";
    public static String ZAF_COUNTRY_NAME_ALPHA_3           = "ZAF";
    public static String ZAF_COUNTRY_NAME_ALPHA_2           = "ZA";
    /// <summary>
    /// The numeric codes in these blocks (27, 61, 44, 64) follow international telephone dialling
    /// codes rather than ISO 3166 numeric codes, so they cannot be swapped for the ISO scheme.
    /// </summary>
    public const short ZAF_COUNTRY_CODE                     = 27;
    public static String AUS_COUNTRY_NAME                   = "Australia";
    public static String AUS_CULTURE                        = "en-AU";
    public static String AUS_COUNTRY_NAME_ALPHA_3           = "AUS";
    public static String AUS_COUNTRY_NAME_ALPHA_2           = "AU";
    public const short AUS_COUNTRY_CODE                     = 61;
    //This number needs to be updated when new countries are added to speed up tuning search algorithm.
    public const short AUS_DVBT_FREQ_TABLE_SIZE             = 50;
    /// <summary>
    /// Bandwidth and frequency offset come as a pair for each DVB-T country. Australia's 7 against
    /// 8 for the other two blocks is the only bandwidth difference among the three, so per-country
    /// tuning has to read these constants rather than assume one value.
    /// </summary>
    public const int AUS_DVBT_BANDWIDTH                     = 7;
    /// <summary>
    /// The offsets differ by country: 125 here, 167 for the next block and 0 for the third. As int
    /// constants they are compiled into callers, and the zero entry adds nothing to whatever it is
    /// combined with.
    /// </summary>
    public const int AUS_DVBT_FREQ_OFFSET                   = 125;
    public static String GBR_COUNTRY_NAME                   = "United Kingdom";
    public static String GBR_CULTURE                        = "en-GB";
    public static String GBR_COUNTRY_NAME_ALPHA_3           = "GBR";
    public static String GBR_COUNTRY_NAME_ALPHA_2           = "UK";
    public const short GBR_COUNTRY_CODE                     = 44;
    //This number needs to be updated when new countries are added to speed up tuning search algorithm.
    public const short GBR_DVBT_FREQ_TABLE_SIZE             = 48;
    public const int GBR_DVBT_BANDWIDTH                     = 8;
    /// <summary>
    /// 167 against 125 above means the two countries cannot share one offset value. The table size
    /// of 48 here is also separate from Australia's 50, so each country's table length must come
    /// from its own constant.
    /// </summary>
    public const int GBR_DVBT_FREQ_OFFSET                   = 167;
    public static String NZL_COUNTRY_NAME                   = "New Zealand";
    public static String NZL_CULTURE                        = "en-NZ";
    public static String NZL_COUNTRY_NAME_ALPHA_3           = "NZL";
    public static String NZL_COUNTRY_NAME_ALPHA_2           = "NZ";
    public const short NZL_COUNTRY_CODE                     = 64;
    //This number needs to be updated when new countries are added to speed up tuning search algorithm.
    public const short NZL_DVBT_FREQ_TABLE_SIZE             = 36;
    public const int NZL_DVBT_BANDWIDTH                     = 8;
    /// <summary>
    /// A zero offset is still declared explicitly, so all three DVB-T countries expose the same
    /// trio of bandwidth, offset and table-size members.
    /// </summary>
    public const int NZL_DVBT_FREQ_OFFSET                   = 0;
    
    /// <summary>
    /// None of the four frequency lists has an initializer, and nothing in this class fills them,
    /// so each stays null until something assigns it. Readers must check for null. The matching
    /// *_FREQ_TABLE_SIZE constants are separate numbers and are never checked against these arrays'
    /// lengths.
    /// </summary>
    public static uint[] ulDABFrequencyList;
    public static uint[] ulAusDvbtFrequencyList;
    public static uint[] ulUKDvbtFrequencyList;
    public static uint[] ulNZDvbtFrequencyList;

    #endregion

    #region Availiable BDA Filter Graph Sources/devices

    #region Hauppauge capture device names

    /// <summary>
    /// Each source array holds a single entry built by String.Concat: a tuner filter name, a
    /// backslash, then a second filter name from TS2_TUNER_FILTERS. The pair travels as one
    /// path-like string that readers split on the backslash. String.Concat treats a null argument
    /// as empty, so a missing name gives a leading or trailing backslash instead of an exception.
    /// </summary>
    public static string[] BDASource_HVR1300 = new string[] 
                                            {
                                                String.Concat(TUNER_FILTERS.HAUPPAUGE_HVR_1300, "\\", TS2_TUNER_FILTERS.TS2_HAUPPAUGE_DVBF1)
                                            };
    /// <summary>
    /// Each receiver array in these regions holds only TUNER_FILTERS.NetworkProvider. The arrays
    /// are separate instances, so writing into one element does not change the others, even though
    /// they start with the same string.
    /// </summary>
    public static string[] BDARECEIVER_HVR1300 = new string[] 
                                            { 
                                                TUNER_FILTERS.NetworkProvider 
                                            };

    /// <summary>
    /// These initializers read TUNER_FILTERS and TS2_TUNER_FILTERS. If those members are static
    /// fields rather than constants, each array captures whatever they hold when this class is
    /// initialized, and later changes to them are not reflected here.
    /// </summary>
    public static string[] BDASource_NOVA_T_500 = new string[] 
                                                {
                                                    String.Concat(TUNER_FILTERS.HAUPPAUGE_NOVA_TD_500, "\\", TS2_TUNER_FILTERS.TS2_HAUPPAUGE_TUNER)
                                                };
    public static string[] BDARECEIVER_NOVA_T_500 = new string[] 
                                            { 
                                                TUNER_FILTERS.NetworkProvider 
                                            };
     
    /// <summary>
    /// The array reference is public and not readonly. Callers can replace the whole array or
    /// overwrite its only element in place, and either change is seen by every other reader of this
    /// field.
    /// </summary>
    public static string[] BDASource_NOVA_TD_500 = new string[] 
                                                {
                                                    String.Concat(TUNER_FILTERS.HAUPPAUGE_NOVA_TD_500, "\\", TS2_TUNER_FILTERS.TS2_HAUPPAUGE_TUNER)
                                                };
    public static string[] BDARECEIVER_NOVA_TD_500 = new string[] 
                                            { 
                                                TUNER_FILTERS.NetworkProvider 
                                            };

    /// <summary>
    /// Source and receiver arrays come in pairs that share a model suffix (BDASource_X with
    /// BDARECEIVER_X). Adding a model means declaring both, so the pairing by suffix stays
    /// complete.
    /// </summary>
    public static string[] BDASource_HVR1700 = new string[] 
                                            {
                                                String.Concat(TUNER_FILTERS.HAUPPAUGE_HVR_1700, "\\", TS2_TUNER_FILTERS.TS2_HAUPPAUGE_TUNER)
                                            };
    public static string[] BDARECEIVER_HVR1700 = new string[] 
                                            { 
                                                TUNER_FILTERS.NetworkProvider 
                                            };

    /// <summary>
    /// Like its neighbours, the first half comes from a model-specific TUNER_FILTERS field, while
    /// the second half uses the shared TS2_HAUPPAUGE_TUNER name. Only the first half distinguishes
    /// these models.
    /// </summary>
    public static string[] BDASource_HVR2200 = new string[] 
                                                {
                                                    String.Concat(TUNER_FILTERS.HAUPPAUGE_HVR_2200, "\\", TS2_TUNER_FILTERS.TS2_HAUPPAUGE_TUNER)
                                                };
    public static string[] BDARECEIVER_HVR2200 = new string[] 
                                                { 
                                                    TUNER_FILTERS.NetworkProvider 
                                                };

    public static string[] BDASource_HVR2205 = new string[] 
                                                {
                                                    String.Concat(TUNER_FILTERS.HAUPPAUGE_HVR_2205, "\\", TS2_TUNER_FILTERS.TS2_HAUPPAUGE_TUNER)
                                                };
    public static string[] BDARECEIVER_HVR2205 = new string[] 
                                                { 
                                                    TUNER_FILTERS.NetworkProvider 
                                                };

    /// <summary>
    /// The quad-tuner entry still holds one element, the same as the single tuners, so the array
    /// length does not show how many tuners a device has.
    /// </summary>
    public static string[] BDASource_WINTV_quadHD = new string[] 
                                                {
                                                    String.Concat(TUNER_FILTERS.HAUPPAUGE_QUAD_HD, "\\", TS2_TUNER_FILTERS.TS2_HAUPPAUGE_TUNER)
                                                };
    public static string[] BDARECEIVER_WINTV_quadHD = new string[] 
                                                { 
                                                    TUNER_FILTERS.NetworkProvider 
                                                };

    public static string[] BDASource_HVR1975 = new string[] 
                                                {
                                                    String.Concat(TUNER_FILTERS.HAUPPAUGE_HVR_1975, "\\", TS2_TUNER_FILTERS.TS2_HAUPPAUGE_TUNER)
                                                };
    public static string[] BDARECEIVER_HVR1975 = new string[] 
                                                { 
                                                    TUNER_FILTERS.NetworkProvider 
                                                };
    #endregion

    #region TBS 6285
    /// <summary>
    /// The three DVB-T2 source arrays in this and the following regions reuse the same TS2 filter
    /// name and differ only in their first half, so that half is what tells them apart.
    /// </summary>
    public static string[] BDASource_TBS_6285_DVBT_T2_TUNER = new string[]
                                                                  {
                                                                      String.Concat(
                                                                          TUNER_FILTERS.TBS_6285_DVBT_T2_TUNER_1,
                                                                          "\\",
                                                                          TS2_TUNER_FILTERS.TS2_TBS_QBOXT2_DVBT_TUNER)
                                                                  };

    public static string[] BDARECEIVER_TBS_6285_DVBT_T2_TUNER = new string[]
                                                                    {
                                                                        TUNER_FILTERS.NetworkProvider
                                                                    };
    #endregion

    #region TBS 6205
    public static string[] BDASource_TBS_6205_DVBT_T2_TUNER = new string[]
                                                                  {
                                                                      String.Concat(
                                                                          TUNER_FILTERS.TBS_6205_DVBT_T2_TUNER_1,
                                                                          "\\",
                                                                          TS2_TUNER_FILTERS.TS2_TBS_QBOXT2_DVBT_TUNER)
                                                                  };

    public static string[] BDARECEIVER_TBS_6205_DVBT_T2_TUNER = new string[]
                                                                    {
                                                                        TUNER_FILTERS.NetworkProvider
                                                                    };
    #endregion

    #region TBS 6904
    /// <summary>
    /// This satellite source has a trailing comma after its only element. C# accepts this, and the
    /// array still has length one.
    /// </summary>
    public static string[] BDASource_TBS_6904_DVBS_S2_TUNER = new string[]
                                                                  {
                                                                      String.Concat(
                                                                          TUNER_FILTERS.TBS_6904_DVBS_S2_TUNER_1,
                                                                          "\\",
                                                                          TS2_TUNER_FILTERS.TS2_TBS_6904_DVBS_S2_TUNER),
                                                                  };
    public static string[] BDARECEIVER_TBS_6904_DVBS_S2_TUNER = new string[]
                                                                    {
                                                                        TUNER_FILTERS.NetworkProvider
                                                                    };
    #endregion

    #region TBS 6280
    public static string[] BDASource_TBS_6280_DVBT_T2_TUNER = new string[]
                                                                  {
                                                                      String.Concat(
                                                                          TUNER_FILTERS.TBS_6280_DVBT_T2_TUNER_1,
                                                                          "\\",
                                                                          TS2_TUNER_FILTERS.TS2_TBS_QBOXT2_DVBT_TUNER)

                                                                  };
    public static string[] BDARECEIVER_TBS_6280_DVBT_T2_TUNER = new string[]
                                                                    {
                                                                        TUNER_FILTERS.NetworkProvider
                                                                    };
    #endregion

    #region BGT 3620
    /// <summary>
    /// The member accesses are split across lines between class and field name. This is only
    /// layout; the value is the same kind of concatenation as the other source arrays.
    /// </summary>
    public static string[] BDASource_BGT_3620_DVBT_T2_TUNER = new string[]
                                                                  {
                                                                      String.Concat(
                                                                          TUNER_FILTERS.
                                                                              BGT_3620_DVBT_T2_TUNER_1,
                                                                          "\\",
                                                                          TS2_TUNER_FILTERS.
                                                                              TS2_BGT_3620_DVBT_TUNER)
                                                                  };
    public static string[] BDARECEIVER_BGT_3620_DVBT_T2_TUNER = new string[]
                                                                    {
                                                                        TUNER_FILTERS.NetworkProvider
                                                                    };
    #endregion

    #region Audio Science
    /// <summary>
    /// This audio source has no receiver array beside it, and its second half comes from
    /// DAB_TUNER_FILTERS.NETWORK_PROVIDER instead of a TS2 filter name. Code built around the
    /// source/receiver pairing above cannot treat it the same way.
    /// </summary>
    public static string[] DABSource_AudioScience_ASI8821_TUNER = new string[]
                                                                  {
                                                                      String.Concat(
                                                                          TUNER_FILTERS.
                                                                              AudioScience_ASI_8821,
                                                                          "\\",
                                                                          DAB_TUNER_FILTERS.NETWORK_PROVIDER)
                                                                  };
    #endregion
    #endregion

    #region Record File extensions

    /// <summary>
    /// Most extensions start with a dot, the form Path.GetExtension returns, so the two can be
    /// compared directly. All are lower case, so names with other casing need a case-insensitive
    /// comparison such as StringComparison.OrdinalIgnoreCase.
    /// </summary>
    public static string FILE_EXTENSION_SBE = ".sbe";
    public static string FILE_EXTENSION_DVRMS = ".dvr-ms";
    public static string FILE_EXTENSION_WTV = ".wtv";
    public static string FILE_EXTENSION_TS = ".ts";
    public static string FILE_EXTENSION_AVI = ".avi";
    public static string FILE_EXTENSION_DIVX = ".divx";
    public static string FILE_EXTENSION_XVID = ".xvid";
    public static string FILE_EXTENSION_MPG = ".mpg";
    public static string FILE_EXTENSION_MPEG = ".mpeg";
    public static string FILE_EXTENSION_M2V = ".m2v";
    public static string FILE_EXTENSION_M1V = ".m1v";
    public static string FILE_EXTENSION_MPE = ".mpe";
    public static string FILE_EXTENSION_VOB = ".vob";
    public static string FILE_EXTENSION_M2TS = ".m2ts";
    public static string FILE_EXTENSION_WMV = ".wmv";
    public static string FILE_EXTENSION_ASF = ".asf";
    public static string FILE_EXTENSION_MP4 = ".mp4";
    public static string FILE_EXTENSION_MOV = ".mov";
    public static string FILE_EXTENSION_M4V = ".m4v";
    public static string FILE_EXTENSION_M4P = ".m4p";
    /// <summary>
    /// Unlike its neighbours this value has no leading dot, so it never equals a Path.GetExtension
    /// result. It can only match as a plain suffix of a name.
    /// </summary>
    public static string FILE_EXTENSION_TMP_MP4 = "tmp_mp4";
    public static string FILE_EXTENSION_M4A = ".m4a";
    public static string FILE_EXTENSION_SUB = ".sub";
    public static string FILE_EXTENSION_SRT = ".srt";
    /// <summary>
    /// Holds the same text as FILE_EXTENSION_SBE, so a test against either matches the same files;
    /// the two cannot be told apart by extension.
    /// </summary>
    public static string FILE_EXTENSION_SBE2 = ".sbe";
    public static string FILE_EXTENSION_MP3 = ".mp3";
    public static string FILE_EXTENSION_IDX = ".idx";
    public static string FILE_EXTENSION_TXT = ".txt";
    public static string FILE_EXTENSION_XML = ".xml";
    #endregion

    #region ElvaRia Application string IDs
    /// <summary>
    /// These application-source labels differ in small ways: the cloud label spells its number
    /// without the x used by the others, and several labels contain spaces. Comparisons must
    /// therefore use the constants rather than retyped text.
    /// </summary>
    public static string CV_APP_SRC_UNKNOWN = "Unknown";
    public static string CV_APP_SRC_DVR = "DVR";
    public static string CV_APP_SRC_DVR_SERVICE = "DVR Capture Service";
    public static string CV_APP_SRC_247 = "24x7";
    public static string CV_APP_SRC_247_CLOUD = "247 Local Cloud";
    public static string CV_APP_SRC_247_MANAGER = "24x7 Manager";
    public static string CV_APP_SRC_247_MANAGER_STANDALONE = "24x7 Manager Standalone";
    public static string CV_APP_SRC_ONLINE = "Online";
    public static string CV_APP_SRC_LIVE = "Live";
    public static string CV_APP_SRC_PLAYER = "ElvaRia Player";
    public static string CV_APP_SRC_MEDIA_STORE = "Media Store";
    #endregion
    #region Directshow Sub Folder

    /// <summary>
    /// Folder values are relative fragments, and some contain a backslash. Combining them with a
    /// base directory through Path.Combine keeps that backslash as a Windows separator, so
    /// "Admin\Capture" resolves to two nested folders.
    /// </summary>
    public static string CV_DIRECTSHOW_PATH = @"DirectShow";
    public static string DefaultDVRProgramFolder = @"Admin\Programs";
    public static string DefaultDVRCaptureFolder = @"Admin\Capture";
    public static string DefaultDVRTempFolder = @"Admin\Temp";
    public static string DVRInstallFolder = @"ElvaRia DVR";
    /// <summary>
    /// Same text as SBETempFolderName further down. Both name a folder called Temp under whatever
    /// base each caller combines them with, so they can point at the same folder or at different
    /// ones.
    /// </summary>
    public static string cv247TempFolder = @"Temp";

    #endregion

    #region CV Filter Name and Filter File Name

    /// <summary>
    /// Members in these regions come in two kinds: display names by which DirectShow filters are
    /// registered, and module file names (.dll, .ax, .axt, .acm) that identify the binary on disk.
    /// Where a region pairs them, the display name and its module sit next to each other.
    /// </summary>
    public static string dShowRuntimeFileName = "quartz.dll";
    public static string acmWrapper = "ACMWRAPPER.AX";

    public static string aviSplitter = "AVISplitter.ax";
    public static string aviDecompressor = "avifile.dll";

    public static string audioRenderer = "Default DirectSound Device";
    /// <summary>
    /// Same text as colorConverterDMO further down. A lookup by this name cannot tell which of the
    /// two fields the caller meant.
    /// </summary>
    public static string colorSpaceConverter = "Color Space Converter";
    public static string fileAsyncSource = "File Source (Async.)";

    /// <summary>
    /// The two renderer labels differ only in the final digit, so a substring or prefix match on
    /// "VMR-" finds both.
    /// </summary>
    public static string VMR7 = "VMR-7";
    public static string VMR9 = "VMR-9";

    /// <summary>
    /// The same module name appears again as aviMuxAXFileName near the end of the class, so one
    /// binary backs the capture entries here and the AVI mux.
    /// </summary>
    public static string dShowRuntimeFileName2 = "qcap.dll";
    public static string aviMuxer = "AVI Mux";
    public static string fileWriter = "File Writer";

    public static string infiniteTee = "Infinite Tee";
    public static string smartTee = "Smart Tee";

    public static string dShowEditingFileName = "qedit.dll";

    public static string nullRenderer = "Null Renderer";
    public static string sampleGrabber = "SampleGrabber";

    public static string sbeDLLFileName = "sbeNative.dll";
    /// <summary>
    /// The two sink names share their first words and differ after them, so a prefix search on the
    /// common part would match both writers.
    /// </summary>
    public static string sbeSink = "CV MPEG2 Program/Transport Stream Writer";
    public static string sbeSink2 = "CV MPEG2 SBE2 Writer";
    public static string sbeSource = "CV MPEG2 Data Scanner/Trigger";
    public static string mpeg2StreamAnalyzer = "CV MPEG2 Demultiplexer";
    public static string ASFSupportFileName = "ASFSupport.axt";
    public static string asfFileReader = "WM ASF Reader";
    public static string asfFileWriter = "WM ASF Writer";
    #region HVR1300

    /// <summary>
    /// Same text as the pin name MPEG2_TIF_PIN. One names a filter and the other a pin, so code
    /// must use the field whose role fits and not rely on the matching text.
    /// </summary>
    public static string bdaMpeg2TIF = "MPEG2 TIF";
    public static string bdaMPEG2TIFAXFileName = "CVBDAMPEG2TIF.axt";
    public static string bdaMPEG2TIFLibFileName = "BDAMPEG2TIFLib.dll";
    public static string mpeg2SectionTable = "Microsoft MPEG-2 Section Tables";
    public static string MPEG2SectionTableAXFileName = "MSMPEG2SEC.AX";

    #endregion

    #region HVR2200

    /// <summary>
    /// Copied from TUNER_FILTERS.NetworkProvider when this class is initialized. A later assignment
    /// to either field does not update the other.
    /// </summary>
    public static string dvbtNP = TUNER_FILTERS.NetworkProvider;
    public static string dvbtNPAXFileName = "MCEDVBT2.ax";

    /// <summary>
    /// Two network-provider modules are listed: this one and dvbtNPAXFileName above. Their module
    /// names differ by one character, so each must be named exactly as written.
    /// </summary>
    public static string msNP = "Microsoft Network Provider";
    public static string msNPAXFileName = "MCEDVBT.ax";

    /// <summary>
    /// The demultiplexer display name and its module name sit together here, and the filter name
    /// PSIParser below has no module file of its own.
    /// </summary>
    public static string mpeg2Demuxer = "Microsoft MPEG-2 Demultiplexer";
    public static string mpeg2DemuxerAXFileName = "MSMPEG2DEMUX.AX";

    public static string PSIParser = "MPEG-2 Sections and Tables";

    #endregion

    #region EVR

    public static string EVR = "Enhanced Video Renderer";
    public static string EVRAXFileName = "EVR.AX";

    public static string colorConverter = "AVI Color Space Converter";
    public static string colorConverterAXFileName = "CVCSC.AX";

    #endregion

    #region MP3 Audio

    public static string mp3Encoder = "XP/Vista MP3 Encoder";
    public static string pcm = "";
    public static string mp3Decoder = "Quartz MPEG Layer-3 Audio Decoder";
    public static string mp3DecoderAXFileName = "QMP3AD.AX";
    public static string mp3DMODecoder = "DMO Wrapper Filter";
    public static string mp3DMODecoderAXFileName = "QDMOWRAP.AX";

    #endregion

    #region MS Common Audio / Video Decoder
    //wmvadsp.ax
    public static string wmvVideoDecoder = "WMVideo Decoder DMO";

    /// <summary>
    /// The module file for this filter appears only in the trailing comment, not as a field, so
    /// code cannot look it up by member.
    /// </summary>
    public static string mpegIStreamSplitter = "MPEG Audio Capture Source"; //mp3splt.ax
    #endregion 
    
    #region MS MPEG2 Audio Encoder
    /// <summary>
    /// Display name and module file for the audio encoder, in the same adjacent-pair layout as the
    /// regions around it.
    /// </summary>
    public static string MsMPEG2AudioEncoder = "MPEG2 Audio Encoder";
    public static string MsMPEG2AudioEncoderAXFileName = "MPA2Enc.ax";
    #endregion

    #region WMV9 Decoder all profiles, WMV Screen
    /// <summary>
    /// The names in this region are display names only, with no module files. The three Mpeg4
    /// decoder names differ by a single token ("4", "43", "4s"), so exact matching is needed to
    /// pick one.
    /// </summary>
    public static string wmv9AdvProfileVideoDecoder = "WMV9 Video Decoder";
    public static string wmvScreenDecoder = "WMV Screen Decoder DMO";
    public static string Mpeg4DecoderDMO = "Mpeg4 Decoder DMO";
    public static string Mpeg43DecoderDMO = "Mpeg43 Decoder DMO";
    public static string Mpeg4sDecoderDMO = "Mpeg4s Decoder DMO";
    #endregion

    #region WMV9 Decoder all profiles, WMV Screen
    public static string wmvAudioDecoder = "WMV Audio Decoder DMO";
    #endregion

    #region Wma Decoder DMO Filters
    public static string wmaVoiceDecoder = "WMA Voice Decoder DMO";
    public static string wmaSpeechDecoder = "WMA Speech Decoder DMO";
    public static string wmaProSPDIFDecoder = "WMAudio SPDIF Writer DMO";
    #endregion

    #region MS DMO filters
    /// <summary>
    /// Same text as colorSpaceConverter further up. Both fields lead to the same registered name.
    /// </summary>
    public static string colorConverterDMO = "Color Space Converter";
    public static string frameRateConverterDMO = "Frame Rate Converter";
    public static string resizerDMO = "Resizer DMO";
    #endregion

    #region MPEG1 DMO Filters
    public static string mpeg1Demuxer = "MPEG-I Stream Splitter";
    public static string mpeg1VideoDecoder = "Video MPEG1 Decoder";
    /// <summary>
    /// The value contains two spaces between two of its words. Name lookups compare the full text,
    /// so the spacing is part of the name and must be kept as written.
    /// </summary>
    public static string mpeg1AudioDecoder = "Audio MPEG1  Decoder DMO";
    #endregion

    #region MPEG2 Splitter DMO Filters

    public static string Mpeg2Splitter = "MPEG2 Splitter";

    #endregion

    #region MS DTV-DVD Encryption
    /// <summary>
    /// Each decoder or tag filter here is followed by its module file, giving four display/module
    /// pairs in strict alternation.
    /// </summary>
    public static string microsoftDTVDVDAudioDecoder = "Microsoft DTV-DVD Audio Decoder";
    public static string microsoftDTVDVDAudioDecoderAXFileName = "MSADDS.AX";
    public static string microsoftDTVDVDVideoDecoder = "Microsoft DTV-DVD Video Decoder";
    public static string microsoftDTVDVDVideoDecoderAXFileName = "MSVIDDEC.AX";
    public static string msDecryptTagFilter = "Microsoft Decrypt Tag Filter";
    public static string msDecryptTagFilterAXFileName = "msdvd.ax";
    public static string msPBDADTFilter = "Microsoft TIF PBDA Data Tuning Filter";
    public static string msPBDADTFilterAXFileName = "Dtfilter.ax";
    #endregion
    /// <summary>
    /// Same file name as mp3ACMWrapperSubKeyStrName1 apart from the first letter's case. Windows
    /// file names ignore case, so both refer to the same file on disk, but an ordinal string
    /// comparison between the two fields fails.
    /// </summary>
    public static string l3codecpFileName = "L3codecp.acm";
    /// <summary>
    /// The value is written in upper case with underscores, unlike the spaced display names around
    /// it, so a match against a friendly name will not find it.
    /// </summary>
    public static string BDA_NETWORK_PROVIDER_AX2 = "BDA_NETWORK_PROVIDER";

    #region CV User Defined
    /// <summary>
    /// Every filter in this region has a display name followed by its .ax module name. Keeping each
    /// pair adjacent is the only thing linking the two, since no member records the association.
    /// </summary>
    public static string CVFileDump = "CV File Dump Filter";
    public static string CVFileDumpAXFileName = "CVFileDump.ax";

    public static string CVDVBTTeletextDecoder = "CV DVB-T Teletext Decoder";
    public static string CVDVBTTeletextDecoderAXFileName = "CvTTXDec.ax";

    public static string CVStreamCorrector = "CV Stream Corrector";
    public static string CVStreamCorrectorAXFileName = "CVStreamCorrector.ax";

    public static string CVAACAudioCorrector = "CV AAC Audio Corrector";
    public static string CVAACAudioCorrectorAXFileName = "CVAACAudioCorrector.ax";

    public static string CVPitchShifter = "CV Pitch Shifter";
    public static string CVPitchShifterAXFileName = "CVPitchCtrl.ax";

    public static string cvSubtitleWriter = "CV Subtitle Writer";
    public static string cvSubtitleWriterAXFileName = "CVSubAcc.ax";

    public static string cvPESSubtitleParser = "CV PES Subtitle Parser";
    public static string cvPESSubtitleParserAXFileName = "CVPESSubtitleParser.ax";

    /// <summary>
    /// This source is a separate filter from the file source below; the two display names do not
    /// overlap.
    /// </summary>
    public static string fileTSSource = "CV File TS Source";
    public static string fileTSSourceAXFileName = "CVFileTSSource.ax";

    public static string cvMJPEGIPStreamer = "CV M-JPEG IP Streamer";
    public static string cvMJPEGIPStreamerAXFileName = "CVMJPEGIPStreamer.ax";

    public static string cvTextOverlay = "CV Text Overlay";
    public static string cvTextOverlayAXFileName = "CVTextOverlay.ax";

    public static string CVAVCBufferAllocator = "CV AVC Video Buffer Allocator";
    public static string CVAVCBufferAllocatorAXFileName = "CVBufferAlloc.ax";

    public static string CVAACAudioEncoder = "CV AAC Audio Encoder";
    public static string CVAACAudioEncoderAXFileName = "CVAACAudioEnc.ax";

    public static string CVPinMemory = "CV Pin Memory";
    public static string CVPinMemoryAXFileName = "CVPinMemory.ax";

    public static string CVSmoothStreamingTransform = "CV Smooth Streaming Transform";
    public static string CVSmoothStreamingTransformAXFileName = "CVSSTransform.ax";

    public static string CVAudioSynth = "CV Audio Synth";
    public static string CVAudioSynthAXFileName = "CVAudioSynth.ax";

    public static string CVOscilloscope = "CV Oscilloscope";
    public static string CVOscilloscopeAXFileName = "CVOscilloscope.ax";

    /// <summary>
    /// Differs from fileAsyncSource only by the leading "CV " prefix. A search that ignores that
    /// prefix, or tests only for the ending, matches both.
    /// </summary>
    public static string CVFileAsyncSource = "CV File Source (Async.)";
    public static string CVFileAsyncSourceAXFileName = "CVFileAsyncSource.ax";

    public static string CVImagePushSource = "CV Image Push Source";
    public static string CVImagePushSourceAXFileName = "CVImagePushSource.ax";

    public static string CVImageSetPushSource = "CV Image Set Push Source";
    public static string CVImageSetPushSourceAXFileName = "CVImageSetPushSource.ax";

    /// <summary>
    /// Likewise differs from nullRenderer only by the prefix, so the two renderers are told apart
    /// by the exact string.
    /// </summary>
    public static string CVNullRenderer = "CV Null Renderer";
    public static string CVNullRendererAXFileName = "CVNullRenderer.ax";
    #endregion

    #region Elecard

    /// <summary>
    /// The first and fifth display names in this region are identical, while their module file
    /// names differ. A lookup by display name alone cannot choose between those two decoder builds.
    /// </summary>
    public static string elecardMpeg2VideoDecoder = "Elecard MPEG2 Video Decoder";
    public static string elecardMpegVideoDecoderV34FileName = "EmpegVideoDec34.ax";
    public static string elecardMpeg2VideoDecoderSDDisPlayName = "AmdElecard MPEG2 Video Decoder";
    public static string elecardMpegVideoDecoderV41SDFileName = "EmpegVideoDecSD41.ax";
    public static string elecardMpeg2VideoDecoderV41HDDisplayName = "Elecard MPEG2 Video Decoder";
    public static string elecardMpegVideoDecoderV41HDFileName = "EmpegVideoDecHD41.ax";

    /// <summary>
    /// Same display text as elecardAACDecoder below, but the module file names differ in one
    /// letter's case and spelling. Only the module name tells the two entries apart.
    /// </summary>
    public static string elecardAudioDecoder = "Elecard AAC Audio Decoder";
    public static string elecardAudioDecoderAXFileName = "EacAudioDec.ax";
    public static string elecardMPEGAudioDecoder = "Elecard Audio Decoder";
    public static string elecardMPEGAudioDecoderAXFileName = "EmpgAudioDec.ax";

    public static string elecardMpegDemultiplexerFilterName = "Elecard MPEG Stream Demultiplexer";
    public static string elecardMPEGDemultiplexerAXFileName = "EmpgDemux.ax";

    public static string elecardMP4DemultiplexerFilterName = "Elecard MP4 Demultiplexer";
    public static string elecardMP4DemultiplexerAXFileName = "EmpDemux.ax";

    public static string elecardStreamCorrector = "Elecard Stream Corrector";
    public static string elecardStreamCorrectorAXFileName = "EmpAdjust.ax";

    public static string elecardCSC = "Elecard AVC Color Converter";
    public static string elecardCSCAXFileName = "EAVCCsc.ax";

    public static string elecardCSC2 = "Elecard AVC Color Converter 2";
    public static string elecardCSC2AXFileName = "EAVCCsc2.ax";

    public static string elecardVideoScaler = "Elecard AVC Video Scaler";
    public static string elecardVideoScalerAXFileName = "EAVCScale.ax";

    public static string elecardAVCDecoderHD = "Elecard AVC Video Decoder HD";
    public static string elecardAVCDecoderHDAXFileName = "EAVCDecHD.ax";

    public static string elecardAVCDecoder = "Elecard AVC Video Decoder";
    public static string elecardAVCDecoderAXFileName = "EAVCDec.ax";

    public static string elecardLATMDemultiplexer = "Elecard AAC Latm Demultiplexer";
    public static string elecardLATMDemultiplexerAXFileName = "EAACLatmDemux.ax";

    public static string elecardAACDecoder = "Elecard AAC Audio Decoder";
    public static string elecardAACDecoderAXFileName = "EaacAudioDec.ax";

    /// <summary>
    /// Most encoders and muxers in this region pair a display name with a module file. Several
    /// display names include a version tag in the text, so a version change means editing the name
    /// used for lookups.
    /// </summary>
    public static string ElecardAVCVideoEncoderHD = "Elecard AVC Video Encoder HD v2.5";
    public static string ElecardAVCVideoEncoderHDAXFileName = "EAVCEncHD25.ax";

    public static string ElecardAACAudioEncoder = "Elecard AAC Audio Encoder";
    public static string ElecardAACAudioEncoderAXFileName = "EaacEncode.ax";

    public static string ElecardMPEGAudioEncoder = "Elecard Audio Encoder";
    public static string ElecardMPEGAudioEncoderAXFileName = "EmpgAudioEnc.ax";

    public static string ElecardMPEGMuxer = "Elecard Mpeg Stream Mux";
    public static string ElecardMPEGMuxerAXFileName = "EmpMux.ax";

    public static string MainConceptMP4Muxer = "MainConcept MP4 Muxer";
    public static string MainConceptMP4AXFileName = "MP4Muxmc.ax";

    public static string MainConceptAVCEncoder = "Elecard AVC Video Encoder";
    public static string MainConceptAVCEncoderAXFileName = "EAVCEncAX.ax";

    public static string AX64AVCEncoder = "AX64 AVC Encoder";
    public static string AX64AVCEncoderAXFileName = "AX64AVCEnc.ax";

    public static string ElecardM4Muxer = "Elecard MP4 MUX";
    public static string ElecardMP4MuxerAXFileName = "EmpMP4.ax";

    public static string ElecardFileSink = "Elecard File Sink";
    public static string ElecardFileSinkAXFileName = "EmpSink.ax";

    public static string ElecardDeinterlacer = "Elecard Deinterlacer";
    public static string ElecardDeinterlacerAXFileName = "EddDEC.ax";
    #endregion

    #region Intel
    /// <summary>
    /// The hardware and software encoder names differ only in the H/W versus S/W marker, so
    /// matching on the rest of the name hits both.
    /// </summary>
    public static string IntelQSVAVCVideoEncoderHW = "Intel(R) AVC Encoder H/W v0.3";
    
    public static string IntelQSVAVCVideoEncoderHWAXFileName = "ICSVideoEncoderAVCHW.ax";
    public static string IntelQSVAVCVideoEncoderSW = "Intel(R) AVC Encoder S/W v0.3";
    public static string IntelQSVAVCVideoEncoderSWAXFileName = "ICSVideoEncoderAVCSW.ax";
    /// <summary>
    /// Shares its module file with IntelMPEG2VideoAXFileName below, while the two display names
    /// differ. One binary therefore backs both decoder entries.
    /// </summary>
    public static string IntelQSVAVCVideoDecoder = "Intel(R) Video Decoder v0.3";
    public static string IntelQSVAVCVideoDecoderAXFileName = "ICSVideoDecoder.ax";

    public static string IntelQSVAACCAudioEncoder = "Intel(R) AAC-LC Encoder v0.3";
    public static string IntelQSVAACAudioEncoderAXFileName = "ICSAudioEncoderAAC.ax";

    public static string IntelQSVMP4Mux = "Intel(R) MP4 Mux v0.3";
    public static string IntelQSVMP4MuxAXFileName = "ICSMux.ax";

    public static string IntelMPEG2VideoDecoder = "Intel(R) Video Decoder v0.8.0.2921";
    public static string IntelMPEG2VideoAXFileName = "ICSVideoDecoder.ax";
    #endregion

    #region GDCL
    /// <summary>
    /// Each filter in this region has a display name and an .ax module in adjacent fields,
    /// following the same convention as the regions above.
    /// </summary>
    public static string gdclWMParserDisplayName = "GDCL WM Parser/Scripter";
    public static string gdclWMParserAxFileName = "GDCLWMScript.ax";

    public static string gdclMP4DemuxDisplayName = "GDCL MP4 Demuxer";
    public static string gdclMP4DemuxAxFileName = "GDCLMP4Demux.ax";

    public static string gdclMP4MuxDisplayName = "GDCL Mp4 Muxer";
    public static string gdclMP4MuxAxFileName = "GDCLMP4Mux.ax";
    #endregion GDCL 

    #region Agava
    public static string matrixMixer = "Matrix Mixer";
    public static string matrixMixerAXFileName = "MatrixMixer.ax";
    #endregion Agava 

    #region Agava
    public static string agavaSync = "AGAVA Sync Filter";
    public static string agavaSyncAXFileName = "AGAVAQTSource_CT_MSW7.ax";
    #endregion Agava 

    #region Medialooks
    public static string medialooksQTSource = "Medialooks QuickTime File Source";
    public static string medialooksQTSourceAXFileName = "QTSource.ax";
    #endregion Medialooks 

    #region WinTV

    /// <summary>
    /// These three device filters have display names only, with no module file members, so they can
    /// be found by name alone.
    /// </summary>
    public static string WinTVColorSpaceConverter = "Hauppauge WinTV 1Click Color Space Converter";
    public static string WinTVColorSpaceConverter2 = "Hauppauge Win TV 3D Color Space Converter";
    public static string WinTVPVRUSB2MPEGEncoder = "Hauppauge WinTV PVR USB2 MPEG Encoder";

    #endregion

    #region Cyberlink

    public static string cyberlinkMpegMuxer = "CL MPEG Muxer";
    public static string cyberlinkMpegMuxerAXFileName = "CLMPG2Mux.ax";
    #endregion

    #region MainConcept

    /// <summary>
    /// Two AC3 decoder display names are listed with different modules, so choosing between them
    /// depends on which field the caller reads.
    /// </summary>
    public static string ac3Decoder = "AC3 Audio Decoder";
    public static string ac3DecoderAXFileName = "Win7AC3DecDShow.ax";
    public static string mainconceptImageScaler = "MainConcept Image Scaler";
    public static string mainconceptImageScalerAXFileName = "ImageScalerDShow_H3.ax";
    public static string mainconceptAC3Decoder = "MainConcept AC3 Decoder";
    public static string mainconceptAC3DecoderAXFileName = "AC3DecoderDShow2_H3.ax";
    public static string mainconceptAudioConverter = "MainConcept Audio Converter";
    public static string mainconceptAudioConverterAXFileName = "AudioConverterDShow3_H3.ax";
    /// <summary>
    /// This splitter name has no module file beside it, unlike the other entries in the region.
    /// </summary>
    public static string mainconceptMpegSplitter = "MpegSplitter StreamBufferSource";

    #endregion

    #region FlashVideoSource
    public static string flashVideoSource = "Flash Video Source";
    #endregion

    #region DivX

    /// <summary>
    /// This decoder lists both an .AX module and a separate library file, so installing or checking
    /// it involves two binaries.
    /// </summary>
    public static string divXDecoder = "CV DivX Decoder DMO";
    public static string divXDecoder6AXFileName = "DivX.Decoder.AX";
    public static string divXDecoder6LibFileName = "divx_files.dll";
    public static string divXDecoder51 = "CV DivX.Decoder.DMO.v5.1";
    public static string divxEncoder = "DivX Encoder";
    #endregion

    #region Xvid
    /// <summary>
    /// The decoder again pairs an .AX module with a library file, the same two-file layout as the
    /// decoder region above.
    /// </summary>
    public static string xvidDecoder = "Xvid Video Codec";
    public static string xvidDecoderAXFileName = "Xvid.AX";
    public static string xvidDecoderLibFileName = "xvid32.dll";
    #endregion

    #region LAV Video Decoder
    /// <summary>
    /// The identifier prefix and the string name different things. The value, not the identifier,
    /// decides which filter a lookup finds; the same holds for the audio decoder region below.
    /// </summary>
    public static string divXAVCDecoder = "LAV Video Decoder";
    public static string divXAVCDecoderAXFileName = "LAVVideo.ax";
    #endregion

    #region LAV Audio Decoder
    public static string divXAACDecoder = "LAV Audio Decoder";
    public static string divXAACDecoderAXFileName = "LAVAudio.ax";
    #endregion

    #region LAV Video C Decoder
    public static string lavVideoCDecoder = "LAV Video C Decoder";
    public static string lavDecoderAXFileName = "lavf.ax";
    #endregion LAV Video C Decoder

    #region Xvid
    public static string xvidEncoder = "xvid beta1 x64 Encoder [Based on Xvid 1.1.0]";
    #endregion

    #region gbPVR 2010
    public static string gbPVRPushSource = "ImagePushSource";
    #endregion

    #region Monogram

    public static string monogramAACDecoder = "CV AAC Decoder";
    public static string monogramAACDecoderAXFileName = "CVAACDec.ax";

    #endregion

    #region ffdshow to D
    /// <summary>
    /// The audio and video display names share the one module file named below them.
    /// </summary>
    public static string ffdshowAudioDecoder = "ffdshow Audio Decoder";
    public static string ffdshowMPEG4VideoDecoder = "ffdshow MPEG-4 Video Decoder";
    public static string ffdshowDecoderAxFileName = "ffdshow.ax";
    #endregion

    #region Grabber Sample
    /// <summary>
    /// A separate filter from sampleGrabber further up. The two names differ in word order and
    /// prefix, and each field returns only its own text.
    /// </summary>
    public static string grabberSample = "CV Sample Grabber";
    public static string grabberSampleAXFileName = "CVSamplegrabber.ax";
    #endregion

    #region ffmpeg
    public static string ffmpegExeFileName = "CVFFMpeg.exe";
    #endregion

    #region Pins
    /// <summary>
    /// MPEG2_TIF_PIN and MPEG2_TIF_PIN2 give two alternative names for the same pin. MPEG2_5_PIN
    /// and MPEG2_5_PIN2 hold the same two strings in swapped order, so trying the first name and
    /// then the second searches in opposite orders for the two pairs.
    /// </summary>
    public static string MPEG2_TIF_PIN = "MPEG2 TIF";

    public static string MPEG2_TIF_PIN2 = "Transport In";

    public static string MPEG2_SECTION_TBL_PIN = "MPEG-2 Sections";
    public static string MPEG2_SECTION_TBL_PIN2 = "Sections 000";

    /// <summary>
    /// Each preview pin pair gives a descriptive name and a numbered one. The numbered form carries
    /// the pin's number in its text, so a renumbered pin needs the second string changed.
    /// </summary>
    public static string MPEG2_VIDEO_PREVIEW_PIN = "Video Preview";
    public static string MPEG2_VIDEO_PREVIEW_PIN2 = "Video 001";

    public static string MPEG2_AUDIO_PREVIEW_PIN = "Audio Preview";
    public static string MPEG2_AUDIO_PREVIEW_PIN2 = "Audio 101";

    public static string MPEG2_5_PIN = "Transport In";
    public static string MPEG2_5_PIN2 = "MPEG2 TIF";

    public static string AC3_AUDIO_PIN = "AC3";

    /// <summary>
    ///   The tele text pin.
    /// </summary>
    public static string TELE_TEXT_PIN = "DVBSubtitle";

    public static string BITMAP_SUBTITLE_PIN = "BitMap Subtitle";
    public static string H264_VIDEO_PIN = "H264 Video";

    /// <summary>
    /// AAC_AUDIO_PIN is a prefix of this name, so a prefix match on the plain AAC name also accepts
    /// the LATM pin, while an exact match keeps them apart.
    /// </summary>
    public static string AAC_LATM_AUDIO_PIN = "AAC LATM";

    public static string PSI_PIN = "PSI";
    public static string AAC_AUDIO_PIN = "AAC";

    public static string TS_PIN = "TS";
    #endregion
    #endregion

    #region Tuner Information

    /// <summary>
    /// The old and new tuner prefixes differ in letter case and in the trailing underscore.
    /// Registry names ignore case, so the difference that matters is the underscore, and a scan for
    /// both must test them separately.
    /// </summary>
    public static string REG_TUNER_REG_PREFIX_OLD = "TUNER";
    public static string REG_TUNER_REG_PREFIX = "Tuner_";
    /// <summary>
    /// This value name also begins with REG_TUNER_REG_PREFIX, so any scan that collects values by
    /// that prefix will pick it up too.
    /// </summary>
    public static string REG_TUNER_NAME = "Tuner_Name";
    public static string REG_TUNER_FREEVIEW_SCAN = "Freeview_Channels_Saved";
    public static string REG_PRECEDENT_DIFF_TUNERS_NUMBER = "PrecedentDifferentCvTunersNumber";

    #endregion

    #region legacy reg entry

    /// <summary>
    /// Legacy subkey names are bare single names, not full paths. They are opened relative to
    /// whatever parent key the caller already holds, unlike the full SOFTWARE paths in the next
    /// region.
    /// </summary>
    public static string REG_SUBKEY_NAME_CV_Culture = "Culture";
    public static string REG_SUBKEY_NAME_CV_LIBRARY = "CV_LIBRARY";
    public static string REG_SUBKEY_NAME_CV_DVR = "CV_DVR";
    public static string REG_SUBKEY_NAME_CV_247 = "CV_247";
    public static string REG_SUBKEY_NAME_CV_HOME = "CV_HOME";
    public static string REG_SUBKEY_NAME_CV_LIVE = "CV_LIVE";
    public static string REG_SUBKEY_NAME_CV_PLAYER = "CV_PLAYER";
    public static string REG_SUBKEY_NAME_CV_MEDIASTORE = "CV_MEDIASTORE";

    #endregion

    #region CV UPDATED REGISTRY SUB KEY FOR NEW 247 SERVICE
    /// <summary>
    /// These paths name WOW6432Node literally, the node where 64-bit Windows keeps the 32-bit view
    /// of HKLM\SOFTWARE. On 32-bit Windows that node does not exist, so the paths resolve only on
    /// 64-bit systems.
    /// </summary>
    public static string REG_SUBKEY_ElvaRia = @"SOFTWARE\WOW6432Node\ElvaRia";
    public static string REG_SUBKEY_CV_Library = @"SOFTWARE\WOW6432Node\ElvaRia\Library";
    public static string REG_SUBKEY_CV_DVR = @"SOFTWARE\WOW6432Node\ElvaRia\DVR";
    public static string REG_SUBKEY_CV_247 = @"SOFTWARE\WOW6432Node\ElvaRia\24x7";
    public static string REG_SUBKEY_CV_247_CLOUD = @"SOFTWARE\WOW6432Node\ElvaRia\24x7Cloud";
    public static string REG_SUBKEY_CV_HOME = @"SOFTWARE\WOW6432Node\ElvaRia\HOME";
    public static string REG_SUBKEY_CV_LIVE = @"SOFTWARE\WOW6432Node\ElvaRia\LIVE";
    public static string REG_SUBKEY_CV_PLAYER = @"SOFTWARE\WOW6432Node\ElvaRia\PLAYER";
    public static string REG_SUBKEY_CV_MEDIASTORE = @"SOFTWARE\WOW6432Node\ElvaRia\MEDIASTORE";
    /// <summary>
    /// Base path for every codec settings subkey in the next region, so it must stay above them in
    /// the file.
    /// </summary>
    public static string REG_SUBKEY_CV_CODEC = @"SOFTWARE\WOW6432Node\ElvaRia\Codecs";
    #endregion

    #region Filters Setting

    //Intel H264 Encoder HW
    public static string REG_SUBKEY_Intel_Encoder = REG_SUBKEY_CV_CODEC + "\\Intel_Encoder";

    //HVR2200
    public static string REG_SUBKEY_HVR2200_FALLBACK =
      REG_SUBKEY_CV_CODEC + "\\Hauppauge WinTV HVR-2200 Fallback";

    //Elecard MPEG2 video decoder v3.4 & v4.1
    public static string REG_SUBKEY_ELECARD_MPG_VIDEO_DEC =
      REG_SUBKEY_CV_CODEC + "\\Elecard_MPEG2_Video_Decoder";
    /// <summary>
    /// Like every subkey in this region, the path is REG_SUBKEY_CV_CODEC plus a backslash and a
    /// name, built once during initialization. Static initializers run in textual order, so moving
    /// REG_SUBKEY_CV_CODEC below these lines would make them read null and produce paths that begin
    /// with a bare backslash. Reassigning REG_SUBKEY_CV_CODEC later leaves these already-built
    /// paths unchanged.
    /// </summary>
    public static string REG_SUBKEY_ELECARD_MPG_VIDEO_DEC_SD =
      REG_SUBKEY_CV_CODEC + "\\Elecard_MPEG2_Video_Decoder_SD";
    public static string REG_SUBKEY_ELECARD_MPG_VIDEO_DEC_HD =
      REG_SUBKEY_CV_CODEC + "\\Elecard_MPEG2_Video_Decoder_HD";

    //Elecard AAC decoder & Latm decoder
    public static string REG_SUBKEY_ELECARD_AAC_AUDIO_DEC =
      REG_SUBKEY_CV_CODEC + "\\Elecard_AAC_Audio_Decoder";

    //Elecard AAC-LC audio encoder
    public static string REG_SUBKEY_ELECARD_AAC_AUDIO_ENC =
      REG_SUBKEY_CV_CODEC + "\\Elecard_AAC_Audio_Encoder";

    //Elecard AVC Decoder HD
    public static string REG_SUBKEY_ELECARD_AVC_VIDEO_DEC =
      REG_SUBKEY_CV_CODEC + "\\Elecard_AVC_Video_Decoder_HD";

    //Elecard AVC Encoder HD V2.5
    public static string REG_SUBKEY_ELECARD_AVC_VIDEO_ENC =
      REG_SUBKEY_CV_CODEC + "\\Elecard_AVC_Video_Encoder_HD_V2_5";

    //Elecard MPEG audio encoder & decoder
    public static string REG_SUBKEY_ELECARD_MPEG_AUDIO_ENC =
      REG_SUBKEY_CV_CODEC + "\\Elecard_MPEG_Audio_Encoder";

    //MainConcept AVCEncoder
    public static string REG_SUBKEY_MAINCONCEPT_AVC_VIDEO_ENC =
      REG_SUBKEY_CV_CODEC + "\\MainConcept_AVC_Video_Encoder";

    //Elecard AVC Color Space Converter
    public static string REG_SUBKEY_ELECARD_CSC = REG_SUBKEY_CV_CODEC + "\\Elecard_AVC_CSC";

    //Elecard AVC Color Space Converter 2
    public static string REG_SUBKEY_ELECARD_CSC2 = REG_SUBKEY_CV_CODEC + "\\Elecard_AVC_CSC_2";

    //Elecard AVC Video Scaler
    public static string REG_SUBKEY_ELECARD_VIDEO_SCALER =
      REG_SUBKEY_CV_CODEC + "\\Elecard_AVC_Video_Scaler";

    //MainConcept Image Scaler
    public static string REG_SUBKEY_MAINCONCEPT_IMG_SCALER =
      REG_SUBKEY_CV_CODEC + "\\MainConcept_Image_Scaler";

    //Elecard MPEG Elementary Stream MUX
    public static string REG_SUBKEY_ELECARD_MPEG_MUXER =
      REG_SUBKEY_CV_CODEC + "\\Elecard_MPEG_Muxer";

    //Elecard MP4 Mux
    public static string REG_SUBKEY_ELECARD_MP4_MUXER = REG_SUBKEY_CV_CODEC + "\\Elecard_MP4_Muxer";

    //Elecard MP4 Demuxer
    public static string REG_SUBKEY_ELECARD_MP4_DEMUXER =
      REG_SUBKEY_CV_CODEC + "\\Elecard_MP4_Demuxer";

    //Elecard AAC-LC sink
    public static string REG_SUBKEY_ELECARD_SINK = REG_SUBKEY_CV_CODEC + "\\Elecard_AAC_Sink";

    //MainConcept AC3 audio convertor
    public static string REG_SUBKEY_MAINCONCEPT_AUDIO_CONVERTER =
      REG_SUBKEY_CV_CODEC + "\\MainConcept_Audio_Converter";
    /// <summary>
    /// The two MainConcept subkeys differ only in their last segment, so audio conversion and AC3
    /// decoding keep separate settings under the codec key.
    /// </summary>
    public static string REG_SUBKEY_MAINCONCEPT_AC3_AUDIO_DECODER =
      REG_SUBKEY_CV_CODEC + "\\MainConcept_AC3_Audio_Decoder";

    #endregion

    #region Debug information

    // Intel H.264 encode g_HW setting

    public static string REG_INTEL_H264ENCODE_HW = "IntelH264Encode_HW";

    // HVR2200 Fallback switch

    public static string REG_HVR_2200_FALLBACK = "Hauppauge_HVR2200_Fallback";

    //Channel scan Number to only scan the number of channel specified by this number

    public static string REG_DEBUG_CHANNEL_SCAN_NUMBER = "DebugChannelScanNumber";

    // Ignore zero reception quality worst case

    public static string REG_IGNORE_ZERO_RECEPTION = "IgnorZeroReception";
    #endregion
    
    #region Announced APIs
    // MP3 acmEncoder

    public static string mp3ACMWrapperSubKey = @"SOFTWARE\Microsoft\Windows NT\CurrentVersion\drivers.desc";

    /// <summary>
    /// Both ACM paths sit under SOFTWARE\Microsoft\Windows NT\CurrentVersion and have no
    /// WOW6432Node segment. Which registry view they reach therefore depends on the bitness of the
    /// process that opens them.
    /// </summary>
    public static string mp3ACMDescriptionSubKey = @"SOFTWARE\Microsoft\Windows NT\CurrentVersion\ACM";

    /// <summary>
    /// The entry name in lower case. Registry value names ignore case, so it finds the same entry
    /// as l3codecp.acm spelled with a capital, but an ordinal string comparison does not.
    /// </summary>
    public static string mp3ACMWrapperSubKeyStrName1 = @"l3codecp.acm";

    public static string mp3ACMWrapperSubKeyStrName2 = @"Fraunhofer IIS MPEG Layer-3 Codec (professional)";

    public static string mp3DriverDescription = @"The Fraunhofer IIS MPEG Layer-3 Codec (professional) is highly tuned for superior sound quality and transparency.";
    #endregion

    #region Misc Register settings

    /// <summary>
    /// Names in this region are registry value names, not key paths, and are looked up inside one
    /// of the subkeys above. Registry lookups ignore case but not spelling, so changing any of
    /// these strings hides settings already stored under the old name, even if the name looks
    /// misspelled.
    /// </summary>
    public static string REG_SRT_LOG = "SRTLog";
    public static string REG_ELECARD_CSC = "ElecardCSC";
    public static string REG_RECORD_FORMAT = "RecordFormat";
    public static string REG_SubtitleEnable = "SubtitleEnable";
    public static string REG_TS_RT_INDEXING = "Timeshift_RealTime_Indexing";
    public static string REG_CSC = "ForceCscFilterInstallation";
    public static string REG_VMR = "VMR";
    public static string REG_ELECARD_HA = "ElecardHardwareAcceleration";
    public static string REG_ENABLE_HD = "EnableHD";
    public static string REG_DEBUG = "DebugMode";
    public static string REG_OBLETRA_HOSTNAME = "hostname";
    public static string REG_IncludeAllChannels = "IncludeAllChannels";
    public static string REG_MPEG_VIDEO_DECODER = "MPEG_Video_Decoder";


    /// <summary>
    /// The REG_V_ strings differ from one another, so a stored choice can be matched against each
    /// in turn. The first one contains spaces and a version, while the others use underscores.
    /// </summary>
    public static string REG_V_ElecardMPEGVideoDecoder_V34 = @"Elecard MPEG2 Video Decoder v3.4";
    public static string REG_V_ElecardMPEGVideoDecoder_SD_V41 =
      @"ElecardMPEGVideoDecoder_SD_v4.1";

    public static string REG_V_ElecardMPEGVideoDecoder_HD_V41 =
      @"ElecardMPEGVideoDecoder_HD_v4.1";

    public static string REG_V_MSNativeMPEGVideoDecoder = @"MSNativeMPEGVideoDecoder";
    public static string REG_V_Intel_MediaSDK_MPEGVideoDecoder = @"Intel_MediaSDK_MPEGVideoDecoder";

    public static string REG_CV_CODEC_INSTALL_PATH = "InstallPath";

    public static string REG_AnalogueTVScan = "AnalogueTVScan";

    public static string REG_DVBTScanMode = "DVBTScanMode";

    public static string REG_UseXvidEncoder = "UseXvidEncoder";
    public static string REG_INTELLIGENTPLAYBACK = "IntelligentPlaback";
    public static string REG_SUBKEY_PES_SUBTITLE = "PESSubtitle";
    public static string REG_USE_MatrixMixer = "Use MatrixMixer";
    public static string REG_MUX_SUBTITLE_DVRMS = "MuxSubtitleToDVRMS";
    public static string REG_OVERLAY_TEXT = "OverlayText";
    public static string REG_OUTPUT_HEIGHT = "OutputHeight";
    public static string REG_INTEL_QSV = "IntelQSV";

    /// <summary>
    /// Named like a setting but carries no REG_ prefix. It is still just a string, used wherever
    /// the caller chooses.
    /// </summary>
    public static string UseXVid = "UseUnregistered_XviD_v";
    public static string REG_CaptureFolder = "CaptureFolder";
    public static string REG_CaptureFileFullName = "CaptureFileFullName";
    public static string REG_KEEP_SOURCE_AR = "KeepAspectRatio";

    public static string REG_DVBT_TELETEXT = "TeletextEnabled";

    /// <summary>
    /// Current names and _legacy names are kept side by side, so both forms remain available to
    /// callers. The pairs for port and quality below follow the same scheme.
    /// </summary>
    public static string REG_LIVE_STREAMING_MODE = "StreamingMode";
    public static string REG_LIVE_AUDIO_STREAMING_legacy = "AudioStreaming";
    public static string REG_LIVE_VIDEO_STREAMING_legacy = "VideoStreaming";


    public static string REG_LIVE_STREAMING_PORT = "LivePort";
    public static string REG_LIVE_STREAMING_PORT_legacy = "ASFStreamingPort";

    public static string REG_LIVE_AUDIO_STREAMING_BUFFER_TIME = "AudioStreamingBufferTime";
    public static string REG_LIVE_STREAMING_QUALITY = "StreamingQuality";
    public static string REG_LIVE_STREAMING_QUALITY_legacy = "ASFStreamingQuality";
    public static string REG_SS_MAX_SEEKBACK_DURATION = "MaxSeekbackDuration";
    public static string REG_DVR_COMPOSITE_INPUT_INDEX = "CompositeInputDeviceRouteIndex";
    public static string REG_DVR_COMPOSITE_VIDEO_STANDARD = "CompositeVideoFormat";

    /// <summary>
    /// The value of this name is a long string with no spaces, like most names in this region.
    /// </summary>
    public static string REG_247MANAGER_LIVE_STREAMING_CONNECTED =
      "CV247ManagerSalesForceConnectedKey";

    public static string REG_OLD_BGT_3600_TUNER = "OldBGT3600Tuner";
    public static string REG_RECORDINGMODE = "RecordingMode";
    public static string REG_RECORDWHILEPREVIEWING = "RecordWhilePreviewing";
    public static string REG_NOPREVIEW = "NoPreview";
    public static string REG_RECEPTION_LOCK_TIME = "ReceptionLockTime";

    /// <summary>
    /// The two device-enable names differ only by the digit 2, so a prefix test on the first also
    /// matches the second.
    /// </summary>
    public static string REG_COLOSSUS_ENABLED = "ColossusEnabled";
    public static string REG_COLOSSUS2_ENABLED = "Colossus2Enabled";
    public static string REG_DVBT_AUDIO = "DVBTAudio";

    public static string REG_MP4_ENCODE_PROFILE = "MP4EncodeProfile";
    public static string REG_MP4_ENCODE_PROFILE_LOCAL_EXPORT = "MP4EncodeProfileLocalExport";
    public static string REG_LOCAL_EXPORT = "LocalExport";

    /// <summary>
    /// REG_MP4_ENCODER_NAME names the setting, and the four REG_MP4_ENCODER_VALUE_ strings are its
    /// possible contents. Two of them contain a slash, which is fine in registry data but not in a
    /// file name.
    /// </summary>
    public static string REG_ENCODING_MP4 = "EncodingMp4";
    public static string REG_MP4_ENCODER_NAME = "Mp4Encoder";
    public static string REG_MP4_ENCODER_VALUE_ELECARD = "Elecard";
    public static string REG_MP4_ENCODER_VALUE_MAINCONCEPT = "Mainconcept";
    public static string REG_MP4_ENCODER_VALUE_INTEL_SW = "IntelS/W";
    public static string REG_MP4_ENCODER_VALUE_INTEL_HW = "IntelH/W";

    public static string REG_MP3_OUTPUT_BITRATE = "AudioOutputBitrate";

    public static string REG_VIDEO_TRANSCODING = "VideoTranscoding";

    #endregion

    #region Interface Files Version

    /// <summary>
    /// Holds a copy of MPEG2_TIF_PIN taken during initialization, not a dotted number like its
    /// neighbours. It does not follow later assignments to that field.
    /// </summary>
    public static string MCE_MPEG2_SECTION_TABLE_VERSION = MPEG2_TIF_PIN;
    /// <summary>
    /// Each non-empty version here has two to four numeric parts, the form System.Version.Parse
    /// accepts. Parsing matters for comparison: as Version, "3.48" is greater than "3.9" because 48
    /// &gt; 9, while an ordinal string comparison ranks "3.48" lower.
    /// </summary>
    public static string MCE_MPEG2_DEMUX_VERSION = "1.0.2600.5512";
    public static string MCE_BDA_NETWORK_PROVIDER_VERSION = "1.0.2600.5512";
    public static string MCE_MPEG2_SI_PSI_PARSER_VERSION = "";
    public static string MCE_MPEG2_TIF_VERSION = "2010.7.30";
    public static string MCE_SBE_VERSION_XP_SP = "1.1.7100.424";
    public static string ac3DecoderVersion =
      "15.9.7.1";
    public static string mainconceptAC3DecoderVersion = "15.9.0.2";
    public static string audioConverterVersion = "11.6.0.3";
    public static string ElecardMpegVideoDecoderVersion = "3.48";
    public static string ElecardMpegVideoDecoderSDVersion = "4.1";
    public static string ElecardMpegVideoDecoderHDVersion = "4.1";
    public static string ElecardMpegAudioDecoderVersion = "2.0.1.5"; //used by ASI dab tuner
    public static string ElecardStreamCorrectorVersion = "2.9.1.0";
    public static string ElecardColorSpaceConverterVersion = "2.9.10.8";
    public static string MainConceptImageScalerVersion = "3.12.0.8";
    public static string MSNativeMPEGVideoDecoderVersion = "11.0.6000.6324";
    public static string IntelMediaSDKMPEGVideoDecoderVersion = "0.8.2921.0";
    public static string IntelMediaSDKAVCVideoDecoderVersion = "0.3.0.0";
    public static string LAVVideoDecoderVersion = "0.57.1.0";
    public static string ElecardMpegDemultiplexerVersion = "2.9.5.4";
    public static string ElecardLATMDemultiplexerVersion = "2.9.2.9";
    public static string ElecardAACAudioDecoderVersion = "2.9.1.9";
    public static string ElecardAVCVideoDecoderVersion = "2.9.10.8";
    public static string ElecardMP4MultiplexerVersion = "1.6.0.0";
    public static string XP_MP3_ENCODER_FILE_VERSION = "2.69.0.9";
    public static string VISTA_MP3_ENCODER_FILE_VERSION = "2.72.0.10";
    public static string HVR1300_DRIVER_VERSION = "2.10.24048";
    #endregion

    #region Error codes

    /// <summary>
    /// Error codes are stored as negative int values, so they can be compared directly with an
    /// HRESULT held in an int or with COMException.HResult without any cast.
    /// </summary>
    public const int Err_RequestedResourceInUse = -2147024726;
    public const int Err_DeviceNotFunctioning = -2147024865;
    public const int Err_InsufficientSystemResources = -2147023446;

    #endregion

    #region Executables

    /// <summary>
    /// File names only, with no directory. Callers resolve them against a folder of their choice.
    /// </summary>
    public static string CV_LIB_SERVER_EXE = "CV_LibraryUploader.exe";
    public static string CV_LIB_MANAGER_EXE = "CV_LibraryMgr.exe";
    #endregion

    #region DLL's

    /// <summary>
    /// Assembly file names listed as plain strings; the first matches this project's own output
    /// name.
    /// </summary>
    public static string CAPTUREANDCONVERT_DLL = "CaptureAndConvert.dll";
    public static string DIGITALVIDEORECORDER_DLL = "DigitalVideoRecorder.dll";
    public static string CV_EDIT_PLAY_DLL = "CV_Edit_Play.dll";

    #endregion

    #region Hardcoded TuningSpaceName

    /// <summary>
    /// The two custom tuning-space names share a prefix and differ by the DVBS token, so prefix
    /// matching on the shared part returns both.
    /// </summary>
    public static string DVBT_TUNING_SPACE_CV = "ElvaRia_Tuning_Space";
    public static string DVBS_TUNING_SPACE_CV = "ElvaRia_DVBS_Tuning_Space";
    public static string DVBT_TUNING_SPACE_DEFAULT = "Default DVB-T Tuning Space";

    /// <summary>
    /// Marshal.StringToHGlobalUni copies the string into unmanaged memory as null-terminated UTF-16
    /// and returns its address. The block stays valid until Marshal.FreeHGlobal is called on it,
    /// and reading these fields needs an unsafe context. The source string must be declared above;
    /// if it were null here the call would return a zero pointer.
    /// </summary>
    public static unsafe char* DVBT_TUNINGSPACE_NAME_DEFAULT =
      (char*)Marshal.StringToHGlobalUni(DVBT_TUNING_SPACE_DEFAULT).ToPointer();
    /// <summary>
    /// A separate unmanaged copy made the same way. Changing DVBT_TUNING_SPACE_CV after
    /// initialization does not alter the text this pointer refers to.
    /// </summary>
    public static unsafe char* DVBT_TUNINGSPACE_NAME_CV =
      (char*)Marshal.StringToHGlobalUni(DVBT_TUNING_SPACE_CV).ToPointer();
    public static unsafe char* DVBS_TUNINGSPACE_NAME_CV =
      (char*)Marshal.StringToHGlobalUni(DVBS_TUNING_SPACE_CV).ToPointer();

    #endregion

    #region ANALOG xml parsing

    /// <summary>
    /// Same file name as CC_XML_ANALOG_CHANNEL_MAPPINGS_FILE near the end of the class, so the two
    /// fields name one file. The root element text also equals the file name without its extension.
    /// </summary>
    public static string XML_ANLG_INFO_FILE = "AnalogChannelMappings.xml";
    public static string XML_ANLG_VALIDATE_DTD = "AnalogChannelMappings.dtd";
    public static string XML_ANLG_ROOT_ELEMENT = "AnalogChannelMappings";
    public static string XML_ANLG_ELEM_CHANNEL = "channel";

    /// <summary>
    /// Attribute names are case-sensitive in XML, so videoFrequency and audioFrequency must keep
    /// their mixed case to match the file.
    /// </summary>
    public static string XML_ANLG_ATTR_INDEX = "index";
    public static string XML_ANLG_ATTR_VIDEO_FREQ = "videoFrequency";
    public static string XML_ANLG_ATTR_AUDIO_FREQ = "audioFrequency";

    #endregion

    #region Mapping file for freeview

    /// <summary>
    /// The DVR variant holds identical text, so both fields name one file and differ only in which
    /// caller uses them.
    /// </summary>
    public static string XML_FREEVIEW_CHANNELS = "FreeviewChannels.xml";

    public static string XML_FREEVIEW_CHANNELS_DVR = "FreeviewChannels.xml";


    #endregion

    #region DVBT xml fileformat defines

    /// <summary>
    /// Names in the PSI XML format are case-sensitive. Most are lower case with underscores, but
    /// XML_ATTR_AC3 is upper case and must be written that way in files.
    /// </summary>
    public static string XML_ROOT_ELEMENT = "psi";
    public static string XML_ELEM_NETWORK = "network";
    public static string XML_ELEM_SERVICE = "service";

    public static string XML_ATTR_NUMBER = "number";
    public static string XML_ATTR_FREQ = "frequency";
    public static string XML_ATTR_BANDWIDTH = "bandwidth";
    public static string XML_ATTR_ONID = "onid";
    public static string XML_ATTR_TSID = "tsid";
    public static string XML_ATTR_SID = "sid";
    public static string XML_ATTR_VIDEO_STREAM = "video_stream";
    public static string XML_ATTR_NAME = "name";
    public static string XML_ATTR_AUDIO_STREAM = "audio_stream";
    public static string XML_ATTR_AC3 = "AC3";
    public static string XML_ATTR_TELETEXT_PID = "teletext_pid";
    public static string XML_ATTR_PCR_PID = "pcr_pid";
    public static string XML_ATTR_PMT_PID = "pmt_pid";

    #endregion

    #region EPG.xml tag information

    /// <summary>
    /// EPG element names must match the XML exactly, spelling included. The start-timestamp element
    /// is written star_timestamp here, so files produced and read through this constant use that
    /// name.
    /// </summary>
    public static string XML_EPG_VALIDATE_DTD = "epg.dtd";
    public static string XML_EPG_ROOT_ELEMENT = "epg";

    /// <summary>
    /// Several EPG element names repeat the PSI attribute texts (bandwidth, frequency, network,
    /// onid, tsid, sid). Here they name elements rather than attributes, so the same word plays a
    /// different structural role in the two formats.
    /// </summary>
    public static string XML_EPG_ELEM_BANDWIDTH = "bandwidth";
    public static string XML_EPG_ELEM_FREQUENCY = "frequency";
    public static string XML_EPG_ELEM_NETWORK = "network";
    public static string XML_EPG_ELEM_ONID = "onid";
    public static string XML_EPG_ELEM_TSID = "tsid";
    public static string XML_EPG_ELEM_SID = "sid";
    public static string XML_EPG_ELEM_TITLE = "title";
    public static string XML_EPG_ELEM_DESCRIPTION = "description";
    public static string XML_EPG_ELEM_SUBCHANNEL = "subchannel";
    public static string XML_EPG_ELEM_CHANNEL = "channel";
    public static string XML_EPG_ELEM_PROGRAM = "program";
    public static string XML_EPG_ELEM_PROG_ID = "prog_id";
    public static string XML_EPG_ELEM_STARTTIMESTAMP = "star_timestamp";
    public static string XML_EPG_ELEM_STOPTIMESTAMP = "stop_timestamp";
    public static string XML_EPG_ELEM_STARTTIME = "start_time";
    public static string XML_EPG_ELEM_STOPTIME = "stop_time";
    public static string XML_EPG_ELEM_DEFAULT_AUTHORITY = "";
    #endregion

    #region 247Config.xml

    /// <summary>
    /// Root element, country-code attribute and file name for the configuration file, kept together
    /// so readers and writers share them.
    /// </summary>
    public static string _247_XML_ATTR_ROOT = "root";
    public static string _247_XML_ATTR_COUNTRY_CODE = "country_code";
    public static string _247_CONFIG_XML_FILE = "247Config.xml";

    #endregion

    #region DVBT2 Supporting countries

    /// <summary>
    /// These codes also follow dialling codes. 971 and 673 still fit in a short, which tops out at
    /// 32767.
    /// </summary>
    public const short MAL_COUNTRY_CODE = 60;
    public static String MAL_COUNTRY_NAME = "Malaysia";
    public const short SGL_COUNTRY_CODE = 65;
    public static String SGL_COUNTRY_NAME = "Singapore";

    public const short CHN_COUNTRY_CODE = 86;
    /// <summary>
    /// This name is all lower case, and USA_COUNTRY_NAME below is just "US", unlike the full names
    /// elsewhere. A default case-sensitive comparison against user-facing text will therefore not
    /// match them.
    /// </summary>
    public static String CHN_COUNTRY_NAME = "china";

    public const short JPN_COUNTRY_CODE = 81;
    public static String JPN_COUNTRY_NAME = "Japan";

    public const short VNM_COUNTRY_CODE = 84;
    public static String VNM_COUNTRY_NAME = "Vietnam";


    public const short ARE_COUNTRY_CODE = 971;
    public static String ARE_COUNTRY_NAME = "United Arab Emirates";

    public const short BRE_COUNTRY_CODE = 673;
    public static String BRE_COUNTRY_NAME = "Brunei Darussalam";
    public const short USA_COUNTRY_CODE = 1;
    public static String USA_COUNTRY_NAME = "US";
    #endregion

    #region Other
    /// <summary>
    /// Two steps of this granularity, 2 × 5,000,000, equal DvrMsSplitPointOffset below; both use
    /// 100-ns units.
    /// </summary>
    public const long DvrMsGranularity = 5000000; // 500msec in 100-nsec units
    public const int MAXIMUM_STREAM_SUPPORTED = 2;
    /// <summary>
    /// 10,000,000 × 100 ns = 1 s, the same count as ONE_HUNDRED_NANO_SECONDS further down.
    /// </summary>
    public const long DvrMsSplitPointOffset = 10000000; // 1sec in 100-nsec units
    /// <summary>
    /// These values match Windows geographical location identifiers for the three countries, and
    /// OTHER_GEOID = -1 marks any other location.
    /// </summary>
    public const int AUS_GEOID = 12;
    public const int NZ_GEOID = 183;
    public const int UK_GEOID = 242;
    public const int OTHER_GEOID = -1;

    public static String HDTVChannelKeyword = "HDTV";

    public static string DVR_KB_LINK = "http://elvaria.example/kb";

    public const int MAX_KEY_FRAME_DIFFERENCE = 300;
    public const long INTERLEAVING_FREQ = 400000;
    /// <summary>
    /// On the same 100-ns scale as the fields above, 7,500,000 is 1.5 × DvrMsGranularity.
    /// </summary>
    public const long AUDIO_PREROLL = 7500000; //750 ms
    public const uint DEFAULT_MP3_OUTPUT_BITRATE = 320;
    /// <summary>
    /// Follows from the default bit rate above: 320 kbit/s × 1000 / 8 = 40,000 bytes per second, so
    /// the two constants must be changed together.
    /// </summary>
    public const uint DEFAULT_MP3_OUTPUT_AVG_BYTES_PER_SEC = 40000;
    /// <summary>
    /// The volume range runs from -10000 up to 0, with MAX_AUDIO_VOLUME as the upper end. A value
    /// above zero or below the minimum lies outside it.
    /// </summary>
    public const int MINIMUM_AUDIO_VOLUME = -10000;
    public const int MAX_AUDIO_VOLUME = 0;
    public static string FFDSHOW_VIDEO_DECODER_DISP_NAME = "ffdshow raw video filter";
    public static string PCM_DISP_NAME = "00000001-0000-0010-8000-00aa00389b71";
    #endregion

    #region System Configuration

    // DVR System Profileless file naming
    public static string DVR_SYSTEM_PROFILE_XML = "DVRSystemProfile.xml";
    /// <summary>
    /// Computed once during initialization from the current date, formatted as day, abbreviated
    /// month and year with the spaces replaced by underscores, giving a name with no spaces, which
    /// an XML element name cannot contain. The date is frozen for the life of the process, and the
    /// month abbreviation comes from the current culture because no culture is passed.
    /// </summary>
    public static string DVR_SYSTEM_PROFILE_ROOT_NODE = "DVRSystemProfile_" + DateTime.Now.Date.ToString("dd MMM yyyy").Replace(" ", "_");

    public static string DVR_SYSTEM_OS_NODE = "OS";
    public static string DVR_SYSTEM_OS_TOTAL_RAM = "Installed_RAM";

    public static string DVR_SYSTEM_Processor_NODE = "Processor";
    /// <summary>
    /// The processor names here all match property names of the WMI Win32_Processor class, and the
    /// node names use underscores or single words, so they also work as XML element names.
    /// </summary>
    public static string DVR_SYSTEM_Processor_CURRENTCLOCKSPEED = "CurrentClockSpeed";
    public static string DVR_SYSTEM_Processor_EXTCLOCK = "ExtClock";
    public static string DVR_SYSTEM_Processor_NUMBEROFCORES = "NumberOfCores";
    public static string DVR_SYSTEM_Processor_NUMBEROFLOGICALPROCESSORS = "NumberOfLogicalProcessors";
    public static string DVR_SYSTEM_Processor_PROCESSORTYPE = "ProcessorType";

    public static string DVR_SYSTEM_VideoAdapter_NODE = "Video_Adapter";
    public static string DVR_SYSTEM_VideoAdapter_RAM = "RAM";
    public static string DVR_SYSTEM_VideoAdapter_NAME = "Name";
    public static string DVR_SYSTEM_VideoAdapter_COLOR_DEPTH = "CurrentBitsPerPixel";
    public static string DVR_SYSTEM_VideoAdapter_REFRESH_RATE = "CurrentRefreshRate";
    public static string DVR_SYSTEM_VideoAdapter_INFFILENAME = "InfFilename";
    public static string DVR_SYSTEM_VideoAdapter_INFSECTION = "InfSection";
    public static string DVR_SYSTEM_VideoAdapter_INSTALLEDDRIVERS = "InstalledDrivers";
    public static string DVR_SYSTEM_VideoAdapter_VIDEOARCHITECTURE = "VideoArchitecture";
    public static string DVR_SYSTEM_VideoAdapter_VIDEOMEMORYTYPE = "VideoMemoryType";
    public static string DVR_SYSTEM_VideoAdapter_VIDEOMODE = "VideoMode";
    public static string DVR_SYSTEM_VideoAdapter_VIDEOPROCESSOR = "VideoProcessor";
    #endregion
    #region DivXDll

    // DivXDll version to be installed in conjunction with DivX8
    public static string DivXDllVersion = "8.2.0";
    #endregion

    #region MPEG4 Profile

    //Sample time = 10000000/ fps
    public const long DEFAULT_PAL_AVGTIMEPERSECOND = 400000; //25  fps
    /// <summary>
    /// By the formula above, 10,000,000 / 333,667 ≈ 29.97 frames per second; exactly 30 would be
    /// 333,333. The PAL value gives 10,000,000 / 400,000 = 25.
    /// </summary>
    public const long DEFAULT_NTSC_AVGTIMEPERSECOND = 333667; //30 fps
    /// <summary>
    /// The default smoothness of 50 sits midway in the range from MINIMUM_VIDEO_SMOOTHNESS (0) to
    /// MAXIMUM_VIDEO_SMOOTHNESS (100).
    /// </summary>
    public const uint DEFAULT_VIDEO_SMOOTHNESS = 50;
    public const uint MINIMUM_VIDEO_SMOOTHNESS = 0;
    public const uint MAXIMUM_VIDEO_SMOOTHNESS = 100;
    /// <summary>
    /// 80,000,000 × 100 ns = 8 s, against a 3 s minimum of 30,000,000 declared below, so the
    /// default allows between one and two minimum spacings plus slack.
    /// </summary>
    public const long DEFAULT_MAX_KEY_FRAME_SPACING = 80000000;
      //8 sec which means every 8 sec there would be a key frame. 
    public const long MINIMUM_KEY_FRAME_SPACING = 30000000; // 3.0 sec

    /// <summary>
    /// The HD and SD legacy frame sizes both have fixed ratios: 720/576 = 1.25 and 512/384 ≈ 1.333.
    /// </summary>
    public const uint DEFAULT_HD_WIDTH_WMV_LEGACY = 720;
    public const uint DEFAULT_HD_HEIGHT_WMV_LEGACY = 576;
    public const uint DEFAULT_SD_WIDTH_WMV_LEGACY = 512;
    public const uint DEFAULT_SD_HEIGHT_WMV_LEGACY = 384;

    /// <summary>
    /// Applied to the 720×576 legacy HD size, 720/576 × 64/45 = 1.25 × 1.4222 ≈ 1.778, which is
    /// 16:9.
    /// </summary>
    public const byte HD_16_9_PIXEL_ASPECT_RATIO_X = 64;
    public const byte HD_16_9_PIXEL_ASPECT_RATIO_Y = 45;
    /// <summary>
    /// Applied to the 512×384 legacy SD size, 512/384 × 4/3 = 16/9, the same display shape as the
    /// HD pair above.
    /// </summary>
    public const byte SD_16_9_PIXEL_ASPECT_RATIO_X = 4;
    public const byte SD_16_9_PIXEL_ASPECT_RATIO_Y = 3;

    /// <summary>
    /// With 720×576, 1.25 × 48/45 = 4/3, so this pair yields 4:3 on the HD legacy size.
    /// </summary>
    public const byte HD_4_3_PIXEL_ASPECT_RATIO_X = 48;
    public const byte HD_4_3_PIXEL_ASPECT_RATIO_Y = 45;
    /// <summary>
    /// With square pixels, 512×384 is already 4:3, so a 1:1 ratio keeps that shape.
    /// </summary>
    public const byte SD_4_3_PIXEL_ASPECT_RATIO_X = 1;
    public const byte SD_4_3_PIXEL_ASPECT_RATIO_Y = 1;
    #endregion

    #region WMV Profile

    /// <summary>
    /// Codec labels here are display text. Several differ only by a trailing word, so exact
    /// matching is needed to pick one.
    /// </summary>
    public static string CODEC_WMAudioV91 = "WMA 9.1";

    public static string CODEC_WMAudioV91_PROFESSIONAL = "WMA 9.1 Voice";
    public static string CODEC_WMAudioV92 = "WMA 9.2";
    public static string CODEC_WMAudioV10_PROFESSIONL = "WMA 10 Professional";
    public static string CODEC_WMVideoVC1 = "VC-1";
    public static string CODEC_WMVideoV9 = "WMV 9";
    public static string CODEC_WMVideoV8 = "WMV 8";
    public static string CODEC_WMVideoV7 = "WMV 7";
    public static string CODEC_WMVideoV9_SCREEN = "WMV 9 Screen";

    public const uint DEFAULT_SAMPLE_PER_SECOND = 48000;

    /// <summary>
    /// The rates form two halving chains, 48000 → 24000 → 12000 and 44100 → 22050 → 11025, plus
    /// 16000 on its own.
    /// </summary>
    public const uint DEFAULT_SAMPLE_PER_SECOND2 = 44100;
    public const uint DEFAULT_SAMPLE_PER_SECOND3 = 24000;
    public const uint DEFAULT_SAMPLE_PER_SECOND4 = 22050;
    public const uint DEFAULT_SAMPLE_PER_SECOND5 = 16000;
    public const uint DEFAULT_SAMPLE_PER_SECOND6 = 12000;
    public const uint DEFAULT_SAMPLE_PER_SECOND7 = 11025;

    public const uint VBR_AUDIO_MAXIMUM_BITRATE = 288072; //9+2=48.026 Kbps
    /// <summary>
    /// Per its comment this is 2000 ms, and the video maximum buffer of 5000 below is on the same
    /// scale, 2.5 times longer.
    /// </summary>
    public const uint VBR_AUDIO_PEAK_BUFFER = 2000; //2secs

    public const ushort DEFAULT_AUDIO_BITS_PER_SAMPLE = 16;
    
    /// <summary>
    /// In both SD and HD the maximum is 1.5 × the average: 1,000,000 → 1,500,000 and 2,000,000 →
    /// 3,000,000.
    /// </summary>
    public const uint VBR_VIDEO_SD_AVERAGE_BITRATE = 1000000;
    public const uint VBR_VIDEO_SD_MAXIMUM_BITRATE = 1500000;
    public const uint VBR_VIDEO_HD_AVERAGE_BITRATE = 2000000;
    public const uint VBR_VIDEO_HD_MAXIMUM_BITRATE = 3000000;
    public const uint VBR_VIDEO_MAX_BUFFER = 5000;
     
    #endregion

    #region CV Home Profile

    public const uint CBR_VIDEO_AVG_BITRATE_CV_HOME = 300000; //300 kbps
    /// <summary>
    /// 640 × 360 gives 640/360 ≈ 1.778, a 16:9 frame.
    /// </summary>
    public const uint Default_Height_CV_Home = 360;
    public const uint Default_Width_CV_Home = 640;
    public const uint VIDEO_MAX_BUFFER_CV_HOME = 5000;
      //The max buffer is measure in msec that illustrate 1 sec unit.

    public const uint AUDIO_MAX_BUFFER_CV_HOME = 5000;

    public const uint DEFAULT_VIDEO_SMOOTHNESS_CV_HOME = 60;
    /// <summary>
    /// The same constant appears as audio bitrate here, while the sample rate below is the 44100
    /// value from the WMV profile list.
    /// </summary>
    public const uint CBR_AUDIO_AVERAGE_BITRATE_CV_HOME = 48024; //48 kbps
    public const uint AUDIO_SAMPLE_PER_SECOND_CV_HOME = 44100;

    /// <summary>
    /// Profile names are the only strings in this region. Each encodes its aspect ratio in its
    /// suffix, and the 14:9 one sits between the 4:3 and 16:9 ones.
    /// </summary>
    public static String Profile_CV_HOME_4_3 = "Profile_CV_HOME_4_3";
    public static String Profile_CV_HOME_16_9 = "Profile_CV_HOME_16_9";
    public static String Profile_CV_HOME_14_9 = "Profile_CV_HOME_14_9";
    #endregion

    #region CV LIB/DVR/247 Profile

    public const uint CV_LIB_AUDIO_AVERAGE_BITRATE = 128040;
      //128 kbps - old value is 192kb/s since 2014-06-05
    public const uint CV_LIB_AUDIO_SAMPLE_PER_SECOND = 44100;
    /// <summary>
    /// Two bit depths are given, 24 and 16. The second equals DEFAULT_AUDIO_BITS_PER_SAMPLE, so
    /// either can serve as the 16-bit choice.
    /// </summary>
    public const uint CV_LIB_AUDIO_CHANNEL_NUMBER = 2;
    public const uint CV_LIB_AUDIO_BIT_DEPTH = 24;
    public const uint CV_LIB_AUDIO_BIT_DEPTH2 = 16;

    /// <summary>
    /// On the 100-ns scale of DEFAULT_MAX_KEY_FRAME_SPACING, 40,000,000 is 4 s, half the default
    /// and above the 3 s minimum.
    /// </summary>
    public const uint CV_LIB_MAX_KEY_FRAME_SPACING = 40000000;
    public const uint CV_LIB_VIDEO_SMOOTHNESS = 50;

    public const uint CV_LIB_VIDEO_MAX_BUFFER = 5000;
    /// <summary>
    /// These four bitrates equal the WMV profile's VBR video values above, but they are separate
    /// constants, so changing one set leaves the other as it was.
    /// </summary>
    public const uint CV_LIB_VIDEO_VBR_HD_AVERAGE_BITRATE = 2000000;
    public const uint CV_LIB_VIDEO_VBR_HD_PEAK_BITRATE = 3000000;
    public const uint CV_LIB_VIDEO_VBR_SD_AVERAGE_BITRATE = 1000000;
    public const uint CV_LIB_VIDEO_VBR_SD_PEAK_BITRATE = 1500000;

    public const uint CV_LIB_SD_EX_QUALITY = 80;

    #endregion

    #region Screen Profile
    public const uint CV_SCREEN_VIDEO_BUFFER = 5000;
    /// <summary>
    /// Screen capture uses 400,000, less than half the 1,000,000 SD average above.
    /// </summary>
    public const uint CV_SCREEN_VIDEO_BIT_RATE_DEFAULT = 400000; // 400 kbps
    #endregion

    #region Intel H264 Encoder
    public const uint CV_INTEL_AVC_ENCODE_BITRATE_MIN = 1000;
    #endregion 

    #region CV LIVE Profile

    public const uint CV_LIVE_AUDIO_AVERAGE_BITRATE = 320032; //320 kbps
    /// <summary>
    /// The low-latency defaults use a different sample rate and bitrate from the standard live
    /// audio above, so the two audio modes do not share one pair of values.
    /// </summary>
    public const uint CV_LIVE_DEFAULT_LOW_LATENCY_AUDIO_BPS = 63000;
    public const uint CV_LIVE_AUDIO_SAMPLE_PER_SECOND = 44100;
    public const uint CV_LIVE_DEFAULT_LOW_LATENCY_AUDIO_SPS = 48000;
    public const uint CV_LIVE_AUDIO_CHANNEL_NUMBER = 2;
    public const uint CV_LIVE_AUDIO_BIT_DEPTH = 16;

    public const uint CV_LIVE_AUDIO_MAX_BUFFER = 5000;

    public const uint CV_LIVE_VIDEO_MAX_BUFFER = 5000;

    public const uint CV_LIVE_DEFAULT_VIDEO_SMOOTHNESS = 80;

    /// <summary>
    /// DVB-T live video gets 1.5 times the bitrate of the capture-filter path: 1,500,000 against
    /// 1,000,000.
    /// </summary>
    public const uint CV_LIVE_VIDEO_CBR_BITRATE_DVBT = 1500000;
    public const uint CV_LIVE_VIDEO_CBR_BITRATE_CAPTURE_FILTER = 1000000;
    /// <summary>
    /// Same number as Default_Height_CV_Home but a separate constant.
    /// </summary>
    public const uint CV_LIVE_Default_Height_DVBT = 360;

    public const uint CV_LIVE_Default_Height_Composite_16_by_9 = 404; //576 * (16 /9) * (4 / 3)
    public const uint CV_LIVE_Default_Height_Composite_4_by_3 = 540; //576 * 4 / 3
    #endregion

    #region WMProfile
    //This profile has been renamed to CVSD_PROFILE_NAME, kept for back-compatibility only
    public static string WM_PROFILE_DIGITAL_TV = "ElvaRia Standard Definition";
    #endregion

    #region MISC
    //Min 10 FPS to error in order to find a valid fps.
    public static double MIN_VALID_FPS = 9;

    //Max 31 FPS to error in order to find a valid fps.
    public static double MAX_VALID_FPS = 32;

    /// <summary>
    /// Same text as WM_PROFILE_DIGITAL_TV just above, so a profile stored under either name is
    /// found by both fields.
    /// </summary>
    public static string CVSD_PROFILE_NAME = "ElvaRia Standard Definition";
    public static string CVHD_PROFILE_NAME = "ElvaRia High Definition";
    public static string CVVOB2WMV_PROFILE_NAME = "CV PAL VOB to MPEG2";
    public static string ORIGIN_PROFILE_NAME = "Origin";
    #endregion

    #region Master Volume Scale
    /// <summary>
    /// The derived fields below read these three at initialization. Their order matters, and a
    /// later change to any of them does not recompute the step or default.
    /// </summary>
    public static float minimal_master_audio_volume = -80;
    public static float maximal_master_audio_volume = 0;
    public static float medium_master_audio_volume = 30;
    /// <summary>
    /// (0 − (−80)) / 30 = 80 / 30 ≈ 2.667 per step.
    /// </summary>
    public static float stepdelta_master_audio_volume = (maximal_master_audio_volume - minimal_master_audio_volume) / medium_master_audio_volume;
    /// <summary>
    /// −80 + 2.667 × 20 ≈ −26.67, i.e. twenty steps up from the minimum and ten steps short of the
    /// maximum.
    /// </summary>
    public static float default_master_audio_volume = minimal_master_audio_volume + stepdelta_master_audio_volume * 20;
    #endregion

    #region GetFilterState PendingTimeOut
    /// <summary>
    /// The filter-state wait is twice the graph-state wait, 10000 against 5000.
    /// </summary>
    public const int GET_FILTER_STATE_TIME_OUT = 10000;
    public const int GET_GRAPH_STATE_TIME_OUT = 5000;
    #endregion

    #region Miscellaneous number
    //1000000000ns / 100 = 10000000 hundred nanoseconds
    public const long ONE_HUNDRED_NANO_SECONDS = 10000000;
    //Total 16 tuners are supported.
    public const int MAXIMUM_TUNER_NUMBER = 16;
    #endregion

    #region 247 Settings
    public static string OBLETRA_INSTALL_FOLDER = "247";
    /// <summary>
    /// OBLETRA_DVBS and OBLETRA_DVBS_FOLDER hold the same text, one as a label and one as a folder
    /// name.
    /// </summary>
    public static string OBLETRA_DVBS = "DVBS";
    public static string OBLETRA_DVBS_FOLDER = "DVBS";
    #endregion
    // CV Live 
    public static string CV_LIVE_DEFAULT_PATH_TO_CONFIG_FILE = @"CVLiveConfig.xml";
    /// <summary>
    /// The two paths differ only in the case of one letter. Windows paths usually ignore case, so
    /// they can name the same folder, while a string comparison treats them as different.
    /// </summary>
    public static string CV_LIVE_DEFAULT_PATH_TO_ASX_FOLDER = @"Liveweb^CVLive";
    public static string CV_LIVE_DEFAULT_PATH_TO_ARCHIVING_FOLDER = @"LiveWeb^CVLive";

    #region CV Live Config Information
    /// <summary>
    /// Element and attribute names for the live configuration file. The external-URI and
    /// channel-scan entries use lower case with underscores, and XML matching is case-sensitive.
    /// </summary>
    public static string XML_CV_CONFIG_ROOT_ELEMENT = "cvconfig";
    public static string XML_CV_CONFIG_ATTR_KEY = "key";
    public static string XML_CV_CONFIG_ATTR_VALUE = "value";
    public static string XML_CV_CONFIG_EXTERNALURL = "external_uri";
    public static string XML_CV_CONFIG_CHANNELSCAN = "channelscan";
    #endregion

    #region CC XML file parse

    /// <summary>
    /// Names in this format use mixed case, such as Ref against href. XML matching is
    /// case-sensitive, so each must be written exactly as given here.
    /// </summary>
    public static string CC_XML_ROOT = "ctx";
    public static string CC_XML_TITLE = "Title";
    public static string CC_XML_AUTHOR = "Author";
    public static string CC_XML_COPYRIGHT = "Copyright";
    public static string CC_XML_BANNER = "Banner";
    public static string CC_XML_LOGURL = "LogUrl";
    public static string CC_XML_REF = "Ref";
    public static string CC_XML_HREF = "href";

    /// <summary>
    /// Same text as XML_ANLG_INFO_FILE, so both fields name one file.
    /// </summary>
    public static string CC_XML_ANALOG_CHANNEL_MAPPINGS_FILE = "AnalogChannelMappings.xml";

    #endregion


    #region Tuner detection information

    /// <summary>
    ///   HVR1300 Line In Slot (Slot 4)
    /// </summary>
    public static uint T1_2_PCI_SLOT_NUMBER = 4;

    /// <summary>
    ///   Nova T 500 & HVR1200 Line In Slot (Slot 3)
    /// </summary>
    public static uint T3_4_PCI_SLOT_NUMBER = 3;

    /// <summary>
    ///   HVR1700 Line In Slot (Slot 2)
    /// </summary>
    public static uint T5_6_PCI_SLOT_NUMBER = 2;

    /// <summary>
    /// Each second slot number is double the first: 4 → 8, 3 → 6, 2 → 4.
    /// </summary>
    public static uint T1_2_PCI_SLOT_NUMBER2 = 8;

    public static uint T3_4_PCI_SLOT_NUMBER2 = 6;

    public static uint T5_6_PCI_SLOT_NUMBER2 = 4;

    /// <summary>
    /// Legacy names must match exactly. Two have a space after WinTV and two do not, so the spacing
    /// is part of each value.
    /// </summary>
    public static string LEGACY_TUNER_NAME_HVR1300 = "WinTV (HVR-1300)";

    public static string LEGACY_TUNER_NAME_HVR1700 = "WinTV (HVR-1700)";

    public static string LEGACY_TUNER_NAME_NOVA_T_500 = "WinTV(Nova-T-usb2)";

    public static string LEGACY_TUNER_NAME_NOVA_TD_500 = "WinTV(Nova-TD-usb2)";

    #endregion

    #region EPG scan information

    /// <summary>
    /// Port, EIT section cap and now/next cap; the EIT cap of 5000 is 25 times the now/next cap of
    /// 200.
    /// </summary>
    public const int BROADCAST_HTTP_PORT = 1111;
    public const int MAX_EIT_TABLE_SECTIONS_LIMIT = 5000;
    public const int MAX_NOWNEXT_EPG_TABLE_SECTIONS_LIMIT = 200;

    #endregion

    /// <summary>
    /// Valid heights run from 100 to 1080, with a lower legacy ceiling of 720.
    /// </summary>
    public const uint MINIMUM_VALID_VIDEO_Height = 100;
    public const uint MAXIMUM_VALID_VIDEO_Height = 1080;
    public const uint MAXIMUM_VALID_VIDEO_Height_LEGACY = 720;

    #region Structured Archiving
    /// <summary>
    /// Environment.NewLine is two characters on Windows, so splitting chapter IDs on this delimiter
    /// needs a string separator, not a single char.
    /// </summary>
    public static string VIDEO_CHAPTER_ID_DELIMITER = Environment.NewLine;
    #endregion
    #region Highest resolution of WMP folder
    /// <summary>
    /// Heights rise from 144 to 1080. The BL and MP tokens in the names split them at 480/576, and
    /// the bitrate tables below follow the same tokens.
    /// </summary>
    public const uint MP4_BL_144P_VIDEO_Height = 144;
    public const uint MP4_BL_240P_VIDEO_Height = 240;
    public const uint MP4_BL_360P_VIDEO_Height = 360;
    public const uint MP4_BL_480P_VIDEO_Height = 480;
    public const uint MP4_MP_576P_VIDEO_Height = 576;
    public const uint MP4_MP_720P_VIDEO_Height = 720;
    public const uint MP4_MP_1080P_VIDEO_Height = 1080;
    #endregion Highest resolution of WMP folder

    #region ElvaRia Low Profile MP4 MP_720p Bit Rate
    /// <summary>
    /// Low-profile video bitrates rise with height, except that 720p and 1080p share 2500. The
    /// value alone cannot tell those two apart.
    /// </summary>
    public const int MP4_CVLOW_BL_144P_VIDEO_BITRATE = 186;
    public const int MP4_CVLOW_BL_240P_VIDEO_BITRATE = 300;
    public const int MP4_CVLOW_BL_360P_VIDEO_BITRATE = 400;
    public const int MP4_CVLOW_BL_480P_VIDEO_BITRATE = 700;
    public const int MP4_CVLOW_MP_576P_VIDEO_BITRATE = 1100;
    public const int MP4_CVLOW_MP_720P_VIDEO_BITRATE = 2500;
    public const int MP4_CVLOW_MP_1080P_VIDEO_BITRATE = 2500;

    public const int MP4_CVLOW_BL_144P_AUDIO_BITRATE = 24;
    /// <summary>
    /// An encoder-specific override: 32 instead of 24 for the 144p audio entry.
    /// </summary>
    public const int MP4_CVLOW_BL_144P_AUDIO_BITRATE_Elecard = 32;
    public const int MP4_CVLOW_BL_240P_AUDIO_BITRATE = 60;
    public const int MP4_CVLOW_BL_360P_AUDIO_BITRATE = 96;
    public const int MP4_CVLOW_BL_480P_AUDIO_BITRATE = 128;
    public const int MP4_CVLOW_MP_576P_AUDIO_BITRATE = 128;
    public const int MP4_CVLOW_MP_720P_AUDIO_BITRATE = 128;  
    public const int MP4_CVLOW_MP_1080P_AUDIO_BITRATE = 192;  
    #endregion

    #region ElvaRia High Profile MP4 MP_720p Bit Rate 
    /// <summary>
    /// The high profile has no 144p or plain 720p video entry, so those heights must take their
    /// value from another table.
    /// </summary>
    public const int MP4_CVHIGH_BL_240P_VIDEO_BITRATE = 400;
    public const int MP4_CVHIGH_BL_360P_VIDEO_BITRATE = 700;
    public const int MP4_CVHIGH_BL_480P_VIDEO_BITRATE = 900;
    public const int MP4_CVHIGH_MP_576P_VIDEO_BITRATE = 2000;
    /// <summary>
    /// An alternative 576p rate below MP4_CVHIGH_MP_576P_VIDEO_BITRATE: 1500 against 2000.
    /// </summary>
    public const int MP4_CVHIGH_MP_576P_VIDEO_BITRATE_15 = 1500; //officially default bitrate is 1500k for target file 1280 x 720
    public const int MP4_CVHIGH_MP_1080P_VIDEO_BITRATE = 3500;

    public const int MP4_CVHIGH_BL_240P_AUDIO_BITRATE = 60;
    public const int MP4_CVHIGH_BL_360P_AUDIO_BITRATE = 96;
    public const int MP4_CVHIGH_BL_480P_AUDIO_BITRATE = 128;
    public const int MP4_CVHIGH_MP_576P_AUDIO_BITRATE = 192;
    public const int MP4_CVHIGH_MP_720P_AUDIO_BITRATE = 192;
    public const int MP4_CVHIGH_MP_1080P_AUDIO_BITRATE = 192;
    #endregion ElvaRia High Profile MP4 MP_720p Bit Rate

    #region ElvaRia Standalone 247 Manager MP4 MP_720i [For legacy support, not any more]
    /// <summary>
    /// The HD rate of 3500 equals MP4_CVHIGH_MP_1080P_VIDEO_BITRATE, and the SD rate of 2000 equals
    /// the high-profile 576p rate.
    /// </summary>
    public const int MP4_STANDALONE_247_MANAGER_VIDEO_BITRATE_SD = 2000; 
    public const int MP4_STANDALONE_247_MANAGER_VIDEO_BITRATE_HD = 3500;
     
    public const int MP4_STANDALONE_247_MANAGER_AUDIO_BITRATE = 128;
    #endregion ElvaRia Standalone 247 Manager MP4 MP_720i

    #region Media Foundation HEAAC Transcoding

    /// <summary>
    /// Names a dictionary, distinct from the second name below by its final digit.
    /// </summary>
    public static string HuffmanDictionaryName1 = "huff_dic1";

    // Reserved for future use
    public static string HuffmanDictionaryName2 = "huff_dic2";

    #endregion

    #region Continues Timecode

    //Default frequency is a value to round elapsed time to avoid too many event being fired too frequently
    public static double DEFAULT_PAL_FPS = 25;
    /// <summary>
    /// The doubled rate is 2 × DEFAULT_PAL_FPS, so 25 becomes 50. The offset and audio-image values
    /// are both 100.
    /// </summary>
    public static double DEFAULT_PAL_FPS_DOUBLED = 50;
    public static double DEFAULT_PAL_FPS_OFFSET = 100;

    public static double DEFAULT_AUDIO_IMAGE_FPS = 100;

    #endregion

    #region PID Information

    /// <summary>
    ///   Program Association Table (ISO/IEC 13818-1)
    /// </summary>
    public const ushort PID_PAT = 0x0000;

    /// <summary>
    ///   Program Association Table Section (ISO/IEC 13818-1)
    /// </summary>
    public const byte TID_PAT = 0x00;

    /// <summary>
    ///   Program Map Table Section
    /// </summary>
    public const byte TID_PMT = 0x02;

    /// <summary>
    ///   Network Information Table
    /// </summary>
    public const ushort PID_NIT = 0x0010;

    /// <summary>
    ///   Network Information Section - Actual Network
    /// </summary>
    public const byte TID_NIT_SECTION_ACTUAL_NT = 0x40;

    /// <summary>
    ///   Network Information Section - Other Network
    /// </summary>
    public const byte TID_NIT_SECTION_OTHER_NT = 0x41;

    /// <summary>
    ///   Service Description Table
    /// </summary>
    public const ushort PID_SDT = 0x0011;

    /// <summary>
    ///   Service Description Section - Actual Transport Stream
    /// </summary>
    public const byte TID_SDT_ACTUAL_TS = 0x42;

    /// <summary>
    ///   Service Description Section - Other Transport Stream
    /// </summary>
    public const byte TID_SDT_OTHER_TS = 0x46;

    /// <summary>
    ///   Event Information Table
    /// </summary>
    public const ushort PID_EIT = 0x0012;

    /// <summary>
    ///   Event Information Section - p/f | Actual Transport Stream
    /// </summary>
    public const byte TID_EIT_SECTION_ACTUAL_TS_PF = 0x4E;

    /// <summary>
    ///   Event Information Section - p/f | Other Transport Stream
    /// </summary>
    public const byte TID_EIT_SECTION_OTHER_TS_PF = 0x4F;

    /// <summary>
    ///   Event Information Section - schedule | Actual Transport Stream
    /// </summary>
    public const byte TID_EIT_SECTION_ACTUAL_TS_SCHEDULE_START = 0x50;

    /// <summary>
    ///   Event Information Section - schedule | Actual Transport Stream
    /// </summary>
    public const byte TID_EIT_SECTION_ACTUAL_TS_SCHEDULE_END = 0x5F;

    /// <summary>
    ///   Event Information Section - schedule | Other PID_EPG
    /// </summary>
    public const byte TID_EIT_SECTION_OTHER_TS_SCHEDULE_START = 0x60;

    /// <summary>
    ///   Event Information Section - schedule | Other PID_EPG
    /// </summary>
    public const byte TID_EIT_SECTION_OTHER_TS_SCHEDULE_END = 0x6F;

    /// <summary>
    ///   Running Status Table
    /// </summary>
    public const ushort PID_RNT = 0x0016;

    /// <summary>
    ///   Running Status Section
    /// </summary>
    public const byte TID_RNT = 0x79;

    /// <summary>
    ///   Bouquet Association Table
    /// </summary>
    public const ushort PID_BAT = 0x0011;

    /// <summary>
    ///   Bouquet Association Section
    /// </summary>
    public const byte TID_BAT = 0x4A;

    #endregion

    #region CRID integration
    /// <summary>
    /// Ends with a slash, so an identifier can be appended directly to form a full CRID without
    /// adding a separator.
    /// </summary>
    public static string CRID_PREFIX = "crid://elvaria.example/";
    /// <summary>
    /// Same text as CV_LIB_SERVER_EXE without the .exe extension.
    /// </summary>
    public static string CV_LIBRARY_SERVICE_NAME = "CV_LibraryUploader";
    #endregion

    public static string SBETempFolderName = "Temp";

    #region Supported tuners

    /// <summary>
    /// These device names are separate from the like-named fields in TUNER_FILTERS used by the
    /// source arrays above, so changing one set does not change the other.
    /// </summary>
    public static string HAUPPAUGE_HVR_1300 = "Hauppauge WinTV-HVR1300 DVB-T/Hybrid PVR";
    public static string HAUPPAUGE_HVR_1700 = "Hauppauge WinTV-HVR1700 DVB-T";
    public static string HAUPPAUGE_HVR_2200 = "Hauppauge WinTV-HVR-2200";
    public static string HAUPPAUGE_HVR_2205 = "Hauppauge WinTV-HVR-2205";
    public static string HAUPPAUGE_NOVA_T_500 = "Hauppauge WinTV Nova-T 500 DVB-T";
    public static string HAUPPAUGE_NOVA_TD_500 = "Hauppauge WinTV Nova-T 500 Dual DVB-T";
    public static string HAUPPAUGE_COLOSSUS = "Hauppauge WinTV 885 USB DVB-T Analog TV Capture, Exclusively for ElvaRia";
    public static string HAUPPAUGE_COLOSSUS2 = "Hauppauge WinTV 885 USB DVB-T Analog TV Duplex, Exclusively for ElvaRia";
    public static string HAUPPAUGE_HVR_1975 = "Hauppauge WinTV-HVR-1975";
    public static string BLACKGOLD_BGT_3620 = "Black Gold BG-U2F2";

    #endregion

    #region Tuner Environment Notify

    /// <summary>
    /// As names of Windows mutexes they carry no Global\ prefix, which places them in the
    /// session-local namespace. Both mutexes share the 10000 timeout declared below.
    /// </summary>
    public static string CV_DVBT_EPG_FILE_MUTEX = "CV_DVBT_EPG_FILE_MUTEX";

    public static string CV_DVBS_Frequency_FILE_MUTEX = "CV_DVBS_Frequency_FILE_MUTEX";

    public const int CV_MUTEX_TIME_OUT = 10000;

    #endregion
    
    #region Smooth Streaming settings
    /// <summary>
    /// The low rate equals CV_LIVE_DEFAULT_LOW_LATENCY_AUDIO_BPS, and the three levels step by
    /// 32,000: 63000, 95000, 127000.
    /// </summary>
    public const uint CVASF_LIVE_STREAMING_AUDIO_BPS_LOW = 63000;
    public const uint CVASF_LIVE_STREAMING_AUDIO_BPS_MEDIUM = 95000;
    public const uint CVASF_LIVE_STREAMING_AUDIO_BPS_HIGH = 127000;
    #endregion Smooth Streaming settings
    #region Smooth Streaming On Demand & WTV File
    /// <summary>
    /// Playback rates are allowed from half speed to double speed.
    /// </summary>
    public static double PLAYBACK_RATE_WTV_MIN = 0.5;
    public static double PLAYBACK_RATE_WTV_MAX = 2.0;

    // Video chunk Default Duration
    public static long SSF_VIDEO_CHUNK_DURATION = 3000; //3 seconds

    // Audio chunk Default Duration
    public static long SSF_AUDIO_CHUNK_DURATION = 3000; //3 seconds

    /// <summary>
    /// 1000 × 60 × 60 = 3,600,000 ms, which holds 3,600,000 / 3000 = 1200 chunks of the default
    /// three-second length.
    /// </summary>
    public static long CV_WTV_FILE_DURATION_MAX = 1000*60*60; //1 hour
    #endregion
    #region MP4 multiple resolution of DVBT2/DVBC
    //FPS The number of iterative to be applied no more than number of supported fps

    public const int MP4_OUTPUT_FRAME_CADENCE_WIDTH = 16;
    public const int MP4_OUTPUT_FRAME_CADENCE_HEIGHT = 4;

    #endregion

    #region EPG
    /// <summary>
    /// Same values as TID_EIT_SECTION_ACTUAL_TS_PF and TID_EIT_SECTION_ACTUAL_TS_SCHEDULE_START,
    /// but stored as int and declared separately, so a change to one set does not update the other.
    /// </summary>
    public const int EPG_NOW_NEXT_ACTUAL_TID = 0x4E;
    public const int EPG_EIT_START_TID = 0x50;

    public const int OBLETRA_EPG_REPORT_DELAY_LENGTH = 35;
    public const long WTV_RESOLUTION_SEARCH_RANGE = 300;
    #endregion

    #region DVBS 247 Supporting
    /// <summary>
    /// All three are on one frequency scale, and the switch point sits above both oscillators:
    /// 11700 − 10600 = 1100 and 11700 − 9750 = 1950.
    /// </summary>
    public const int lnbSwitchFreq = 11700;
    public const int lnbOscillatorLowFreq = 9750;
    public const int lnbOscillatorHighFreq = 10600;
    #endregion
  
    #region Graph error codes, tuner categories and filter files
    /// <summary>
    /// 0x80004005 is larger than int.MaxValue, so the cast must be unchecked to store it as the
    /// negative int an HRESULT comparison needs. Without it the constant would not compile.
    /// </summary>
    public const int E_FAIL = unchecked((int)0x80004005);

    /// <summary>
    /// The enum repeats E_FAIL beside the constant above. Both hold the same int value, so
    /// comparing an HRESULT with either gives the same result.
    /// </summary>
    public enum HRESULTCode
    {
        E_FAIL = unchecked((int)0x80004005),
        E_NOTIMPL = unchecked((int)0x80004001)
    }

    /// <summary>
    /// Guid cannot be const, so these are static readonly fields parsed from text when the class is
    /// initialized.
    /// </summary>
    public static readonly Guid AM_KSCATEGORY_TVTUNER = new Guid("A799A800-A46D-11D0-A18C-00A02401DCD4");
    public static readonly Guid AM_KSCATEGORY_TVAUDIO = new Guid("A799A802-A46D-11D0-A18C-00A02401DCD4");

    /// <summary>
    /// 720 × 576 is also the legacy HD frame size used in the pixel-aspect examples above.
    /// </summary>
    public const int PAL_CaptureFrameWidth = 720;
    public const int PAL_CaptureFrameHeight = 576;

    public static string cyberLinkMPEGVideoDecoderV31FileName = "CLVSD.ax";
    public static string vp7VideoDecoderFileName = "vp7dec.ax";
    public static string sbeSourceStreamBufferFileName = "sbe.dll";
    public static string sysFileWriterFilterV11FileName = "CVFileWriter.ax";
    public static string DASInFileName = "DASIn.ax";
    public static string DASOutFileName = "DASOut.ax";
    public static string Lame3995dllFileName = "lame_enc.dll";
    /// <summary>
    /// The first two entries here share one module, and asfDemuxName repeats the text of
    /// asfFileReader, so the reader and demux entries lead to the same filter.
    /// </summary>
    public static string wmvSourceAXFileName = "qasf.dll";
    public static string asfDemuxAXFileName = "qasf.dll";
    public static string asfDemuxName = "WM ASF Reader";
    /// <summary>
    /// Same module as dShowRuntimeFileName2 further up.
    /// </summary>
    public static string aviMuxAXFileName = "qcap.dll";
    public static string wmvEncMediaObjectAXFileName = "wmvencod.dll";
    public static string wmvEncMediaObjectName = "WMVideo9 Encoder DMO";
    public static string wmaEncMediaObjectName = "WMAudio Encoder DMO";
    public static string wmaCodecDmoName = "WMAudio Decoder DMO";
    public static string officialTISplitterFileName = "TIsplitter.ax";
    #endregion
  }
}
