/*
 * Plays a list of clips as one continuous timeline through a bridge controller that links each
 * clip's source graph to a single render graph. Each clip's absolute start is the running sum of
 * earlier durations, so a timeline position maps to one clip plus an offset inside it. A seek
 * writes the target into startPos, and SeekSourceGraphs finds the owning clip, primes it between a
 * bridge disconnect and reconnect, and reports boundary, start or end events through
 * eventCallback. Fast-forward and rewind are timer callbacks that step startPos by
 * seekingIncrement and skip ticks while a load or unload flag, each guarded by its own
 * ReaderWriterLock, is set. Unloading nulls a clip's slot, then recomputes positions and shifts
 * startPos.
 */
using System;
using System.Threading;
using System.Diagnostics;
using System.Collections;
using System.Collections.Generic;

using DirectShowLib;
using System.Timers;

using CaptureAndConvert.Utilities;

namespace ElvaRia.Player
{
    public partial class SeamlessPlayer : IDisposable
    {
        #region Unmanaged Code

		/// <summary>
		/// Event codes handed to eventCallback. The derived ones follow EC_SEGMENT_END, so
		/// EC_VIDEO_START is 0x800B and EC_SEGMENT_BOUNDARY is 0x800C.
		/// </summary>
		public const int EC_SEGMENT_END = 0x800a;
		public const int EC_VIDEO_START = EC_SEGMENT_END + 1;
		/// <summary>
		/// Raised by SeekSourceGraphs when fast-forward reaches the end of the whole timeline.
		/// </summary>
		public const int EC_VIDEO_COMPLETE = 0x1;
		public const int EC_VMR_RENDERDEVICE_CHANGE = 0x53;
		/// <summary>
		/// Raised by SeekSourceGraphs when fast-forward or rewind crosses from one clip into
		/// another without reaching either end of the timeline.
		/// </summary>
		public const int EC_SEGMENT_BOUNDARY = EC_SEGMENT_END + 2;
		public const int WM_GRAPHNOTIFY = 0x800D;

		#endregion

        #region Member variables
        
		// Our event handling callback delegate
		public event FailureEventHandler OnFailureEvent;
		public event DebugMsgEventHandler OnDebugMsgEvent;

        private AppSource appSrc;
        private IGMFBridgeController bridgeController;
        private IGraphBuilder renderGraphBuilder;
        private IUnknown sourceFilter;
        private IMediaControl renderGraphController;
        /// <summary>
        /// Slots indexed by clip position. Unload sets a slot to null instead of removing it, so
        /// Count never shrinks here. The code reads ClipEntry.Index as that clip's slot number
        /// (SetNextClip, Unload, GetTotalDurationUpToCurrentClip).
        /// </summary>
        private IList<ClipEntry> clipEntries;
        /// <summary>
        /// Clip that holds the current timeline position; null once no loaded clip remains or
        /// SetNextClip finds none ahead.
        /// </summary>
        private ClipEntry currentClip;
        private System.Timers.Timer forwardTimer;
        private System.Timers.Timer rewindTimer;
        private CVPlayerState playerState;
        /// <summary>
        /// Stop times of the seeking timers. A tick whose SignalTime is earlier than these is
        /// dropped by OnFastForward/OnRewind.
        /// </summary>
        private DateTime forwardTimerStopTime;
        private DateTime rewindTimerStopTime;
        /// <summary>
        /// Absolute target position on the combined timeline, in the same units as
        /// ClipEntry.Duration. SeekSourceGraphs reads it, and SeekToAndPause and Unload write it.
        /// </summary>
        private long startPos;
        /// <summary>
        /// Sum of durations of all non-null slots, recomputed by UpdateClipsAbsStartPosition.
        /// </summary>
        private long totalDuration;
        /// <summary>
        /// Amount added (fast-forward) or subtracted (rewind) from the position on each timer tick.
        /// </summary>
        private long seekingIncrement;
        private int playbackWindow;
        private int numberOfTotalClips;
        /// <summary>
        /// Decremented by Unload; when it reaches zero the player resets currentClip, startPos and
        /// active.
        /// </summary>
        private int numberOfLoadedClips;
        private int originalFormWidth;
        private int originalFormHeight;
        private int originalPanelWidth;
        private int originalPanelHeight;
        private double playbackRate;
        private bool fullScreenMode;
        private bool disposed;
        private bool renderGraphBuilt;
        /// <summary>
        /// False means the next fast-forward or rewind tick reads the live position from
        /// GetCurrentPosition. After that tick sets it true, later ticks continue from startPos.
        /// </summary>
        private bool syncStartPosWithCurPos;
        /// <summary>
        /// Cleared when the last clip is unloaded; GoToCurrentPositionWithinClip calls ASyncPlay
        /// before seeking when it is false.
        /// </summary>
        private bool active;
        private bool isBridgeGraphDisconnected;
        private ArrayList connectedFilters;

        private TextWriterTraceListener _twtl = null;

        #endregion

        #region Multithreaded sync variables


        // Multithread variables
        private ManualResetEvent waitForRunThreadToStart;
        private bool isStopping;
        private Thread runThread;
        private DShowEvent eventCallback;
        private int lastClipIndexInPlay;    // Save last clip index in play in case of EC_VIDEO_START / EC_VIDEO_COMPLETE
        /// <summary>
        /// Set by SeekSourceGraphs to the startPos that located a clip.
        /// </summary>
        private long lastAbsPosition;
        private bool isVMRSet;      // Whether VMR windowless has been set
        /// <summary>
        /// Each flag below is paired with its own ReaderWriterLock and is read and written only
        /// through the Get/Set helpers, which wait up to 1000 ms for the lock.
        /// </summary>
        private ReaderWriterLock vmrRWLock;

        /// <summary>
        /// Read by the timer callbacks so a tick is skipped while a clip is being loaded.
        /// </summary>
        private bool isLoading;
        private ReaderWriterLock videoLoadingRWLock;

        /// <summary>
        /// True for the whole of Unload, so timer ticks skip seeking while the clip list and
        /// positions change.
        /// </summary>
        private bool isUnloading;
        private ReaderWriterLock videoUnloadingRWLock;

        /// <summary>
        /// True while OnFastForward runs, set and cleared in its try/finally; isRewinding does the
        /// same for OnRewind.
        /// </summary>
        private bool isFastForwarding;
        private ReaderWriterLock fastForwardingRWLock;

        private bool isRewinding;
        private ReaderWriterLock rewindingRWLock;

        #endregion


        /// <summary>
        /// Recomputes the list on every read by calling GetConnectedFiltersInfo before returning
        /// it.
        /// </summary>
        public ArrayList ConnectedFilters
        {
            get
            {
                GetConnectedFiltersInfo();
                return connectedFilters;
            }
        }


        /// <summary>
        /// Receives event codes from OnDShowEvent and SeekSourceGraphs; both skip the call when it
        /// is null.
        /// </summary>
        public DShowEvent DShowEventCallback
        {
            get { return eventCallback; }
            set { eventCallback = value; }
        }

        public int NumberOfTotalClips {
            get { return numberOfTotalClips; }
        }

        public int NumberOfLoadedClips {
            get { return numberOfLoadedClips; }
        }

        /// <summary>
        /// A null currentClip counts as index 0. For example, with 3 total clips this is true only
        /// when the current clip's Index is 2. With one clip and no current clip it is true, and
        /// with zero total clips 0 == -1 makes it false.
        /// </summary>
        public bool IsLastVideoChapter {
            get
            {
                int currentClipIndex = 0;
                if (currentClip != null)
                {
                    currentClipIndex = currentClip.Index;
                }
                return (currentClipIndex == numberOfTotalClips - 1) ? true : false;
            }
        }


        /// <summary>
        /// Also true when there is no current clip.
        /// </summary>
        public bool IsFirstVideoChapter
        {
            get { return (currentClip == null || currentClip.Index == 0) ? true : false; }
        }
        

        public long TotalDuration
        {
            get { return totalDuration; }
        }

        /// <summary>
        /// Offset inside the current clip. For example, a current position of 150 in a clip whose
        /// AbsStartPos is 100 gives 50; with no current clip it gives 0. GetSegmentPosition
        /// computes the same value.
        /// </summary>
        public long SegmentPosition
        {
            get
            {
                if (currentClip != null)
                {
                    return GetCurrentPosition() - currentClip.AbsStartPos;
                }
                return 0;
            }
        }


        public long CurrentPosition
        {
            get { return GetCurrentPosition(); }
        }


        #region Constructors & Destructors
        /// <summary> Dispose the player and associated objects.</summary>
        protected virtual void Dispose(bool disposing)
        {
            Logger.LnLog("SeamlessPlayer::Dispose...");

            // The disposed flag makes repeated calls skip all teardown; only the log lines run
            // again.
            if (!this.disposed)
            {
                Logger.Log("SeamlessPlayer is not disposed yet.");

                isStopping = true;

                if (disposing)
                {
                    if (playerState != CVPlayerState.stopped)
                    {
                        Stop();
                    }

                    // Join blocks until the run thread ends, and any exception it throws is
                    // ignored so teardown continues.
                    if (runThread != null)
                    {
                        Logger.Log("runThread is not NULL, abort it...");
                        try
                        {
                            Log(String.Format("Wait for runThread to exit..."));
                            runThread.Join();
                        }
                        catch (System.Exception)
                        {
                        }

                        runThread = null;
                        Logger.Log("runThread is aborted");
                    }
                    else
                    {
                        Logger.Log("runThread is NULL.");

                    }

                    // Detaches and stops both seeking timers before clips are unloaded, and
                    // records stop times so ticks signalled earlier are dropped.
                    DisposeSeekingTimer();

                    int numberOfClipsToDispose = clipEntries.Count;
                    Logger.Log(String.Format("SeamlessPlayer Dispose(): Number of clips to dispose: {0}", numberOfClipsToDispose.ToString()));
                    if (clipEntries != null)
                    {
                        // Each Unload nulls its slot rather than removing it, so Count stays fixed
                        // and the loop index keeps pointing at the right entries.
                        for (int i = 0; i < clipEntries.Count; i++)
                        {
                            if (clipEntries[i] != null)
                            {
                                if (clipEntries[i].IsLoaded)
                                {
                                    string clipName = clipEntries[i].Name;
                                    Unload(clipEntries[i].Index);
                                    Logger.Log(String.Format("SeamlessPlayer Dispose(): {0} is disposed", clipName));
                                }
                            }
                        }

                        clipEntries.Clear();
                        clipEntries = null;
                    }

                    if (waitForRunThreadToStart != null)
                    {
                        waitForRunThreadToStart.Close();
                        waitForRunThreadToStart = null;
                    }
                }

                // Runs whether or not disposing is true, so bridge and render graph teardown also
                // happens on a non-disposing call.
                DisconnectGraphBridge();
                DisposeRenderGraph();
            }
            this.disposed = true;

            Logger.LogLn("SeamlessPlayer::Dispose done.");
        }




        /// <summary> Dispose the player and associated objects.</summary>
        public virtual void Dispose()
        {
            // Runs full teardown, then tells the GC that finalization is no longer needed.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion



        #region IElvaRiaPlayer Members Implementation

        /// <summary>
        /// Returns true for a valid index, including a slot that was already unloaded. Returns
        /// false for a bad index or any exception, because the catch below also swallows the
        /// SeamlessPlayerException that HandleException throws. The finally always clears the
        /// unloading flag, so timer ticks resume.
        /// </summary>
        public bool Unload(int clipIndex)
        {

			ClipEntry clipToUnload = null;
            string clipName = null;
			int remainingClips;
			IList<ClipEntry> entries;
			long duration;
     	    
            try
            {
                SetIsVideoUnloading(true);

                LnLog("Unload...");

                Log(String.Format("player state: {0}", playerState.ToString()));

                Log(String.Format("Clip index: {0}", clipIndex.ToString()));
                if (clipIndex >= 0 && clipIndex < clipEntries.Count)
                {
                    // Refuses, by throwing and so returning false, to unload the clip that is
                    // playing, fast-forwarding or rewinding.
                    switch (playerState)
                    {
                        case CVPlayerState.playing:
                        case CVPlayerState.fast_forward:
                        case CVPlayerState.rewind_play:
                            {
                                if (clipIndex == currentClip.Index)
                                {
                                    HandleException(1, CaptureAndConvert.Messages.CannotUnloadClipWhenPlaying);
                                }
                            }
                            break;  // Same as default
                    }

                    // Outside stopped and paused states a missing or unloaded current clip is
                    // treated as an error.
                    if (playerState != CVPlayerState.stopped &&
                            playerState != CVPlayerState.paused)
                    {
                        if (currentClip == null || !currentClip.IsLoaded)
                        {
                            HandleException(E_FAIL, CaptureAndConvert.Messages.NullCurrentClipPtr);
                        }
                    }


                    clipToUnload = null;
					try
					{
						clipToUnload = clipEntries[clipIndex];
					}
					catch (System.ArgumentOutOfRangeException inner)
					{
						// An index past the list end is rethrown as ApplicationException wrapping
						// the original, which the outer catch turns into a false return.
						throw new System.ApplicationException("", inner);
					}

                    if (clipToUnload == null)
                    {
                        HandleException(1, CaptureAndConvert.Messages.NullClipEntryPtr);
                    }

                    LnLog(String.Format("Unload(): before unloading the video, startPos: {0}", startPos.ToString()));

                    clipName = clipToUnload.ToString();
                    if (!clipToUnload.IsLoaded)
                    {
                        Log(String.Format("Unload(): {0} is already unloaded", clipName));
                    }
                    else
                    {
                        Log(clipName);

                        // When paused on the clip being removed, the bridge is disconnected before
                        // that clip is stopped.
                        if (playerState == CVPlayerState.paused && clipToUnload.Equals(currentClip))
                        {
                            DisconnectGraphBridge();
                        }

                        clipToUnload.Stop();
                        // Duration is read before disposal because it is still needed to shift
                        // startPos below.
                        duration = clipToUnload.Duration;
						entries = clipEntries;
						if (entries != null)
						{
							if (entries.Count > 0)
							{
								// The slot is nulled, not removed, so the indices of later clips
								// stay unchanged.
								clipEntries[clipIndex] = null;

								Log("Removed from list.");
							}
						}

                        // Recomputes starts and totalDuration without this clip. For example,
                        // durations 10, 20 and 30 give starts 0, 10 and 30 with a total of 60;
                        // after unloading the middle clip they become 0 and 10 with a total of 40.
                        UpdateClipsAbsStartPosition();

                        // If we unload a clip in stopped state, the whole video is truncated
                        // by the duration of the clip
                        if (playerState == CVPlayerState.stopped)
                        {
                            startPos -= duration;
                            if (startPos < 0)
                            {
                                startPos = 0;
                            }
                            Log("Unload(): player is in stopped state, update startPos anyway");
                        }
                        else
                        {
                            // Otherwise only clips before the current one shift the position. For
                            // example, with durations 10, 20 and 30 and startPos 35 (5 into clip
                            // 2), unloading clip 0 gives startPos 25, which is clip 2's new start
                            // of 20 plus 5.
                            if (currentClip != null && clipIndex < currentClip.Index)
                            {
                                startPos -= duration;
                                if (startPos < 0)
                                {
                                    startPos = 0;
                                }

                                Log(String.Format("Unloaded clip sits before currentClip! updated startPos: {0}. {1}", currentClip.ToString(), startPos.ToString()));
                            }
                        }


						remainingClips = numberOfLoadedClips - 1;
						numberOfLoadedClips = remainingClips;
						// After the last clip is unloaded the player is reset to an empty,
						// inactive state.
						if (remainingClips == 0)
						{
							Log("All clips are unloaded. Resetting...");

							currentClip = null;
							startPos = 0;

							active = false;
						}
						else if (clipToUnload.Equals(currentClip))
						{
							// Moves to the next loaded slot after the removed clip, or to null if
							// none follows; it never looks backwards.
							SetNextClip();
						}

						// Disposed only after all bookkeeping, since the code above still reads
						// this clip's Index and Duration.
						clipToUnload.Dispose();


                        Log(String.Format("startPos: {0}", startPos.ToString()));

                        LogLn("Unload done.");
                    }
                    return true;
                }
                else
                {
                    HandleException(1, CaptureAndConvert.Messages.InvalidClipIndex);
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                SetIsVideoUnloading(false);
            }

            return false;

        }


        // Note: This is an unmanaged method
        public unsafe void GoToCurrentPositionWithinClip(int clipIndex, long pos)
        {
            ClipEntry clip = null;

            Logger.LnLog("GoToCurrentPositionWithinClip...");

            Logger.Log(String.Format("clipIndex: {0}", clipIndex.ToString()));
            Logger.Log(String.Format("pos: {0}", pos.ToString()));

            if (clipIndex < 0)
            {
                HandleException(1, CaptureAndConvert.Messages.InvalidClipIndex);
            }

            if (renderGraphController == null)
            {
                Logger.Log("Renderer graph controller has a NULL reference");
            }
            else
            {
                clip = null;
				try
				{
					clip = clipEntries[clipIndex];
				}
				catch (System.ArgumentOutOfRangeException ex)
				{
					throw new System.ApplicationException("", ex);
				}
                if (clip == null)
                {
                    HandleException(unchecked((int) 0x80070057), CaptureAndConvert.Messages.NullClipEntryPtr);
                }
                if ((pos > clip.Duration))
                {
                    HandleException(1, CaptureAndConvert.Messages.InvalidClipSeekingPos);
                }

                // Playback is started before the seek when the player is not active.
                if (!active)
                {
                    ASyncPlay();
                }

                //Calc the absolute stream time
                SeekTo(clip.AbsStartPos + pos);

                Logger.LogLn("GoToCurrentPositionWithinClip DONE.");
            }
        }

        /// <summary>
        /// The range check uses numberOfTotalClips rather than the list's Count. Out-of-range
        /// indices throw through HandleException.
        /// </summary>
        public bool IsClipLoaded(int clipIndex)
        {
            if (clipIndex >= 0 && clipIndex < numberOfTotalClips)
            {
                return (clipEntries[clipIndex] != null && clipEntries[clipIndex].IsLoaded);
            }
            else
            {
                HandleException(1, CaptureAndConvert.Messages.InvalidClipIndex);
                return false;
            }
        }


        /// <summary>
        /// Only stores the size as the original panel dimensions; nothing else here reads them.
        /// </summary>
        public void SetPlaybackWindowSize(int width, int height)
        {
            this.originalPanelWidth = width;
            this.originalPanelHeight = height;
        }


        public bool IsInFullScreenMode()
        {
            return fullScreenMode;
        }


        public CVPlayerState GetState()
        {
            return this.playerState;
        }


        public ClipEntry GetCurrentClip()
        {
            return currentClip;
        }


        protected void OnDShowEvent(int eventCode, int param1, int param2)
        {
            // Reads the field once so that the null check and the call use the same delegate, even
            // if the property is reassigned meanwhile.
            DShowEvent eventCallback = this.eventCallback;
            if (eventCallback != null)
            {
                eventCallback(eventCode, param1, param2);
            }
        }

        /// <summary>
        /// Same value as SegmentPosition: the current position minus the current clip's
        /// AbsStartPos, or 0 with no current clip.
        /// </summary>
        private long GetSegmentPosition()
        {
	        if (currentClip == null)
	        {
		        return 0;
	        }

		    return GetCurrentPosition() - currentClip.AbsStartPos;
        }


        /// <summary>
        /// Requires a non-null currentClip, since its Index is read directly. Scans forward from
        /// Index + 1 for the first non-null, loaded slot. For example, with slots [A, null, C] and
        /// A current, C becomes current; if nothing qualifies, currentClip becomes null.
        /// </summary>
        private void SetNextClip()
        {
            Logger.LnLog("SetNextClip...");

            int clipIndex, nextClipIndex;

	        ClipEntry curClip = currentClip;
            clipIndex = curClip.Index;
            Logger.LnLog(String.Format("Current clip: {0}", curClip.ToString()));

            clipIndex = clipIndex + 1;
            nextClipIndex = clipIndex;
            if (clipIndex < clipEntries.Count)
            {
                for (; nextClipIndex < clipEntries.Count; nextClipIndex = nextClipIndex + 1)
                {
                    Logger.LnLog(String.Format("SetNextClip(): i = {0}", nextClipIndex.ToString()));
                    if (clipEntries[nextClipIndex] != null && clipEntries[nextClipIndex].IsLoaded)
                    {
                        currentClip = clipEntries[nextClipIndex];
                        Logger.LnLog(String.Format("Current clip is changed to {0}", clipEntries[nextClipIndex].ToString()));
                        return;
                    }
                }
            }

            Logger.LnLog("Next clip is null");
            currentClip = null;

            Logger.LogLn("SetNextClip done.");
        }


        /// <summary>
        /// Seek all source graphs to the current play position.
        /// It is caller's responsibility to set "startPos" to
        /// reflect the current play position.
        /// </summary>
        private void SeekSourceGraphs()
        {
            Logger.LnLog("SeekSourceGraphs...");

            Logger.Log(String.Format("player state: {0}", Enum.GetName(typeof(CVPlayerState), playerState)));

			// Computed from the current clip before the search below may change it. Fast-forward
			// uses that clip's end and rewind its start; any other state leaves -1.
			long criticalPosWhenSegmentBoundaryIsMet = -1;
			ClipEntry c;
            switch (playerState)
            {
                case CVPlayerState.fast_forward:
                    {
                        c = currentClip;
                        if (c != null && c.IsLoaded)
                        {
                            criticalPosWhenSegmentBoundaryIsMet = c.AbsStartPos + c.Duration;
                        }
                    }
                    break;
                case CVPlayerState.rewind_play:
                    {
                        c = currentClip;
                        if (c != null && c.IsLoaded == true)
                        {
                            criticalPosWhenSegmentBoundaryIsMet = c.AbsStartPos;
                        }
                    }
                    break;
            }

	        long tOffset = 0;

	        long totalDur = 0;

	        bool clipFound = false;

	        // Walks the loaded clips and keeps a running total, taking the first clip with start
	        // <= startPos < end. For example, durations 10, 20 and 30 with startPos 35 select the
	        // third clip with tOffset 5. A startPos equal to the total matches no clip, and
	        // currentClip keeps its old value.
	        for (int i = 0; i < clipEntries.Count; ++i)
	        {
		        Logger.LnLog(String.Format("clip[{0}]", i.ToString()));
		
		        Logger.Log(String.Format("startPos: {0}", startPos.ToString()));
		
		        ClipEntry curClip = clipEntries[i];
		        if (curClip != null && curClip.IsLoaded)
		        {
			        long clipEnd = curClip.Duration + totalDur;
			        long ts = totalDur;

			        Logger.Log(String.Format("clipAbsStartPos: {0}", ts.ToString()));
			        Logger.Log(String.Format("clip length: {0}", curClip.Duration.ToString()));
			        Logger.Log(String.Format("clipAbsStopPos: {0}", clipEnd.ToString()));

			        if (ts <= startPos && startPos < clipEnd)
			        {
				        clipFound = true;
				        currentClip = curClip;
				        long startPosForLastClip = startPos;
				        lastAbsPosition = startPosForLastClip;
				        tOffset = startPosForLastClip - totalDur;

                        Logger.Log(String.Format("tOffset: {0}, current clip is changed to: {1}", tOffset.ToString(), curClip.ToString()));
				        break;
			        }

			        totalDur = totalDur + curClip.Duration;
		        }
	        }

            Logger.Log(String.Format("tOffset: {0}", tOffset.ToString()));

	        if (currentClip == null)
	        {
                HandleException(1, CaptureAndConvert.Messages.NullCurrentClipPtr);
	        }

	        bool toPrimeToNextChapter = false;

	        bool reachedEndOfVideo = false;
	        bool reachedStartOfVideo = false;

            // Decides which single event to raise. Fast-forward past the old clip's end raises
            // end-of-video if that end is at or beyond totalDuration, and a segment boundary
            // otherwise. Rewind to or before the old clip's start raises start-of-video when
            // tOffset is 0, and a boundary otherwise.
            switch (playerState)
            {
                case CVPlayerState.fast_forward:
                    {
                        if (startPos >= criticalPosWhenSegmentBoundaryIsMet)
                        {
                            if (criticalPosWhenSegmentBoundaryIsMet >= totalDuration)
                            {
                                reachedEndOfVideo = true;
                            }
                            else
                            {
                                toPrimeToNextChapter = true;
                            }
                        }
                    }
                    break;
                case CVPlayerState.rewind_play:
                    {
                        if (startPos <= criticalPosWhenSegmentBoundaryIsMet)
                        {
                            if (tOffset == 0)
                            {
                                reachedStartOfVideo = true;
                            }
                            else
                            {
                                toPrimeToNextChapter = true;
                            }
                        }
                    }
                    break;
            }

            // Priming happens while the bridge is disconnected and is followed by a reconnect, so
            // the render graph is fed by the newly primed clip.
            DisconnectGraphBridge();

	        if (clipFound)
	        {
                switch (playerState)
                {
                    case CVPlayerState.fast_forward:
                    case CVPlayerState.rewind_play:
                        {
                            // The second Prime argument is false in fast-forward and rewind and
                            // true in every other state.
                            currentClip.Prime(tOffset, false);
                        }
                        break;
                    default:
                        {
                            currentClip.Prime(tOffset, true);
                        }
                        break;
                }
	        }
	        else
	        {
                Logger.Log("toPrimeToNextChapter is false.");

				c = currentClip;
                // With no clip containing startPos, for example startPos 60 with a total of 60,
                // the current clip is primed one unit before its end.
                c.Prime(c.Duration - 1, true);
	        }

            ConnectGraphBridge();

	        // At most one event is raised, in the order boundary, end, start.
	        if (toPrimeToNextChapter)
	        {
                Logger.Log(String.Format("EC_SEGMENT_BOUNDARY, startPos: {0}, critial point: {1}", startPos.ToString(), criticalPosWhenSegmentBoundaryIsMet.ToString()));
                if (eventCallback != null)
                {
                    eventCallback(EC_SEGMENT_BOUNDARY, 0, 0);
                }
	        }
	        else if (reachedEndOfVideo)
	        {
                Logger.Log(String.Format("EC_COMPLETE, startPos: {0}, critial point: {1}, total duration: {2}", startPos.ToString(), criticalPosWhenSegmentBoundaryIsMet.ToString(), totalDuration.ToString()));
                if (eventCallback != null)
                {
                    eventCallback(EC_VIDEO_COMPLETE, 0, 0);
                }
	        }
	        else if (reachedStartOfVideo)
	        {
		        // EC_VIDEO_START event
                Logger.Log(String.Format("EC_VIDEO_START, startPos: {0}, critial point: {1}, total duration: {2}", startPos.ToString(), criticalPosWhenSegmentBoundaryIsMet.ToString(), totalDuration.ToString()));
                if (eventCallback != null)
                {
                    eventCallback(EC_VIDEO_START, 0, 0);
                }

	        }

            Logger.LogLn("SeekSourceGraphs done.");
        }

        
        /// <summary>
        /// Assigns each non-null slot its start as the sum of durations of the earlier non-null
        /// slots, and stores the grand total in totalDuration. Null slots are skipped and take no
        /// time.
        /// </summary>
        private void UpdateClipsAbsStartPosition()
        {
             Logger.LnLog("UpdateDuration...");

            long curStartPos = 0;
			for (int i = 0; i < clipEntries.Count; ++i)
			{
				if (clipEntries[i] != null)
				{
					clipEntries[i].AbsStartPos = curStartPos;

			        Logger.LnLog(clipEntries[i].ToString());

					curStartPos = curStartPos + clipEntries[i].Duration;
				}
			}

            totalDuration = curStartPos;
	    
            Logger.Log(String.Format("Total duration: {0}", totalDuration.ToString()));

			Logger.LogLn("UpdateClipsAbsStartPosition done.");
        }




        /// <summary>
        /// Timer tick for fast-forward. It drops ticks signalled before the last stop and skips
        /// while the render graph is in an intermediate state or a clip is loading or unloading.
        /// Otherwise it advances the position by seekingIncrement and seeks. Exceptions are logged
        /// and not rethrown.
        /// </summary>
        private void OnFastForward(object source, ElapsedEventArgs e)
        {
            try
            {
                SetIsFastForwarding(true);

                LnLog("OnFastForward...");

                DateTime evtRaisedTime = e.SignalTime;

                if (forwardTimerStopTime.Ticks > evtRaisedTime.Ticks)
                {
                    long evtRaisedTimeTicks = evtRaisedTime.Ticks;
                    long endTimeTicks = forwardTimerStopTime.Ticks;
                    Log(String.Format(
                        "OnFastForward(): forward timer's stop time ticks {0} is > forward timer event raised {1}, returns",
                        endTimeTicks.ToString(),
                        evtRaisedTimeTicks.ToString()));
                    return;
                }

                if (IsRenderGraphStateIntermediate())
                {
			        return;
                }

                if (GetIsVideoLoading())
                {
                    Log("Detected a video loading. Return.");
                    return;
                }
                if (GetIsVideoUnloading())
                {
                    Log("Detected a video unloading. Return.");
                    return;
                }


		        long curPos = 0;
                // Only the first tick after syncStartPosWithCurPos is cleared reads the live
                // position. Later ticks build on startPos, which SeekToAndPause keeps updated, so
                // each tick moves exactly one increment.
                if (!syncStartPosWithCurPos)
                {
                    Log("Fastforward, startPos is not synced with current position");

                    curPos = GetCurrentPosition();

                    if (GetIsVMRSet())
                    {
                        SetIsVMRSet(false);
                    }

                    syncStartPosWithCurPos = true;
                }
                else
                {
                    Log("forward, startPos is synced with current position");

                    curPos = startPos;
                }

                Log(String.Format("OnFastForward(): Total duration: {0}, current pos: {1}, startPos: {2}", 
                    totalDuration.ToString(), 
                    curPos.ToString(), 
                    startPos.ToString()));

				curPos = curPos + seekingIncrement;

                long tPos = totalDuration;
				// Clamps at the end and stops the timer. For example, with a total of 60 and an
				// increment of 5, a position of 58 becomes 60. The stop happens before the final
				// seek while the state is still fast_forward, which StopFastForwardTimerAndWait
				// requires.
				if (curPos >= tPos)
				{
					curPos = tPos;

                    Log("OnFastForward(): curPos >= totalDuration. EC_COMPLETE");

					StopFastForwardTimerAndWait();
				}

                Log(String.Format("New seeking pos: {0}", curPos.ToString()));

				SeekToAndPause(curPos);
            }
            catch (Exception ex)
            {
                Log(String.Format("Encountered an exception in OnFastForward.\r\n{0}", ex.ToString()));
            }
            finally
            {
                SetIsFastForwarding(false);
            }
        }


        /// <summary>
        /// Mirror of OnFastForward that moves backwards, with the same stale-tick filter, skip
        /// conditions and exception logging.
        /// </summary>
        private void OnRewind(object source, ElapsedEventArgs e)
        {
            try
            {
                SetIsRewinding(true);

                LnLog("OnRewind...");

                DateTime evtRaisedTime = e.SignalTime;

                if (rewindTimerStopTime.Ticks > evtRaisedTime.Ticks)
                {
                    long evtRaisedTimeTicks = evtRaisedTime.Ticks;
                    long endTimeTicks = rewindTimerStopTime.Ticks;
                    Log(String.Format(
                        "OnRewind(): rewind timer's stop time ticks {0} > rewind timer event raised {1}, returns", 
                        endTimeTicks.ToString(), 
                        evtRaisedTimeTicks.ToString()));
                    return;
                }

                if (IsRenderGraphStateIntermediate())
                {
			        return;
                }

                if (GetIsVideoLoading())
                {
                    Log("Detected a video loading. Return.");
                    return;
                }
                if (GetIsVideoUnloading())
                {
                    Log("Detected a video unloading. Return.");
                    return;
                }

                long curPos = 0;
                if (!syncStartPosWithCurPos)
                {
                    Log("rewind, startPos is not synced with current position");

                    curPos = GetCurrentPosition();

                    if (GetIsVMRSet())
                    {
                        SetIsVMRSet(false);
                    }

                    syncStartPosWithCurPos = true;
                }
                else
                {
                    Log("rewind, startPos is synced with current position");

                    curPos = startPos;
                }

                LnLog(String.Format("OnRewind(): Total duration = {0}, current pos = {1}", totalDuration.ToString(), curPos.ToString()));

		        curPos = curPos - seekingIncrement;
		        // Clamps at 0 and stops the rewind timer before the final seek. For example, a
		        // position of 3 with an increment of 5 becomes 0.
		        if (curPos <= 0)
		        {
			        curPos = 0;

                    Log("OnRewind(): Reached start of video. EC_VIDEO_START");

			        StopRewindTimerAndWait();
		        }

                Log(String.Format("New seeking pos: {0}", curPos.ToString()));

		        SeekToAndPause(curPos);
            }
            catch (Exception ex)
            {
                Log(String.Format("Encountered an exception in OnRewind.\r\n{0}", ex.ToString()));
            }
            finally
            {
                SetIsRewinding(false);
            }

        }


        /// <summary>
        /// Detaches each handler, then stops and disposes each timer. The stop time is recorded so
        /// any tick already queued with an earlier SignalTime is ignored.
        /// </summary>
        private void DisposeSeekingTimer()
        {
            if (forwardTimer != null)
            {
                forwardTimer.Elapsed -= new ElapsedEventHandler(this.OnFastForward);
                forwardTimer.Stop();
                forwardTimerStopTime = DateTime.Now;
                forwardTimer.Dispose();
                forwardTimer = null;
                CaptureAndConvert.Utilities.Logger.Log("DisposeSeekingTimer(): Fast-forwarding timer is disposed");
            }

            if (rewindTimer != null)
            {
                rewindTimer.Elapsed -= new ElapsedEventHandler(this.OnRewind);
                rewindTimer.Stop();
                rewindTimerStopTime = DateTime.Now;
                rewindTimer.Dispose();
                rewindTimer = null;
                CaptureAndConvert.Utilities.Logger.Log("DisposeSeekingTimer(): Rewinding timer is disposed");
            }
        }


        private void StopSeekingTimer()
        {
            Logger.LnLog("StopSeekingTimer...");

            StopFastForwardTimerAndWait();
            StopRewindTimerAndWait();

            Logger.LogLn("StopSeekingTimer done.");
        }


        /// <summary>
        /// Acts only in fast_forward state. It stops the timer and records the stop time that
        /// OnFastForward compares with each tick's SignalTime; it does not block for a tick already
        /// running.
        /// </summary>
        private void StopFastForwardTimerAndWait()
        {
            Logger.LnLog("StopFastForwardTimerAndWait...");

            if (playerState == CVPlayerState.fast_forward)
            {
                if (forwardTimer != null)
                {
                    Logger.Log("forwardTimer is running.");

                    forwardTimer.Stop();
                    forwardTimerStopTime = DateTime.Now;

                    Logger.Log("Stopping forwardTimer. Wait for it to stop...");
                }
            }

            Logger.LogLn("StopFastForwardTimerAndWait done.");

        }



        /// <summary>
        /// Acts only in rewind_play state, stopping the rewind timer and recording
        /// rewindTimerStopTime; it does not block.
        /// </summary>
        private void StopRewindTimerAndWait()
        {
            Logger.LnLog("StopRewindTimerAndWait...");

            if (playerState == CVPlayerState.rewind_play)
            {
                if (rewindTimer != null)
                {
                    Logger.Log("rewindTimer is running.");

                    rewindTimer.Stop();
                    rewindTimerStopTime = DateTime.Now;
                    
                    Logger.Log("Stopping rewindTimer. Wait for it to stop...");
                }
            }

            Logger.LogLn("StopRewindTimerAndWait done.");
        }


        /// <summary>
        /// startPos is written before the state check, so even a skipped seek moves the position
        /// the next tick starts from. Only fast-forward and rewind states run SeekSourceGraphs.
        /// </summary>
        private void SeekToAndPause(long pos)
        {
            Logger.LnLog("SeekToAndPause...");

            startPos = pos;



		    CVPlayerState currentState;

            Logger.Log(String.Format("Seek position: {0}", pos.ToString()));

            currentState = playerState;
            switch (currentState)
            {
                case CVPlayerState.fast_forward:
                case CVPlayerState.rewind_play:
                    {
                        SeekSourceGraphs();
                    }
                    break;
                default:
                    {
                        Logger.Log("player is not in FF/RW state, return");
                    }
                    return;
            }

            Logger.LogLn("SeekToAndPause done.");
        }


        /// <summary>
        /// Always throws after logging, so every call acts as an early exit for its caller.
        /// </summary>
        private void HandleException(int hr, string errMsg)
        {
            SeamlessPlayerException ex = new SeamlessPlayerException(hr, errMsg);

            Logger.LnLog(ex.ToString());

            throw ex;
        }

        private void Log(string msg)
        {
            Logger.Log(msg);
        }

        private void LogLn(string msg)
        {
            Logger.LogLn(msg);
        }
	
	    // To signify the start of a method, wrap around a big ------------------
        private void LnLog(string msg)
        {
            Logger.LnLog(msg);
        }

        /// <summary>
        /// Same pattern in each helper below: acquire the flag's own lock with a 1000 ms timeout,
        /// copy or assign the flag, and release it in finally.
        /// </summary>
        private bool GetIsVMRSet()
        {
	        bool b;
            try
		    {
                vmrRWLock.AcquireReaderLock(1000);
			    b = isVMRSet;
		    }
		    finally
		    {
                if (vmrRWLock != null)
			    {
                    vmrRWLock.ReleaseReaderLock();
			    }
		    }
		    return b;
        }

        /// <summary>
        /// Takes the writer lock, so it waits until no reader holds vmrRWLock.
        /// </summary>
        private void SetIsVMRSet(bool newValue)
        {
            try
		    {
                vmrRWLock.AcquireWriterLock(1000);
			    isVMRSet = newValue;
		    }
		    finally
		    {
                if (vmrRWLock != null)
			    {
                    vmrRWLock.ReleaseWriterLock();
			    }
		    }
        }
        
        
        /// <summary>
        /// Read by both timer callbacks before they seek.
        /// </summary>
        private bool GetIsVideoLoading()
        {
            bool b;
            try
		    {
                videoLoadingRWLock.AcquireReaderLock(1000);
			    b = isLoading;
		    }
		    finally
		    {
                if (videoLoadingRWLock != null)
			    {
                    videoLoadingRWLock.ReleaseReaderLock();
			    }
		    }
		    return b;
        }
        

        private void SetIsVideoLoading(bool newValue)
        {
            try
		    {
                videoLoadingRWLock.AcquireWriterLock(1000);
			    isLoading = newValue;
		    }
		    finally
		    {
                if (videoLoadingRWLock != null)
			    {
                    videoLoadingRWLock.ReleaseWriterLock();
			    }
		    }
        }


        private bool GetIsVideoUnloading()
        {
            bool b;
            try
		    {
                videoUnloadingRWLock.AcquireReaderLock(1000);
			    b = isUnloading;
		    }
		    finally
		    {
                if (videoUnloadingRWLock != null)
			    {
                    videoUnloadingRWLock.ReleaseReaderLock();
			    }
		    }
		    return b;
        }


        /// <summary>
        /// Called by Unload at its start and in its finally block.
        /// </summary>
        private void SetIsVideoUnloading(bool newValue)
        {
            try
		    {
                videoUnloadingRWLock.AcquireWriterLock(1000);
			    isUnloading = newValue;
		    }
		    finally
		    {
                if (videoUnloadingRWLock != null)
			    {
                    videoUnloadingRWLock.ReleaseWriterLock();
			    }
		    }
        }


        private bool GetIsFastForwarding()
        {
            bool b;
            try
		    {
                fastForwardingRWLock.AcquireReaderLock(1000);
			    b = isFastForwarding;
		    }
		    finally
		    {
                if (fastForwardingRWLock != null)
			    {
                    fastForwardingRWLock.ReleaseReaderLock();
			    }
		    }
		    return b;
        }


        private void SetIsFastForwarding(bool newValue)
        {
            try
		    {
                fastForwardingRWLock.AcquireWriterLock(1000);
			    isFastForwarding = newValue;
		    }
		    finally
		    {
                if (fastForwardingRWLock != null)
			    {
                    fastForwardingRWLock.ReleaseWriterLock();
			    }
		    }
        }


        private bool GetIsRewinding()
        {
            bool b;
            try
		    {
                rewindingRWLock.AcquireReaderLock(1000);
			    b = isRewinding;
		    }
		    finally
		    {
                if (rewindingRWLock != null)
			    {
                    rewindingRWLock.ReleaseReaderLock();
			    }
		    }
		    return b;
        }


        private void SetIsRewinding(bool newValue)
        {
            try
		    {
                rewindingRWLock.AcquireWriterLock(1000);
			    isRewinding = newValue;
		    }
		    finally
		    {
                if (rewindingRWLock != null)
			    {
                    rewindingRWLock.ReleaseWriterLock();
			    }
		    }
        }


        /// <summary>
        /// Sums the durations of non-null slots from 0 through the current clip's Index, which
        /// gives the end position of the current clip. For example, durations 10, 20 and 30 with
        /// the middle clip current give 30. Returns 0 with no current clip.
        /// </summary>
        private long GetTotalDurationUpToCurrentClip()
        {
	        ClipEntry current = currentClip;
	        if (current == null)
	        {
		        return 0;
	        }

	        long total = 0;
			int i;
            for (i = 0; i <= current.Index ; ++i)
            {
                if (clipEntries[i] != null)
                {
                    total = total + clipEntries[i].Duration;
                }
            }

            return total;
        }

        #endregion
    }
}
