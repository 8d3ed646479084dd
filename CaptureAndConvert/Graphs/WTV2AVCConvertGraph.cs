using System;
using System.IO;
using System.Runtime.InteropServices;
using CaptureAndConvert;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    ///  The WTV2AVCConvertGraph class generates a graph that converts a WTV file to an AVC file.
    /// </summary>
    public class WTV2AVCConvertGraph : ToAVCConvertGraph
    {
        #region Data members
        //
        public static string[] stockFilterFileNames = new string[] { Constants.sbeDLLFileName };
        public static string[] elecardFilterFileNames = new string[] { Constants.elecardMpegVideoDecoderV34FileName };
        //
        private bool isDisposed;
        #endregion

        #region Constructors
        /// <summary>
        /// constructor for WTV2AVCConvertGraph
        /// </summary>
        public WTV2AVCConvertGraph(Int64[] splitPoints, bool[] enabledSegments, string sourceFilename, string targetPath)
            : base(splitPoints, enabledSegments, sourceFilename, targetPath)
        {
            // With transcoding off, targetFileExtension keeps whatever the base constructor set,
            // and GetTargetFilename also hands naming back to the base class.
            if (RegistryEditor.Instance().IsVideoTranscodingEnabled() == false)
            {
                // CPU cannot support video transcoding -- will pass through PULL subgraph
                // skip the following
                return;
            }
            targetFileExtension = Constants.FILE_EXTENSION_TMP_MP4;
        }

        /// <summary>
        /// Default Ctor
        /// </summary>
        public WTV2AVCConvertGraph()
        {
        }
        #endregion

        #region Public methods

        #region AVCConvert Graph's Building States
        /// <summary>
        /// check if all components used in the graph are valid
        /// </summary>
        public override void ValidateConvertGraphFilters()
        {
            LnLog("WTV2AVCConvertGraph::ValidateConvertGraphFilters...");
            // The base class components are validated before the WTV-specific ones.
            base.ValidateConvertGraphFilters();

            String elecardFilterPath;
            String stockFilterPath;

            foreach (String aFile in WTV2AVCConvertGraph.stockFilterFileNames) 
            {
                LnLog(String.Format("Checking '{0}'...", aFile));
                // The stock path is joined by plain concatenation, so stockDirectShowPath must end
                // with a directory separator for this check to find the file.
                stockFilterPath = DirectShowUtils.stockDirectShowPath + aFile;
                if (!System.IO.File.Exists(stockFilterPath))
                {
                    DirectShowUtils.HandleMissingComponentException(Constants.E_FAIL,
                                        "Could not find .ax file!", stockFilterPath); 
                }
            }

            // if the current OS version supports native MPEG-2 video decoder
            // we need to make sure we're running CV.247 before we exempt checking
            // for the Elecard stuffs...
            if ((DirectShowUtils.appSrc == ApplicationSource.OBLETRA
                    && RegistryEditor.Instance().IsVideoTranscodingEnabled()
                    && DirectShowUtils.osDetector.SupportNativeMPEGVideoDecoder())||
                (DirectShowUtils.appSrc == ApplicationSource.CV247Cloud
                    && DirectShowUtils.osDetector.SupportNativeMPEGVideoDecoder()))
            {
                // the native MPEG-2 video decoder is used,
                // so the Elecard components are not needed
            }
            else
            {
                // Elecard files are checked unless the native decoder applies: OBLETRA also needs
                // transcoding enabled, while CV247Cloud needs only the OS support.
                foreach (String aFile in WTV2AVCConvertGraph.elecardFilterFileNames)
                {
                    LnLog(String.Format("Checking '{0}'...", aFile));
                    elecardFilterPath = Path.Combine(DirectShowUtils.cvDirectShowPath, aFile);
                    if (!System.IO.File.Exists(elecardFilterPath))
                    {
                        DirectShowUtils.HandleMissingComponentException(Constants.E_FAIL,
                                            "Could not find .ax file!", elecardFilterPath);
                    }
                }
            }


            // Decoder selection runs only after the file checks, so a missing stock or Elecard
            // file is reported first.
            MPEGVideoDecoderSelector tmpMPVSel = new MPEGVideoDecoderSelector();
            tmpMPVSel.SelectDecoder();
            tmpMPVSel.Validate();
            
            pDShowFactory.DShowUtility.CheckAudioCodecs();
            pDShowFactory.DShowUtility.ValidateAC3Decoder();
            pDShowFactory.DShowUtility.ValidateStreamBufferEngine();
            LogLn("WTV2AVCConvertGraph::ValidateConvertGraphFilters done.");
        }
        #endregion

        /// <summary>
        /// The segment number only matters on the fallback path; with transcoding on, every segment
        /// maps to the same name built from targetPath, targetBasename and targetFileExtension.
        /// </summary>
        protected override String GetTargetFilename(int n)
        {
            if (RegistryEditor.Instance().IsVideoTranscodingEnabled())
            {
                return System.IO.Path.Combine(targetPath, targetBasename) + targetFileExtension;
            }
            else
            {
                return base.GetTargetFilename(n);
            }
        }

        /// <summary>
        /// Clean up managed and unmanaged resources
        /// </summary>
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            LnLog("WTV2AVCConvertGraph::Dispose...");

            // Return if this is a redundant call
            if (isDisposed == false)
            {
                base.Dispose(disposing);
            }
            isDisposed = true;
            graphState = GraphState.Disposed;

            LogLn("WTV2AVCConvertGraph::Dispose done.");
        }

        #endregion
    }
}
