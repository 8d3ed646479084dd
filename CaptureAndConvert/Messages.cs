/*
 * Holds the user-facing text for DirectShow capture, conversion and playback failures. Fixed
 * messages are public static string fields, and a few static methods splice a filter name, a
 * device name or a list of names into a template. Many fields insert DirectShowUtils.appSrcDesc so
 * the text names the running application. Those fields read it once, when the class is
 * initialized. MissingFiltersErrMsg and CannotBindFilter read it on every call, and
 * MissingFilterErrMsg reads it only in its fallback branch, after first checking
 * DirectShowUtils.appSrc. Two fields carry a {0} placeholder and need string.Format before
 * display, while no member here shows, logs or throws any text itself.
 */
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert
{
    /// <summary>
    /// Every member is static, and the class holds no per-instance state. The fields are plain
    /// assignable fields, not const or readonly, so an assignment anywhere changes the text every
    /// later reader gets. Their initializers run once, in textual order, no later than the first
    /// read of any static field of this class. An exception thrown while reading DirectShowUtils at
    /// that point would surface as a TypeInitializationException on every later use of the class.
    /// </summary>
    public class Messages
    {
        //
        // List of strings commonly used in the every capture session
        //

        // Capture card error messages
        public static string NoVideoDevice = "No video capture devices were found.\r\nPlease check that your capture cards drivers are installed correctly.";
        /// <summary>
        /// Like the video message above it, this is a fixed literal whose \r\n splits it into two
        /// display lines. These device and codec messages never name the application, unlike the
        /// version-check messages further down.
        /// </summary>
        public static string NoAudioDevice = "No audio capture devices were found.\r\nPlease check that your capture cards drivers are installed correctly.";
        public static string NoCrossbar = "No crossbar devices were found.\r\nPlease check that your capture cards drivers are installed correctly.";
        /// <summary>
        /// Here the embedded \r\n follows a space, so the first display line ends with a trailing
        /// blank. The text is otherwise the same two-line shape as the three device messages above.
        /// </summary>
        public static string NoDivx = "The DivX codec was not found. \r\nPlease check that DivX for Windows is installed correctly.";
        //
        // List of strings used in the capture graph construction
        //

        // Messages used when a particular filter can not be added to the graph
        public static string MissingAsyncFileSource = "Could not find File Source (Async.) filter.";
        /// <summary>
        /// From here on, messages mostly come in pairs. A Missing… field covers a filter that
        /// cannot be located or created, and a CannotAdd… field covers one that exists but could
        /// not be added to the graph. The pairing lives only in the names and wording, and nothing
        /// in code links the two fields.
        /// </summary>
        public static string CannotAddAsyncFileSource = "Could not add File Source (Async.) filter to graph.";

        /// <summary>
        /// This source filter has only the Missing… message; no CannotAdd… partner is declared for
        /// it.
        /// </summary>
        public static string MissingTSFileSource = "Could not find ElvaRia TS Reader filter.";

        public static string MissingAsfFileSource = "Could not find WM ASF Reader filter.";
        public static string CannotAddAsfFileSource = "Could not add WM ASF Reader filter to graph.";

        public static string MissingAviSplitter = "Could not find AVI Splitter filter.";
        public static string CannotAddAviSplitter = "Could not add AVI Splitter filter to graph.";

        public static string MissingMp3Encoder = "Could not find MPEG Layer-3 encoder filter.";
        public static string CannotAddMp3Encoder = "Could not add MPEG Layer-3 encoder filter to graph.";

        public static string MissingMp3Decoder = "Could not find MPEG Layer-3 decoder filter.";
        public static string CannotAddMp3Decoder = "Could not add MPEG Layer-3 decoder filter to graph.";

        public static string MissingPcmEncoder = "Could not find PCM encoder filter.";
        public static string CannotAddPcmEncoder = "Could not add PCM encoder filter to graph.";

        /// <summary>
        /// In this block of encoder messages, the add-failure field placed beside each find-failure
        /// field names the other encoder. Pick these fields by name, not by their position in the
        /// file.
        /// </summary>
        public static string MissingDivxEncoder = "Could not find DivX encoder filter.";
        public static string CannotAddXviDEncoder = "Could not add XviD encoder filter to graph.";

        public static string MissingXviDEncoder = "Could not find XviD encoder filter.";
        public static string CannotAddDivxEncoder = "Could not add DivX encoder filter to graph.";

        /// <summary>
        /// A single add message covers both the multiplexer and the file writer, so the text cannot
        /// say which of the two failed. Neither filter has a matching Missing… field.
        /// </summary>
        public static string CannotAddAviMuxOrFileWriter = "Could not add AVI Multiplexer or File Writer filter.";

        public static string MissingSampleGrabber = "Could not find SampleGrabber filter.";
        public static string CannotAddSampleGrabber = "Could not add SampleGrabber filter to graph.";

        public static string MissingNullRenderer = "Could not find Null Renderer filter.";
        public static string CannotAddNullRenderer = "Could not add Null Renderer filter to graph.";

        public static string MissingCrossbar = "Could not find Crossbar filter.";
        public static string CannotAddCrossbar = "Could not add Crossbar filter to graph.";

        public static string MissingVideoCaptureDevice = "Could not find Video Capture filter.";
        public static string CannotAddVideoCaptureDevice = "Could not add Video Capture filter to graph.";

        public static string MissingAudioCaptureDevice = "Could not find Audio Capture filter.";
        public static string CannotAddAudioCaptureDevice = "Could not add Audio Capture filter to graph.";

        public static string MissingAgavaSynchronizer = "Could not find Agava AV Synchronizer.";
        public static string CannotAddAgavaSynchronizer = "Could not add Agava AV Synchronizer to graph.";

        /// <summary>
        /// Each video renderer (VMR-7, VMR-9 and the enhanced renderer) has its own pair of
        /// messages, so the reported text names the exact renderer that was tried.
        /// </summary>
        public static string MissingVMR7 = "Could not find Video Mixing Renderer 7 filter.";
        public static string CannotAddVMR7 = "Could not add Video Mixing Renderer 7 filter to graph.";

        public static string MissingVMR9 = "Could not find Video Mixing Renderer 9 filter.";
        public static string CannotAddVMR9 = "Could not add Video Mixing Renderer 9 filter to graph.";

        public static string MissingEVR = "Could not find Enhanced Video Mixing Renderer.";
        public static string CannotAddEVR = "Could not add Enhanced Video Mixing Renderer filter to graph.";

        /// <summary>
        /// The application description is spliced in once, when the class is initialized. If
        /// appSrcDesc held "Recorder", the result would start "The Recorder could not detect a
        /// sound card." and then give the driver advice on a new line. A null value would instead
        /// leave two spaces after "The", because C# concatenation treats null as empty.
        /// </summary>
        public static string MissingAudioRenderer = "The " + DirectShowUtils.appSrcDesc + " could not detect a sound card." +
            "\r\nPlease ensure that the sound card drivers are correctly installed.";

        /// <summary>
        /// Unlike the sound-card message above, this add-failure text names no application. It also
        /// gives a likely cause within the same sentence.
        /// </summary>
        public static string CannotAddAudioRenderer = "Could not add audio renderer to graph. This could be because your audio drivers are not installed correctly.";

        public static string MissingElvaRiaDump = "Could not find ElvaRia Dump filter.";
        public static string CannotAddElvaRiaDump = "Could not add ElvaRia Dump filter to graph.";

        public static string MissingTvTuner = "Could not find TV Tuner filter.";
        public static string CannotAddTvTuner = "Could not add TV Tuner filter to graph.";

        public static string MissingTvAudio = "Could not find TV Audio filter.";
        public static string CannotAddTvAudio = "Could not add TV Audio filter to graph.";

        public static string MissingSmartTee = "Could not find Smart Tee filter.";
        public static string CannotAddSmartTee = "Could not add Smart Tee filter to graph.";

        public static string MissingColorSpaceConverter = "Could not find Color Space Converter filter.";
        public static string CannotAddColorSpaceConverter = "Could not add Color Space Converter filter to graph.";

        public static string MissingColorConverter = "Could not find Color Converter filter.";
        public static string CannotAddColorConverter = "Could not add Color Converter filter to graph.";

        public static string MissingInfiniteTee = "Could not find Infinite Tee filter.";
        public static string CannotAddInfiniteTee = "Could not add Infinite Tee filter to graph.";


        public static string MissingHauppaugeMpeg2Mux = "Could not find Hauppauge WinTV MPEG-2 Multiplexer filter.";
        public static string CannotAddHauppaugeMpeg2Mux = "Could not add Hauppauge WinTV MPEG-2 Multiplexer to graph.";

        public static string MissingAC3 = "Could not find AC3 filter.";
        public static string CannotAddAC3 = "Could not add AC3 filter to graph.";

        public static string MissingLEADAC3 = "Could not find LEAD AC3 Decoder.";
        public static string CannotAddLEADAC3 = "Could not add LEAD AC3 Decoder to graph.";

        public static string MissingMainConceptAC3 = "Could not find MainConcept AC3 Decoder.";
        public static string CannotAddMainConceptAC3 = "Could not add MainConcept AC3 Decoder to graph.";

        public static string MissingMainConceptAudioConverter = "Could not find MainConcept Audio Converter.";
        public static string CannotAddMainConceptAudioConverter = "Could not add MainConcept Audio Converter to graph.";

        /// <summary>
        /// The network provider, MPEG-2 demultiplexer and transport information entries name the
        /// standard DirectShow digital TV (BDA) filters. They use the same Missing/CannotAdd
        /// pairing as the rest.
        /// </summary>
        public static string MissingNetworkProvider = "Could not find BDA Network Provider filter.";
        public static string CannotAddNetworkProvider = "Could not add BDA Network Provider filter to graph.";

        public static string MissingDvbtTuner = "Could not find Dvbt Tuner/Demodulator filter.";
        public static string CannotAddDvbtTuner = "Could not add Dvbt Tuner/Demodulator filter to graph.";

        public static string MissingDvbtTSCapture = "Could not find DVBT TS Capture filter.";
        public static string CannotAddDvbtTSCapture = "Could not add DVBT TS Capture filter to graph.";

        public static string MissingMpeg2Demux = "Could not find MPEG-2 Demultiplexer filter.";
        public static string CannotAddMpeg2Demux = "Could not add MPEG-2 Demultiplexer filter to graph.";

        public static string MissingBdaMpeg2TIF = "Could not find BDA MPEG-2 Transport Information Filter.";
        public static string CannotAddBdaMpeg2TIF = "Could not add BDA MPEG-2 Transport Information Filter to graph.";

        public static string MissingElecardMpeg2VideoDecoder = "Could not find Elecard MPEG-2 Video Decoder filter.";
        public static string CannotAddElecardMpeg2VideoDecoder = "Could not add Elecard MPEG-2 Video Decoder to graph.";

        public static string MissingElecardMpeg2VideoDecoderSD = "Could not find Elecard MPEG-2 Video Decoder SD filter.";
        public static string CannotAddElecardMpeg2VideoDecoderSD = "Could not add Elecard MPEG-2 Video Decoder SD to graph.";

        public static string MissingElecardMpeg2VideoDecoderHD = "Could not find Elecard MPEG-2 Video Decoder HD filter.";
        public static string CannotAddElecardMpeg2VideoDecoderHD = "Could not add Elecard MPEG-2 Video Decoder HD to graph.";

        public static string MissingElecardMpegDemuxer = "Could not find Elecard MPEG-2 Demultiplexer filter.";
        public static string CannotAddElecardMpegDemuxer = "Could not add Elecard MPEG-2 Demultiplexer to graph.";

        public static string MissingElecardAudioDecoder = "Could not find Elecard Audio Decoder filter.";
        public static string CannotAddElecardAudioDecoder = "Could not add Elecard Audio Decoder to graph.";

        public static string MissingElecardCSC = "Could not find Elecard Color Space Converter filter.";
        public static string CannotAddElecardCSC = "Could not add Elecard Color Space Converter to graph.";

        public static string MissingElecardStreamCorrector = "Could not find Elecard Stream Corrector filter.";
        public static string CannotAddElecardStreamCorrector = "Could not add Elecard Stream Corrector to graph.";

        public static string MissingMpeg2SectionTbl = "Could not find MPEG-2 Sections and Tables filter.";
        public static string CannotAddMpeg2SectionTbl = "Could not add MPEG-2 Sections and Tables filter to graph.";

        public static string MissingFlashFileSource = "Could not find MediaLooks Flash Source filter.";
        public static string CannotAddFlashFileSource = "Could not add MediaLooks Flash Source filter to graph.";

        public static string MissingDvbTeletext2Srt = "Could not find DVBT Teletext2Srt decoder filter.";
        public static string CannotAddDvbTeletext2Srt = "Could not add DVBT Teletext2Srt decoder filter to graph.";

        public static string MissingAACAudioCorrector = "Could not find ElvaRia AAC audio corrector filter.";
        public static string CannotAddAACAudioCorrector = "Could not add ElvaRia AAC audio corrector filter to graph.";

        public static string MissingACMWrapper = "Could not find ACM Wrapper filter.";
        public static string CannotAddACMWrapper = "Could not add ACM Wrapper filter to graph.";

        public static string MissingGDCLWMParser = "Could not find GDLC WMV/WMA Parser.";
        public static string CannotAddGDCLWMParser = "Could not add GDLC WMV/WMA Parser to graph.";

        /// <summary>
        /// The DMO entries name DirectX Media Objects, which DirectShow places in a graph through
        /// its DMO wrapper filter. Their add messages still read as adding a filter to the graph.
        /// </summary>
        public static string MissingWMVideoDecoderDMO = "Could not find WMVideo Decoder DMO.";
        public static string CannotAddWMVideoDecoderDMO = "Could not add WMVideo Decoder DMO to graph.";

        public static string MissingWMV9AdvProfileVideoDecoderDMO = "Could not find WMV9 Advanced Profile Video Decoder DMO.";
        public static string CannotAddWMV9AdvProfileVideoDecoderDMO = "Could not add WMV9 Advanced Profile Video Decoder DMO to graph.";

        public static string MissingWMAudioDecoderDMO = "Could not find WMAudio Decoder DMO.";
        public static string CannotAddWMAudioDecoderDMO = "Could not add WMAudio Decoder DMO to graph.";

        public static string MissingMpeg4DecoderDMO = "Could not find Mpeg4 decoder DMO.";
        public static string CannotAddMpeg4DecoderDMO = "Could not add Mpeg4 decoder DMO to graph.";

        public static string MissingMpeg43DecoderDMO = "Could not find Mpeg43 decoder DMO.";
        public static string CannotAddMpeg43DecoderDMO = "Could not add Mpeg43 decoder DMO to graph.";

        public static string MissingMpeg4sDecoderDMO = "Could not find Mpeg4s decoder DMO.";
        public static string CannotAddMpeg4sDecoderDMO = "Could not add Mpeg4s decoder DMO to graph.";

        public static string MissingWMAVoiceDecoderDMO = "Could not find WMA Voice Decoder DMO.";
        public static string CannotAddWMAVoiceDecoderDMO = "Could not add WMA Voice Decoder DMO to graph.";

        public static string MissingWMSpeechDecoderDMO = "Could not find WMSpeech Decoder DMO.";
        public static string CannotAddWMWMSpeechDecoderDMO = "Could not add WMSpeech Decoder DMO to graph.";

        public static string MissingAVIDecompressor = "Could not find AVI Decompressor.";
        public static string CannotAddAVIDecompressor = "Could not add AVI Decompressor to graph.";

        public static string MissingMicrosoftDTVDVDVideoDecoder = "Could not find Microsoft DTV-DVD Video Decoder filter.";
        public static string CannotAddMicrosoftDTVDVDVideoDecoder = "Could not add Microsoft DTV-DVD Video Decoder filter.";

        public static string MissingMicrosoftDTVDVDAudioDecoder = "Could not find Microsoft DTV-DVD Audio Decoder filter.";
        public static string CannotAddMicrosoftDTVDVDAudioDecoder = "Could not add Microsoft DTV-DVD Audio Decoder filter.";

        public static string MissingElecardLATMDemuxer = "Could not find Elecard LATM Demultiplexer filter.";
        public static string CannotAddElecardLATMDemuxer = "Could not add Elecard LATM Demultiplexer to graph.";


        public static string MissingElecardAACAudioDecoder = "Could not find Elecard AAC Audio Decoder filter.";
        public static string CannotAddElecardAACAudioDecoder = "Could not add Elecard AAC Audio Decoder to graph.";

        public static string MissingElecardAVCVideoDecoder = "Could not find Elecard AVC Video Decoder filter.";
        public static string CannotAddElecardAVCVideoDecoder = "Could not add Elecard AVC Video Decoder to graph.";

        public static string MissingCVAudioCorrector = "Could not find ElvaRia Audio Corrector filter.";
        public static string CannotAddCVAudioCorrector = "Could not add ElvaRia Audio Corrector to graph.";

        public static string MissingFFDShowAudioDecoder = "Could not find FFDShow Audio Decoder filter.";
        public static string CannotAddFFDShowAudioDecoder = "Could not add FFDShow Audio Decoder to graph.";

        public static string MissingFFDShowVideoDecoder = "Could not find FFDShow Video Decoder filter.";
        public static string CannotAddFFDShowVideoDecoder = "Could not add FFDShow Video Decoder to graph.";

        /// <summary>
        /// The two decoder pairs here differ only by the version number written in the text. The
        /// fields without a suffix carry the 6.1 wording, and the fields ending in 51 carry the 5.1
        /// wording.
        /// </summary>
        public static string MissingDivxVideoDecoder = "Could not find DivX video decoder filter 6.1.";
        public static string CannotAddDivxVideoDecoder = "Could not add DivX video decoder filter 6.1 to graph.";

        public static string MissingDivxVideoDecoder51 = "Could not find DivX video decoder filter 5.1.";
        public static string CannotAddDivxVideoDecoder51 = "Could not add DivX video decoder filter 5.1 to graph.";

        public static string MissingXViDVideoDecoder = "Could not find XViD video decoder filter.";
        public static string CannotAddXViDVideoDecoder = "Could not add XViD video decoder filter to graph.";

        public static string MissingLEADMpeg2TSMuxer = "Could not find LEAD MPEG2 Transport Multiplexer.";
        public static string CannotAddLEADMpeg2TSMuxer = "Could not add LEAD MPEG2 Transport Multiplexer to graph.";

        public static string MissingCVSubtitleWriter = "Could not find ElvaRia Subtitle Writer.";
        public static string CannotAddCVSubtitleWriter = "Could not add ElvaRia Subtitle Writer.";

        public static string MissingCVPESSubtitleParser = "Could not find ElvaRia PES Subtitle Parser.";
        public static string CannotAddPESSubtitleParser = "Could not add ElvaRia PES Subtitle Parser.";

        public static string MissingElecardMPEGMuxer = "Could not find Elecard MPEG Muxer";
        public static string CannotAddElecardMPEGMuxer = "Could not add Elecard MPEG Muxer";

        public static string MissingElecardFileSink = "Could not find Elecard File Sink";
        public static string CannotAddElecardFileSink = "Could not add Elecard File Sink";

        public static string MissingMatrixMixer = "Could not find Matrix Mixer filter.";
        public static string CannotAddMatrixMixer = "Could not add Matrix Mixer filter to graph.";

        /// <summary>
        /// Builds the single-filter "missing" message in one of three variants, chosen by
        /// DirectShowUtils.appSrc and read fresh on every call. The two named sources get a fixed
        /// product name and advice to upgrade that product. Any other value falls back to
        /// appSrcDesc and advice about the server-side tools. The name argument is concatenated as
        /// given, so null yields "detected that  is missing." with two spaces.
        /// </summary>
        public static string MissingFilterErrMsg(string name)
        {
            // The checks run in order and compare with ==, so only an exact match to one of the
            // two named values takes a dedicated branch. Every other value goes to the final else.
            if (DirectShowUtils.appSrc == ApplicationSource.CVPlayer)
            {
                // The runs of tabs and trailing spaces are part of the returned string and reach
                // whatever displays it. Each \r\n starts a new line, so the result has six lines
                // in order: a heading, a blank line, the request, two numbered steps and a closing
                // line.
                return "The ElvaRia Player detected that " + name + " is missing." +
                    "\t\t\t\t                    \r\n\r\n" +
                   "Please check out following issues before contacting ElvaRia:" +
                   "\t\t\t\t\t\t\t\t\t" +
                   "\r\n1. Please verify that the your ElvaRia Player has been upgraded to the latest version." +
                   "\t\t\t\t\t\t\t\t\t" +
                   "\r\n2. Please run the ElvaRia Library upgrade script again. " +
                   "\t\t\t\t\t\t\t\t\t" +
                   "\r\nIf problem remains, please contact ElvaRia Support for help.";
            }
            else if (DirectShowUtils.appSrc == ApplicationSource.CVOnline)
            {
                // This branch is identical to the previous one except for the product name in the
                // first sentence and in step 1. A wording change in one branch must be copied by
                // hand to the others, and to MissingFiltersErrMsg, which repeats the fallback
                // text.
                return "The ElvaRia Online detected that " + name + " is missing." +
                    "\t\t\t\t                    \r\n\r\n" +
                   "Please check out following issues before contacting ElvaRia:" +
                   "\t\t\t\t\t\t\t\t\t" +
                   "\r\n1. Please verify that the your ElvaRia Online has been upgraded to the latest version." +
                   "\t\t\t\t\t\t\t\t\t" +
                   "\r\n2. Please run the ElvaRia Library upgrade script again. " +
                   "\t\t\t\t\t\t\t\t\t" +
                   "\r\nIf problem remains, please contact ElvaRia Support for help.";
            }
            else
            {
                // The fallback reads appSrcDesc at call time, so unlike the fields it reflects any
                // change to that value after initialization. For example, the name "Smart Tee"
                // gives "The <appSrcDesc> detected that Smart Tee is missing." followed by the
                // same two numbered steps.
                return "The " + DirectShowUtils.appSrcDesc + " detected that " + name + " is missing." +
                    "\t\t\t\t                    \r\n\r\n" +
                    "Please check out following issues before contacting ElvaRia:" +
                    "\t\t\t\t\t\t\t\t\t" +
                    "\r\n1. Please verify that ElvaRia Library Server or ElvaRia Library Manager has been upgraded to the latest version." +
                    "\t\t\t\t\t\t\t\t\t" +
                    "\r\n2. Please run the ElvaRia Library upgrade script again. " +
                    "\t\t\t\t\t\t\t\t\t" +
                    "\r\nIf problem remains, please contact ElvaRia Support for help.";
            }
        }

        /// <summary>
        /// This is the plural form of the fallback branch above. It always uses appSrcDesc and the
        /// server-side advice and never checks appSrc, so the two named sources get the generic
        /// wording here. Callers must pass the names already joined, because the method adds no
        /// separators. For example, "A and B" produces a first sentence ending "detected that A and
        /// B are missing."
        /// </summary>
        public static string MissingFiltersErrMsg(string name)
        {
            // Apart from "are" replacing "is", this body matches the fallback branch of
            // MissingFilterErrMsg character for character, including every tab run.
            return "The " + DirectShowUtils.appSrcDesc + " detected that " + name + " are missing." +
                    "\t\t\t\t                    \r\n\r\n" +
                    "Please check out following issues before contacting ElvaRia:" +
                    "\t\t\t\t\t\t\t\t\t" +
                    "\r\n1. Please verify that ElvaRia Library Server or ElvaRia Library Manager has been upgraded to the latest version." + 
                    "\t\t\t\t\t\t\t\t\t" +
                    "\r\n2. Please run the ElvaRia Library upgrade script again. " +
                    "\t\t\t\t\t\t\t\t\t" +
                    "\r\nIf problem remains, please contact ElvaRia Support for help.";
        }

        /// <summary>
        /// Places the device name between the application description and ". Please download…", and
        /// both values are read at call time. With "Card 1" the text reads "…driver installation
        /// error for Card 1. Please download…". A null name leaves "for . Please", since null
        /// concatenates as empty.
        /// </summary>
        public static string CannotBindFilter(string captureDeviceName)
        {
            return "The " + DirectShowUtils.appSrcDesc + " detected a capture card driver installation error for " + captureDeviceName +
                ". Please download latest driver from ElvaRia website and re-install the driver.";
        }
 
        // Render graphs & Connection messages
        public static string CannotGetMpegDemuxVideoOutputPin = "Could not get video output pin on MPEG-2 Demultiplexer filter.";
        /// <summary>
        /// These connection messages each name the hop that failed. Read in order, they follow a
        /// decode-and-re-encode path: demultiplexer output pins, then decoders, then encoders, then
        /// the AVI multiplexer, and finally the file writer.
        /// </summary>
        public static string CannotGetMpegDemuxAudioOutputPin = "Could not get audio output pin on MPEG-2 Demultiplexer filter.";
        public static string CannotGetVideoDecoderVideoOutputPin = "Could not get video output pin on MPEG-2 video decoder filter.";
        public static string CannotConnMpegDemuxToVideoDecoder = "Could not connect MPEG-2 Demultiplexer filter to video decoder filter.";
        public static string CannotConnMpegDemuxToAudioDecoder = "Could not connect MPEG-2 Demultiplexer filter to audio decoder filter.";
        public static string CannotConnMpegVideoDecoderToDivXCodec = "Could not connect MPEG-2 video decoder filter to DivX encoder filter.";
        public static string CannotConnMpegAudioDecoderToMp3Codec = "Could not connect MPEG-2 audio decoder filter to MPEG Layer-3 encoder filter.";
        public static string CannotConnDivXCodecToAviMuxer = "Could not connect DivX encoder to AVI Multiplexer filter.";
        public static string CannotConnMp3CodecToAviMuxer = "Could not connect MPEG Layer-3 encoder to AVI Multiplexer filter.";
        public static string CannotConnAviMuxerToFileWriter = "Could not connect AVI Multiplexer to File Writer filter.";

        /// <summary>
        /// These four multiplexer-setting texts name only the setting that failed, not the filter
        /// it was applied to.
        /// </summary>
        public static string CannotSetCompatibilityIndex = "Could not set compatibility index.";
        public static string CannotSetMasterStream = "Could not set Master Stream.";
        public static string CannotSetInterleavingMode = "Could not set interleaving mode.";
        public static string CannotSetInterleavingSettings = "Could not set interleaving frequency or audio preroll.";

        public static string CannotSetSeekingTimeFormat = "Could not set seeking time format.";
        public static string CannotSetSeekingPositions = "Could not set seeking position.";
        public static string CannotSetWindowlessMode = "Could not set to windowless mode.";
        public static string CannotSetClippingWindow = "Could not set preview clipping window.";

        /// <summary>
        /// Only country code, audio frequency and video frequency have both a set-failure and a
        /// get-failure message. The other tuning settings in this list have only a set-failure
        /// message.
        /// </summary>
        public static string CannotSetCaptureTvFormat = "Could not set capture TV format.";
        public static string CannotSetTvTunerMode = "Could not set tuner to TV mode.";
        public static string CannotSetCountryCode = "Could not set country code.";
        public static string CannotSetTuningSpace = "Could not set tuning space.";
        public static string CannotSetInputType = "Could not set input type.";
        public static string CannotSetConnectInput = "Could not set connect input.";
        public static string CannotSetTvChannel = "Could not set TV channel.";
        public static string CannotSetAudioFrequency = "Could not set audio frequency.";
        public static string CannotSetVideoFrequency = "Could not set video frequency.";
        public static string CannotGetCountryCode = "Could not get country code.";
        public static string CannotGetVideoDuration = "Could not get video duration.";
        public static string CannotGetAudioDuration = "Could not get audio duration.";
        public static string CannotGetCurrentMediaPosition = "Could not get current media position.";
        public static string CannotGetMediaSeekingCapabilities = "Could not get media seeking capabilities.";
        public static string CannotGetAudioFrequency = "Could not get audio frequency.";
        public static string CannotGetVideoFrequency = "Could not get video frequency.";

        public static string CannotConnectVideoStream = "Could not connect video stream.";
        public static string CannotConnectAudioStream = "Could not connect audio stream.";

        public static string CannotConnectPreviewVideoStream = "Could not connect preview video stream.";
        public static string CannotConnectPreviewAudioStream = "Could not connect preview audio stream.";

        /// <summary>
        /// {0} is a composite-format item, so this field must go through string.Format before use.
        /// For example, string.Format(UnsupportedFileType, ".mkv") gives ".mkv file extension is
        /// not supported for conversion." Shown raw, the braces appear literally. Any literal brace
        /// added later must be doubled, or string.Format throws FormatException.
        /// </summary>
        public static string UnsupportedFileType = "{0} file extension is not supported for conversion.";
        public static string MP4ToAVINotSupported = "Transcoding MP4 (H.264/AAC) files to AVI format is not supported!";
        /// <summary>
        /// The same placeholder rule applies here: string.Format(UnsupportedConvertGraphType, "TS")
        /// gives "TS is not supported for conversion."
        /// </summary>
        public static string UnsupportedConvertGraphType = "{0} is not supported for conversion.";
        /// <summary>
        /// This precondition text names no state value, so a caller that wants to report the actual
        /// state must append it.
        /// </summary>
        public static string InvalidBuildState = "Graph can not be built because it is not in the initial state.";

        /// <summary>
        /// These messages follow, in order, the steps of querying an encoder's output formats. The
        /// steps are the input pin, the output pin, the IAMStreamConfig interface, the format
        /// count, and the size of each capabilities block.
        /// </summary>
        public static string CannotGetMP3InputPin = "Could not get input pin on MPEG Layer-3 encoder filter.";
        public static string CannotGetMP3OutputPin = "Could not get output pin on MPEG Layer-3 encoder filter.";
        public static string CannotGetIAMStreamConfigInterface = "Could not get IAMStreamConfig interface on output pin of MPEG Layer-3 filter.";
        public static string CannotNumberOfSupportedFormat = "Could not get number of supported format on output pin of MPEG Layer-3 filter.";
        /// <summary>
        /// IAMStreamConfig.GetNumberOfCapabilities reports a structure size along with the format
        /// count. A size other than that of AUDIO_STREAM_CONFIG_CAPS means the capability blocks
        /// cannot be read as audio caps, which is the case this text describes.
        /// </summary>
        public static string AudioStreamConfigStructNotMatch = "The size of retrieved AUDIO_STREAM_CONFIG_CAPS structure is incorrect.";
        /// <summary>
        /// Unlike its neighbours, this text includes appSrcDesc, fixed at initialization. Its
        /// wording refers to the audio stream format in general.
        /// </summary>
        public static string NotSupportedMP3BitRate = "Audio stream format is not supported by the " + DirectShowUtils.appSrcDesc + ".";

        /// <summary>
        /// The unmap and map messages form matching sets for the video, audio and AC3 preview pins
        /// of the demultiplexer. A PID is the MPEG-2 transport stream packet identifier that the
        /// demultiplexer routes to a given output pin.
        /// </summary>
        public static string CannotUnMapVideoPacketID = "Could not unmap PID on MPEG-2 video preview pin of MPEG-2 Demultiplexer filter.";
        public static string CannotUnMapAudioPacketID = "Could not unmap PID on MPEG-2 audio preview pin of MPEG-2 Demultiplexer filter.";
        public static string CannotUnMapAC3PacketID = "Could not unmap PID on AC3 audio preview pin of MPEG-2 Demultiplexer filter.";

        public static string CannotMapVideoPacketID = "Could not map PID on MPEG-2 video preview pin of MPEG-2 Demultiplexer filter.";
        public static string CannotMapAudioPacketID = "Could not map PID on MPEG-2 audio preview pin of MPEG-2 Demultiplexer filter.";
        public static string CannotMapAC3PacketID = "Could not map PID on AC3 audio preview pin of MPEG-2 Demultiplexer filter.";

        /// <summary>
        /// Return the message indicating that the video can not be previewed due to an on-board video renderer chip
        /// or a driver issue
        /// </summary>
        public static string CannotConnVideoDecoderToVideoRenderer = "Could not connect video decoder to video renderer. Possible reasons may include:" +
            "\r\n1. The hardware acceleration setting on your PC is not set to FULL." +
            "\r\n2. Run dxdiag command (clicks on Start->Run and type in dxdiag). Click on Display tab. There are 2 DirectX features: " +
            "DirectDraw Acceleration, Direct3D Acceleration in the middle section. Please ensure that both the settings are " +
            "set to Enabled if available. " +
            "\r\n3. Please contact your IT administraor to upgrade your graphics card driver to the latest version." +
            "\r\n4. The graphics card in your PC does not have sufficient video memory. Please restart your computer." +
            "\r\n5. If this error occurs frequently, it is recommended to upgrade your graphics card.";

        /// <summary>
        /// Return the message indicating that the video can not be previewed due to an on-board video renderer chip
        /// or a driver issue
        /// </summary>
        public static string CannotSetPreviewVideoFormat = "Could not set preview video stream format. Possible reasons may include:" +
            "\r\n1. The hardware acceleration setting on your PC is not set to FULL." +
            "\r\n2. Run dxdiag command (clicks on Start->Run and type in dxdiag). Click on Display tab. There are 2 DirectX features: " +
            "DirectDraw Acceleration, Direct3D Acceleration in the middle section. Please ensure that both the settings are " +
            "set to Enabled if available. " +
            "\r\n3. Please contact your IT administraor to upgrade your graphics card driver to the latest version." +
            "\r\n4. The graphics card in your PC does not have sufficient video memory. Please restart your computer." +
            "\r\n5. If this error occurs frequently, it is recommended to upgrade your graphics card.";

        // ElecardPack missing messages
        public static string MissingElecardVideoDecoderPackage = "The " + DirectShowUtils.appSrcDesc +
            " detected that the Elecard MPEG-2 Decoder Package is not currently installed." +
            "\r\n\r\nThe Elecard MPEG-2 Decoder is important for digital TV capturing and reliable conversion from MPEG-2 to MPEG-4." +
            "\r\n\r\nPlease contact ElvaRia to purchase this product.";

        /// <summary>
        /// Like the package message just above, this text is built once from appSrcDesc at
        /// initialization. The whole family shares its closing purchase sentence, so wording edits
        /// must be repeated in each field.
        /// </summary>
        public static string MissingElecardAVCPackage = "The " + DirectShowUtils.appSrcDesc +
            " detected that the Elecard AVC/AAC Package is not currently installed." +
            "\r\n\r\nThe Elecard AVC/AAC decoder is important for digital TV capturing and reliable conversion from MPEG-2 to MPEG-4." +
            "\r\n\r\nPlease contact ElvaRia to purchase this product.";

        /// <summary>
        /// This variant writes its application name directly instead of reading appSrcDesc, so its
        /// text stays the same whatever DirectShowUtils reports.
        /// </summary>
        public static string MissingElecardVideoDecoderPackage247 = "The ElvaRia 24-7 Manager detected that the Elecard MPEG-2 Decoder Package is not currently installed." +
            "\r\n\r\nThe Elecard MPEG-2 Decoder is important for reliable conversion from DVR-MS to MPEG-4." +
            "\r\n\r\nPlease contact ElvaRia to purchase this product.";

        public static string MissingElecardVideoDecoderPackageH264 = "The " + DirectShowUtils.appSrcDesc +
            " detected that the Elecard MPEG-2 Decoder Package (AVC/AAC) is not currently installed." +
            "\r\n\r\nThe Elecard MPEG-2 Decoder is important for digital TV capturing and reliable conversion from MPEG-2 to MPEG-4." +
            "\r\n\r\nPlease contact ElvaRia to purchase this product.";

        // LeadPack missing messages
        public static string NotLatestAC3DecoderVersion = "The " + DirectShowUtils.appSrcDesc +
            " detected that installed AC3 Decoder is not the latest version.";

        // MainConcept missing messages
        public static string NotLatestAudioConverterVersion = "The " + DirectShowUtils.appSrcDesc +
            " detected that installed Audio Converter is not the latest version.";

        /// <summary>
        /// This message gives a restart as the remedy rather than a download. Because it is a plain
        /// field, the application description in it is whatever appSrcDesc held when the class was
        /// initialized.
        /// </summary>
        public static string WrongMp3EncoderFileFoundInRegistry = "The " + DirectShowUtils.appSrcDesc +
            " has detected that MP3 encoder filter file in your PC may cause video conversion problems. Please restart the " +
            "ElvaRia Library Manager to correct this problem.";

        //Support Elecard CAVC or AVC 
        public static string NotLatestElecardMpegDemultiplexerVersion = "The " + DirectShowUtils.appSrcDesc + 
            " detected that installed Elecard MPEG Demultiplexer is not the latest version with AAC/AVC support. Please contact " +
            "ElvaRia to get a free upgrade.";

         /// <summary>
         /// The version-check messages share one template: the application description, the
         /// component name, and for most entries a closing request to ask for an upgrade. Entries
         /// without that request end after the version statement.
         /// </summary>
         public static string NotLatestElecardMP4MultiplexerVersion = "The " + DirectShowUtils.appSrcDesc + 
            " detected that installed Elecard MP4 Multiplexer is not the latest version. Please contact " +
            "ElvaRia to get a free upgrade.";

        public static string NotLatestElecardLATMDemultiplexerVersion = "The " + DirectShowUtils.appSrcDesc + 
            " detected that installed Elecard LATM Demultiplexer is not the latest version. Please contact " +
            "ElvaRia to get a free upgrade.";

        public static string NotLatestElecardMpegVideoDecoderVersion = "The " + DirectShowUtils.appSrcDesc + 
            " detected that installed Elecard MPEG Video Decoder is not the latest version. Please contact " +
            "ElvaRia to get a free upgrade.";

        /// <summary>
        /// No upgrade request follows here, unlike the neighbouring entries, so the message stops
        /// at stating the version.
        /// </summary>
        public static string NotLatestMSNativeMpegVideoDecoderVersion = "The " + DirectShowUtils.appSrcDesc + 
            " detected that installed Microsoft DTV-DVD Video Decoder is not the latest version.";

        public static string NotLatestElecardAVCVideoDecoderVersion = "The " + DirectShowUtils.appSrcDesc + 
            " detected that installed Elecard AVC Video Decoder is not the latest version. Please contact " +
            "ElvaRia to get a free upgrade.";

        //Support Hauppuage HVR1300 driver
        public static string NotExpectedHvr1300DriverVersion = "The " + DirectShowUtils.appSrcDesc + 
            " detected that installed Hauppauge HVR1300 tuner driver is not the latest version. Please download it here: " +
            "http://www.vendor.example/support/view_knowledge.php?highlight=1&knowledge_id=156.";

        public static string NotLatestElecardMpegAudioDecoderVersion = "The " + DirectShowUtils.appSrcDesc + 
            " detected that installed Elecard MPEG Audio Decoder is not the latest version. Please contact " +
            "ElvaRia to get a free upgrade.";

        public static string NotLatestElecardAACAudioDecoderVersion = "The " + DirectShowUtils.appSrcDesc + 
            " detected that installed Elecard AAC Audio Decoder is not the latest version. Please contact " +
            "ElvaRia to get a free upgrade.";

        public static string NotLatestElecardStreamCorrectorVersion = "The " + DirectShowUtils.appSrcDesc + 
            " detected that installed Elecard Stream Corrector is not the latest version. Please contact " +
            "ElvaRia to get a free upgrade.";

        public static string NotLatestElecardCSCVersion = "The " + DirectShowUtils.appSrcDesc + 
            " detected that installed Elecard Color Space Converter filter is not the latest version. Please contact " +
            "ElvaRia to get a free upgrade.";

        public static string NotLatestMainConceptImageScaler = "The " + DirectShowUtils.appSrcDesc + 
            " detected that installed MainConcept Image Scaler is not the latest version. Please contact " +
            "ElvaRia to get a free upgrade.";

        /// <summary>
        /// This entry differs from the rest of the family: it asks for an operating system update
        /// instead of a component upgrade.
        /// </summary>
        public static string NotLatestMCEDllVersion = "The " + DirectShowUtils.appSrcDesc + 
            " has detected that your Windows Media Centre Edition PC is not upgraded to the latest version. " +
            "Please upgrade to update Rollup 2 for Windows XP Media Center Edition.";

        public static string NotLatestIntelMpegVideoDecoderVersion = "The " + DirectShowUtils.appSrcDesc + 
            " detected that installed Intel MPEG Video Decoder is not the latest version. Please contact " +
            "ElvaRia to get a free upgrade.";

        /// <summary>
        /// This is another entry that ends after the version statement, with no follow-up request.
        /// </summary>
        public static string NotLatestLAVVideoDecoderVersion = "The " + DirectShowUtils.appSrcDesc +
            " detected that installed LAV Video Decoder is not the latest version.";

        public static string NotLatestIntelAVCVideoDecoderVersion = "The " + DirectShowUtils.appSrcDesc + 
            " detected that installed Intel H.264 Video Decoder is not the latest version. Please contact " +
            "ElvaRia to get a free upgrade.";

        /// <summary>
        /// The NotDesired… messages put a long run of tabs after "detected that". The length of
        /// that run, and any trailing spaces, differ from field to field. The padding is part of
        /// the text, so trimming it changes how each message lays out. appSrcDesc appears twice,
        /// and both copies are fixed at initialization.
        /// </summary>
        public static string NotDesiredMpeg2SectionsAndTableVersion = "The " + DirectShowUtils.appSrcDesc +
           " detected that " +
           "\t\t\t\t\t\t\t\t\t\t\t\t\t\t\t\t\t\t\t\t" +
           "the registered MPEG-2 Sections and Tables filter is not the latest version. Please quit the " + DirectShowUtils.appSrcDesc + " and " +
           "download and run the latest ElvaRia Library upgrade.";

        public static string NotDesiredMpeg2DemultiplexerVersion = "The " + DirectShowUtils.appSrcDesc +
           " detected that " +
           "\t\t\t\t\t\t\t\t\t\t\t\t\t\t\t\t\t\t\t " +
           "the registered MPEG-2 Demultiplexer filter is not the latest version. Please quit the " + DirectShowUtils.appSrcDesc + " and " +
           "download and run the latest ElvaRia Library upgrade.";

        public static string NotDesiredNetworkProviderVersion = "The " + DirectShowUtils.appSrcDesc +
           " detected that " +
           "\t\t\t\t\t\t\t\t\t\t\t\t\t\t\t\t\t\t  " +
           "the registered Network Provider filter is not the latest version. Please quit the " + DirectShowUtils.appSrcDesc + " and " +
           "download and run the latest ElvaRia Library upgrade.";

        /// <summary>
        /// Here the verb is plural ("are") because the text covers a group of filters; otherwise it
        /// follows the same template as its neighbours.
        /// </summary>
        public static string NotDesiredNStreamBufferSinkVersion = "The " + DirectShowUtils.appSrcDesc +
           " detected that " +
           "\t\t\t\t\t\t\t\t\t\t\t\t\t\t\t\t\t\t   " +
           "the registered Stream Buffer Engine filters are not the latest version. Please quit the " + DirectShowUtils.appSrcDesc + " and " +
           "download and run the latest ElvaRia Library upgrade.";

        public static string NotDesiredTIFVersion = "The " + DirectShowUtils.appSrcDesc +
           " detected that " +
           "\t\t\t\t\t\t\t\t\t\t\t\t\t\t\t " +
           "the registered Transport Information filter is not the latest version. Please quit the " + DirectShowUtils.appSrcDesc + " and " +
           "download and run the latest ElvaRia Library upgrade.";

        // HvrPack missing message
        public static string MissingHvr1300TvAudioTunerFilter = "Could not find Hauppauge WinTV HVR-1300 tuner's Tv Audio Tuner filter. Please reinstall the" +
            " HVR-1300 tuner driver.";

        /// <summary>
        /// Each message covers one filter of the tuner's driver set and ends with the same
        /// reinstall advice. The filter name in the text is the only thing telling the user which
        /// filter failed.
        /// </summary>
        public static string MissingHvr1300CrossbarFilter = "Could not find Hauppauge WinTV HVR-1300 tuner's Crossbar filter. Please reinstall the" +
            " HVR-1300 tuner driver.";

        public static string MissingHvr1300BdaSourceFilter = "Could not find Hauppauge WinTV HVR-1300 tuner's BDA Source filter. Please reinstall the" +
            " HVR-1300 tuner driver.";

        public static string MissingHvr1300VideoCaptureFilter = "Could not find Hauppauge WinTV HVR-1300 tuner's Video capture filter. Please reinstall the" +
            " HVR-1300 tuner driver.";

        public static string MissingHvr1300AudioCaptureFilter = "Could not find Hauppauge WinTV HVR-1300 tuner's Audio capture filter. Please reinstall the" +
            " HVR-1300 tuner driver.";

        public static string MissingHvr1300PSMuxerFilter = "Could not find Hauppauge WinTV HVR-1300 tuner's Multiplexer filter. Please reinstall the" +
            " HVR-1300 tuner driver.";

        public static string MissingHvr1300BdaReceiverFilter = "Could not find Hauppauge WinTV HVR-1300 tuner's BDA Receiver filter. Please reinstall the" +
            " HVR-1300 tuner driver.";

        public static string MissingFusionHDTVBdaSourceFilter = "Could not find Divco FusionHDTV capture card's BDA source filter. Please reinstall the" +
            " Divco FusionHDTV tuner driver.";

        public static string MissingWinTVNovaT500BdaSourceFilter = "Could not find WinTV Nova-T-500 tuner's BDA Source filter. Please reinstall the" +
            " Hauppauge WinTV NovaT500 tuner driver.";

        /// <summary>
        /// From this entry on, some messages give generic advice to make sure the driver is
        /// installed instead of naming a driver to reinstall. The advice is fixed text in each
        /// field, not chosen by code.
        /// </summary>
        public static string MissingWinTVNovaTD500BdaSourceFilter = "Could not find WinTV Nova-TD-500 capture card's BDA source filter. Please ensure that the" +
            " capture card driver is install properly.";

        public static string MissingWinTVHVR2200BdaSourceFilter = "Could not find WinTV HVR-2200 capture card's BDA source filter. Please ensure that the" +
            " capture card driver is install properly.";

         public static string MissingFusionHDTVBdaReceiverFilter = "Could not find Divco FusionHDTV capture card's BDA receiver filter. Please ensure that the" +
            " capture card driver is install properly.";

        public static string MissingNovaT500BdaReceiverFilter = "Could not find WinTV Nova-T-500 tuner's BDA Receiver filter. Please reinstall the" +
            " Hauppauge WinTV NovaT500 tuner driver.";

        public static string MissingNovaTD500BdaReceiverFilter = "Could not find WinTV Nova-TD-500 capture card's BDA receiver filter. Please ensure that the" +
            " capture card driver is install properly.";

        public static string MissingHvr1700BdaSourceFilter = "Could not find WinTV Hvr-1700 tuner's BDA Source filter. Please reinstall the" +
            " Hauppauge WinTV NovaT500 tuner driver.";

        public static string MissingHvr1700BdaReceiverFilter = "Could not find WinTV Hvr-1700 capture card's BDA receiver filter. Please ensure that the" +
            " capture card driver is install properly.";

        public static string MissingHVR2200BdaReceiverFilter = "Could not find HVR-2200 capture card's BDA receiver filter. Please ensure that the" +
            " capture card driver is install properly.";

        // TV Capturing errors
        public static string NotSupportedCountryCode = "The " + DirectShowUtils.appSrcDesc +
            " detected that your reginal setting is set to a country that is not currently supported by ElvaRia Digital TV." +
            "\r\nAt moment, only Australia and United Kingdom are supported. If you in these countries, please change your" +
            " reginal setting in Control Panel.\r\n\r\n" +
            "1. Open Control Panel->Regional and Language Options->Regional Options.\r\n" +
            "2. Select your langueage and country in Standards and formats.\r\n" +
            "3. Restart " + DirectShowUtils.appSrcDesc + ".";

        /// <summary>
        /// Built once at initialization. The two steps are separated by \r\n, and the closing
        /// permission sentence follows step 2 on its own line.
        /// </summary>
        public static string MissingLocation = "The " + DirectShowUtils.appSrcDesc +
            " could not detect the location settiong of this PC. \r\n" +
            "Please modify your location setting:\r\n" +
              "1. Open Control Panel, select and open Regional and Language Settings;\r\n" +
               "2. In Regional Options tab, change the Location setting to any country and change back to your country;\r\n"
            + "Please ensure that you have permission to change the Regional Settings on this PC. If not, please contact your IT Manager to make these changes.";

        /// <summary>
        /// The download address is part of this fixed text. Changing it means editing this
        /// initializer or assigning the field elsewhere.
        /// </summary>
        public static string MissingDivXCodec = "The " + DirectShowUtils.appSrcDesc + " could not locate the DivX codec." +
            "\r\n\r\n" + "Please download and install the latest DivX package from http://www.vendor.example/support/view_knowledge.php?knowledge_id=89";

        /// <summary>
        /// This has the same shape as the message above: a plain field, fixed at initialization,
        /// with a download address after a blank line.
        /// </summary>
        public static string MissingXviDCodec = "The " + DirectShowUtils.appSrcDesc + " could not locate the XviD codec." +
            "\r\n\r\n" + "Please download and install the latest XviD package from http://www.xvid.org";

        //
        //  Strings used during conversion
        //

        // Strings used for conversion AddedFilter message
        public static string AddedFilter(string name) { return "Added " + name + " to filter graph."; }

        /// <summary>
        /// Takes no arguments and always returns the same text. Compare AddedFilter just above,
        /// which builds "Added " + name + " to filter graph.", so "Smart Tee" gives "Added Smart
        /// Tee to filter graph.". This method names neither a filter nor the application.
        /// </summary>
        public static string UnsupportedAVIVideoDecoder() { return "Could not find a AVI video decoder supported by the ElvaRia!"; }

        // Open file error
        public static string CannotCreateSourceGraph = "Could not create soruce graph";
        /// <summary>
        /// The messages below are short fixed phrases with no application name. Each names the
        /// graph (source or render) and the COM interface or object involved. That is how they tell
        /// apart failures where a source graph feeds a render graph through a bridge controller.
        /// </summary>
        public static string CannotCreateRenderGraph = "Could not create render graph";
        public static string CannotCreateBridgeController = "Could not create GMFBridge Controller";
        public static string CannotCreateComObj = "Could not create graph manager";
        public static string CannotRemoveSinkFilter = "Could not remove sink filter from the soruce graph";
        public static string CannotGetIMediaControlInterface = "Could not get IMediaControl interface from source graph";
        public static string CannotGetIMediaSeekingInterface = "Could not get IMediaSeeking interface from soruce graph";
        /// <summary>
        /// This differs from CannotGetIMediaControlInterface only in the graph it names: the
        /// unsuffixed field names the source graph, and this one names the render graph.
        /// </summary>
        public static string CannotGetIMediaControlInterface2 = "Could not get IMediaControl interface from render graph";
        public static string CannotGetIMediaEventEx = "Could not get IMediaEventEx interface from soruce graph";
        public static string CannotGetIBaseFilterInterface = "Could not get IBaseFilter interface fron IUnkonwn";
        public static string CannotGetIVmrWindowlessControl = "Could not get IVmrWindowlessControl interface from VMR filter";
        public static string CannotGetBasicAudioInterface = "Could not get IBasicAudio interface";

        public static string CannotGetGraphSate = "Could not get graph state";
        public static string CannotGetDuration = "Could not get clip duration";
        public static string CannotSetSeekPosition = "Could not set seeking position";
        public static string CannotBridgeGraphs = "Could not connect source and render graph";
        public static string CannotDisconnectGraphs = "Could not disconnect source graph from render graph";
        public static string CannotStartSrcGraphRunning = "Could not start source graph";
        public static string CannotStopSrcGraphRunning = "Could not stop source graph";
        public static string CannotPauseSrcGraphRunning = "Could not pause source graph";
        public static string CannotStartRenderGraphRunning = "Could not start render graph";
        public static string CannotStopRenderGraphRunning = "Could not stop render graph";
        public static string CannotPauseRenderGraph = "Could not pause render graph";
        public static string ErrorReceivedFromRenderGraph = "Error occurs when receing eveing in render graph";
        public static string ErrorReceivedFromSourceGraph = "Error occurs when receing eveing in source graph";
        /// <summary>
        /// The Null… group reports a missing reference rather than a failed call. Each message
        /// names the object that was null, which lets the caller's reports be told apart.
        /// </summary>
        public static string NullClipSrcGraph = "NULL clip source graph builder";
        public static string NullRenderGraph = "NULL render graph builder";
        public static string NullRenderGraphController = "NULL IMediaControl interface in render graph";
        public static string NullSourceGraphController = "NULL IMediaControl interface in source graph";
        public static string NullSourceGraphSeekingInterface = "NULL IMediaSeeking interface in source graph";
        public static string NullCurrentClipPtr = "NULL current clip pointer";
        public static string NullBridgeControllerPtr = "NULL bridge controller pointer";
        public static string NullClipEntryPtr = "NULL ClipEntry pointer";
        public static string NullIBaseFilter = "NULL IBaseFilter interface";
        public static string CannotReceiveSrcGraphDShwoEvent = "Could not received DirectShow event from source graph";
        public static string CannotReceiveRenderGraphDShwoEvent = "Could not received DirectShow event from render graph";
        /// <summary>
        /// These clip messages state which rule was broken but carry no value. A caller that wants
        /// to report an index or position must add it to the text.
        /// </summary>
        public static string InvalidClipIndex = "Invalid clip index";
        public static string InvalidClipSeekingPos = "Invalid seeking position";
        public static string ClipNotLoaded = "Requested clip is not loaded";
        public static string CannotGetFilterInfo = "Could not get filter information";
        public static string CannotGetIEnumInterface = "Could not get IEnums interface";
        public static string CannotGetPinInfo = "Could not get pin information";
        public static string CannotUnloadClipWhenPlaying = "Could not unload a playing clip";
        /// <summary>
        /// Nothing in this class checks a rate; the values 2.0, 4.0 and 8.0 exist only in this
        /// text.
        /// </summary>
        public static string UnsupportedFastForwardRate = "Fast forward rate only supportes 2.0, 4.0 and 8.0";
        /// <summary>
        /// This repeats the same three rates as the fast-forward message in a separate copy, so
        /// editing one does not change the other.
        /// </summary>
        public static string UnsupportedRewindRate = "Rewind rate only supportes 2.0, 4.0 and 8.0";
        public static string FileNotFound = "Could not find the file to load";
        public static string InvalidClipStartPosition = "Invalid clip start position";
        
        /// <summary>
        /// The volume messages come as a set/get pair and, like the rest of this group, name no
        /// interface or value.
        /// </summary>
        public static string CannotSetAudioVolume = "Could not set audio volume";
        public static string CannotGetAudioVolume = "Could not get audio volume";

        /// <summary>
        /// This is a plain state message with no remedy, unlike the longer user-facing texts
        /// earlier in the class.
        /// </summary>
        public static string RendererGraphNotRunning = "Renderer graph is not running";

    }
}
