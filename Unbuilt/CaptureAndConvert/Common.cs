/*
 * Holds the user-facing texts shown when a DirectShow capture or conversion graph cannot be built,
 * and an exception type that wraps one such text into a support report. Messages exposes fixed
 * texts as static fields and builds three more from a caller-supplied name.
 * UnsupportedSourceException stores an HRESULT and a file name, then replaces its message with a
 * multi-line report. That report embeds the original text, the HRESULT in hex, the contents of
 * errorText and the file name. Its Message property returns the report rather than the text passed
 * to the base constructor.
 */
using System;
using System.Runtime.InteropServices;

namespace CaptureAndConvert
{
   /// <summary>
   /// The fields are static and not readonly, so any code can replace a text at run time, and every
   /// later reader sees the new text. Most fields are plain strings. Only UnsupportedFileType and
   /// UnsupportedConvertGraphType carry a {0} placeholder, and they must go through string.Format
   /// before display.
   /// </summary>
   public class Messages
   {
      /// <summary>
      /// Inserts name at the single {0} slot. A null name formats as empty text, which leaves two
      /// spaces between "that" and "is missing". The \r\n pairs are what put each numbered check on
      /// its own line. The tab runs before them are part of the literal.
      /// </summary>
      public static string MissingFilterErrMsg(string name)
      {
         return string.Format("The ElvaRia Digital Video Recorder has detected that {0} is missing.\t\t\t\t                    \r\n\r\nPlease check out following issues before contacting ElvaRia:\t\t\t\t\t\t\t\t\t\r\n1. Please verify that DirectX 9.0c or above has been installed properly in your PC.\t\t\t\t\t\t\t\t\t\r\n2. Please verify that ElvaRia Library Server or ElvaRia Library Manager has been upgraded to the latest version.\t\t\t\t\t\t\t\t\t\r\nIf problem remains, please contact ElvaRia Support for help.", name);
      }

      /// <summary>
      /// Uses the same {0} substitution as MissingFilterErrMsg, but produces a single line with no
      /// breaks. A null captureDeviceName yields empty text in its place.
      /// </summary>
      public static string CannotBindFilter(string captureDeviceName)
      {
         return string.Format("ElvaRia Digital Video Recorder has detected a capture card driver installation error for {0}. Please download latest driver from ElvaRia website and re-install the driver.", captureDeviceName);
      }

      /// <summary>
      /// Uses plain concatenation instead of string.Format. For "Smart Tee" the result is "Smart
      /// Tee added.". A null name gives " added." because concatenation treats null as empty.
      /// </summary>
      public static string AddedFilter(string name)
      {
         return name + " added.";
      }

      /// <summary>
      /// The four "No ..." texts use \r\n to split a summary from a hint onto two lines. The space
      /// after each break is part of the text and appears at the start of the second line.
      /// </summary>
      public static string NoVideoDevice = "No video capture devices were found. \r\n Please check that your capture cards drivers are installed correctly.";
      public static string NoAudioDevice = "No audio capture devices were found. \r\n Please check that your capture cards drivers are installed correctly.";
      public static string NoCrossbar = "No crossbar devices were found. \r\n Please check that your capture cards drivers are installed correctly.";
      public static string NoDivx = "The DivX codec was not found. \r\n Please check that DivX for Windows is installed correctly.";
      /// <summary>
      /// From here most filters come in pairs. The Missing text is for a filter that could not be
      /// found, and the CannotAdd text is for one that was found but could not be placed in the
      /// graph. The pairing exists only in the field names; nothing in this class links the two
      /// fields.
      /// </summary>
      public static string MissingAsyncFileSource = "Could not find async file source filter.";
      public static string CannotAddAsyncFileSource = "Could not add file source filter to graph.";
      /// <summary>
      /// Unlike its neighbours, this text has no CannotAdd partner in this class.
      /// </summary>
      public static string MissingTSReader = "Could not find ElvaRia TS Reader filter.";
      public static string MissingAsfFileSource = "Could not find ASF file source filter.";
      public static string CannotAddAsfFileSource = "Could not add ASF file source filter to graph.";
      public static string MissingAviSplitter = "Could not find AVI splitter.";
      public static string CannotAddAviSplitter = "Could not add AVI splitter to graph.";
      public static string MissingMp3Encoder = "Could not find MP3 encoder.";
      public static string CannotAddMp3Encoder = "Could not add MP3 encoder to graph.";
      public static string MissingPcmEncoder = "Could not find PCM encoder.";
      public static string CannotAddPcmEncoder = "Could not add PCM encoder to graph.";
      public static string MissingDivxEncoder = "Could not find DivX encoder.";
      public static string MissingXviDEncoder = "Could not find XviD encoder.";
      public static string CannotAddDivxEncoder = "Could not add DivX encoder to graph.";
      public static string CannotAddXviDEncoder = "Could not add XviD encoder to graph.";
      /// <summary>
      /// One text covers two filters, so on its own it does not say whether the multiplexer or the
      /// file writer failed.
      /// </summary>
      public static string CannotAddAviMuxOrFileWriter = "Could not add AVI Multiplexer or File Writer.";
      public static string MissingSampleGrabber = "Could not find sample grabber.";
      public static string CannotAddSampleGrabber = "Could not add sample grabber to graph.";
      public static string MissingNullRenderer = "Could not find null renderer.";
      public static string CannotAddNullRenderer = "Could not add null renderer to graph.";
      public static string MissingCrossbar = "Could not find crossbar.";
      public static string CannotAddCrossbar = "Could not add crossbar to graph.";
      public static string MissingVideoCaptureDevice = "Could not find video capture device.";
      public static string CannotAddVideoCaptureDevice = "Could not add video capture device to graph.";
      public static string MissingAudioCaptureDevice = "Could not find audio capture device.";
      public static string CannotAddAudioCaptureDevice = "Could not add audio capture device to graph.";
      public static string MissingAgavaSynchronizer = "Could not find Agava AV Synchronizer.";
      public static string CannotAddAgavaSynchronizer = "Could not add Agava AV Synchronizer to graph.";
      public static string MissingVideoRenderer = "Could not find video renderer.";
      public static string CannotAddVideoRenderer = "Could not add video renderer to graph.";
      /// <summary>
      /// The audio renderer texts are longer than the short pair texts around them and speak to the
      /// end user. The Missing text is two lines joined by \r\n and reports a missing sound card
      /// rather than a missing filter.
      /// </summary>
      public static string MissingAudioRenderer = "The ElvaRia Digital Video Recorder could not detect a sound card.\r\nPlease ensure that the sound card drivers are correctly installed.";
      public static string CannotAddAudioRenderer = "Could not add audio renderer to graph. This could be because your audio drivers are not installed correctly.";
      public static string MissingElvaRiaDump = "Could not find ElvaRia File Dumper.";
      public static string CannotAddElvaRiaDump = "Could not add ElvaRia File Dumper to graph.";
      public static string MissingTvTuner = "Could not find Tv Tuner.";
      public static string CannotAddTvTuner = "Could not add Tv Tuner to graph.";
      public static string MissingTvAudio = "Could not find Tv Audio.";
      public static string CannotAddTvAudio = "Could not add Tv Audio to graph.";
      public static string MissingSmartTee = "Could not find Smart Tee.";
      public static string CannotAddSmartTee = "Could not add Smart Tee to graph.";
      public static string MissingColorSpaceConverter = "Could not find Color Space Converter.";
      public static string CannotAddColorSpaceConverter = "Could not add Color Space Converter to graph.";
      public static string MissingInfiniteTee = "Could not find Infinite Tee.";
      public static string CannotAddInfiniteTee = "Could not add Infinite Tee to graph.";
      public static string MissingHauppaugeMpeg2Mux = "Could not find Hauppauge WinTV Mpeg2 muxer.";
      public static string CannotAddHauppaugeMpeg2Mux = "Could not add Hauppauge WinTV Mpeg2 muxer.";
      public static string MissingAC3 = "Could not find AC3.";
      public static string CannotAddAC3 = "Could not add AC3 to graph.";
      public static string MissingNetworkProvider = "Could not find BDA Network Provider.";
      public static string CannotAddNetworkProvider = "Could not add BDA Network Provider to graph.";
      public static string MissingDvbtTuner = "Could not find Dvbt Tuner/Demodulator";
      public static string CannotAddDvbtTuner = "Could not add Dvbt Tuner/Demodulator";
      public static string MissingDvbtTSCapture = "Could not find Dvbt TS Capturer";
      public static string CannotAddDvbtTSCapture = "Could not add Dvbt TS Capture";
      public static string MissingMpeg2Demux = "Could not find Mpeg2 Demultiplexer";
      public static string CannotAddMpeg2Demux = "Could not add Mpeg2 Demultiplexer";
      public static string MissingBdaMpeg2TIF = "Could not find BDA Mpeg2 Transport Information Filter";
      public static string CannotAddBdaMpeg2TIF = "Could not add BDA Mpeg2 Transport Information Filter";
      public static string MissingMpeg2PSIParser = "Could not find Mpeg2 Program Specific Information (PSI) Filter";
      public static string CannotAddMpeg2PSIParser = "Could not add Mpeg2 Program Specific Information (PSI) Filter";
      /// <summary>
      /// In this group the Missing and CannotAdd fields do not sit side by side, and some texts end
      /// without a full stop or without "to graph". Look fields up by name, not by position.
      /// </summary>
      public static string MissingElecardMpeg2VideoDecoder = "Could not find Elecard Mpeg2 Video Decoder";
      public static string MissingElecardMpegDemuxer = "Could not find Elecard Mpeg Demuxer";
      public static string CannotAddElecardMpegDemuxer = "Could not add Elecard Mpeg Demuxer to graph.";
      public static string CannotAddElecardMpeg2VideoDecoder = "Could not add Elecard Mpeg2 Video Decoder";
      public static string MissingElecardAudioDecoder = "Could not find Elecard Audio Decoder";
      public static string CannotAddElecardAudioDecoder = "Could not add Elecard Audio Decoder";
      public static string MissingMpeg2SectionTbl = "Could not find Mpeg2 Section Table";
      public static string CannotAddMpeg2SectionTbl = "Could not add Mpeg2 Section Table";
      public static string MissingFlashFileSource = "Could not find MediaLooks Flash Source filter.";
      public static string CannotAddFlashFileSource = "Could not add MediaLooks Flash Source filter to graph.";
      public static string MissingDvbTeletext2Srt = "Could not find Dvb Teletext2Srt decoder.";
      public static string CannotAddDvbTeletext2Srt = "Could not add Dvb Teletext2Srt decoder.";
      public static string MissingDvbBitmapSub2Srt = "Could not find Dvb BitmapSub2Srt decoder.";
      public static string CannotAddDvbBitmapSub2Srt = "Could not add Dvb BitmapSub2Srt decoder.";
      public static string MissingVMR7 = "Could not find Video Mixing Renderer 7 filter.";
      public static string MissingVMR9 = "Could not find Video Mixing Renderer 9 filter.";
      public static string CannotAddVMR7 = "Could not add Video Mixing Renderer 7 filter to graph.";
      public static string CannotAddVMR9 = "Could not add Video Mixing Renderer 9 filter to graph.";
      public static string MissingLEADMpeg2TSMuxer = "Could not find LEAD MPEG2 Transport Multiplexer.";
      public static string CannotAddLEADMpeg2TSMuxer = "Could not add LEAD MPEG2 Transport Multiplexer to graph.";
      public static string MissingElecardAVCVideoDecoder = "Could not find Elecard AVC Video Decoder filter.";
      public static string CannotAddElecardAVCVideoDecoder = "Could not add Elecard AVC Video Decoder to graph.";
      public static string MissingCVSubtitleWriter = "Could not find ElvaRia Subtitle Writer.";
      public static string CannotAddCVSubtitleWriter = "Could not add ElvaRia Subtitle Writer.";
      /// <summary>
      /// The CannotGet and CannotConn texts describe failures after filters are already in the
      /// graph: fetching a named output pin, or linking one filter to the next. Their names spell
      /// both ends of the link. For example, CannotConnMp3CodecToAviMuxer covers the audio encoder
      /// to multiplexer step.
      /// </summary>
      public static string CannotGetMpegDemuxVideoOutputPin = "Could not get video output pin on mpeg2 demuxer";
      public static string CannotGetMpegDemuxAudioOutputPin = "Could not get audio output pin on mpeg2 demuxer";
      public static string CannotGetVideoDecoderVideoOutputPin = "Could not get video output pin on mpeg2 video decoder";
      public static string CannotConnMpegDemuxToVideoDecoder = "Could not connect mpeg2 demux to video decoder";
      public static string CannotConnMpegDemuxToAudioDecoder = "Could not connect mpeg2 demux to audio decoder";
      public static string CannotConnMpegVideoDecoderToDivXCodec = "Could not connect mpeg2 video decoder to DivX encoder";
      public static string CannotConnMpegAudioDecoderToMp3Codec = "Could not connect mpeg2 audio decoder to Mp3 encoder";
      public static string CannotConnDivXCodecToAviMuxer = "Could not connect DivX encoder to Avi muxer";
      public static string CannotConnMp3CodecToAviMuxer = "Could not connect Mp3 encoder to Avi muxer";
      public static string CannotConnAviMuxerToFileWriter = "Could not connect Avi muxer to file writer";
      /// <summary>
      /// The texts from here to CannotGetVideoFrequency report a failed property set or get on a
      /// filter. They cover interleaving, seeking, windowless preview, tuner, channel and frequency
      /// settings.
      /// </summary>
      public static string CannotSetCompatibilityIndex = "Could not set compatibility index.";
      public static string CannotSetMasterStream = "Could not set Master Stream.";
      public static string CannotSetInterleavingMode = "Could not set interleaving mode.";
      public static string CannotSetInterleavingSettings = "Could not set interleaving frequency or audio preroll.";
      public static string CannotSetSeekingTimeFormat = "Could not set seeking time format.";
      public static string CannotSetSeekingPositions = "Could not set seeking positions.";
      public static string CannotSetWindowlessMode = "Could not set to windowless mode.";
      public static string CannotSetClippingWindow = "Could not set preview clipping window.";
      public static string CannotSetCaptureTvFormat = "Could not set capture TV format.";
      public static string CannotSetTvTunerMode = "Could not set TV Tuner mode.";
      public static string CannotSetCountryCode = "Could not set country code.";
      public static string CannotSetTuningSpace = "Could not set tuning space.";
      public static string CannotSetInputType = "Could not set input type.";
      public static string CannotSetConnectInput = "Could not set connect input.";
      public static string CannotSetTvChannel = "Could not set TV Channel.";
      public static string CannotSetAudioFrequency = "Could not set Audio frequency.";
      public static string CannotSetVideoFrequency = "Could not set Video frequency.";
      public static string CannotGetCountryCode = "Could not get country code.";
      public static string CannotGetVideoDuration = "Could not get video duration.";
      public static string CannotGetCurrentMediaPosition = "Could not get current media position.";
      public static string CannotGetMediaSeekingCapabilities = "Could not get media seeking capabilities.";
      public static string CannotGetAudioFrequency = "Could not get Audio frequency.";
      public static string CannotGetVideoFrequency = "Could not get Video frequency.";
      public static string CannotConnectVideoStream = "Could not connect video stream.";
      public static string CannotConnectAudioStream = "Could not connect audio stream.";
      public static string CannotConnectPreviewVideoStream = "Could not connect preview video stream.";
      public static string CannotConnectPreviewAudioStream = "Could not connect preview audio stream.";
      /// <summary>
      /// These two carry a {0} slot for the extension or the graph type, and the braces appear
      /// literally if shown without string.Format. For example, string.Format(UnsupportedFileType,
      /// ".mkv") gives ".mkv file extension is not supported for conversion.".
      /// </summary>
      public static string UnsupportedFileType = "{0} file extension is not supported for conversion.";
      public static string UnsupportedConvertGraphType = "{0} is not supported for conversion.";
      /// <summary>
      /// DVBSubtitleExtractGraph.Build and DVBTeletextExtractGraph.Build pass this text to
      /// HandleRecorderException when graphState is anything other than GraphState.Init.
      /// </summary>
      public static string InvalidBuildState = "Graph cannot be built because it is not in the init state.";
      /// <summary>
      /// These five texts name the stages of changing the bit rate on an MP3 encoder's output pin.
      /// The stages are the pin itself, its IAMStreamConfig interface, its format count, the
      /// returned AUDIO_STREAM_CONFIG_CAPS structure and the bit-rate property.
      /// </summary>
      public static string CannotGetMP3OutputPin = "Could not get output pin in MP3 encoder";
      public static string CannotGetIAMStreamConfigInterface = "Could not get IAMStreamConfig interface in MP3 output pin";
      public static string CannotNumberOfSupportedFormat = "Could not get number of supported format in MP3 output pin";
      public static string AudioStreamConfigStructNotMatch = "Retrieved AUDIO_STREAM_CONFIG_CAPS structure not match";
      public static string CannotSetMP3BitRate = "Could not change MP3 output bit rate property";
      /// <summary>
      /// The Unmap and Map texts form three pairs, one each for the video, audio and AC3 preview
      /// pins on the MPEG-2 demultiplexer. A PID is an MPEG-2 transport stream packet identifier.
      /// </summary>
      public static string CannotUnMapVideoPacketID = "Could not unmap PID on mepg2 video preview pin on mpeg2 dumex";
      public static string CannotUnMapAudioPacketID = "Could not unmap PID on mepg2 audio preview pin on mpeg2 dumex";
      public static string CannotUnMapAC3PacketID = "Could not unmap PID on AC3 audio preview pin on mpeg2 dumex";
      public static string CannotMapVideoPacketID = "Could not map PID on mepg2 video preview pin on mpeg2 dumex";
      public static string CannotMapAudioPacketID = "Could not map PID on mepg2 audio preview pin on mpeg2 dumex";
      public static string CannotMapAC3PacketID = "Could not map PID on AC3 audio preview pin on mpeg2 dumex";
      /// <summary>
      /// This field and the next hold identical five-step troubleshooting text. Editing one does
      /// not change the other.
      /// </summary>
      public static string CannotConnVideoDecoderToVideoRenderer = "Could not connect video decoder to video renderer. Possible reasons may include:\r\n1. The hardware acceleration setting on your PC is not set to FULL.\r\n2. Run dxdiag command (clicks on Start->Run and type in dxdiag). Click on Display tab. There are 2 DirectX features: DirectDraw Acceleration, Direct3D Acceleration in the middle section. Please ensure that both the settings are set to Enabled if availabe. \r\n3. Please contact your IT administraor to upgrade your graphics card driver to the latest version.\r\n4. The graphics card in your PC does not have sufficient video memory. Please restart your computer.\r\n5. If this error occurs frequently, it is recommended to upgrade your graphics card.";
      public static string CannotSetPreviewVideoFormat = "Could not set preview video stream format. Possible reasons may include:\r\n1. The hardware acceleration setting on your PC is not set to FULL.\r\n2. Run dxdiag command (clicks on Start->Run and type in dxdiag). Click on Display tab. There are 2 DirectX features: DirectDraw Acceleration, Direct3D Acceleration in the middle section. Please ensure that both the settings are set to Enabled if availabe. \r\n3. Please contact your IT administraor to upgrade your graphics card driver to the latest version.\r\n4. The graphics card in your PC does not have sufficient video memory. Please restart your computer.\r\n5. If this error occurs frequently, it is recommended to upgrade your graphics card.";
      /// <summary>
      /// The texts from here on are full sentences addressed to the end user rather than short
      /// internal error tags.
      /// </summary>
      public static string MissingElecardVideoDecoderPackage = "The ElvaRia Digital Video Recorder has detected that the Elecard MPEG-2 Decoder Package is not currently installed.\r\n\r\nThe Elecard MPEG-2 Decoder is important for digital TV capturing and reliable conversion from MPEG-2 to MPEG-4.\r\n\r\nPlease contact ElvaRia to purchase this product.";
      public static string WrongMp3EncoderFileFoundInRegistry = "ElvaRia Digital Video Recorder has detected that MP3 encoder filter file in your PC may cause video conversion problems. Please restart the ElvaRia Library Manager to correct this problem.";
      public static string NotLatestElecardMpegSplitterVersion = "ElvaRia Digital Video Recorder has detected that Elecard MPEG Demultiplexer filter installed in your PC is not the latest version. Please contact ElvaRia to get a free upgrade.";
      public static string NotLatestElecardMpegVideoDecoderVersion = "ElvaRia Digital Video Recorder has detected that Elecard MPEG Video Decoder filter installed in your PC is not the latest version. Please contact ElvaRia to get a free upgrade.";
      public static string NotLatestElecardMpegAudioDecoderVersion = "ElvaRia Digital Video Recorder has detected that Elecard MPEG Audio Decoder filter installed in your PC is not the latest version. Please contact ElvaRia to get a free upgrade.";
      public static string NotLatestElecardStreamCorrectorVersion = "ElvaRia Digital Video Recorder has detected that Elecard Stream Corrector filter installed in your PC is not the latest version. Please contact ElvaRia to get a free upgrade.";
      public static string NotLatestElecardCSCVersion = "ElvaRia Digital Video Recorder has detected that Elecard Color Space Converter filter installed in your PC is not the latest version. Please contact ElvaRia to get a free upgrade.";
      public static string NotLatestMCEDllVersion = "ElvaRia Digital Video Recorder has detected that your Windows Media Centre Edition PC is not upgraded to the latest version. Please upgrade to update Rollup 2 for Windows XP Media Center Edition.";
      /// <summary>
      /// Per-card driver texts, each naming one filter of a specific capture card. The first set
      /// covers seven filters of one card. Later fields cover a BDA source filter and a BDA
      /// receiver filter for each of three other cards.
      /// </summary>
      public static string MissingHvr1300TvAudioTunerFilter = "Could not find Hauppauge WinTV HVR-1300 capture card's Tv Audio Tuner filter. Please download the latest driver from ElvaRia website and re-install.";
      public static string MissingHvr1300CrossbarFilter = "Could not find Hauppauge WinTV HVR-1300 capture card's crossbar filter. Please download the latest driver from ElvaRia website and re-install.";
      public static string MissingHvr1300BdaSourceFilter = "Could not find Hauppauge WinTV HVR-1300 capture card's BDA source filter. Please download the latest driver from ElvaRia website and re-install.";
      public static string MissingHvr1300VideoCaptureFilter = "Could not find Hauppauge WinTV HVR-1300 capture card's video capture filter. Please download the latest driver from ElvaRia website and re-install.";
      public static string MissingHvr1300AudioCaptureFilter = "Could not find Hauppauge WinTV HVR-1300 capture card's audio capture filter. Please download the latest driver from ElvaRia website and re-install.";
      public static string MissingHvr1300PSMuxerFilter = "Could not find Hauppauge WinTV HVR-1300 capture card's multiplexer filter. Please download the latest driver from ElvaRia website and re-install.";
      public static string MissingHvr1300BdaReceiverFilter = "Could not find Hauppauge WinTV HVR-1300 capture card's BDA receiver filter. Please download the latest driver from ElvaRia website and re-install.";
      public static string MissingFusionHDTVBdaSourceFilter = "Could not find Divco FusionHDTV capture card's BDA source filter. Please ensure that the capture card driver is install properly.";
      public static string MissingWinTVNovaT500BdaSourceFilter = "Could not find WinTV Nova-T-500 capture card's BDA source filter. Please ensure that the capture card driver is install properly.";
      public static string MissingWinTVNovaTD500BdaSourceFilter = "Could not find WinTV Nova-TD-500 capture card's BDA source filter. Please ensure that the capture card driver is install properly.";
      
      public static string MissingFusionHDTVBdaReceiverFilter = "Could not find Divco FusionHDTV capture card's BDA receiver filter. Please ensure that the capture card driver is install properly.";
      public static string MissingNovaT500BdaReceiverFilter = "Could not find WinTV Nova-T-500 capture card's BDA receiver filter. Please ensure that the capture card driver is install properly.";
      public static string MissingNovaTD500BdaReceiverFilter = "Could not find WinTV Nova-TD-500 capture card's BDA receiver filter. Please ensure that the capture card driver is install properly.";
      /// <summary>
      /// These are multi-paragraph instructions; the \r\n pairs keep each numbered step on its own
      /// line.
      /// </summary>
      public static string NotSupportedCountryCode = "ElvaRia Digital Video Recorder has detected that your reginal setting is set to a country that is not currently supported by ElvaRia Digital TV.\r\nAt moment, only Australia and United Kingdom are supported. If you in these countries, please change your reginal setting in Control Panel.\r\n\r\n1. Open Control Panel->Regional and Language Options->Regional Options.\r\n2. Select your langueage and country in Standards and formats.\r\n3. Restart ElvaRia Digital Video Recorder.";
      public static string MissingLocation = "ElvaRia Digital Video Recorder could not detect the location on this PC. \r\nPlease modify your location setting:\r\n1. Open Control Panel, select and open Regional and Language Settings;\r\n2. In Regional Options tab, change the Location setting to any country and change back to your country;\r\nPlease ensure that you have permission to change the Regional Settings on this PC. If not, please contact your IT Manager to make these changes.";
      public static string DLLUsedByPlayerOrHome = "Graph that convert other format to WMV videos can only be used by ElvaRia Player or ElvaRia Home.";
   }

   public partial class UnsupportedSourceException : System.ApplicationException
   {
      /// <summary>
      /// Holds the HRESULT passed by the caller. HResult returns it, and the report prints it in
      /// hex.
      /// </summary>
      private int hr;
      /// <summary>
      /// Read when the report is composed. The constructor calls GetErrorText just before that
      /// point, so whatever value is in this field by then is what the report shows.
      /// </summary>
      private string errorText;
      private string filename = null;
      /// <summary>
      /// Protected, so derived types can read or replace the report. Message returns this field,
      /// not the base Exception text.
      /// </summary>
      protected string message = null;

      /// <summary>
      /// base(message) keeps the caller's short text in the base Exception, while the message field
      /// ends up holding the full report. The short text stays in the field only until the report
      /// replaces it, and the report reads it first.
      /// </summary>
      public UnsupportedSourceException(int hr, string message, string filename)
         : base(message)
      {
         this.hr = hr;
         this.filename = filename;
         this.message = message;
         GetErrorText();
         // Builds the report from the short text still held in this.message. hr.ToString("x")
         // gives lowercase hex without padding, so hr 255 prints as 0xff and hr -1 as 0xffffffff.
         // A null filename prints as nothing after "File Name: ".
         this.message = "\r\nIn order to minimise the amount of time to get a solution to your problem, and to ensure that we have all nescessary information, please include the following 2 log files in your email: \r\n1. ElvaRiaDVRLog.txt\r\n2. DxDiag.xml\r\n\r\nTo locate the 2 log files, please open Windows Explorer and type %temp%\\ElvaRia\\Capture in Address.\r\n" +
            "\r\nMessage: " + this.message + "\r\n" +
            "HRESULT: 0x" + hr.ToString("x") + "\r\n" +
            "DirectShow Error: " + errorText + "\r\n" +
            "File Name: " + this.filename + "\r\n\r\n";
      }

      /// <summary>
      /// Overrides Exception.Message, so anything that displays the exception shows the composed
      /// report instead of the short text passed to the base constructor.
      /// </summary>
      public override string Message
      {
         get { return message; }
      }

      public int HResult
      {
         get { return hr; }
      }
   }

}
