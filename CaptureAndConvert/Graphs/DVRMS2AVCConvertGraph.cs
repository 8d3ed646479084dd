/*
 * Defines a graph that converts a .dvr-ms file to AVC on top of ToAVCConvertGraph.
 * ValidateConvertGraphFilters adds checks to the base ones: a decoder file under the product's
 * DirectShow folder, a decoder selection followed by a validation, and audio codec, AC3, MPEG
 * audio and Stream Buffer Engine checks. BuildFilterGraph connects and starts a pre-run graph on
 * the first source file. Unless a stop was requested, it then builds the conversion graph for the
 * chosen MPEG video decoder. Dispose(bool) releases the base once and marks the graph Disposed.
 */
using System;
using System.IO;
using CaptureAndConvert.Utilities;
using DirectShowLib;

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// Creates a directshow graph for converting a .dvr-ms file to AVC.
    /// </summary>
    public partial class DVRMS2AVCConvertGraph : ToAVCConvertGraph
    {
        ///<summary> An array of file names for filters that will be used. </summary>
        public static string[] filterFileNames = new string[]
        {
            Constants.elecardMpegVideoDecoderV34FileName
        };

        /// <summary>
        /// Guards Dispose(bool) so the base is released only on the first call.
        /// </summary>
        private bool isDisposed;
        
        /// <summary>
        /// All real setup happens in the base constructor; the body only clears the dispose flag,
        /// and a failure disposes and rethrows.
        /// </summary>
        public DVRMS2AVCConvertGraph(long[] splitPoints, bool[] enabledSegments,
                string sourceFilename, string targetPath)
            : base(splitPoints, enabledSegments, sourceFilename, targetPath)
        {
            try
            {
                isDisposed = false; 
            }
            catch
            {
                Dispose();
                throw;
            }   
        }

        public DVRMS2AVCConvertGraph()
        {
            try
            { 
                isDisposed = false;
            }
            catch
            {
                Dispose();
                throw;
            } 
        }

        #region Public Methods

        /// <summary>
        /// Base validation runs first, then this class's checks in a fixed order: files, video
        /// decoder selection and validation, then the audio and stream buffer checks through
        /// pDShowFactory.DShowUtility.
        /// </summary>
        public override void ValidateConvertGraphFilters()
        {
            LnLog("DVRMS2AVCConvertGraph::ValidateConvertGraphFilters...");

            base.ValidateConvertGraphFilters();

            string fullPathAndFilename;
            int i;

            #region Check the presence of the filter binaries
            for (i = 0; i < filterFileNames.Length; i++)
            {
                fullPathAndFilename = filterFileNames[i];

                LnLog(string.Format("Checking '{0}'...", fullPathAndFilename));

                // Path.Combine inserts a separator when cvDirectShowPath lacks one.
                fullPathAndFilename = Path.Combine(DirectShowUtils.cvDirectShowPath, fullPathAndFilename);

                if (!File.Exists(fullPathAndFilename))
                    DirectShowUtils.HandleMissingComponentException(
                        unchecked((int)0x80004005), "Could not find .ax file!",
                        fullPathAndFilename);
            }
            #endregion

            // Select a decoder to use in DVR-MS to MPEG conversion.
            MPEGVideoDecoderSelector mpegVideoDecoderSelector = new MPEGVideoDecoderSelector();
            // SelectDecoder must come before Validate, which checks the decoder just chosen; this
            // selector is a local object and is dropped when the method returns.
            mpegVideoDecoderSelector.SelectDecoder();
            // load decoder information and perform compatibility checks
            mpegVideoDecoderSelector.Validate();

            // Check Audio codecs
            pDShowFactory.DShowUtility.CheckAudioCodecs();
            // Check AC3 Filter
            pDShowFactory.DShowUtility.ValidateAC3Decoder();
            // Check ElecCard MPEG Audio codec
            pDShowFactory.DShowUtility.ValidateElecardMpegAudioDecoder();
            // Check Stream Buffer Engine COM Object
            pDShowFactory.DShowUtility.ValidateStreamBufferEngine();
                      
            LogLn("DVRMS2AVCConvertGraph::ValidateConvertGraphFilters done.");
        }

        #endregion

        #region Protected Method
        /// <summary>
        /// Connects and starts the pre-run graph on sourceFilename[0] before choosing how to build.
        /// If isStopping is set by then, the method returns without building the conversion graph
        /// and without the done log.
        /// </summary>
        protected override void BuildFilterGraph()
        {
            LnLog("BuildFilterGraph...");

            this.ConnectPreRunGraph(sourceFilename[0]);

            StartPreRun();

            if (!this.isStopping)
            { 
                MPEGVideoDecoder videoDecoderToUse = pDShowFactory.VideoDecoderSelector.VideoDecoderToUse;
                // All four recognised decoder values build the same graph through
                // BuildDvrms2AVCGraph; any other value is reported as an unsupported decoder.
                switch (videoDecoderToUse)
                {
                    case MPEGVideoDecoder.CYBERLINK:
                    case MPEGVideoDecoder.ELECARD:
                    case MPEGVideoDecoder.VPType4:
                        BuildDvrms2AVCGraph();
                        break;
                    case MPEGVideoDecoder.MS_MPEG_NATIVE:
                        BuildDvrms2AVCGraph();
                        break;
                    default:
                        this.HandleRecorderException(unchecked((int)0x80004005),
                            "Detected unsupported MPEG video decoder!");
                        break;
                }
                
                LogLn("BuildFilterGraph done.");
            }
        }

        /// <summary>
        /// The first call releases the base through the finally, and every call marks the graph
        /// Disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            LnLog("DVRMS2AVCConvertGraph::Dispose...");

            // Check to see if Dispose has already been called.
            if (!this.isDisposed)
            {
                try
                {
                }
                finally
                {
                    // Release unmanaged resources.
                    base.Dispose(disposing);
                }
            }

            this.isDisposed = true;
            this.graphState = GraphState.Disposed;

            LogLn("DVRMS2AVCConvertGraph::Dispose done.");
        }

        #endregion 
    }
}
