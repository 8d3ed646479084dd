/*
 * Adapts the TV capture graph to the FusionHDTV card. Its static name arrays let the factory
 * detect the card. Preview audio is disconnected before the base class prepares capture, and
 * reconnected only after the base class has prepared preview.
 */
using DirectShowLib;
using DirectX.Capture;
using RecorderPrototype.DirectShowFilters;

namespace RecorderPrototype.DeviceControl
{
	public class FusionHdTvCaptureGraph : TvCaptureGraph
	{
		public static string[] PossibleVideoDeviceNames = new string[]{	"FusionHDTV, WDM Video Capture"												};
		public static string[] PossibleCrossbarNames = new string[]{	"FusionHDTV, Crossbar"														};
		public static string[] PossibleTvTunerNames = new string[]{		"FusionHDTV, NTSC/ATSC WDM TvTuner"											};
		public static string[] PossibleTvAudioNames = new string[]{		"FusionHDTV, TvAudio"														};


		int instance = 0;
		public int CardInstance
		{
			get { return instance; }
		}

		protected override void  PrepareForCapture()
		{
			DisconnectPreviewAudio();
			base.PrepareForCapture();
		}

		protected override void  PrepareForPreview()
		{
			base.PrepareForPreview();
			ConnectPreviewAudio();
		}

		bool isDisposed = false;
		/// <summary>
		/// The base disposal runs at most once, guarded by isDisposed, and sits in a finally block
		/// so it runs even if the try block throws. graphState becomes Disposed on every call,
		/// including repeated ones.
		/// </summary>
		override protected void Dispose(bool disposing)
		{
			if (!isDisposed)
			{
				try
				{
				}
				finally
				{
					base.Dispose (disposing);
				}

			}
			isDisposed=true;
				
			graphState = GraphState.Disposed;
		}

	}
}
