/*
 * Factory methods that turn an application source, a capture device or source file, and a
 * requested input or output format into a matching DirectShow graph object. If no branch matches,
 * they return null. Each public method calls DirectShowUtils.Instance().Init(appSrc) before it
 * queries that shared utility for tuner or format support, or builds a graph. Capture and
 * tuner-scan requests are checked against the source's tuner and input rules and then dispatched
 * on device.Name and the panel input. Conversion requests are dispatched on the source container
 * (for transport streams, also its video encoding) crossed with the output container, and each
 * conversion graph type is probed by ValidateConversionGraphFilters before the real instance is
 * built with its arguments. Errors go to DirectShowUtils.HandleRecorderException or
 * HandleRecorderUnsupportedSourceException together with standard COM HRESULT codes.
 */
using System;
using CaptureAndConvert.Graphs;
using CaptureAndConvert.Utilities;

using System.Windows;

using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.IO;


namespace CaptureAndConvert
{
    // At the time of instantiation, a graph type is determined and a graph 
    // object of appropriate tuner type is returned.
    // When no graph is available for the tuner type, null is returned.
    public class GraphCreator
    {
        /// <summary>
        /// The standard COM HRESULT E_INVALIDARG. The literal 0x80070057 (2147942487) is larger
        /// than int.MaxValue, so unchecked reinterprets its bits as the negative int -2147024809; a
        /// checked constant cast would not compile. It is used for bad arguments: a null device, an
        /// unsupported tuner or input, or a null graph type.
        /// </summary>
        private const int E_INVALIDARG = unchecked((int)0x80070057);
        /// <summary>
        /// The standard COM HRESULT E_FAIL, reinterpreted the same way: 0x80004005 (2147500037)
        /// becomes -2147467259. It is used for unsupported output formats, unsupported source files
        /// and graph types that fail the allow list.
        /// </summary>
        private const int E_FAIL = unchecked((int)0x80004005);

        /// <summary>
        /// Builds a live-capture graph. The checks depend on appSrc: OBLETRA requires tuner
        /// support, replaces the preview handle with zero and allows five inputs; CVLive checks
        /// only tuner support; any other source skips the checks. device.Name then picks the graph
        /// class, and for dual-mode tuners videoPanelInput chooses between the generic DVB-T graph
        /// and the model-specific graph.
        /// </summary>
        public static CaptureGraph CreateCaptureGraph(ApplicationSource appSrc, IntPtr previewWindow, CaptureDevice device, TunerInput videoPanelInput)
        {
            Logger.LnLog("CreateCaptureGraph...");
            Logger.LnLog("Video input: " + videoPanelInput.ToString());

            Logger.LnLog(device.ToString());

            // Initialize needed parameters.
            DirectShowUtils.Instance().Init(appSrc);

            // A null device is reported with E_INVALIDARG; every later step reads device.Name.
            if (device == null)
            {
                DirectShowUtils.HandleRecorderException(E_INVALIDARG, "Capture device has a NULL reference");
            }

            // OBLETRA gets the strictest checks: a tuner support query, a forced zero preview
            // handle and an input whitelist.
            if (appSrc == ApplicationSource.OBLETRA)
            {
                // Perform checking only if it is CV 24-7

                // Check if tuner is supported in CV 24-7
                if (!DirectShowUtils.Instance().TunerSupportOBLETRA(device.Name))
                {
                    // Reported with E_INVALIDARG when the OBLETRA support query returns false for
                    // the device's name.
                    DirectShowUtils.HandleRecorderException(E_INVALIDARG, "Detected unsupported capture device for ElvaRia 24-7!");
                }

                // Check and enforce 0 preview window handle
                previewWindow = new IntPtr(0);

                // Check video input choice
                switch (videoPanelInput)
                {
                    // For OBLETRA, DVBT, DVBS, Composite, AnalogueTV and DABT fall through with no
                    // action, and any other TunerInput reaches the default and is reported. The
                    // caller's preview handle has already been replaced with zero, so the graph
                    // built below gets IntPtr.Zero whatever was passed in.
                    case TunerInput.DVBT:
                        break;
                    case TunerInput.DVBS:
                        break;
                    case TunerInput.Composite:
                        break;             
                    case TunerInput.AnalogueTV:
                        break;
                    case TunerInput.DABT:
                        break;
                    default:
                        // Any TunerInput value not listed above, under OBLETRA only, is reported
                        // with E_INVALIDARG.
                        DirectShowUtils.HandleRecorderException(E_INVALIDARG, "Detected unsupported video input!");
                        break;
                }
            }
            else if (appSrc == ApplicationSource.CVLive)
            {
                // Perform checking only if it is CV Live

                // Check if tuner is supported in CV Live
                if (!DirectShowUtils.Instance().TunerSupportCVLive(device.Name))
                {
                    // CVLive checks only tuner support; it does not check the input and it keeps
                    // the caller's preview handle.
                    DirectShowUtils.HandleRecorderException(E_INVALIDARG, "Capture device does not support ElvaRia Live!");
                }
            }

            // Instantiate a CaptureDevice subobject type of appropriate supported tuner type as a CaptureCard
            CaptureGraph captureGraph = null;

            // Case labels in a switch must be compile-time constants, so the CV_TUNER members are
            // constants compared by value with device.Name. The first matching case decides the
            // graph class, and default handles tuners that have no dedicated case.
            switch (device.Name)
            {
                // For this case and the next two, DVBT input builds the generic DVBTCaptureGraph,
                // and any other input goes to the model-specific graph along with the input.
                // Example: under OBLETRA, a device matching this case with Composite input passes
                // the input check, gets the model-specific graph with Composite, and has
                // PreviewWindow set to zero below.
                case CV_TUNER.WINTV_HVR_1300:
                    if (videoPanelInput == TunerInput.DVBT)
                    {
                        captureGraph = new DVBTCaptureGraph(device);
                    }
                    else
                    {
                        captureGraph = new HVR1300CaptureGraph(device, videoPanelInput);
                    }
                    break;

                case CV_TUNER.WINTV_HVR_1700:
                    if (videoPanelInput == TunerInput.DVBT)
                    {
                        captureGraph = new DVBTCaptureGraph(device);
                    }
                    else
                    {
                        captureGraph = new HVR1700CaptureGraph(device, videoPanelInput);
                    }
                    break;

                case CV_TUNER.WINTV_HVR_2200:
                    if (videoPanelInput == TunerInput.DVBT)
                    {
                        captureGraph = new DVBTCaptureGraph(device);
                    }
                    else
                    {
                        captureGraph = new HVR2200CaptureGraph(device, videoPanelInput);
                    }
                    break;

                // This case and the next one ignore videoPanelInput and build their graph from the
                // device alone. Under OBLETRA the input still had to pass the whitelist above.
                case CV_TUNER.WINTV_Colossus:
                    captureGraph = new ColossusCaptureGraph(device);
                    break;

                case CV_TUNER.WINTV_Colossus2:
                    captureGraph = new ColossusCaptureGraph2(device);
                    break;

                // Same DVBT split as the first three cases: DVBT gives the generic DVB-T graph,
                // and any other input gives the model graph with that input.
                case CV_TUNER.WINTV_HVR_1975:
                    if (videoPanelInput == TunerInput.DVBT)
                    {
                        captureGraph = new DVBTCaptureGraph(device);
                    } else
                    {
                        captureGraph = new HVR1975CaptureGraph(device, videoPanelInput);
                    }
                    break;

                // Directshow-based tuners only

                default:
                    // Tuners the utility reports as DVB-T only get the generic DVB-T graph
                    // whatever videoPanelInput holds. For the rest, a nested switch on the same
                    // name handles the two remaining known devices.
                    if (DirectShowUtils.Instance().TunerSupportDVBTOnly(device.Name))
                    {
                        captureGraph = new DVBTCaptureGraph(device);
                    }
                    else
                    {
                        switch (device.Name)
                        {
                            case CV_TUNER.AUDIO_SCIENCE_ASI8821:
                                // This device's graph is built from the device alone; the input is
                                // not passed.
                                captureGraph = new ASI8821_5500_HPI(device);
                                break;

                            case CV_TUNER.TBS_6904:
                                // This device gets the DVB-S graph regardless of videoPanelInput.
                                captureGraph = new DVBSCaptureGraph(device);
                                break;

                            // Unknown devices leave captureGraph null, and the caller receives
                            // null.
                            default:
                                // For now we do nothing, when there is no graph available
                                break;
                        }                      
                    }                   
                   
                    break;
            }

            // PreviewWindow and the log line apply only when a graph was built. The log line reads
            // captureGraph.CaptureCard, so it runs after the constructor has returned.
            if (captureGraph != null)
            {
                // Pass the tv preview window handle
                captureGraph.PreviewWindow = previewWindow;                

                // Log the graph instance for debugging
                Logger.LnLog("Created " + captureGraph.CaptureCard.GraphTypeDescription);
            }

            // Null when device.Name matched no case that builds a graph.
            return captureGraph;
        }

        // Video source graph for the DVR
        public static CaptureGraph CreateSBESourceGraph(ApplicationSource appSrc, IntPtr previewWindow, byte tunerFriendlyID, TunerInput videoPanelInput)
        {
            // Builds the DVR source graph from a tuner ID byte rather than a device. Only
            // ApplicationSource.ALROTIA produces an SBESourceGraph; every other source returns
            // null, and no error is reported.
            Logger.LnLog("CreateSBESourceGraph...");

            Logger.LnLog(string.Format("tunerFriendlyID: {0}", tunerFriendlyID));
            Logger.LnLog(string.Format("Video input: {0}",videoPanelInput));
            
            // Initialize needed parameters.
            DirectShowUtils.Instance().Init(appSrc);

            CaptureGraph sourceGraph = null;

            if (appSrc == ApplicationSource.ALROTIA)
            {
                sourceGraph = new SBESourceGraph(tunerFriendlyID);
            }

            // The preview handle is passed through unchanged; on this path no source forces it to
            // zero.
            if (sourceGraph != null)
            {
                // Pass the tv preview window handle
                sourceGraph.PreviewWindow = previewWindow;
            }

            return sourceGraph;
        }


        // Convert source file to another video format are handled by this convert factory here
        // If convert graph cannot be determined from the source then an exception will be thrown
        // at the time of converting.
        public static ConvertGraph CreateConvertGraph
            (ApplicationSource appSrc, 
            VideoContainerType outputVideoType, 
            long[] splitPoints, 
            [MarshalAs(UnmanagedType.U1)] bool useFrames,
            bool[] enabledSegments,
            string sourceFilename, 
            string targetPath)
        {
            // Writes an 80-column banner: a row of 80 asterisks, then a bordered blank row ("*"
            // padded to 79 plus "*"), then 1 + 30 spaces + the 17-character title + 31 spaces + 1
            // = 80 characters, then another bordered blank row and a closing row of 80 asterisks.
            Logger.LnLog("".PadRight(80,'*'));
            Logger.Log("*".PadRight(80 - 1,' ') + "*");
            Logger.Log("*" + "".PadRight(30) + "Video Transcoding" + "".PadRight(31) + "*");
            Logger.Log("*".PadRight(80 - 1, ' ') + "*");
            Logger.Log("".PadRight(80,'*'));

            Logger.LnLog("CreateConvertGraph...");

            // Check output video container type
            switch (outputVideoType)
            {
                // First gate on the requested output. The eleven container types listed here pass
                // with no action, and anything else is reported with E_FAIL before Init runs.
                case VideoContainerType.AVI:    // All writer filters used are valid
                    break;

                case VideoContainerType.ASF:    // All writer filters used are valid
                    break;

                case VideoContainerType.MP4Part14:  // All writer filters used are valid
                    break;

                case VideoContainerType.INDEX:

                    break;  // Because this is not really a file conversion format

                case VideoContainerType.SUB2SRT:
                    break;

                case VideoContainerType.TS2SUB:
                    break;

                case VideoContainerType.TS2SRT:
                    break;

                case VideoContainerType.WTV2SUB:
                    break;

                case VideoContainerType.WTVTeletext2SRT:
                    break;

                case VideoContainerType.AVCFrameGrab:
                    break;

                case VideoContainerType.MP3:    // All writer filters used are valid
                    break;

                default:
                    // Any output container not listed above is reported here, before the source
                    // file is inspected at all.
                    DirectShowUtils.HandleRecorderException(E_FAIL, "Detected unsupported output video format!");
                    break;
            }

            // Initialize needed parameters.
            DirectShowUtils.Instance().Init(appSrc);

            // Stays null unless one of the branches below builds a graph. Some combinations match
            // no branch and return null without any error being reported.
            ConvertGraph convertGraph = null;

            // The extension includes its leading dot and is lowercased, so "Show.TS" gives ".ts".
            // Both the container lookup and the unsupported-file messages use this value.
            string ext = Path.GetExtension(sourceFilename).ToLower();
            Logger.Log(string.Format("Source file: {0}",sourceFilename));
            
            // The source container chooses the first-level branch. TS input gets its own dispatch
            // by video encoding; every other input is dispatched by the requested output type.
            VideoContainerType inputVideoType = DirectShowUtils.Instance().GetSourceVideoContainerType(ext);

            // Transport streams are probed for their video encoding, because the encoding, not the
            // container, decides which AVI or ASF graph fits.
            if (inputVideoType == VideoContainerType.TS)
            {
                VideoEncodingType tsVideoType = DirectShowUtils.Instance().GetTSVideoFormat(appSrc, sourceFilename);

                // Check input source type
                switch (tsVideoType)
                {
                    // Only MPEG-1, MPEG-2 and H.264 streams pass. Any other encoding is logged and
                    // reported as an unsupported source, with the extension and the file name.
                    case VideoEncodingType.mpeg1:
                        break;

                    case VideoEncodingType.mpeg2:
                        break;

                    case VideoEncodingType.h264:
                        break;

                    default:
                        Logger.Log(string.Format(Messages.UnsupportedFileType, ext));
                        DirectShowUtils.HandleRecorderUnsupportedSourceException(E_FAIL, string.Format(Messages.UnsupportedFileType, ext), sourceFilename);
                        break;
                }

                // For TS to AVI, MPEG-1 falls through to the MPEG-2 case, so both use
                // MPEG2AVIConvertGraph, and H.264 uses the TS AVC graph. Each branch validates the
                // graph type before it builds the real instance with the split points and segment
                // flags.
                if (VideoContainerType.AVI == outputVideoType)
                {
                    switch (tsVideoType)
                    {
                        case VideoEncodingType.mpeg1:   // MPEG-1 TS to AVI - MPEG-2 decoder used to decode MPEG-1 stream
                        case VideoEncodingType.mpeg2:
                            ValidateConversionGraphFilters(appSrc, typeof(MPEG2AVIConvertGraph));
                            convertGraph = new MPEG2AVIConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                            break;

                        case VideoEncodingType.h264:
                            ValidateConversionGraphFilters(appSrc, typeof(TSAVC2AVIConvertGraph));
                            convertGraph = new TSAVC2AVIConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                            break;
                    }
                }
                else if (VideoContainerType.ASF == outputVideoType)
                {
                    // TS to ASF follows the same pattern: MPEG-1 and MPEG-2 share the MPEG-2
                    // graph, and H.264 has its own graph.
                    switch (tsVideoType)
                    {
                        case VideoEncodingType.mpeg1:
                        case VideoEncodingType.mpeg2:
                            ValidateConversionGraphFilters(appSrc, typeof(MPEG2WMVConvertGraph));
                            convertGraph = new MPEG2WMVConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                            break;

                        case VideoEncodingType.h264:
                            ValidateConversionGraphFilters(appSrc, typeof(TSAVC2WMVConvertGraph));
                            convertGraph = new TSAVC2WMVConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                            break;
                    }
                }
                else if (VideoContainerType.TS2SUB == outputVideoType)
                {
                    // The subtitle and teletext extraction graphs take only the source and target;
                    // split points and segment flags are not passed to them.
                    ValidateConversionGraphFilters(appSrc, typeof(TSDVBSubtitle2SUBGraph));
                    convertGraph = new TSDVBSubtitle2SUBGraph(sourceFilename, targetPath);                    
                }
                else if (VideoContainerType.TS2SRT == outputVideoType)
                {
                    ValidateConversionGraphFilters(appSrc, typeof(TSDVBTeletext2SRTGraph));
                    convertGraph = new TSDVBTeletext2SRTGraph(sourceFilename, targetPath);
                }
                else if (VideoContainerType.INDEX == outputVideoType)
                {
                    // INDEX on TS builds a TSIndexer from the source filename alone, with no
                    // target path. TS input with MP4Part14 or MP3 output matches none of these
                    // branches and leaves convertGraph null.
                    ValidateConversionGraphFilters(appSrc, typeof(TSIndexer));
                    convertGraph = new TSIndexer(sourceFilename);
                }
            }
            else if (VideoContainerType.AVI == outputVideoType)
            {
                // Check input source type
                switch (inputVideoType)
                {
                    // For non-TS input to AVI output, AVI, MPEG, ASF and DVRMS each have a graph.
                    // MP4Part14 is rejected with its own message, and WTV falls through to the
                    // generic rejection.
                    case VideoContainerType.AVI:
                        ValidateConversionGraphFilters(appSrc, typeof(AVI2AVIConvertGraph));
                        convertGraph = new AVI2AVIConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                        break;

                    case VideoContainerType.MPEG:
                        ValidateConversionGraphFilters(appSrc, typeof(MPEG2AVIConvertGraph));
                        convertGraph = new MPEG2AVIConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                        break;

                    case VideoContainerType.ASF:
                        ValidateConversionGraphFilters(appSrc, typeof(WMV2AVIConvertGraph));
                        convertGraph = new WMV2AVIConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                        break;

                    case VideoContainerType.DVRMS:
                        ValidateConversionGraphFilters(appSrc, typeof(DVRMS2AVIConvertGraph));
                        convertGraph = new DVRMS2AVIConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                        break;

                    case VideoContainerType.MP4Part14:
                        // MP4 input gets a dedicated message instead of the generic
                        // unsupported-type one, and this path writes no separate log line before
                        // reporting.
                        DirectShowUtils.HandleRecorderUnsupportedSourceException(E_FAIL, string.Format(Messages.MP4ToAVINotSupported, ext), sourceFilename);
                        break;

                    case VideoContainerType.WTV:

                        // "WTV" input when output video type is "AVI" IS NOT SUPPORTED !!!

                    default:
                        // Generic rejection: the message is logged, then reported with the source
                        // filename attached.
                        Logger.Log(string.Format(Messages.UnsupportedFileType, ext));
                        DirectShowUtils.HandleRecorderUnsupportedSourceException(E_FAIL, string.Format(Messages.UnsupportedFileType, ext), sourceFilename);
                        break;
                }
            }
            else if (VideoContainerType.ASF == outputVideoType)
            {  
                // Check input source type
                switch (inputVideoType)
                {
                    // AVI to ASF is the only ASF-output graph whose constructor receives useFrames
                    // directly as its first argument. The others get the flag afterwards through
                    // UsingFrames.
                    case VideoContainerType.AVI:
                        ValidateConversionGraphFilters(appSrc, typeof(AVI2WMVConvertGraph));
                        convertGraph = new AVI2WMVConvertGraph(useFrames, splitPoints, enabledSegments, sourceFilename, targetPath);
                        break;

                    case VideoContainerType.MPEG:
                        ValidateConversionGraphFilters(appSrc, typeof(MPEG2WMVConvertGraph));
                        convertGraph = new MPEG2WMVConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                        break;

                    case VideoContainerType.ASF:
                        ValidateConversionGraphFilters(appSrc, typeof(WMV2WMVConvertGraph));
                        convertGraph = new WMV2WMVConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                        break;

                    case VideoContainerType.DVRMS:
                        ValidateConversionGraphFilters(appSrc, typeof(DVRMS2WMVConvertGraph));
                        convertGraph = new DVRMS2WMVConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                        break;

                    // WTV input is accepted for ASF output, unlike AVI output.
                    case VideoContainerType.WTV:
                        ValidateConversionGraphFilters(appSrc, typeof(WTV2WMVConvertGraph));
                        convertGraph = new WTV2WMVConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                        break;

                    // MP4Part14 input is converted to ASF through the AVC-to-WMV graph.
                    case VideoContainerType.MP4Part14:
                        ValidateConversionGraphFilters(appSrc, typeof(AVC2WMVConvertGraph));
                        convertGraph = new AVC2WMVConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                        break;

                    default:
                        Logger.Log(string.Format(Messages.UnsupportedFileType, ext));
                        DirectShowUtils.HandleRecorderUnsupportedSourceException(E_FAIL, string.Format(Messages.UnsupportedFileType, ext), sourceFilename);
                        break;
                }
            }
            else if (VideoContainerType.SUB2SRT == outputVideoType)
            {
                // Only receive "SUB" file
                if (inputVideoType != VideoContainerType.SUB2SRT)
                {
                    // SUB2SRT output requires that GetSourceVideoContainerType mapped the
                    // extension to SUB2SRT itself. Any other input is logged and reported.
                    Logger.Log(string.Format(Messages.UnsupportedFileType, ext));
                    DirectShowUtils.HandleRecorderUnsupportedSourceException(E_FAIL, string.Format(Messages.UnsupportedFileType, ext), sourceFilename);
                }
                else
                {
                    ValidateConversionGraphFilters(appSrc, typeof(SUBDVBTeletext2SRTGraph));
                    convertGraph = new SUBDVBTeletext2SRTGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                    // UsingFrames is set here and set again, with the same value, after the
                    // dispatch chain.
                    convertGraph.UsingFrames = useFrames;
                }
            }
            else if (VideoContainerType.MPEG == outputVideoType)
            {
                // Only receive "DVRMS"
                if (inputVideoType != VideoContainerType.DVRMS)
                {
                    // MPEG output accepts only DVRMS input; anything else is logged and reported.
                    Logger.Log(string.Format(Messages.UnsupportedFileType, ext));
                    DirectShowUtils.HandleRecorderUnsupportedSourceException(E_FAIL, string.Format(Messages.UnsupportedFileType, ext), sourceFilename);
                }
                else
                {
                    // Like the SUB2SRT branch, this sets UsingFrames right after construction, and
                    // it is set again after the chain.
                    ValidateConversionGraphFilters(appSrc, typeof(DVRMS2MPEGConvertGraph));
                    convertGraph = new DVRMS2MPEGConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                    convertGraph.UsingFrames = useFrames;
                }
            }
            else if (VideoContainerType.MP4Part14 == outputVideoType)
            {
                // Check input source type
                switch (inputVideoType)
                {
                    // For MP4Part14 output, AVI, MPEG, ASF, DVRMS, WTV, MP4Part14 and MP3 inputs
                    // each have a path; any other input reaches the default.
                    case VideoContainerType.AVI:
                        ValidateConversionGraphFilters(appSrc, typeof(AVI2AVCConvertGraph));
                        // Passes a literal false as the constructor's first argument, while the
                        // AVI-to-ASF graph passes useFrames there. UsingFrames is still set from
                        // useFrames at the end.
                        convertGraph = new AVI2AVCConvertGraph(false, splitPoints, enabledSegments, sourceFilename, targetPath);
                        break;

                    case VideoContainerType.MPEG:
                        ValidateConversionGraphFilters(appSrc, typeof(MPEG2AVCConvertGraph));
                        convertGraph = new MPEG2AVCConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                        break;

                    case VideoContainerType.ASF:
                        ValidateConversionGraphFilters(appSrc, typeof(WMV2AVCConvertGraph));
                        convertGraph = new WMV2AVCConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                        break;

                    case VideoContainerType.DVRMS:
                        ValidateConversionGraphFilters(appSrc, typeof(DVRMS2AVCConvertGraph));
                        convertGraph = new DVRMS2AVCConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                        break;

                    case VideoContainerType.WTV:
                        // Starts as other; ContainerHasAudioDataOnly may overwrite it through ref,
                        // but only the call's boolean result is used here.
                        AudioEncodingType audEncType = AudioEncodingType.other;

                        // WTV recordings with audio only go to the MP3 graph even though MP4Part14
                        // output was requested; recordings with video get the AVC graph. Example:
                        // an audio-only WTV file with MP4Part14 output gives a
                        // WTV2MP3ConvertGraph.
                        if (DirectShowUtils.Instance().ContainerHasAudioDataOnly(appSrc, sourceFilename, ref audEncType) == true)
                        {
                            ValidateConversionGraphFilters(appSrc, typeof(WTV2MP3ConvertGraph));
                            convertGraph = new WTV2MP3ConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                        }
                        else
                        {
                            ValidateConversionGraphFilters(appSrc, typeof(WTV2AVCConvertGraph));
                            convertGraph = new WTV2AVCConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                        }
                        break;

                    case VideoContainerType.MP4Part14:
                        // MP4Part14 to MP4Part14 has its own graph, built with the split points
                        // and segment flags like the others.
                        ValidateConversionGraphFilters(appSrc, typeof(AVC2AVCConvertGraph));
                        convertGraph = new AVC2AVCConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                        break;

                    case VideoContainerType.MP3:
                        // MP3 input is accepted for MP4Part14 output through a dedicated graph.
                        ValidateConversionGraphFilters(appSrc, typeof(MP3ToMP4ConvertGraph));
                        convertGraph = new MP3ToMP4ConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                        break;

                    default:
                        Logger.Log(string.Format(Messages.UnsupportedFileType, ext));
                        DirectShowUtils.HandleRecorderUnsupportedSourceException(E_FAIL, string.Format(Messages.UnsupportedFileType, ext), sourceFilename);
                        break;
                }
            }
            else if (VideoContainerType.WTV2SUB == outputVideoType)
            {
                // Only receive "WTV"
                if (inputVideoType != VideoContainerType.WTV)
                {
                    // WTV2SUB output requires WTV input; anything else is logged and reported.
                    Logger.Log(string.Format(Messages.UnsupportedFileType, ext));
                    DirectShowUtils.HandleRecorderUnsupportedSourceException(E_FAIL, string.Format(Messages.UnsupportedFileType, ext), sourceFilename);
                }
                else
                {
                    ValidateConversionGraphFilters(appSrc, typeof(WTVDVBSubtitle2SUBGraph));
                    // Like the TS subtitle graph, this takes only the source and target, with no
                    // split points or segment flags.
                    convertGraph = new WTVDVBSubtitle2SUBGraph(sourceFilename, targetPath);

                }
            }
            else if (VideoContainerType.WTVTeletext2SRT == outputVideoType)
            {
                // Only receive "WTV"
                if (inputVideoType != VideoContainerType.WTV)
                {
                    Logger.Log(string.Format(Messages.UnsupportedFileType, ext));
                    DirectShowUtils.HandleRecorderUnsupportedSourceException(E_FAIL, string.Format(Messages.UnsupportedFileType, ext), sourceFilename);
                }
                else
                {
                    // The WTV-to-SRT graph takes split points and segment flags, unlike the
                    // WTV2SUB graph above.
                    ValidateConversionGraphFilters(appSrc, typeof(WTVDVBSubtitle2SRTGraph));
                    convertGraph = new WTVDVBSubtitle2SRTGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                }
            }
            else if (VideoContainerType.AVCFrameGrab == outputVideoType)
            {
                // Only receive "AVC"
                if (inputVideoType != VideoContainerType.MP4Part14)
                {
                    // AVCFrameGrab output requires MP4Part14 input; anything else is logged and
                    // reported.
                    Logger.Log(string.Format(Messages.UnsupportedFileType, ext));
                    DirectShowUtils.HandleRecorderUnsupportedSourceException(E_FAIL, string.Format(Messages.UnsupportedFileType, ext), sourceFilename);
                }
                else
                {
                    ValidateConversionGraphFilters(appSrc, typeof(AVCFrameGrabGraph));
                    convertGraph = new AVCFrameGrabGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                }
            }
            else if (VideoContainerType.INDEX == outputVideoType)
            {
                // Only receive "MPEG"
                if (inputVideoType == VideoContainerType.MPEG)
                {
                    // INDEX on non-TS input builds a TSIndexer only for MPEG. Other inputs leave
                    // convertGraph null with no error reported, unlike the other single-input
                    // branches.
                    ValidateConversionGraphFilters(appSrc, typeof(TSIndexer));
                    convertGraph = new TSIndexer(sourceFilename);
                }
            }
            else if (VideoContainerType.MP3 == outputVideoType)
            {
                // Check input source type
                switch (inputVideoType)
                {
                    // MP3 output accepts WTV, MP4Part14 (through the M4A graph) and MP3 input.
                    case VideoContainerType.WTV:
                        ValidateConversionGraphFilters(appSrc, typeof(WTV2MP3ConvertGraph));
                        convertGraph = new WTV2MP3ConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                        
                        break;

                    case VideoContainerType.MP4Part14:
                        ValidateConversionGraphFilters(appSrc, typeof(M4AToMP3ConvertGraph));
                        convertGraph = new M4AToMP3ConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                        break;

                    case VideoContainerType.MP3:
                        ValidateConversionGraphFilters(appSrc, typeof(MP3ToMP3ConvertGraph));
                        convertGraph = new MP3ToMP3ConvertGraph(splitPoints, enabledSegments, sourceFilename, targetPath);
                        break;

                    default:
                        Logger.Log(string.Format(Messages.UnsupportedFileType, ext));
                        DirectShowUtils.HandleRecorderUnsupportedSourceException(E_FAIL, string.Format(Messages.UnsupportedFileType, ext), sourceFilename);
                        break;
                }
            }

            // When a graph was built, this logs its full type name and applies useFrames,
            // overwriting any value set earlier in the branches.
            if (convertGraph != null)
            {
                Logger.LnLog("Created " + convertGraph.GetType().ToString());
                convertGraph.UsingFrames = useFrames;
            }

            Logger.LogLn("CreateConvertGraph done.");

            // Null when the input and output combination matched no branch that builds a graph.
            return convertGraph;
        }

        /// <summary>
        /// Builds a graph for channel scanning. Under OBLETRA, the tuner passes if it supports
        /// DVB-T, DVB-S or DAB-T only. The input check applies to every source and allows
        /// AnalogueTV, DVBT, DVBS and DABT. Model-specific graphs are built only for AnalogueTV;
        /// other inputs on dual-mode tuners get the DVB-T graph.
        /// </summary>
        public static CaptureGraph CreateTunerScanGraph(ApplicationSource appSrc, IntPtr previewWindow, CaptureDevice device, TunerInput videoPanelInput)
        {
            Logger.LnLog("CreateTunerScanGraph...");
            Logger.LnLog("Video input: " + videoPanelInput.ToString());

            // Need this check here as this tuner could get here through context menu of TV Panel
            if (device == null)
            {
                DirectShowUtils.HandleRecorderException(E_INVALIDARG, "Capture device has a NULL reference");
            }

            Logger.LnLog(device.ToString());

            // Initialize needed parameters.
            DirectShowUtils.Instance().Init(appSrc);

            // The support test fails only when all three queries return false. For example, a
            // tuner that supports DVB-S alone passes.
            if (appSrc == ApplicationSource.OBLETRA)
            {
                // Perform checking only if it is CV 24-7

                // Check if tuner is supported in CV 24-7
                if (!DirectShowUtils.Instance().TunerSupportDVBT(device.Name) &&
                    !DirectShowUtils.Instance().TunerSupportDVBS(device.Name) &&
                    !DirectShowUtils.Instance().TunerSupportDABTOnly(device.Name))
                {
                    DirectShowUtils.HandleRecorderException(E_INVALIDARG, "Capture device does not support ElvaRia 24-7!");
                }

                // Check and enforce 0 preview window handle
                previewWindow = new IntPtr(0);
            }
            else if (appSrc == ApplicationSource.CVLive)
            {
                // Perform checking only if it is CV Live

                // Check if tuner is supported in CV Live
                if (!DirectShowUtils.Instance().TunerSupportCVLive(device.Name))
                {
                    // As in CreateCaptureGraph, CVLive checks only tuner support and keeps the
                    // caller's preview handle.
                    DirectShowUtils.HandleRecorderException(E_INVALIDARG, "Capture device does not support ElvaRia Live!");
                }
            }

            if (device == null)
            {
                DirectShowUtils.HandleRecorderException(E_INVALIDARG, "Capture device has a NULL reference");
            }

            // Check the videopanel input combobox choice
            // Needed in case another TV tuner is connected and is the cause as to why the 
            // video panel's input selection got reset to an inappropriate choice
            switch (videoPanelInput)
            {
                // Composite is not listed, although CreateCaptureGraph accepts it, so it goes to
                // the default and is reported.
                case TunerInput.AnalogueTV:
                    break;

                case TunerInput.DVBT:
                    break;

                case TunerInput.DVBS:
                    break;

                // DABT on DVBT channel scan
                case TunerInput.DABT:
                    break;

                default:
                    // The message names the rejected value; for example, Composite gives "Detected
                    // an unsupported video input: Composite".
                    DirectShowUtils.HandleRecorderException(E_INVALIDARG, string.Format("Detected an unsupported video input: {0}", videoPanelInput.ToString()));
                    break;
            }

            Logger.Log(string.Format("Updated video panel input: {0}", videoPanelInput.ToString()));

            // Instantiate a CaptureDevice subobject type of appropriate supported tuner type as a CaptureCard
            CaptureGraph captureGraph = null;

            switch (device.Name)
            {
                // AnalogueTV builds the model graph with AnalogueTV passed explicitly. DVBT, DVBS
                // and DABT all get the generic DVB-T graph, so a DABT scan on this tuner runs on a
                // DVB-T graph.
                case CV_TUNER.WINTV_HVR_1300:
                    if (videoPanelInput == TunerInput.AnalogueTV)
                    {
                        captureGraph = new HVR1300CaptureGraph(device, TunerInput.AnalogueTV);
                    }
                    else
                    {
                        captureGraph = new DVBTCaptureGraph(device);
                    }
                    break;

                case CV_TUNER.WINTV_HVR_1700:
                    if (videoPanelInput == TunerInput.AnalogueTV)
                    {
                        captureGraph = new HVR1700CaptureGraph(device, TunerInput.AnalogueTV);
                    }
                    else
                    {
                        captureGraph = new DVBTCaptureGraph(device);
                    }
                    break;

                // Directshow-based tuners start here

                default:
                    // DVB-T-only tuners get DVBTCaptureGraph, except that BGT_3620 gets
                    // DVBTCaptureGraph_BGT3600 when IsOldBGT3600Tuner returns false. When it
                    // returns true, BGT_3620 gets the generic graph like the rest.
                    if (DirectShowUtils.Instance().TunerSupportDVBTOnly(device.Name))
                    {
                        if (device.Name == CV_TUNER.BGT_3620 && !DirectShowUtils.Instance().IsOldBGT3600Tuner())
                        {
                            captureGraph = new DVBTCaptureGraph_BGT3600(device);
                        }
                        else
                        {
                            captureGraph = new DVBTCaptureGraph(device);
                        }
                    }
                    else
                    {
                        // Two dual-mode tuners that have top-level cases in CreateCaptureGraph sit
                        // in this nested switch. They reach their cases only when
                        // TunerSupportDVBTOnly is false for their name.
                        switch (device.Name)
                        {
                            case CV_TUNER.WINTV_HVR_2200:
                                if (videoPanelInput == TunerInput.AnalogueTV)
                                {
                                    captureGraph = new HVR2200CaptureGraph(device, TunerInput.AnalogueTV);
                                }
                                else
                                {
                                    captureGraph = new DVBTCaptureGraph(device);
                                }
                                break;

                            case CV_TUNER.WINTV_HVR_1975:
                                if (videoPanelInput == TunerInput.AnalogueTV)
                                {
                                    captureGraph = new HVR1975CaptureGraph(device, TunerInput.AnalogueTV);
                                }
                                else
                                {
                                    captureGraph = new DVBTCaptureGraph(device);
                                }
                                break;

                            // Same graph choices as CreateCaptureGraph for these two devices,
                            // independent of the input.
                            case CV_TUNER.AUDIO_SCIENCE_ASI8821:
                                captureGraph = new ASI8821_5500_HPI(device);
                                break;

                            case CV_TUNER.TBS_6904:
                                captureGraph = new DVBSCaptureGraph(device);
                                break;

                            default:
                                // For now we do nothing when there is no graph available
                                break;
                        }
                    }              

                    break;
            }

            // Logs the graph description, then assigns the preview handle, which is zero when
            // appSrc was OBLETRA.
            if (captureGraph != null)
            {
                Logger.LnLog("Created " + captureGraph.CaptureCard.GraphTypeDescription);

                captureGraph.PreviewWindow = previewWindow;
            }

            Logger.LogLn("CreateTunerScanGraph done.");

            return captureGraph;
        }

        /// <summary>
        /// Only initializes the utility for appSrc and returns a new VideoEncoderGraph built with a
        /// null argument. There are no source checks, no filter validation and no logging.
        /// </summary>
        public static CaptureGraph CreateVideoEncoderGraph(ApplicationSource appSrc)
        {
           // Initialize needed parameters.
            DirectShowUtils.Instance().Init(appSrc);

            return new VideoEncoderGraph(null);
        }

        /// <summary>
        /// Builds a broadcast graph for a tuner ID and a source file. Only OBLETRA gets a graph;
        /// every other source returns null. This graph type does not go through
        /// ValidateConversionGraphFilters.
        /// </summary>
        public static CaptureGraph CreateASFHTTPBroadcastGraph(ApplicationSource appSrc, byte tunerFriendlyID, string sourceFilename) 
        {
            Logger.LnLog("CreateASFHTTPBroadcastGraph...");

            Logger.LnLog(string.Format("tunerFriendlyID: {0}", tunerFriendlyID));
        
            // Initialize needed parameters.
            DirectShowUtils.Instance().Init(appSrc);
            
            // Declared as the concrete class and returned as CaptureGraph, which the implicit
            // conversion at the return allows only because the class derives from CaptureGraph.
            WTV2ASFHTTPBroadcastGraph asfHTTPBroadcastGraph = null;

            if (appSrc == ApplicationSource.OBLETRA)
            {
                asfHTTPBroadcastGraph = new WTV2ASFHTTPBroadcastGraph(tunerFriendlyID, sourceFilename);
            }


            return asfHTTPBroadcastGraph;
        }


        /// <summary>
        /// Under OBLETRA, chooses a streaming graph by the source file's container: AVI, MP4Part14
        /// and WTV each have a class. Any other container or source returns null, and these graphs
        /// skip filter validation.
        /// </summary>
        public static ConvertGraph CreateIISSmoothStreamingGraph(ApplicationSource appSrc, byte tunerFriendlyID, string sourceFilename)
        {
            Logger.LnLog("CreateIISSmoothStreamingGraph...");

            Logger.LnLog(string.Format("tunerFriendlyID: {0}", tunerFriendlyID));

            // Initialize needed parameters.
            DirectShowUtils.Instance().Init(appSrc);

            ConvertGraph convertGraph = null;

            if (appSrc == ApplicationSource.OBLETRA)
            {
                // Uses the same container lookup as CreateConvertGraph, applied to the extension
                // as Path.GetExtension returns it, leading dot included.
                VideoContainerType ft = DirectShowUtils.Instance().GetSourceVideoContainerType(Path.GetExtension(sourceFilename));

                if (ft == VideoContainerType.AVI)
                {
                    convertGraph = new IISSmoothStreamingGraph_AVI(tunerFriendlyID, sourceFilename);
                }
                else if (ft == VideoContainerType.MP4Part14)
                {
                    convertGraph = new IISSmoothStreamingGraph_MP4(tunerFriendlyID, sourceFilename);
                }
                else if (ft == VideoContainerType.WTV)
                {
                    convertGraph = new IISSmoothStreamingGraph_WTV(tunerFriendlyID, sourceFilename);
                }
            }

            return convertGraph;
        }

        // Concatenate separate segment files into 1 file
        public static ConvertGraph CreateConcatenateGraph
            (ApplicationSource appSrc,
            VideoContainerType outputVideoType,
            long[] splitPoints,
            [MarshalAs(UnmanagedType.U1)] bool useFrames,
            bool[] enabledSegments,
            string[] sourceFilename,
            string targetPath)
        {
            // Same 80-column banner as CreateConvertGraph, built with the same padding arithmetic.
            Logger.LnLog("".PadRight(80, '*'));
            Logger.Log("*".PadRight(80 - 1, ' ') + "*");
            Logger.Log("*" + "".PadRight(30) + "Video Transcoding" + "".PadRight(31) + "*");
            Logger.Log("*".PadRight(80 - 1, ' ') + "*");
            Logger.Log("".PadRight(80, '*'));

            Logger.LnLog("CreateConcatenateGraph...");

            // Check output video container type
            switch (outputVideoType)
            {
                // Only supporting MP3 at the moment
                case VideoContainerType.MP3:    // All writer filters used are valid
                    // Any other output is reported with E_FAIL before Init runs.
                    break;

                default:
                    DirectShowUtils.HandleRecorderException(E_FAIL, "Detected unsupported output video format!");
                    break;
            }

            // Initialize needed parameters.
            DirectShowUtils.Instance().Init(appSrc);

            ConvertGraph concatenateGraph = null;

            // Logs each input path in array order. The whole array goes unchanged to the
            // concatenator below.
            for (int i = 0; i < sourceFilename.Length; i++)
            {
                Logger.Log(string.Format("Source file: {0}", sourceFilename[i]));
            }

            // Only supporting MP3 at the moment
            if (outputVideoType == VideoContainerType.MP3)
            {
                // The concatenator is probed like a conversion graph; MP3Concatenator is on the
                // allow list in ValidateConversionGraphFilters.
                ValidateConversionGraphFilters(appSrc, typeof(MP3Concatenator));
                concatenateGraph = new MP3Concatenator(splitPoints, enabledSegments, sourceFilename, targetPath);
            }

            if (concatenateGraph != null)
            {
                Logger.LnLog("Created " + concatenateGraph.GetType().ToString());
                // useFrames is applied after construction, as in CreateConvertGraph.
                concatenateGraph.UsingFrames = useFrames;
            }

            Logger.LogLn("CreateConvertGraph done.");

            return concatenateGraph;
        }

        /// <summary>
        /// Programmatically determine if all expected output filters are present.
        /// </summary>
        private static void ValidateConversionGraphFilters(ApplicationSource appSrc, System.Type convertGraphType)
        {
            // A null type is reported with E_INVALIDARG before any instance is created.
            if (convertGraphType == null)
            {
                DirectShowUtils.HandleRecorderException(E_INVALIDARG, "Convert graph type has a NULL reference");
            }

            // Creates a throwaway probe instance through the type's public parameterless
            // constructor, which Activator.CreateInstance requires. This instance is separate from
            // the one the factory builds afterwards with real arguments.
            ConvertGraph convertGraph = Activator.CreateInstance(convertGraphType) as ConvertGraph;

            // The probe's own filter check runs before the allow-list test below, so a type
            // missing from the list is still created and checked before it is reported.
            convertGraph.ValidateConvertGraphFilters();

            // Pass validation if graph type is one we know can exist
            if( !(convertGraphType == typeof(AVI2AVIConvertGraph)) && 

                !(convertGraphType == typeof(MPEG2AVIConvertGraph)) &&

                !(convertGraphType == typeof(TSAVC2AVIConvertGraph)) &&

                !(convertGraphType == typeof(DVRMS2AVIConvertGraph)) &&

                !(convertGraphType == typeof(WMV2AVIConvertGraph)) &&

                !(convertGraphType == typeof(QtConvertGraph)) &&

                !(convertGraphType == typeof(AVI2WMVConvertGraph)) &&

                !(convertGraphType == typeof(AVC2WMVConvertGraph)) &&

                !(convertGraphType == typeof(MPEG2WMVConvertGraph)) &&

                !(convertGraphType == typeof(DVRMS2WMVConvertGraph)) &&

                !(convertGraphType == typeof(WMV2WMVConvertGraph)) &&

                !(convertGraphType == typeof(TSAVC2WMVConvertGraph)) &&

                !(convertGraphType == typeof(SUBDVBTeletext2SRTGraph)) &&

                !(convertGraphType == typeof(WTV2WMVConvertGraph)) &&

                !(convertGraphType == typeof(DVRMS2MPEGConvertGraph)) &&

                !(convertGraphType == typeof(DVRMS2AVCConvertGraph)) &&

                !(convertGraphType == typeof(WTV2AVCConvertGraph)) &&

                !(convertGraphType == typeof(AVI2AVCConvertGraph)) &&

                !(convertGraphType == typeof(MPEG2AVCConvertGraph)) &&

                !(convertGraphType == typeof(WMV2AVCConvertGraph)) &&

                !(convertGraphType == typeof(AVC2AVCConvertGraph)) &&

                !(convertGraphType == typeof(WTVDVBSubtitle2SUBGraph)) &&

                !(convertGraphType == typeof(WTVDVBSubtitle2SRTGraph)) &&

                !(convertGraphType == typeof(TSDVBSubtitle2SUBGraph)) &&

                !(convertGraphType == typeof(TSDVBTeletext2SRTGraph)) &&

                !(convertGraphType == typeof(TSIndexer)) &&

                !(convertGraphType == typeof(AVCFrameGrabGraph)) &&

                !(convertGraphType == typeof(WTV2MP3ConvertGraph)) &&

                !(convertGraphType == typeof (MP3ToMP3ConvertGraph)) &&

                !(convertGraphType == typeof (M4AToMP3ConvertGraph)) &&


                !(convertGraphType == typeof (MP3ToMP4ConvertGraph)) &&

                !(convertGraphType == typeof(MP3ToM4AConvertGraph)) &&

                !(convertGraphType == typeof(MP3Concatenator))

                )
            {
                // Reached only when the type equals none of the 33 listed types. A new conversion
                // graph class must be added to this list, or every request for it is reported here
                // with E_FAIL. Every type this file passes in appears on the list.
                Logger.Log(string.Format(Messages.UnsupportedConvertGraphType, convertGraphType.ToString()));
                DirectShowUtils.HandleRecorderException(E_FAIL, string.Format(Messages.UnsupportedConvertGraphType, convertGraphType.ToString()));      
            }

            // Disposes the probe instance; the factory then constructs a fresh graph of the same
            // type with the real arguments.
            convertGraph.Dispose();

            // Continue
            Logger.Log("All conversion filters are validated.\r\n");
        }
    }
}
