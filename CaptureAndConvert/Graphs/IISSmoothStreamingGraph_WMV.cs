/*
 * Smooth-streaming graph on the CaptureGraph base that keeps a video and an audio mux callback as
 * native pointers. The first constructor stores a tuner friendly ID and a source file name and has
 * no capture device. The second takes a device and leaves the ID at 0. On_EC_COMPLETE flags only
 * the video-side callback as finished, and Dispose pauses before it clears both pointers.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Threading;

using CaptureAndConvert.Utilities;
using DirectShowLib;

namespace CaptureAndConvert.Graphs
{
	public class IISSmoothStreamingGraph_WMV : CaptureGraph
	{
		#region variables

		private bool isDisposed = false;

		#endregion // variables

		#region Static members

        public static string[] stockFilterFileNames =
         {
				Constants.dShowRuntimeFileName,
				Constants.dShowRuntimeFileName2,
				Constants.microsoftDTVDVDVideoDecoderAXFileName
        };

		public static string[] NeededFilterNames = new string[] { "WMAudV9", "WMVideoV9DMO" };
		public static Guid[] NeededFilterCategories = new Guid[] { CLSID.CLSID_LegacyAmFilterCategory, CLSID.CLSID_LegacyAmFilterCategory };
		#endregion // Static members

		#region Private members
	
		private VideoEncodingType videoEncodingType = VideoEncodingType.other;
		private byte tunerFriendlyID;
		private String sourceFilename;

		unsafe private IISSmoothStreamingMux *sampleGrabberCB = null;
		unsafe private IISSmoothStreamingMux *sampleGrabberCBAudioStream = null;

		#endregion // Private members   

		#region Constructor/Destructor

		/// <summary>
		/// The base receives a null device, so this form has only the tuner ID and the file name
		/// stored here.
		/// </summary>
		public IISSmoothStreamingGraph_WMV(byte tunerFriendlyID, string sourceFilename)
			: base(null, TunerInput.DVBT)
		{
			bool failedConstructor = true;
			try
			{
                this.isDisposed = false;
				this.tunerFriendlyID = tunerFriendlyID;
                this.sourceFilename = sourceFilename;
				failedConstructor = false;
			}
			finally
			{
				if (failedConstructor) DestroyGraph();
			}
		}

		/// <summary>
		/// tunerFriendlyID keeps its default of 0 here, so the registry checks below use ID 0.
		/// </summary>
		public IISSmoothStreamingGraph_WMV(CaptureDevice device)
			: base(device, TunerInput.DVBT)
		{
			bool failedConstructor = true;
			try
			{
                this.isDisposed = false;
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

        unsafe protected virtual void On_EC_COMPLETE()
        {
            LnLog("ON_EC_COMPLETE...");

            // Set flag to indicate that we are finishing
            IISSmoothStreamingMux* tmpSampleGrabberCB = sampleGrabberCB;

            // Copying to a local keeps the null check and the call on the same pointer value;
            // sampleGrabberCBAudioStream is not flagged here.
            if (tmpSampleGrabberCB != (void *)0)
            {
                ModIISSmoothStreamingMux.JvProps_SetFinishedFlag(tmpSampleGrabberCB);
            }

            LogLn("ON_EC_COMPLETE done.");
        }

		protected virtual bool IsVideoLiveStreamingEnabled()
		{
			return RegistryEditor.Instance().IsLiveStreamingAudioVideoEnabled(this.tunerFriendlyID);
		}

		/// <summary>
		/// Audio is enabled by either the audio-and-video setting or the audio-only setting; video
		/// is enabled only by the audio-and-video setting.
		/// </summary>
		protected virtual bool IsAudioLiveStreamingEnabled()
		{
			return (RegistryEditor.Instance().IsLiveStreamingAudioVideoEnabled(this.tunerFriendlyID) || RegistryEditor.Instance().IsLiveStreamingAudioOnlyEnabled(this.tunerFriendlyID));
		}

		#region IDispose members

		/// <summary>
		/// When disposing, isStopping is set and the thread waits 500 ms before the callback
		/// pointers are nulled. The guard lets base.Dispose run once, while the Disposed state is
		/// set on every call.
		/// </summary>
		unsafe protected override void Dispose(bool disposing)
		{

            LnLog("IISSmoothStreamingGraph_WMV::Dispose...");
            if (!isDisposed)
			{
                try
				{
                    if (disposing)
                    {
                        isStopping = true;

                        // Wait a bit to allow the filters to stop gracefully
                        Thread.Sleep(500);
                    }

					if (sampleGrabberCB != (void *)0)
                    {
                       sampleGrabberCB = null;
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
			isDisposed = true;
			graphState = GraphState.Disposed;

            LogLn("IISSmoothStreamingGraph_WMV::Dispose done.");
        }

		#endregion // IDispose members

		#endregion // Constructor/Destructor
	}
}
