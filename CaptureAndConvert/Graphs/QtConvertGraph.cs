/*
 * Configures conversion of QuickTime sources to AVI on top of ConvertGraph. Three pairs of
 * parallel arrays list the filter names needed for the AV-streams, audio-stream and video-stream
 * paths, each paired with its filter category. Validation passes only the stock file list to the
 * shared ValidateFilterFiles, with null for the custom list. The four-argument constructor sets
 * the AVI extension, interleaving mode 2 and master stream 1.
 */
using DirectShowLib;
using System.IO;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	/// <summary>
	///  QtConvertGraph - hooks up DirectShow filters to convert QuickTime files to .avi files.
	/// </summary>
	public class QtConvertGraph : ConvertGraph
	{
		public static string[] stockFilterFileNames = {
			Constants.ASFSupportFileName,
		};

        /// <summary>
        /// Each name array and its matching category array must stay the same length and order: AV
        /// streams 2, audio 6, video 7 entries, all in the legacy filter category.
        /// </summary>
        public static string[] NeededAVStreamsFilterNames = {
            "Perian Source",
            "QuickTime AVStreams Demultiplexer",
        };
        public static DsGuid[] NeededAVStreamsFilterCategories = {
            FilterCategory.LegacyAmFilterCategory,
            FilterCategory.LegacyAmFilterCategory,
        };
        public static string[] NeededAudioStreamFilterNames = {
            "Perian Source",
            "QuickTime Source",
            "MP3 Stream QuickTime 5/6",
            "AC3 MOV/MPEG Source Filter",
            "Elecard AAC Audio Decoder",
            "MainConcept MPEG Audio Splitter"
        };
        public static DsGuid[] NeededAudioStreamFilterCategories = {
            FilterCategory.LegacyAmFilterCategory,
            FilterCategory.LegacyAmFilterCategory,
            FilterCategory.LegacyAmFilterCategory,
            FilterCategory.LegacyAmFilterCategory,
            FilterCategory.LegacyAmFilterCategory,
            FilterCategory.LegacyAmFilterCategory,
        };
        public static string[] NeededVideoStreamFilterNames = {
            "Perian H264 Demuxer: Matroska/QuickTime",
            "Perian Source",
            "H264/AVC Codec",
            "Cinepak Codec by Radius",
            "DivX MPEG-4 Decoder Filter",
            "XviD MPEG-4 Video Decoder",
            "QuickTime Source",
        };
        public static DsGuid[] NeededVideoStreamFilterCategories = {
            FilterCategory.LegacyAmFilterCategory,
            FilterCategory.LegacyAmFilterCategory,
            FilterCategory.LegacyAmFilterCategory,
            FilterCategory.LegacyAmFilterCategory,
            FilterCategory.LegacyAmFilterCategory,
            FilterCategory.LegacyAmFilterCategory,
			FilterCategory.LegacyAmFilterCategory,
        };

		private bool isDisposed;
		private int divxVersion;

		protected int interleavingMode;
		protected int masterStream;
        protected IQTSource pQTProperty = null;

		public override void ValidateConvertGraphFilters()
		{
		    LnLog("QtConvertGraph::ValidateConvertGraphFilters...");
		    // Null as the first argument gives no custom filter file list, so only
		    // stockFilterFileNames is passed for checking.
		    ValidateFilterFiles(null, stockFilterFileNames);
		    LogLn("QtConvertGraph::ValidateConvertGraphFilters done.");
		}

		public QtConvertGraph(
			long[] splitPoints, bool[] enabledSegments, 
			string sourceFilename, string targetPath) : base(splitPoints, enabledSegments, sourceFilename, targetPath)
		{
			this.divxVersion = 0;
			this.interleavingMode = 2;
			this.masterStream = 1;
			this.targetFileExtension = Constants.FILE_EXTENSION_AVI;
		}

		/// <summary>
		/// This constructor sets none of the fields, so divxVersion, interleavingMode and
		/// masterStream stay 0 and no target extension is set by this class.
		/// </summary>
		public QtConvertGraph() : base()
		{
		}

		/// <summary>
		/// The warning is written only when divxVersion is 6 or more; the four-argument constructor
		/// sets it to 0, so nothing is logged unless it is raised elsewhere.
		/// </summary>
		protected void InitDivx()
		{
			// If we are using the DIVX version 6, print out a warning.
			if (this.divxVersion >= 6)
			{
				Log("The DivX 6.0 codec is being used on a WMV file. DivX 6.0 should be set to the high-def profile.");
			}
		}
	}
}
