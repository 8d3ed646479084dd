/*
 * Adapts the plain capture graph to the Osprey210 card. The static name arrays let the factory
 * detect it, and preview audio is disconnected before capture preparation and reconnected after
 * preview preparation.
 */
using DirectShowLib;
using DirectX.Capture;
using RecorderPrototype.DirectShowFilters;

namespace RecorderPrototype.DeviceControl
{
	public class Osprey210CaptureGraph : CaptureGraph
	{
		public static string[] PossibleVideoDeviceNames = new string[]{	"Osprey-210 Video Device"};
		public static string[] PossibleAudioDeviceNames = new string[]{	"Osprey-210 Audio Device"};
		public static string[] PossibleCrossbarNames = new string[]{	"Osprey-210 Crossbar"};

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
		/// Same pattern as the other card graphs: the base disposal runs once inside finally, and
		/// the state is set to Disposed on every call.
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
