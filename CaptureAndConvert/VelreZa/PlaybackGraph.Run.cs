using System;
using System.Threading;
using CaptureAndConvert.Graphs;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.VelreZa
{
    /// <summary>
    /// The playback event thread: it signals that it started, then passes the graph's events on
    /// until the player exits.
    /// </summary>
    public abstract partial class PlaybackGraph
    {
        protected override void Run(object eventObj)
        {
            ManualResetEvent started = eventObj as ManualResetEvent;
            if (started != null)
                started.Set();
            int eventCode, param1, param2;
            while (!this.exitApp && !this.isStopping)
            {
                if (this.pDShowFactory.GetEvent(out eventCode, out param1, out param2, 100))
                {
                    this.OnEvent(eventCode, param1, param2);
                }
            }
        }
    }
}

namespace CaptureAndConvert.VelreZa
{
    /// <summary>
    /// Position, seeking and run-state steps of the playback graph.
    /// </summary>
    public abstract partial class PlaybackGraph
    {
        protected long contentStart;
        protected long contentStop;
        protected long segmentStop;

        /// <summary>Duration of the media in 100 ns units.</summary>
        public long DurationRef
        {
            get { return this.durationRef; }
        }

        /// <summary>First position of the content, in 100 ns units.</summary>
        public long ContentStart
        {
            get { return this.contentStart; }
        }

        /// <summary>Last position of the content, in 100 ns units.</summary>
        public long ContentStop
        {
            get { return this.contentStop; }
        }

        /// <summary>Position where the current play stops, in 100 ns units.</summary>
        public long SegmentStop
        {
            get { return this.segmentStop; }
        }

        /// <summary>True while the graph is still changing state (intermediate run state).</summary>
        public bool IsGraphStateIntermediate()
        {
            return this.pDShowFactory.IsGraphStateIntermediate();
        }

        /// <summary>Seeks to the position and stops after the given number of 100 ns units.</summary>
        public void SeekAndStopAt(long startPosition, long duration)
        {
            this.segmentStop = startPosition + duration;
            int hr = this.pDShowFactory.SetPositions(startPosition, this.segmentStop, this.playbackRate);
            if (hr < 0)
            {
                this.HandleException(hr, "Could not set the play segment.");
            }
            this.currentPositionRef = startPosition;
        }

        /// <summary>Shows the property page of the AC3 audio decoder in the graph.</summary>
        public void ShowAC3DecoderDialog()
        {
            this.pDShowFactory.ShowFilterPropertyPage(Constants.ac3Decoder);
        }

        protected virtual void SeekTo(long position)
        {
            int hr = this.pDShowFactory.SetPositions(position, this.segmentStop, this.playbackRate);
            if (hr < 0)
            {
                this.HandleException(hr, "Could not seek.");
            }
            this.currentPositionRef = position;
        }

        protected virtual void StartGraph()
        {
            int hr = this.pDShowFactory.StartGraph();
            if (hr < 0)
            {
                this.HandleException(hr, "Could not run the graph.");
            }
            this.graphState = GraphState.Running;
        }

        protected virtual void PauseGraph()
        {
            int hr = this.pDShowFactory.PauseGraph();
            if (hr < 0)
            {
                this.HandleException(hr, "Could not pause the graph.");
            }
            this.graphState = GraphState.Paused;
        }
    }

    public partial class WMVPlaybackGraph
    {
        /// <summary>
        /// Logs the network buffering progress until the buffer is full or the player exits.
        /// </summary>
        protected void LogBufferProgress()
        {
            uint percent = 0;
            while (!this.exitApp && percent < 100)
            {
                percent = this.GetBufferProgress();
                this.Log(string.Format("Buffering: {0}%", percent));
                Thread.Sleep(500);
            }
        }
    }
}
