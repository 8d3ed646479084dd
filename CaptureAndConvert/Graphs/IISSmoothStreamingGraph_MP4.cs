/*
 * Converts a source file through the ToAVCConvertGraph base and tracks a video and an audio
 * smooth-streaming mux callback held as native pointers. On_EC_COMPLETE tells each mux that is
 * still set that its stream has finished. Dispose clears those pointers after giving the filters
 * time to stop. Whether audio or video is live-streamed is read from registry settings keyed by
 * the tuner's friendly ID.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Threading;

using CaptureAndConvert.Utilities;
using DirectShowLib;

namespace CaptureAndConvert.Graphs
{
    public class IISSmoothStreamingGraph_MP4 : ToAVCConvertGraph
    {
		#region variables

		private bool isDisposed = false;

		#endregion // variables

		#region Static members

		public static string[] stockFilterFileNames = {
														  Constants.dShowRuntimeFileName,
														  Constants.dShowRuntimeFileName2,
														  Constants.microsoftDTVDVDVideoDecoderAXFileName
													  };

		public static string[] NeededFilterNames = new string[] { "WMAudV9", "WMVideoV9DMO" };
		public static Guid[] NeededFilterCategories = new Guid[] { CLSID.CLSID_LegacyAmFilterCategory, CLSID.CLSID_LegacyAmFilterCategory }; 

		#endregion // Static members

		#region Private members
		private byte tunerFriendlyID;
		/// <summary>
		/// These are native pointers in an unsafe context; a null pointer means no mux is attached
		/// for that stream.
		/// </summary>
		unsafe private IISSmoothStreamingMux *sampleGrabberCBVideoStream = null;
		unsafe private IISSmoothStreamingMux *sampleGrabberCBAudioStream = null;
        private bool encodeVideoStream = true;
        private bool encodeAudioStream = true;

		#endregion // Private members   

		#region Constructor/Destructor

        /// <summary>
        /// Passes an empty long array, a single false flag, the source file and null to the base,
        /// then turns on both audio and video encoding.
        /// </summary>
        public IISSmoothStreamingGraph_MP4(byte tunerFriendlyID, string sourceFilename)
			: base(new long[0], new bool[]{false}, sourceFilename, null)
		{
			bool failedConstructor = true;
			try
			{
                this.isDisposed = false;
				this.tunerFriendlyID = tunerFriendlyID;
                this.encodeAudioStream = true;
                this.encodeVideoStream = true;
				failedConstructor = false;
			}
			finally
			{
				if (failedConstructor) DestroyGraph();
			}
		}

        /// <summary>
        /// Turns audio encoding off, while video encoding keeps its true default. tunerFriendlyID
        /// stays 0, so the registry checks then read the settings for ID 0.
        /// </summary>
        public IISSmoothStreamingGraph_MP4()
            : base()
		{
			bool failedConstructor = true;
			try
			{
                this.isDisposed = false;
                this.encodeAudioStream = false;
				failedConstructor = false;
			}
			finally
			{
				if (failedConstructor) DestroyGraph();
			}
		}

		protected virtual int GetNumberOfSeekingInterfaces()
		{
			return 2;
		}

        unsafe protected void On_EC_COMPLETE()
        {
            LnLog("ON_EC_COMPLETE...");
            // Set all "Finished" flags to TRUE
            
			IISSmoothStreamingMux  *tmpSampleGrabberCBVideoStream = sampleGrabberCBVideoStream;
			// Both pointers are first copied to locals, so each null check and the call that
			// follows use the same pointer value.
			IISSmoothStreamingMux  *tmpSampleGrabberCBAudioStream = sampleGrabberCBAudioStream;

            if (tmpSampleGrabberCBVideoStream != (void *)0)
            {
                ModIISSmoothStreamingMux.JvProps_SetFinishedFlag(tmpSampleGrabberCBVideoStream);
            }

            if (tmpSampleGrabberCBAudioStream != (void *)0)
            {
                ModIISSmoothStreamingMux.JvProps_SetFinishedFlag(tmpSampleGrabberCBAudioStream);
            }

            LogLn("ON_EC_COMPLETE done.");
        }

		protected override bool IsVideoLiveStreamingEnabled()
		{
            return RegistryEditor.Instance().IsLiveStreamingAudioVideoEnabled(this.tunerFriendlyID);
		}

		/// <summary>
		/// Audio counts as enabled when either the audio-and-video setting or the audio-only
		/// setting is on, while video needs the audio-and-video setting.
		/// </summary>
		protected override bool IsAudioLiveStreamingEnabled()
		{
			return (RegistryEditor.Instance().IsLiveStreamingAudioVideoEnabled(this.tunerFriendlyID) || RegistryEditor.Instance().IsLiveStreamingAudioOnlyEnabled(this.tunerFriendlyID));
		}

		#region IDispose members

		/// <summary>
		/// When disposing, isStopping is raised and the thread sleeps 500 ms before the pointers
		/// are cleared. Once cleared, a later On_EC_COMPLETE skips the finished-flag calls.
		/// base.Dispose runs only on the first call.
		/// </summary>
		unsafe protected override void Dispose(bool disposing)
		{
            LnLog("IISSmoothStreamingGraph_MP4::Dispose...");

            if (!this.isDisposed)
			{
				try
				{
                    if (disposing)
                    {
                        this.isStopping = true;

                        // Wait a bit to allow the filters to stop gracefully
                        Thread.Sleep(500);
                    }

					if (sampleGrabberCBVideoStream != (void *)0)
                    {
                       sampleGrabberCBVideoStream = null;
                    }

					if (sampleGrabberCBAudioStream != (void *)0)
                    {
                       sampleGrabberCBAudioStream = null;
                    }
				}
				finally
				{
					base.Dispose(disposing);
				}
			}

			this.isDisposed = true;
			graphState = GraphState.Disposed;

            LogLn("IISSmoothStreamingGraph_MP4::Dispose done.");
        }

		#endregion // IDispose members

		#endregion // Constructor/Destructor
    }
}
