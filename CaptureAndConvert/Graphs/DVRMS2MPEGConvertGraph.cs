/*
 * Defines a graph that turns a .dvr-ms recording into an MPEG file. AddFilters adds a Stream
 * Buffer Engine source for the first source file, an MPEG multiplexer, and a file writer added
 * through AddFileWriter2. ValidateConvertGraphFilters checks only this class's own filter files
 * through the inherited ValidateFilterFiles. The constructor sets the target extension to MPG, and
 * Dispose(bool) releases the base once and marks the graph Disposed.
 */
using System;
using System.IO;
using System.Text;
using CaptureAndConvert.Utilities;
using DirectShowLib;

namespace CaptureAndConvert.Graphs
{
    /// <summary> 
    /// Creates a directshow graph for muxing MCE .dvr-ms file splits.
    /// </summary>
    public partial class DVRMS2MPEGConvertGraph : ConvertGraph
    {
        ///<summary> An array of file names for filters that will be used. </summary>
        public static string[] filterFileNames = new string[]
        {
            Constants.sbeSourceStreamBufferFileName,
            Constants.cyberlinkMpegMuxerAXFileName,
            Constants.sysFileWriterFilterV11FileName
        };
        public static string[] NeededFilterNames = new string[]
        {
            "Microsoft DTV-DVD Audio Decoder",
            "CLSP27 Source",
            "CLVSD Multiplexer",            
            "CLVSD File Writer"
        };
        public static Guid[] NeededFilterCategories = new Guid[]
        {
            FilterCategory.LegacyAmFilterCategory
        };

        /// <summary>
        /// Guards Dispose(bool) so the base is released only on the first call.
        /// </summary>
        private bool isDisposed;

        /// <summary> DirectShow file write filter needs to raise its own events </summary>
        protected unsafe ICurrentPosition* pIFileWriterPosition;

        #region Constructor
        /// <summary>
        /// The second argument is null, so no stock runtime list is checked for this graph.
        /// </summary>
        public override void ValidateConvertGraphFilters()
        {
            LnLog("DVRMS2MPEGConvertGraph::ValidateConvertGraphFilters...");
            ValidateFilterFiles(filterFileNames, null);
            LogLn("DVRMS2MPEGConvertGraph::ValidateConvertGraphFilters done.");
        }

        /// <summary>
        /// After the base constructor, only the MPG target extension is set here; a failure
        /// disposes the graph and rethrows.
        /// </summary>
        public DVRMS2MPEGConvertGraph(long[] splitPoints, bool[] enabledSegments,
            string sourceFilename, string targetPath)
            : base(splitPoints, enabledSegments, sourceFilename, targetPath)
        {
            try
            {
                this.targetFileExtension = Constants.FILE_EXTENSION_MPG;
            }
            catch
            {
                this.Dispose();
                throw;
            }
        }

        public DVRMS2MPEGConvertGraph()
        {
        }
        #endregion

        #region Protected Methods
        /// <summary>
        /// Adds the source for sourceFilename[0], then the multiplexer, then the writer, without
        /// connecting them.
        /// </summary>
        protected virtual void AddFilters()
        {
            pDShowFactory.AddSBESource(sourceFilename[0]);
            pDShowFactory.AddCyberLinkMPEGMux();
            AddFileWriter2();
        }

        /// <summary>
        /// The first call releases the base through the finally, and every call marks the graph
        /// Disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            LnLog("DVRMS2MPEGConvertGraph::Dispose...");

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

            LogLn("DVRMS2MPEGConvertGraph::Dispose done.");
        }
        #endregion //Protected Methods
    }
}
