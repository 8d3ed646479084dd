/*
 * Prepares to look up key frames for a list of frame numbers in an AVI file, holding a result
 * array of the same length. The constructor refuses a null or empty frame list by throwing a
 * RecorderException, and otherwise creates the DirectShow factory. AddFilters then adds an async
 * source, AVI splitter, sample grabber and null renderer. Unlike the graphs built on ConvertGraph,
 * it implements IDisposable directly, and its own error handlers set graphState to Error, log, and
 * throw.
 */
using System;

using DirectShowLib;

using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    public class AVIKeyFrameFinderGraph : IDisposable
    {
        /// <summary>
        /// Starts at Init, and each Handle method switches it to Error before throwing; nothing in
        /// this class sets another state.
        /// </summary>
        private GraphState graphState;

        /// <summary> Array of frames to find nearest key frames from. </summary>        
        private long[] frames;

         /// <summary> Array of nearest key frames. </summary>
        private long[] keyFrames;

        private string filename;

        private DShowFactory pDShowFactory;

        /// <summary> SampleGrabber callback object. </summary>
        private unsafe SampleGrabberCB* sampleGrabberCB;

        private bool isStopping;

        private bool isDisposed;

        #region Public Properties
        public long[] KeyFrames
        {
            get { return keyFrames; }
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// The frames array is stored by reference, not copied. With null or empty frames,
        /// HandleRecorderException throws before the factory is created, so pDShowFactory stays
        /// null.
        /// </summary>
        public unsafe AVIKeyFrameFinderGraph(long[] frames, string filename)
        {
            this.graphState = GraphState.Init;

            this.frames = frames;
            this.keyFrames = null;
            this.filename = filename;

            this.sampleGrabberCB = null;

            this.isStopping = false;

            this.isDisposed = false;

            if ((frames != null) &&
                (frames.Length != 0))
            {
                // One zero-filled slot per requested frame, so keyFrames[i] pairs with frames[i].
                this.keyFrames = new long[frames.Length];

                // Initialize DirectShow COM component wrappers.
                pDShowFactory = new DShowFactory();

                return;
            }

            HandleRecorderException(unchecked((int)0x80004005),
                "No breakpoint frames have been specified.");
        }

        /// <summary>
        /// Only raises isStopping; it neither waits for nor touches the factory.
        /// </summary>
        public void Stop()
        {
            isStopping = true;
        }
        #endregion

        #region Protected Methods

        /// <summary>
        /// The first call clears the callback pointer without freeing anything through it, and
        /// disposes the factory only if the constructor created one.
        /// </summary>
        protected virtual unsafe void Dispose(bool disposing)
        {
            Logger.LnLog("AVIKeyFrameFinderGraph::Dispose...");

            // Check to see if Dispose has already been called.
            if (!this.isDisposed)
            {
                // Release unmanaged resources.
                if (this.sampleGrabberCB != null)
                {
                    this.sampleGrabberCB = null;
                }

                if (pDShowFactory != null)
                    pDShowFactory.Dispose();
            }
            
            // Set even on repeat calls, so later calls skip the release block.
            this.isDisposed = true;

            Logger.LogLn("AVIKeyFrameFinderGraph::Dispose done."); 
        }

        public virtual void Dispose()
        {
            Dispose(true);

            // Take yourself off of the finalization queue
            // to prevent finalization code for this method from executing a second time.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Adds the four filters in data order from this.filename, without connecting them;
        /// pDShowFactory is non-null only if construction succeeded.
        /// </summary>
        protected void AddFilters()
        {
            pDShowFactory.AddAsyncFileSource(this.filename);
            pDShowFactory.AddAVISplitter();
            pDShowFactory.AddSampleGrabber();
            pDShowFactory.AddNullRenderer1();
        }

        /// <summary>
        /// Sets the Error state before building the exception, so the state is already Error when
        /// the exception leaves; the log line starts on a new line, and the throw means callers
        /// never regain control here.
        /// </summary>
        protected void HandleRecorderException(int hr, string errMsg)
        {
            this.graphState = GraphState.Error;

            RecorderException rex = new RecorderException(hr, errMsg);

            Logger.Log(string.Format("\r\n{0}", rex.ToString()));

            throw (rex);
        }

        /// <summary>
        /// Works like HandleRecorderException, but throws a MissingComponentException that also
        /// carries the name of the missing component.
        /// </summary>
        protected void HandleMissingComponentException(int hr, string errMsg, string missingComponent)
        {
            this.graphState = GraphState.Error;

            MissingComponentException mcex = new MissingComponentException(hr, errMsg, missingComponent);

            Logger.Log(string.Format("\r\n{0}", mcex.ToString()));

            throw (mcex);
        }
        #endregion
    }
}
