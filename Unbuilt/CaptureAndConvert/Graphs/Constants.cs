/*
 * Shared values for building and driving the capture graphs: DirectShow filter and pin names,
 * registry key and value names, XML file paths with their element and attribute names, per-country
 * DVB-T figures, timing units and audio limits. Most members are public static fields. Any code
 * can reassign them at run time, and they are set once when the type first initializes. The const
 * members are instead copied into every caller when it is built, so changing one needs a rebuild
 * of the code that uses it. The class has no methods and no instance state.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;


namespace CaptureAndConvert.Graphs
{
    public class Constants
    {
        //
        // Global constants
        //
        public static string cv247TempFolder = "C:\\TalmeNex\\";

        //
        // Filter moniker names
        //
        public static string smartTee = "SmartTee";
        /// <summary>
        /// Filter names are kept as exact display text, spaces and punctuation included, so any
        /// edit here changes which filter a name-based lookup finds.
        /// </summary>
        public static string audioRenderer = "Default DirectSound Device";
        public static string videoRenderer = "Video Renderer";
        public static string ElvaRiaDumper = "CV Dumper";
        public static string aviMuxer = "AVI Mux";
        public static string agavaSync = "CV Agava Sync";
        public static string fileAsyncSource = "CV File AsyncSource";
        public static string fileWriter = "File writer";
        /// <summary>
        /// Two different names for colour-space conversion filters are kept side by side as
        /// separate constants, so code that uses one does not see the other.
        /// </summary>
        public static string WinTVColorSpaceConverter = "WinTV SlipStreamer";
        public static string WinTVColorSpaceConverter2 = "WinTV ColourspaceConverter";
        public static string divXEncoder = "DivX ;-) Pro Subscribed Version MPEG 4 v3";
        public static string pcm = "PCM";
        public static string dvbtNP = "DVBT Network Provider";
        public static string mpeg2Demuxer = "MPEG-2 Demultiplexer";
        public static string bdaMpeg2TIF = "BDA MPEG2 Transport Information Filter";
        public static string mpeg2SectionTable = "MPEG-2 Sections and Tables";
        public static string infiniteTee = "Infinite Tee";
        public static string sbeSink = "SBE2 File Output Filter";
        public static string sbeSource = "SBE2Sourcefilter";
        public static string colorSpaceConverter = "Color Space Converter";
        public static string mpeg2StreamAnalyzer = "MPEG-2 MDAPI Demultiplexer";
        public static string aviSplitter = "ElvaRia AVI Splitter";
        public static string sampleGrabber = "CV Sample Grabber";
        public static string nullRenderer = "Null Renderer";
        public static string mp3Encoder = "CV WMAudio Encoder DMO";
        public static string mp3Decoder = "CV MP3 Decoder DMO";
        public static string wmvDemuxer = "Windows Media ASF Reader";
        public static string wmvVideoDecoder = "Microsoft WMV Video Decoder DMO";
        public static string wmvAudioDecoder = "Microsoft WMAudio Decoder DMO";
        public static string cyberlinkQTSource = "CyberLink QT OpenSave Source";
        public static string mpeg1Demuxer = "MPEG-I Stream Splitter";
        public static string mpeg1VideoDecoder = "MPEG-I Video Decoder";
        public static string mpeg1AudioDecoder = "MPEG-I Audio Decoder";
        public static string ac3Decoder = "AudioDecoderDS&YDS&YDS&0absAudio";
        public static string tsReader = "CVTSReader";
        public static string cvSubtitleWriter = "CVSubtitleWriter_SampleFilter";
        public static string VMR7 = "Video Mixing Renderer 7";
        public static string leadMPEGTSMuxer = "LEAD MPEG-2 TS Muxer";                  
        /// <summary>
        /// Pin names come in pairs: a base constant and a variant ending in 2 that holds different
        /// text.
        /// </summary>
        public static string MPEG2_TIF_PIN = "MPEG2 TP";
        public static string MPEG2_TIF_PIN2 = "MPEG2 SP";
        public static string MPEG2_SECTION_TBL_PIN = "MPEG2 Sections";
        public static string MPEG2_SECTION_TBL_PIN2 = "MPEG2 SECTION";
        public static string MPEG2_VIDEO_PREVIEW_PIN = "MPEG2 Video Preview";
        public static string MPEG2_VIDEO_PREVIEW_PIN2 = "MPEG2 Video";
        public static string MPEG2_AUDIO_PREVIEW_PIN = "MPEG2 Audio Preview"; //To also support Hcw2000
        public static string MPEG2_AUDIO_PREVIEW_PIN2 = "Audio";
        public static string MPEG2_5_PIN = "MPEG2 Audio";
        /// <summary>
        /// This holds the same text as MPEG2_VIDEO_PREVIEW_PIN2, so both constants name the same
        /// pin.
        /// </summary>
        public static string MPEG2_5_PIN2 = "MPEG2 Video";
        public static string AC3_PREVIEW_AUDIO_PIN = "AC3 Preview"; // a.k.a MPEG2-5 pin or AC3 pin
        public static string TELE_TEXT_PIN = "TELETEXT";
        public static string BITMAP_SUBTITLE_PIN = "CC";
        public static string H264_VIDEO_PIN = "264 Preview";
        public static string AAC_LATM_AUDIO_PIN = "AAC Preview";
        public static string PSI_PIN = "PSI"; //a.k.a SECTION LIST pin
        public static string TS_PIN = "TS"; //a.k.a SECTION LIST pin
        public static string SUBTITLE_PIN = "SUBTITLE";

        /// <summary>
        /// Registry names for stored capture device data: two subkey names and three prefixes for
        /// digital, analogue and composite preset keys.
        /// </summary>
        public static string captureDevicePresetSubKey = "CaptureDevicePreset";
        public static string captureDeviceNameSubKey = "CaptureDevices";
        public static string digitalTvKeyPrefix = "DigitalTvPreset";
        public static string analogueTvKeyPrefix = "AnalogueTvPreset";
        public static string compositeKeyprefix = "CompostiteAVPreset";
        /// <summary>
        /// These are the parameter counts per digital and analogue preset. Because they are const,
        /// their values are copied into calling code at build time, and a change reaches callers
        /// only after those callers are rebuilt.
        /// </summary>
        public const int numDigitalTvPresetParameters = 9;
        public const int numAnalogueTvPresetParameters = 2;


        //Elecard Filter names
        public static String ELECARD_MPEG_DECODER_SUBKEY = "Decoder";        
        /// <summary>
        /// These are registry value names, as distinct from the subkey names above, and each string
        /// is the exact value name.
        /// </summary>
        public static String REG_RECORD_FORMAT		= "RecordFormat";
        public static String REG_SubtitleEnable     = "SubtitleEnable";
        public static String REG_TS_RT_INDEXING     = "TS_RT_INDEXING";
        public static String REG_ENABLE_HD          = "EnableHD";
        public static String REG_COUNTRY_CODE       = "CountryCode";
        public static string ELECARD_AVC_DECODER_SUBKEY = "AvcDecoder";

//Elecard Filter names
        public static string MPEG2_SECTION_TABLE_AX = "MPEG2 Section and table data handler";
        public static string MPEG2_SPLITTER_AX = "MPEG-2 Splitter";
        public static string BDA_NETWORK_PROVIDER_AX = "Elecard BDA network provider";
        public static string MPEG2_SI_PSI_PARSER_DLL = "MPEG-2 SI-PSI parser";
        public static string MPEG2_TIF_AX = "MPEG-2 Transport Information Filter";

        //ME15 and later versions
        public static string MCE_MPEG2_SECTION_TABLE_VERSION = "4.1.0009";


        //MCE-2008
        public static string MCE_MPEG2_SPLITTER_VERSION = "3.0.030002";
        /// <summary>
        /// Version strings are plain dotted text. Some use a zero-padded last group, such as
        /// 3.0.030002, and others do not, so two versions are equal only when they are written
        /// identically.
        /// </summary>
        public static string MCE_BDA_NETWORK_PROVIDER_VERSION = "1.0.012220";

        public static string MCE_MPEG2_SI_PSI_PARSER_VERSION = "3.1.0021";
        public static string MCE_MPEG2_TIF_VERSION = "3.0.4";



        //pre-Me15
        public static string elecardMpeg2VideoDecoder = "";


        //elecard filters        
        public static string elecardMpegSplitter = "ElecardMpegDemultiplexer"; //Only support one version
        /// <summary>
        /// Filter names for the MPEG and AVC decoding chain, held as display text.
        /// </summary>
        public static string elecardAVCDecoder = "Elecard AVC Video Decoder";
        public static string elecardSinkFilter = "SBE2 FileOut (MPEG-2/H.264)";
        /// <summary>
        /// This holds the same text as elecardMpegSplitterClsid below, so both constants refer to
        /// one filter name.
        /// </summary>
        public static string elecardMpegDemultiplexer = "Stream splitter-syncronizer";
        public static string elecardAVCVideoDecoder = "Avc Video Decoder";        

        //DShow Filters
        public static string elecardMpegSplitterClsid = "Stream splitter-syncronizer";
        /// <summary>
        /// Despite the Clsid suffix, these hold readable filter names rather than GUID text, so
        /// they cannot be parsed as a Guid.
        /// </summary>
        public static string elecardMpegVideoDecoderClsid = "Mpeg video decoder";
        public static string elecardMpegAudioDecoderClsid = "Mpeg audio decoder"; 
        public static string elecardStreamCorrectorClsid = "Stream corrector"; 
        public static string elecardColorSpaceConverterClsid = "Color converter";

        //DShow Filters above ME15(including ME15)
        public static string ElecardMpegSplitterVersion = "3.0.030001";
        /// <summary>
        /// The video decoder and stream corrector use 3.0.30001, while the splitter above uses
        /// 3.0.030001; the extra zero in the last group is part of the text.
        /// </summary>
        public static string ElecardMpegVideoDecoderVersion = "3.0.30001";
        public static string ElecardMpegAudioDecoderVersion = "3.0.0010";
        public static string ElecardStreamCorrectorVersion = "3.0.30001";
        public static string ElecardColorSpaceConverterVersion = "3.0.30002";

        /// <summary>
        /// Deinterlace mode numbers run from 0 to 3 with no gaps, so an int outside that range
        /// matches none of them.
        /// </summary>
        public const int Elecard_deinterlace_weave         = 0;
        public const int Elecard_deinterlace_vertical      = 1;
        public const int Elecard_deinterlace_field_interp  = 2;
        public const int Elecard_deinterlace_vmr           = 3;


        /// <summary>
        /// More version strings, stored as text rather than as System.Version values.
        /// </summary>
        public static string MP3_ENCODER_FILE_VERSION = "9.0.0013"; //PixelMagic MP3 Encoder DMO filter
        public static string HVR1300_DRIVER_VERSION = "6.1.1.30944";

        // Error messages
        public static string Err_RequestedResourceInUse = "0x800704aa: The requested resource is in use";

        // 
        // CV server/manager path names
        //
        public static string CV_LIB_SERVER_EXE = "CVLibServer.exe";                
        /// <summary>
        /// These are bare file names with no directory part.
        /// </summary>
        public static string CV_LIB_MANAGER_EXE = "CVLibManager.exe";        
        public static string CAPTUREANDCONVERT_DLL = "CaptureAndConvert.dll";        
        public static string CV_EDIT_PLAY_DLL = "CVEditPlay.dll";        
        /// <summary>
        /// Default TUning space
        /// </summary>
        public unsafe static char* DVBT_TUNING_SPACE = (char*)Marshal.StringToHGlobalUni("DVBT Tuning Space").ToPointer();
        /// <summary>
        /// Both pointers refer to unmanaged UTF-16 copies made once when the class initializes.
        /// That memory lies outside the garbage collector, so the addresses stay fixed, and code
        /// that reads them must run in an unsafe context.
        /// </summary>
        public unsafe static char* DVBT_TUNINGSPACE_NAME = (char*)Marshal.StringToHGlobalUni("CVDVBTTuningSpace").ToPointer();
        /// <summary>
        /// This path is built by concatenation when the static fields initialize, which happens in
        /// textual order, so cv247TempFolder must stay declared above it. If it were declared
        /// below, it would still be null at this point and the result would be just "SBETemp.ts".
        /// Reassigning cv247TempFolder later does not update this path or the other derived paths.
        /// </summary>
        public static string SBE_BACKING_FILE_DIRECTORY = cv247TempFolder + "SBETemp.ts";

        /// <summary>
        /// The analogue tuning file path, followed by its root element, element and attribute
        /// names.
        /// </summary>
        public static string XML_ANLG_INFO_FILE = cv247TempFolder + "TuningInfoAnalogue.xml";        
        public static string XML_ANLG_ROOT_ELEMENT = "analogInfo";
        public static string XML_ANLG_ELEM_CHANNEL = "channel";
        public static string XML_ANLG_ATTR_INDEX = "index";
        public static string XML_ANLG_ATTR_VIDEO_FREQ = "videofreq";
        public static string XML_ANLG_ATTR_AUDIO_FREQ = "audiofreq";

        /// <summary>
        /// The digital tuning file path, followed by element and attribute names. Attribute names
        /// such as onid, tsid and sid are not tied to any one element here.
        /// </summary>
        public static string TUNING_INFO_XML_FILE = cv247TempFolder + "TuningInfo.xml";        
        public static string XML_ROOT_ELEMENT = "dvrinfo";
        public static string XML_ELEM_NETWORK = "network";
        public static string XML_ELEM_SERVICE = "service";
        public static string XML_ATTR_NUMBER = "number";        
        public static string XML_ATTR_FREQ = "freq";        
        public static string XML_ATTR_BANDWIDTH = "bandwidth";        
        public static string XML_ATTR_ONID = "onid";        
        public static string XML_ATTR_TSID = "tsid";        
        public static string XML_ATTR_SID = "sid";        
        public static string XML_ATTR_VIDEO_STREAM = "vpid";
        public static string XML_ATTR_NAME = "name";        
        public static string XML_ATTR_AUDIO_STREAM = "apid";
        public static string XML_ATTR_AC3 = "ac3";        
        public static string XML_ATTR_TELETEXT_PID = "teletext";        
        public static string XML_ATTR_PCR_PID = "pcrpid";        
        public static string XML_ATTR_PMT_PID = "pmtpid";        

        /// <summary>
        /// This path names a DTD file for EPG validation. Several EPG names repeat earlier text,
        /// such as network and bandwidth, but they are separate constants.
        /// </summary>
        public static string XML_EPG_VALIDATE_DTD = cv247TempFolder + "epg.dtd";
        public static string XML_EPG_ROOT_ELEMENT = "epg";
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
        public static string XML_EPG_ELEM_PROG_ID = "id";
        public static string XML_EPG_ELEM_STARTTIMESTAMP = "starttimestamp";
        public static string XML_EPG_ELEM_STOPTIMESTAMP = "stoptimestamp";
        public static string XML_EPG_ELEM_STARTTIME = "starttime";
        public static string XML_EPG_ELEM_STOPTIME = "stoptime";
        
        // Country code for Australia.  Used for DVB-T
        public static string AUS_COUNTRY_NAME = "Australia";
        /// <summary>
        /// Each country block has the same five members: name, code, frequency table size,
        /// bandwidth and frequency offset. A new country needs all five.
        /// </summary>
        public const int AUS_COUNTRY_CODE = 61;
        // The size of the transponder frequecy table for Australia.
        public const int AUS_DVBT_FREQ_TABLE_SIZE = 50;
        public const int AUS_DVBT_BANDWIDTH = 7;
        public const int AUS_DVBT_FREQ_OFFSET = 125;

        // Country code for Great Britain.  Used for DVB-T
        public static string GBR_COUNTRY_NAME = "United Kingdom";
        public const int GBR_COUNTRY_CODE = 44;
        // The size of the transponder frequecy table for GBR
        public const int GBR_DVBT_FREQ_TABLE_SIZE = 48;
        public const int GBR_DVBT_BANDWIDTH = 8;
        public const int GBR_DVBT_FREQ_OFFSET = 167; //98.5mhz, AIU ChannelNumber(21) is at 354.5MHz        

        // Country code for New Zealand.  Used for DVB-T
        public static string NZL_COUNTRY_NAME = "New Zealand";
        public const int NZL_COUNTRY_CODE = 64;
        // The size of the transponder frequecy table for NZL
        public const int NZL_DVBT_FREQ_TABLE_SIZE = 36;
        public const int NZL_DVBT_BANDWIDTH = 8;
        /// <summary>
        /// The offset for this country is 0, unlike the other two countries.
        /// </summary>
        public const int NZL_DVBT_FREQ_OFFSET = 0;

        // Constant for the granularity for dvr-ms, offset unit is in 100ns, originally 5000000L
        public const long DvrMsGranularity = 5000000L;
        
        public const int MAXIMUM_STREAM_SUPPORTED = 2;

        /// <summary>
        /// This has the same value as ONE_HUNDRED_NANO_SECOND below. With the 100 ns unit stated
        /// above, the granularity works out to 5,000,000 × 100 ns = 0.5 s.
        /// </summary>
        public const long DvrMsSplitPointOffset = 10000000L;

        //
        //   Geo ID                                                                                    
        //
        public const int AUS_GEOID = 12;
        /// <summary>
        /// These geo ids differ from the country codes above; ALROTIACultureInfo keeps the two
        /// apart as Geoid and CountryCode.
        /// </summary>
        public const int NZ_GEOID  = 183;
        public const int UK_GEOID  = 242;

        //
        // Well known keywords which indicate the channel may contain HDTV program
        //
        public static string HDTVChannelKeyword1 = "HDTV";
        /// <summary>
        /// All three keywords are upper case.
        /// </summary>
        public static string HDTVChannelKeyword2 = "HI-DEF";
        public static string HDTVChannelKeyword3 = "HIDEF";

        /// <summary>
        /// Link to the DVR knowledge base
        /// </summary>
        public static string DVR_KB_LINK = "http://www.dvr-support.example/Custsupport/Knowledgebase.aspx";

        // Maximum difference to between 2 key frames
        public const int MAX_KEY_FRAME_DIFFERENCE = 300;//for 25, 30 fps

        /// <summary>
        /// Constants to control the interleaving frequency for the AVI Multiplex filter
        /// </summary>
        public const long INTERLEAVING_FREQ = 400000;  //for Elecard Mpeg2, tested with 10 visual readonly setting.

        /// <summary>
        /// Constants to control the audio pre-roll value for the AVI Multiplex filter
        /// </summary>
        public const long AUDIO_PREROLL = 7500000;

        /// <summary>
        /// Constants to control the mp3 encode stream bitrate
        /// </summary>
        public const int MP3_OUTPUT_STREAM_BITRATE = 12000;             

        /// <summary>
        /// Set the minimum audio volumn, it represents -100 DB. As the count is represented using Binary algorith.
        /// </summary>        
        public const int MINIMUM_AUDIO_VOLUME = -10000;
        
        /// <summary>
        /// Set the maximum audio volumn, it represents 0 DB. As the count is represented using Binary algorith.
        /// </summary>
        public const int MAX_AUDIO_VOLUME = 0;

        /// <summary>
        /// The doubled backslash is a C# escape, so the string holds a single separator between the
        /// two key levels.
        /// </summary>
        public static string REG_TalmeNex = "SOFTWARE\\TalmeNex";

        /// <summary>
        /// ONE_HUNDRED_NANO_SECOND (long) and ONE_HUNDRED_NANO_SECS (int) hold the same count of
        /// 10,000,000.
        /// </summary>
        public const long ONE_HUNDRED_NANO_SECOND = 10000000; //1s

        /// <summary>
        /// This is unsigned and 40000, unlike MP3_OUTPUT_STREAM_BITRATE above, which is an int of
        /// 12000. Assigning one to the other needs a cast.
        /// </summary>
        public const uint DEFAULT_MP3_OUTPUT_STREAM_BITRATE = 40000;

        /// <summary>
        /// As an int, this overflows when multiplied by a second count above 214: 215 × 10,000,000
        /// = 2,150,000,000, which exceeds int.MaxValue of 2,147,483,647. The long version above
        /// avoids this.
        /// </summary>
        public const int ONE_HUNDRED_NANO_SECS = 10000000;
        //namespace to use when accessing DVR-MS XMLAttrib data
        public static string DVR_XML_NAMESPACE = "urn:schemas-microsoft-com:DVRMSAttributes01";
    }
}
