/*
 * Holds the converter's diagnostic texts as public static strings, grouped by the stage that
 * failed: timeline building, media detection, rendering, null interfaces, interface queries,
 * filter loading, pin connections, conversion and validation. FindConvertPath assigns
 * UnsupportedConvertPath and SourceClipContainsNoStream to its msg argument. The fields are
 * neither const nor readonly, so any code can replace a text at runtime, and every later reader
 * then sees the new wording. ManagedFilter, declared after the messages, holds one raw filter
 * pointer.
 */
using System;
using System.Text;

namespace MellaLix.DESConverter
{
    #pragma warning disable 1591
    /// <summary>
    /// The class is not static, so it can be instantiated even though every member is static; the
    /// texts are reached through the type name.
    /// </summary>
    public class VideoConverterMessages
    {
        /// <summary>
        /// Timeline-building texts name the editing-services interface or the major type involved,
        /// such as group or track, so a log line identifies which creation or set call failed.
        /// </summary>
        public static String CannotCreateTimeline = "Could not create IAMTimline object";
        public static String CannotAddVideoGroup = "Could not add vidoe group to time line";
        public static String CannotCreateVideoGroupObj = "Could not create IAMTimelineObj object (TIMELINE_MAJOR_TYPE_GROUP)";
        public static String CannotCreateTrackObj = "Could not create IAMTimelineObj object (TIMELINE_MAJOR_TYPE_TRACK)";
        /// <summary>
        /// CannotSetTrackPos and CannotSetTrackPos2 are separate: the first says only "track
        /// position", the second "track start and stop position".
        /// </summary>
        public static String CannotSetTrackPos = "Could not set track position";
        public static String CannotSetMediaName = "Could not set media name to the source object";
        public static String CannotSetMediaTime = "Could not set media time to the source object";
        public static String CannotSetTrackPos2 = "Could not set track start and stop position";
        public static String CannotCreateRenderEngine = "Could not create render engine for timeline";
        public static String CannotAddSourceClipToTrack = "Could not add source clip to track";
        /// <summary>
        /// Its text is identical to CannotCreateIMediaDetObj's, so a log line alone cannot tell
        /// which of the two fields produced it.
        /// </summary>
        public static String CannotCreateMediaDetectorObj = "Could not create IMediaDet object";
        public static String CannotBuildFrontEndFromTimeline = "Could not build front end of filter graph from timeline";
        public static String CannotGetGroupCount = "Could not get number of group contained in the timeline";
        public static String CannotGetGroupOutputPin = "Cold not get group output pin";
        public static String CannotGetTimelineGraphManager = "Could not get filter graph manager from timeline";
        public static String CannotSetTimelineGroupMediaType = "Could not set media type for IAMTimelineGroup";

        // media detection error
        public static String CannotCreateIMediaDetObj = "Could not create IMediaDet object";
        /// <summary>
        /// Media detection texts cover setting the file name, counting streams, reading length and
        /// frame rate, and reading each stream's media type.
        /// </summary>
        public static String CannotSetMediaDetectorFileName = "Could not set media detector filename";
        public static String CannotGetNumberOfStreams = "Could not get number of output streams";
        public static String CannotGetStreamLength = "Could not get stream length";
        public static String CannotGetVideoStreamFPS = "Could not get frame per second in video stream";
        public static String CannotGetVideoStreamMediaType = "Could not get video stream media type";
        public static String CannotGetAudioStreamMediaType = "Could not get audio stream media type";
        public static String CannotGetFirstVideoMediatype = "Could not get media type of first video clip";
        public static String CannotGetFirstVideoName = "Could not get first video name";
        public static String CannotSetCompressorForVideoGroup = "Could not set video compressor for the video grouop";
        public static String CannotGetCompressorForVideoGroup = "Could not get video compressor for the video group";
        /// <summary>
        /// The matching InvalidAudioStreamIndex sits in the validation group further down, not
        /// beside this field.
        /// </summary>
        public static String InvalidVideoStreamIndex = "Invalid video stream index";

        // Render error
        public static String CannotSetTimelineObjectForRender = "Could not set current timeline for render to user";
        /// <summary>
        /// Rendering texts cover handing the timeline to the render engine, building the preview
        /// part, getting its graph builder, starting and stopping preview, and rendering streams.
        /// </summary>
        public static String CannotCreatePreviewGraph = "Could not build preview portion from timeline";
        public static String CannotGetGraphBuilderFromRender = "Could not get IGraphBuilder from render engine";
        public static String CannotStartPreview = "Could not start preview";
        public static String CannotStopPreview = "Could not stop preview";
        public static String CannotRenderStream = "Could not render stream in timeline";
        /// <summary>
        /// ValidateSourceClip does not use this text: it traces its own wording for a failing
        /// CanRenderSourceFile result and goes on checking the clip.
        /// </summary>
        public static String CannotRenderSourceFile = "Could not render source video file, maybe missing decoders";

        // pointer error
        public static String NullIAMTimelineInterface = "IAMTimeline interface has a NULL reference";
        /// <summary>
        /// The null-reference field names mix the spellings Null, NUll and NULL, so each one must
        /// be referenced exactly as declared.
        /// </summary>
        public static String NUllIAMTimelineVideoGroupInterface = "IAMTimelineGroup(video) interface has a NULL reference";
        public static String NUllIAMTimelineAudioGroupInterface = "IAMTimelineGroup(audio) interface has a NULL reference";
        public static String NUllIAMTimelineVideoTrackInterface = "IAMTimelineTrack (video)interface has a NULL reference";
        public static String NUllIAMTimelineAudioTrackInterface = "IAMTimelineTrack (audio)interface has a NULL reference";
        public static String NullTimelineRenderEngine = "Timeline render engine interface  has a NULL reference";
        public static String NULLRenderGraphBuilder = "Timeline render graph manager interface has a NULL reference";
        public static String NULLIMediaDetInterface = "IMediaDet interface has a NULL reference";
        public static String NULLFirstVideoClipPointer = "First vidoe clip object has a Null reference";
        /// <summary>
        /// Names the clip entry list, the ArrayList of ClipEntry objects that VideoConverterFind
        /// fills and hands out as an array.
        /// </summary>
        public static String NULLClipEntryList = "Clip entry list has a NULL reference";
        /// <summary>
        /// These two texts and the next one name a specific third-party encoder, multiplexer and
        /// its configuration interface, not a generic filter.
        /// </summary>
        public static String NULLElecardAACEncoderPointer = "Elecard AAC Encoder object has a NULL reference";
        public static String NULLElecardMP4MultiplexerPointer = "Elecard MP4 Multiplexer object has a NULL reference";
        public static String NULLIModuleConfigInterface = "Elecard IModuleConfig interface has a NULL refernece";
        public static String NULLVideoEncoderInterface = "Video Encoder has a NULL reference";
        

        // Converter interface error
        public static String CannotGetIAMTimelineGroupInterface = "Could not get IAMTimelineGroup interface from IAMTimelineObj";
        /// <summary>
        /// Interface query texts name both the interface asked for and the object it is asked from,
        /// such as IAMTimelineComp taken from IAMTimelineGroup.
        /// </summary>
        public static String CannotGetIAMTimelineCompInterface = "Could not get IAMTimelineComp interface from IAMTimelineGroup";
        public static String CannotGetIAMTimelineTrackInterface = "Could not get IAMTimelineTrack interface from IAMTimelineObj";
        public static String CannotGetIAMTimelineSrcInterface = "Could not get IAMTimelineSrc interface from IAMTimelineObj";
        public static String CannotGetIMediaControlInterface = "Could not get ImediaControl interface";
        public static String CannotGetIMediaEventInterface = "Could not get ImediaEvent interface";
        public static String CannotGetIFileSinkFilter2Interface = "Could not get IFileSinkFilter2 interface";
        /// <summary>
        /// CannotSetOverwriteMode and the AVI texts below cover output file settings: the overwrite
        /// mode, the IConfigAviMux compatibility index and master stream, and the
        /// IConfigInterleaving mode and settings.
        /// </summary>
        public static String CannotSetOverwriteMode = "Could not set output file overwrite mode";
        public static String CannotGetIConfigAviMuxInterface = "Could not get IConfigAviMux interface";
        public static String CannotSetAviOutputCompatibilityIndex = "Could not set avi output compatibility index";
        public static String CannotSetAviOutputMasterStream = "Could not set avi output master stream";
        public static String CannotGetIConfigInterleavingInterface = "Could not get IConfigInterleaving interface";
        public static String CannotSetAviOutputInterleavingMode = "Could not set avi output interleaving mode";
        public static String CannotSetAviOutputInterleavingSetting = "Could not set avi output interleaving settings";
        /// <summary>
        /// Refers to the smart render engine interface. FindConvertPath turns smart recompression
        /// on through SetUseSmartRecompression only when every kept clip has the same video
        /// subtype.
        /// </summary>
        public static String CannotGetISmartRenderEngineInterface = "Could not get ISmartRenderEngine interface";
        public static String CannotGetIModuleConfigInterface = "Could not get IModuleConfig interface from Elecard AAC Encoder";

        // Converter internal error
        public static String CannotFindVideoOutputPin = "Could not find video output pin";
        /// <summary>
        /// Internal texts cover finding a stream's output pin, creating the graph manager and
        /// adding the file source filter.
        /// </summary>
        public static String CannotFindAudioOutputPin = "Could not find audio output pin";
        public static String CannotCreateGraphManager = "Could not create filter graph manager";
        public static String CannotAddFileSourceFilter = "Could not add file source filter to filter graph";
        //--All related Filters
        public static String CannotGetAviSplitter = "Could not get Avi Splitter";
        /// <summary>
        /// Each filter has a Get text for obtaining it and an Add text for putting it into the
        /// graph. An Add text fits the errMsg argument of VideoConverterUtility.LogAddFilterError,
        /// which uses errMsg only for codes other than the single one it checks; for that code it
        /// builds its own "Could not find" text from componentName.
        /// </summary>
        public static String CannotAddAviSplitter = "Could not add Avi Splitter to filter graph";
        public static String CannotGetDivXDecoder = "Could not get DivX decoder";
        public static String CannotAddDivXDecoder = "Could not add DivX decoder to filter graph";
        public static String CannotGetMP3Decoder = "Could not get MP3 decoder";
        public static String CannotAddMP3Decoder = "Could not add MP3 decoder to filter graph";
        public static String CannotGetDivXEncoder = "Could not get DivX encoder";
        public static String CannotAddDivXEncoder = "Could not add DivX encoder to filter graph";
        public static String CannotGetMP3Encoder = "Could not get MP3 encoder";
        public static String CannotAddMP3Encoder = "Could not add MP3 encoder to filter graph";
        public static String CannotGetAviMuxer = "Could not get Avi Muxer";
        public static String CannotAddAviMuxer = "Could not add Avi Muxer to filter graph";
        /// <summary>
        /// The MPEG-4 decoder, encoder, AAC encoder and multiplexer pairs belong to the MP4 output
        /// chain. The earlier decoder, encoder and AVI muxer pairs belong to the AVI chain.
        /// </summary>
        public static String CannotGetElecardMPEG4VideoDecoder = "Could not get Elecard MPEG-4 Video Decoder";
        public static String CannotAddElecardMPEG4VideoDecoder = "Could not add Elecard MPEG-4 Video Decoder to filter graph";
        public static String CannotGetElecardMPEG4VideoEncoder = "Could not get Elecard MPEG-4 Video Encoder";
        public static String CannotAddElecardMPEG4VideoEncoder = "Could not add Elecard MPEG-4 Video Encoder to filter graph";
        public static String CannotGetElecardAACEncoder = "Could not get Elecard AAC encoder";
        public static String CannotAddElecardAACEncoder = "Could not add Elecard AAC encoder to filter graph";
        public static String CannotGetElecardMPEG4Multiplexer = "Could not get Elecard Multiplexer";
        public static String CannotAddElecardMPEG4Multiplexer = "Could not add Elecard Multiplexer to filter graph";
        /// <summary>
        /// The file writer pair is shared by both chains as their last filter.
        /// </summary>
        public static String CannotGetFileWriter = "Could not get file writer";
        public static String CannotAddFileWriter = "Could not add file writer to filter graph";

        // Connection error
        public static String CannotConnectSourceToAviSplitter = "Could not connect Avi source to Avi splitter";
        /// <summary>
        /// Connection texts follow the chain order. For AVI output: group output pins, then
        /// encoders, then the AVI muxer, then the file writer. For MP4: splitter pins, then
        /// decoders, then the MPEG-4 and AAC encoders, then the multiplexer, then the writer.
        /// </summary>
        public static String CannotConnectGroupOutputPinToDivX = "Could not connect video group output pin to DivX encoder";
        public static String CannotConnectGroupOutputPinToMP3 = "Could not connect audio group output pin to MP3 encoder";
        public static String CannotConnectDivXToAviMuxer = "Could not connect DivX encoder to Avi muxer";
        public static String CannotConnectMP3ToAviMuxer = "Could not connect MP3 encoder to Avi muxer";
        public static String CannotConnectAviMuxerToFileWriter = "Could not connect Avi Multiplxer to file writer";
        public static String CannotConnAviSplitVPinToDivXDecoder = "Could not connect Avi splitter's video output pin to DivX decoder";
        public static String CannotConnAviSplitAPinToMP3Decoder = "Could not connect Avi splitter's audio output pin to MP3 decoder";
        public static String CannotConnectDivXDecoderToMP4Encoder = "Could not connect DivX decoder to Elecard MP4 Video Encoder";
        public static String CannotConnectMP3DecoderToAACEncoder = "Could not connect MP3 decoder to Elecard MP4 AAC Encoder";
        public static String CannotConnectMP4VideoToMux = "Could not connect Elecard MP4 Video Encoder to muxer";
        public static String CannotConnectAACToMux = "Could not connect Elecard AAC to muxer";
        public static String CannotConnectMP4MuxToFileWriter = "Could not connect MP4 Multiplexer to file writer";

        // Conversion error
        public static String CannotFindSourceClip = "Could not find source clip";
        /// <summary>
        /// Conversion texts cover locating the source clip, setting the output file mode and name,
        /// and creating the graph helper objects.
        /// </summary>
        public static String CannotSetOutputFileMode = "Could not set output file writing mode";
        public static String CannotSetOutputFileName = "Could not set output file name";
        public static String CannotCreateGraphBuilderHelperObj = "Could not crate graph builder helper object";
        public static String CannotCreateFilterGraphManagerObj = "Could not crate filter graph manager";
        public static String CannotUseGraphFilterManager = "Could set filter graph for use by capture graph builder";

        // validation result
        public static String SourceClipContainsNoStream = "Source video clip contains no stream at all";
        /// <summary>
        /// ValidateSourceClip keeps only clips for which GetNumberOfStream returns 2 or more. When
        /// none is kept, FindConvertPath reports SourceClipContainsNoStream, the field above, so a
        /// set of clips that each report one stream also produces "no stream at all".
        /// </summary>
        public static String SourceClipContainsMorethan2Streams = "Souce video clip contains more than 2 streams, not supported at moment";
        public static String UnsupportedCompressor = "Supplied compressor is not supported";
        public static String InvalidAudioStreamIndex = "Invalid audio stream index";
        /// <summary>
        /// FindConvertPath sets this when the ConvertPath built from the first kept clip's video
        /// subtype, its audio subtype (or "NULL" if it has no audio), the compressor as an int and
        /// the lower-cased target extension is not supported.
        /// </summary>
        public static String UnsupportedConvertPath = "Supplied convert path is not supported";
        /// <summary>
        /// UnsupportedConvertPath is about a combination that is not supported, while this text is
        /// about a code value that is not valid.
        /// </summary>
        public static String UnsupportedConvertPathCode = "Invalid convert path code";
        public static String UnsupportedSourceFileExtensionName = "Source file format is not supported";
        /// <summary>
        /// The four AAC texts name the output bit rate, MPEG version, audio object type and output
        /// format properties, so a failed set can be traced to one property.
        /// </summary>
        public static String CannotSetAACBitRateProp = "Could not set Elecard AAC Encoder's output audio bit rate property";
        public static String CannotSetAACMPEGVersionProp = "Could not set Elecard AAC Encoder's MPEG version property";
        public static String CannotSetAACObjectTypeProp = "Could not set Elecard AAC Encoder's Audio Object type property";
        public static String CannotSetAACOutputFormatProp = "Could not set Elecard AAC Encoder's Audio output format property";
        /// <summary>
        /// Each MPEG-4 video encoder text from here to CannotSetSend_Bvop_Mode names exactly one
        /// encoder property: profile, level, key-frame interval, B-frames, de-interlace, scene
        /// change, quantization, bit rate mode, quality, resync marker, data partitioning, closed
        /// VOP, short header, VOL per I-VOP, 4MV, half pixel and time stamp order.
        /// </summary>
        public static String CannotSetProfileProp = "Could not set Elecard MP4 Video Encoder's profile property";
        public static String CannotSetLevel = "Could not set Elecard MP4 Video Encoder's level property";
        public static String CannotSetMaximumKeyFrameInterval = "Could not set Elecard MP4 Video Encoder's maximum key frame interval property";
        public static String CannotSetConsecutiveBFrames = "Could not set Elecard MP4 Video Encoder's consecutive B-frame property";
        public static String CannotSetDeInterlaceMode = "Could not set Elecard MP4 Video Encoder's de-interlace property";
        public static String CannotSetSceneChangeDetection = "Could not set Elecard MP4 Video Encoder's scene change detection property";
        public static String CannotSetQuantisationType = "Could not set Elecard MP4 Video Encoder's quantization type property";
        public static String CannotSetBitRateMode = "Could not set Elecard MP4 Video Encoder's bit rage mode property";
        public static String CannotSetQualityLevel = "Could not set Elecard MP4 Video Encoder's quality level property";
        public static String CannotSetResynchronizationMarker = "Could not set Elecard MP4 Video Encoder's resychronization marker property";
        public static String CannotSetDataPartitionTool = "Could not set Elecard MP4 Video Encoder's data partitioning tool property";
        public static String CannotSetClosedVOP = "Could not set Elecard MP4 Video Encoder's closed VOP property";
        public static String CannotSetShortHeader = "Could not set Elecard MP4 Video Encoder's short header property";
        public static String CannotSetVOL_every_IVOP = "Could not set Elecard MP4 Video Encoder's VOL_every_IVOP property";
        public static String CannotSet4MV = "Could not set Elecard MP4 Video Encoder's 4MV property";
        public static String CannotSetHalfPixel = "Could not set Elecard MP4 Video Encoder's Half pixel property";
        public static String CannotSetSend_Bvop_Mode = "Could not set Elecard MP4 Video Encoder's time stamp order property";
        /// <summary>
        /// The three multiplexer texts cover the output stream and file format settings: disabling
        /// ISAM output, enabling iPod output and selecting the MP4 file format.
        /// </summary>
        public static String CannotDisableMP4MuxISAM = "Cold not disable output video stream fro ISAM";
        public static String CannotEnableMP4MuxiPod = "Cold not set output video stream to iPod format";
        public static String CannotSetMP4MuxOutputFileFormat = "Cold not set output file format to MP4 file";
        /// <summary>
        /// Refers to committing changes to a filter, a step separate from the individual property
        /// sets above.
        /// </summary>
        public static String CannotCommitChange = "Could not commit changes made to Elecard Filter";
        /// <summary>
        /// A generic text that names no stage or component.
        /// </summary>
        public static String InvalidArgument = "Invalid argument";
    }

    /// <summary>
    /// As a class, a ManagedFilter can be stored in an ArrayList or any other object collection,
    /// which a bare pointer cannot. It has no release logic, so whoever sets filter decides when
    /// the pointer is freed.
    /// </summary>
    public class ManagedFilter
    {
        unsafe public IBaseFilter* filter;
    }
    #pragma warning restore 1591
}
