/*
 * Holds user-facing error and status text, grouped by kind of failure: devices not found, filters
 * missing or not addable, settings not applied, values not read and streams not connected. The
 * fields are public static and not readonly, so any code can replace a message at run time.
 */
namespace RecorderPrototype.DeviceControl
{
    public class Messages
    {
        /// <summary>
        /// Each device-not-found message breaks into two lines at the embedded newline. The space
        /// after the newline stays at the start of the second line.
        /// </summary>
        public static string NoVideoDevice = "No video capture devices were found. \n Check that your capture cards drivers are installed correctly.";
        public static string NoAudioDevice = "No audio capture devices were found. \n Check that your capture cards drivers are installed correctly.";
        public static string NoCrossbar = "No crossbar devices were found. \n Check that your capture cards drivers are installed correctly.";
        /// <summary>
        /// Shown when the required video codec is absent. It uses the same two-line layout as the
        /// device messages.
        /// </summary>
        public static string NoDivx = "No DivX Codec was found. \n Check that DivX is installed correctly.";
        /// <summary>
        /// From here on, most filters have a pair of messages: a Missing message for when the
        /// filter cannot be found, and a CannotAdd message for when it was found but adding it to
        /// the graph failed.
        /// </summary>
        public static string MissingAsyncFileSource = "Could not find async file source filter.";
        public static string CannotAddAsyncFileSource = "Could not add file source filter to graph.";
        public static string MissingAviSplitter = "Could not find AVI splitter.";
        public static string CannotAddAviSplitter = "Could not add AVI splitter to graph.";
        public static string MissingMp3Encoder = "Could not find MP3 encoder.";
        public static string CannotAddMp3Encoder = "Could not add MP3 encoder to graph.";
        public static string MissingPcmEncoder = "Could not find PCM encoder.";
        public static string CannotAddPcmEncoder = "Could not add PCM encoder to graph.";
        public static string MissingDivxEncoder = "Could not find DivX encoder.";
        public static string CannotAddDivxEncoder = "Could not add DivX encoder to graph.";
        /// <summary>
        /// One message covers both the multiplexer and the file writer, and it has no Missing
        /// counterpart.
        /// </summary>
        public static string CannotAddAviMuxOrFileWriter = "Could not add AVI Multiplexer or File Writer.";
        public static string MissingSampleGrabber = "Could not find sample grabber.";
        public static string CannotAddSampleGrabber = "Could not add sample grabber to graph.";
        public static string MissingNullRenderer = "Could not find null renderer.";
        public static string CannotAddNullRenderer = "Could not add null renderer to graph.";
        /// <summary>
        /// The device-filter pairs for the crossbar, capture devices, synchronizer, renderers,
        /// dumper and TV components follow the same pattern.
        /// </summary>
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
        public static string MissingAudioRenderer = "Could not find audio renderer.";
        public static string CannotAddAudioRenderer = "Could not add audio renderer to graph.";
        public static string MissingElvaRiaDump = "Could not find ElvaRia File Dumper.";
        public static string CannotAddElvaRiaDump = "Could not add ElvaRia File Dumper to graph.";
        public static string MissingTvTuner = "Could not find Tv Tuner.";
        public static string CannotAddTvTuner = "Could not add Tv Tuner to graph.";
        public static string MissingTvAudio = "Could not find Tv Audio.";
        public static string CannotAddTvAudio = "Could not add Tv Audio to graph.";
        /// <summary>
        /// Settings failures. Each message names the value that could not be applied.
        /// </summary>
        public static string CannotSetCompatibilityIndex = "Could not set compatibility index.";
        public static string CannotSetMasterStream = "Could not set Master Stream.";
        public static string CannotSetInterleavingMode = "Could not set interleaving mode.";
        /// <summary>
        /// This message covers two values at once, so its text does not say which of the two was
        /// rejected.
        /// </summary>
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
        /// <summary>
        /// Read failures, matching the Set messages for country code and frequencies, plus
        /// duration, position and seeking capabilities.
        /// </summary>
        public static string CannotGetCountryCode = "Could not get country code.";
        public static string CannotGetVideoDuration = "Could not get video duration.";
        public static string CannotGetCurrentMediaPosition = "Could not get current media position.";
        public static string CannotGetMediaSeekingCapabilities = "Could not get media seeking capabilities.";
        public static string CannotGetAudioFrequency = "Could not get Audio frequency.";
        public static string CannotGetVideoFrequency = "Could not get Video frequency.";
        /// <summary>
        /// Connection failures, split by capture versus preview and by video versus audio stream.
        /// </summary>
        public static string CannotConnectVideoStream = "Could not connect video stream.";
        public static string CannotConnectAudioStream = "Could not connect audio stream.";
        public static string CannotConnectPreviewVideoStream = "Could not connect preview video stream.";
        public static string CannotConnectPreviewAudioStream = "Could not connect preview audio stream.";
        /// <summary>
        /// Composite format string: string.Format with the argument .mkv gives ".mkv file extension
        /// is not supported for conversion."
        /// </summary>
        public static string UnsupportedFileType = "{0} file extension is not supported for conversion.";
        /// <summary>
        /// Used when a build is requested while the graph is not in its initial state.
        /// </summary>
        public static string InvalidBuildState = "Graph cannot be built because it is not in the init state.";

        /// <summary>
        /// Builds a status line from a filter name: AddedFilter("AVI splitter") returns "AVI
        /// splitter added." A null name yields " added." with its leading space, because string
        /// concatenation treats null as empty.
        /// </summary>
        public static string AddedFilter(string name)
        {
            return name + " added.";
        }
    }
}
