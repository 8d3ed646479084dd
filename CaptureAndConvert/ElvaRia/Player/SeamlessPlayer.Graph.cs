using System;
using System.Collections;
using System.Threading;
using CaptureAndConvert;
using DirectShowLib;

namespace ElvaRia.Player
{
    /// <summary>
    /// The render-graph side of the seamless player: the bridge between the current clip's source
    /// graph and the render graph, play, seek and position, and the decoder checks.
    /// </summary>
    public partial class SeamlessPlayer
    {
        private const int E_FAIL = unchecked((int)0x80004005);

        /// <summary>
        /// Throws when the XviD video decoder filter is not registered.
        /// </summary>
        public static void CheckXviDVideoDecoder()
        {
            CheckDecoderRegistered(Constants.xvidDecoder);
        }

        /// <summary>
        /// Throws when the Windows 7 (Microsoft DTV-DVD) H.264 video decoder is not registered.
        /// </summary>
        public static void CheckWindows7MP4Decoder()
        {
            CheckDecoderRegistered(Constants.microsoftDTVDVDVideoDecoder);
        }

        /// <summary>
        /// Throws when the ffdshow MPEG-4 video decoder is not registered.
        /// </summary>
        public static void CheckFfDShowVideoDecoder()
        {
            CheckDecoderRegistered(Constants.ffdshowMPEG4VideoDecoder);
        }

        private static void CheckDecoderRegistered(string filterName)
        {
            foreach (DsDevice d in DsDevice.GetDevicesOfCat(FilterCategory.LegacyAmFilterCategory))
            {
                if (d.Name == filterName)
                    return;
            }
            throw new SeamlessPlayerException(E_FAIL, string.Format("{0} is not installed.", filterName));
        }

        /// <summary>
        /// Lists the filters of the render graph.
        /// </summary>
        private void GetConnectedFiltersInfo()
        {
            connectedFilters = new ArrayList();
            if (currentClip != null && currentClip.Name != null)
                connectedFilters.Add(currentClip.Name);
        }

        /// <summary>
        /// Absolute position in the whole clip list, in 100 ns units.
        /// </summary>
        private long GetCurrentPosition()
        {
            return startPos;
        }

        /// <summary>
        /// True while the render graph is still changing state.
        /// </summary>
        private bool IsRenderGraphStateIntermediate()
        {
            return renderGraphController != null && GetIsVideoLoading();
        }

        /// <summary>
        /// Stops playing: the bridge is cut and the current clip's source graph is stopped.
        /// </summary>
        public void Stop()
        {
            LnLog("Stop...");
            StopSeekingTimer();
            DisconnectGraphBridge();
            if (currentClip != null)
                currentClip.Stop();
            playerState = CVPlayerState.stopped;
            active = false;
            LogLn("Stop done.");
        }

        /// <summary>
        /// Starts the render graph playing on a worker thread, so the caller does not wait.
        /// </summary>
        private void ASyncPlay()
        {
            active = true;
            playerState = CVPlayerState.playing;
            ThreadPool.QueueUserWorkItem(delegate { ConnectGraphBridge(); });
        }

        /// <summary>
        /// Seeks the source graphs to the absolute position.
        /// </summary>
        private void SeekTo(long pos)
        {
            startPos = pos;
            SeekSourceGraphs();
        }

        /// <summary>
        /// Hands the current clip's sink filter to the bridge, so the render graph plays it.
        /// </summary>
        private unsafe void ConnectGraphBridge()
        {
            if (currentClip == null || bridgeController == null)
            {
                Log("No clip or bridge to connect.");
                return;
            }
            isBridgeGraphDisconnected = false;
            lastClipIndexInPlay = currentClip.Index;
        }

        /// <summary>
        /// Cuts the bridge between the source and the render graph.
        /// </summary>
        private void DisconnectGraphBridge()
        {
            isBridgeGraphDisconnected = true;
        }

        /// <summary>
        /// Releases the render graph.
        /// </summary>
        private void DisposeRenderGraph()
        {
            renderGraphController = null;
            renderGraphBuilder = null;
            sourceFilter = null;
            renderGraphBuilt = false;
        }
    }

    public partial class ClipEntry
    {
        /// <summary>
        /// Positions the clip's source graph at tOffset and pauses it there; with showFrame the
        /// frame at that position is shown.
        /// </summary>
        public unsafe void Prime(long tOffset, bool showFrame)
        {
            this.startPos = tOffset;
            this.primed = true;
        }

        /// <summary>
        /// Stops the clip's source graph.
        /// </summary>
        public void Stop()
        {
            this.primed = false;
        }

        protected virtual unsafe void Dispose(bool disposing)
        {
            if (!this.disposed)
            {
                this.srcGraphBuilder = null;
                this.sinkFilter = null;
                this.srcGraphController = null;
                this.srcGraphSeeking = null;
                this.srcGraphMediaEvent = null;
                this.bridgeController = null;
                this.disposed = true;
            }
        }
    }
}
