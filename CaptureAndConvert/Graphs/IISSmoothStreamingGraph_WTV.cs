namespace CaptureAndConvert.Graphs
{
	/// <summary>
	/// Summary for IISSmoothStreaming.
	/// </summary>
	public class IISSmoothStreamingGraph_WTV : ToAVCConvertGraph
	{
		/// <summary>
		/// Passes an empty long array, a single false flag and a null last argument to the base, so
		/// the source file name and the tuner ID are the only inputs this graph gets from the
		/// caller.
		/// </summary>
		public IISSmoothStreamingGraph_WTV(byte tunerFriendlyID, string sourceFilename) : base(new long[] { }, new bool[] { false }, sourceFilename, null)
		{
			isDisposed = false;
			this.tunerFriendlyID = tunerFriendlyID;
			encodeVideoStream = true;
			encodeAudioStream = true;
		}

		/// <summary>
		/// Leaves tunerFriendlyID at zero, so the live-streaming checks read the registry settings
		/// for tuner 0.
		/// </summary>
		public IISSmoothStreamingGraph_WTV()
		{
			isDisposed = false;
			encodeVideoStream = true;
			encodeAudioStream = true;
		}

		/// <summary>
		/// The comment inside each list names the entries that follow it, so moving an entry
		/// separates it from its comment.
		/// </summary>
		public static string[] stockFilterFileNames = {"DvrMsSrc.ax", 
													"Mp4SegDuration.ax",
													/* for h264 video encoding.*/
													"InterVideo_Audio_Video_Splitter.ax",
													"SonicCinemasterH_MPEG_AVC_Encoder.ax",
													/* for AAC audio encoding.*/
													"hcwAACEnc32.ax",
													/* MonogramDelayFilter is used to prevent audio frame drop.*/
													"delayfilter.ax",
													/* for client multiple audio bitrates.*/
													"Microsoft_IIS_Smooth_Streaming_Audio_Video_Muxer.ax",
													"Microsoft_IIS_Smooth_Streaming_Header_Muxer.ax",
													"Microsoft_IIS_Smooth_Streaming_Publisher.ax"
												};

		/// <summary>
		/// Same list in the same order as stockFilterFileNames; only the three Smooth Streaming
		/// entries point to their _Server2016 files.
		/// </summary>
		public static string[] stockFilterFileNames_Server2016 = {"DvrMsSrc.ax", 
													"Mp4SegDuration.ax",
													/* for h264 video encoding.*/
													"InterVideo_Audio_Video_Splitter.ax",
													"SonicCinemasterH_MPEG_AVC_Encoder.ax",
													/* for AAC audio encoding.*/
													"hcwAACEnc32.ax",
													/* MonogramDelayFilter is used to prevent audio frame drop.*/
													"delayfilter.ax",
													/* for client multiple audio bitrates.*/
													"Microsoft_IIS_Smooth_Streaming_Audio_Video_Muxer_Server2016.ax",
													"Microsoft_IIS_Smooth_Streaming_Header_Muxer_Server2016.ax",
													"Microsoft_IIS_Smooth_Streaming_Publisher_Server2016.ax"
												};

		/// <summary>
		/// Holds display names for the filters, not file names, so it is matched on friendly name
		/// rather than by position against the file lists.
		/// </summary>
		public static string[] NeededFilterNames = {"DVRMSSourceFilter", 
												"PhoneClient MPEG-4 Muxer", 
												"InterVideo Audio-Video Splitter",
												"SonicCinemasterH MPEG-4 AVC Encoder",
												"AAC Encoder",
												"MonogramDelayFilter",
												/* for client multiple audio bitrates.*/
												"Microsoft IIS Smooth Streaming Audio/Video Muxer",
												"Microsoft IIS Smooth Streaming Header Muxer",
												"Microsoft IIS Smooth Streaming Publisher"
												};

		public static CaptureAndConvert.Graphs.Category NeededFilterCategories = CaptureAndConvert.Graphs.Category.DMO;

		protected virtual int GetNumberOfSeekingInterfaces()
		{
			return 2;
		}

		/// <summary>
		/// Frees each native mux object and nulls its pointer, so Dispose does not free it again.
		/// </summary>
		protected unsafe void On_EC_COMPLETE()
		{
			LnLog("ON_EC_COMPLETE...");
			if (sampleGrabberCBVideoStream != null)
			{
				NativeMethods.deallocateResources(sampleGrabberCBVideoStream);
				sampleGrabberCBVideoStream = null;
			}
			if (sampleGrabberCBAudioStream != null)
			{
				NativeMethods.deallocateResources(sampleGrabberCBAudioStream);
				sampleGrabberCBAudioStream = null;
			}
			LogLn("ON_EC_COMPLETE done.");
		}

		protected override bool IsVideoLiveStreamingEnabled()
		{
			return CaptureAndConvert.Utilities.RegistryEditor.Instance().IsLiveStreamingAudioVideoEnabled(this.tunerFriendlyID);
		}

		protected override bool IsAudioLiveStreamingEnabled()
		{
			// Audio is streamed whenever video streaming is on, so audio-only is just an extra way
			// to turn audio on.
			return CaptureAndConvert.Utilities.RegistryEditor.Instance().IsLiveStreamingAudioVideoEnabled(this.tunerFriendlyID) ||
				CaptureAndConvert.Utilities.RegistryEditor.Instance().IsLiveStreamingAudioOnlyEnabled(this.tunerFriendlyID);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override unsafe void Dispose(bool disposing)
		{
			// Safe to call more than once; the second call only logs and sets the state to
			// Disposed again.
			LnLog("IISSmoothStreamingGraph_WTV::Dispose...");
			if (!isDisposed)
			{
				try
				{
					if (disposing)
					{
						// Sets the stop flag and then blocks for 5 seconds, so an explicit Dispose
						// always takes at least that long before the base graph is torn down.
						isStopping = true;
						System.Threading.Thread.Sleep(5000);
					}

					// Any mux not already freed by On_EC_COMPLETE is freed here before its
					// pointer is cleared.
					if (sampleGrabberCBVideoStream != null)
					{
						NativeMethods.deallocateResources(sampleGrabberCBVideoStream);
						sampleGrabberCBVideoStream = null;
					}
					if (sampleGrabberCBAudioStream != null)
					{
						NativeMethods.deallocateResources(sampleGrabberCBAudioStream);
						sampleGrabberCBAudioStream = null;
					}
				}
				finally
				{
					// Inside finally so the base graph is torn down even if the cleanup above
					// throws.
					base.Dispose(disposing);
				}
			}
			isDisposed = true;
			graphState = 	CaptureAndConvert.Graphs.GraphState.Disposed;
			LogLn("IISSmoothStreamingGraph_WTV::Dispose done.");
		}

		private bool isDisposed;
		private byte tunerFriendlyID;

		private unsafe IISSmoothStreamingMux* sampleGrabberCBVideoStream;
		private unsafe IISSmoothStreamingMux* sampleGrabberCBAudioStream;
		private bool encodeVideoStream;
		private bool encodeAudioStream;
	}
}
