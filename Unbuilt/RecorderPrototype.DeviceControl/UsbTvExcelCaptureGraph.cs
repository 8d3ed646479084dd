/*
 * Adapts the TV capture graph to the USB TV Excel device. Capture preparation adds a synchronizer
 * and an audio encoder before the base setup, and applies mux settings after it. Preview
 * preparation runs the base setup first and then removes those two filters in reverse order.
 */
using DirectShowLib;
using DirectX.Capture;
using RecorderPrototype.DirectShowFilters;

namespace RecorderPrototype.DeviceControl
{
	public class UsbTvExcelCaptureGraph : TvCaptureGraph
	{
		public static string[] PossibleVideoDeviceNames = new string[]{	"Syntek DC-112X"};
		public static string[] PossibleAudioDeviceNames = new string[]{	"USB 2.0 Video "};
		public static string[] PossibleCrossbarNames = new string[]{	"Syntek CrossBar"};
		public static string[] PossibleTvAudioNames = new string[]{	"Syntek TvAudio"};
		public static string[] PossibleTvTunerNames = new string[]{	"Syntek TvTuner"};



		/// <summary>
		/// The synchronizer is added and configured before the encoder. SetMuxSettings runs last,
		/// after the base class has finished its capture setup.
		/// </summary>
		protected override void  PrepareForCapture()
		{
			AddAgavaAvSynchronizer();
			SetAgavaSyncSettings();
			AddAudioEncoder();

			base.PrepareForCapture();

			SetMuxSettings();
		}

		/// <summary>
		/// The encoder is removed before the synchronizer, which is the reverse of the order in
		/// which PrepareForCapture adds them.
		/// </summary>
		protected override void  PrepareForPreview()
		{
			base.PrepareForPreview();

			RemoveAudioEncoder();
			RemoveAgavaAvSynchronizer();
		}

		bool isDisposed = false;
		/// <summary>
		/// The base disposal runs at most once, guarded by isDisposed. graphState becomes Disposed
		/// on every call.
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
				// Release used resources.
					base.Dispose (disposing);
				}
					
					
									
					
			}
			isDisposed=true;
				
			graphState = GraphState.Disposed;
		}



	
		}
}
