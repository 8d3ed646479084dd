using System;
using System.Threading;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// The build and start steps every convert graph shares: the source file goes into the
    /// factory's graph, which renders it into the target file; Start runs the graph on its own
    /// thread until it completes or Stop is called.
    /// </summary>
    public abstract partial class ConvertGraph
    {
        public override void Build()
        {
            LnLog("ConvertGraph::Build...");
            this.graphState = GraphState.Building;
            this.BuildRenderGraph();
            this.graphState = GraphState.Built;
            LogLn("ConvertGraph::Build done.");
        }

        /// <summary>
        /// Puts the source file into the graph and renders it into the first target file.
        /// </summary>
        protected void BuildRenderGraph()
        {
            int hr = this.pDShowFactory.AddAsyncFileSource(this.sourceFilename[0]);
            if (hr < 0)
                this.HandleRecorderException(hr, "Could not add the source filter.");
            hr = this.pDShowFactory.AddFileWriter(this.GetTargetFilename(1));
            if (hr < 0)
                this.HandleRecorderException(hr, "Could not add the file writer.");
            hr = this.pDShowFactory.RenderSource();
            if (hr < 0)
                this.HandleRecorderException(hr, "Could not connect the source to the file writer.");
        }

        /// <summary>
        /// Connects the filters already in the graph through to the file writer.
        /// </summary>
        protected virtual void ConnectFilters()
        {
            int hr = this.pDShowFactory.RenderSource();
            if (hr < 0)
                this.HandleRecorderException(hr, "Could not connect the filters.");
        }

        /// <summary>
        /// Adds the file writer for the given output file.
        /// </summary>
        protected virtual void SetOutputVideoFile(string fullPathToOutputVideoFile)
        {
            int hr = this.pDShowFactory.AddFileWriter(fullPathToOutputVideoFile);
            if (hr < 0)
                this.HandleRecorderException(hr, "Could not set the output file.");
        }

        /// <summary>
        /// Checks that each of the graph's filter binaries is installed: the product's own under
        /// the product's DirectShow folder, the stock ones under the system folder.
        /// </summary>
        protected void ValidateFilterFiles(string[] cvFilterFileNames, string[] stockFilterFileNames)
        {
            if (cvFilterFileNames != null)
            {
                foreach (string name in cvFilterFileNames)
                {
                    string axPath = System.IO.Path.Combine(DirectShowUtils.cvDirectShowPath, name);
                    LnLog(String.Format("Checking '{0}'...", axPath));
                    if (!System.IO.File.Exists(axPath))
                        DirectShowUtils.HandleMissingComponentException((int)Hresults.E_FAIL, "Could not find .ax file!", axPath);
                }
            }
            if (stockFilterFileNames != null)
            {
                foreach (string name in stockFilterFileNames)
                {
                    string axPath = DirectShowUtils.stockDirectShowPath + name;
                    LnLog(String.Format("Checking '{0}'...", axPath));
                    if (!System.IO.File.Exists(axPath))
                        DirectShowUtils.HandleMissingComponentException((int)Hresults.E_FAIL, "Could not find .ax file!", axPath);
                }
            }
        }

        public override void Start()
        {
            LnLog("ConvertGraph::Start...");
            this.isStopping = false;
            this.runThread = ThreadFactory.CreateThread(new ParameterizedThreadStart(this.RunConversion));
            this.runThread.Name = "Convert thread";
            this.runThread.Start(null);
            LogLn("ConvertGraph::Start done.");
        }

        /// <summary>
        /// Runs the graph until the factory reports completion or Stop is called, then reports the end.
        /// </summary>
        protected virtual void RunConversion(object runThreadEvent)
        {
            try
            {
                this.Run(runThreadEvent);
                // A graph whose Run did the whole job has already left the Running state.
                if (this.graphState != GraphState.Running)
                    return;
                this.StartGraph();
                while (!this.isStopping && !this.pDShowFactory.WaitForCompletion(100))
                {
                    this.convertProgress = this.pDShowFactory.Progress;
                }
                if (this.isStopping)
                    this.graphState = GraphState.Aborting;
                this.StopGraph();
                this.RunEnd(false);
            }
            catch (Exception ex)
            {
                this.OnFailure(ex);
            }
        }

        /// <summary>
        /// Releases the graph after a failed constructor.
        /// </summary>
        protected virtual void DestroyGraph()
        {
            if (this.pDShowFactory != null)
                this.pDShowFactory.Dispose();
            this.graphState = GraphState.Disposed;
        }

        /// <summary>
        /// Puts the source into a graph that renders it into a null renderer, so the source can
        /// be analysed before the conversion graph is built.
        /// </summary>
        protected virtual void ConnectPreRunGraph(string fullPathToSourceFile)
        {
            LnLog("ConnectPreRunGraph...");
            int hr = this.pDShowFactory.AddAsyncFileSource(fullPathToSourceFile);
            if (hr < 0)
                this.HandleRecorderException(hr, "Could not add the source filter.");
            this.pDShowFactory.AddNullRenderer1();
            this.pDShowFactory.RenderSource();
            LogLn("ConnectPreRunGraph done.");
        }

        /// <summary>
        /// Runs the pre-run graph once to read the duration and video properties of the source,
        /// then stops it.
        /// </summary>
        protected virtual void StartPreRun()
        {
            LnLog("StartPreRun...");
            this.StartGraph();
            this.durationMediaTime = this.pDShowFactory.GetDuration();
            this.actualDurationMediaTime = this.durationMediaTime;
            this.DetectInputVideoProperties();
            this.StopGraph();
            this.isAnalyzingDone = true;
            LogLn("StartPreRun done.");
        }

        /// <summary>
        /// Reads the frame size and frame duration the video decoder negotiated.
        /// </summary>
        protected virtual void DetectInputVideoProperties()
        {
            int width, height;
            long avgTimePerFrame;
            this.pDShowFactory.GetVideoFormat(out width, out height, out avgTimePerFrame);
            this.sourceVideoFrameWidth = width;
            this.sourceVideoFrameHeight = height;
            this.srcVideoProperty.SourceFrameWidth = width;
            this.srcVideoProperty.SourceFrameHeight = height;
            this.srcVideoProperty.AvgTimePerFrame = avgTimePerFrame;
        }

        /// <summary>
        /// Adds the AVI mux that interleaves the converted streams.
        /// </summary>
        protected virtual void InitMux()
        {
            this.pDShowFactory.AddAVIMux();
        }

        /// <summary>
        /// Adds the subtitle writer that writes the SRT file beside the given output file.
        /// </summary>
        protected virtual void SetSubtitleSRTOutputFile(string fullPathToOutputVideoFile)
        {
            string srtFile = System.IO.Path.ChangeExtension(fullPathToOutputVideoFile, Constants.FILE_EXTENSION_SRT);
            this.pDShowFactory.AddCVSubtitleWriter(srtFile);
        }

        /// <summary>
        /// Converts one segment of the source, [segmentStartTime, segmentEndTime) in 100 ns units,
        /// at the given rate, and waits until the graph completes or Stop is called.
        /// </summary>
        protected virtual void Transcode(long segmentStartTime, long segmentEndTime, float ratio)
        {
            this.pDShowFactory.SetPositions(segmentStartTime, segmentEndTime, ratio);
            this.StartGraph();
            while (!this.isStopping && !this.pDShowFactory.WaitForCompletion(100))
            {
            }
            this.StopGraph();
        }

        /// <summary>
        /// Converts one segment into the output file of the given chapter.
        /// </summary>
        protected virtual void Transcode(long segmentStartTime, long segmentEndTime, int chapterIndex, float ratio)
        {
            this.SetOutputVideoFile(this.GetTargetFilename(chapterIndex + 1));
            this.Transcode(segmentStartTime, segmentEndTime, ratio);
        }

        public override void Stop()
        {
            base.Stop();
            Thread t = this.runThread;
            if (t != null && t != Thread.CurrentThread)
                t.Join(5000);
        }
    }
}
