/*
 * Adapts the TV capture graph to the internal TV Excel card. Each name array lists two alternative
 * device names for the factory to match. Beyond that, it adds only guarded, one-time disposal.
 */
using DirectShowLib;
using DirectX.Capture;
using RecorderPrototype.DirectShowFilters;

namespace RecorderPrototype.DeviceControl
{
	public class TvExcelCaptureGraph : TvCaptureGraph
	{
		public static string[] PossibleVideoDeviceNames = new string[]{	"Conexant Capture",	"Items Capture"};
		public static string[] PossibleCrossbarNames = new string[]{	"Conexant Crossbar", "Items TV Crossbar"};
		public static string[] PossibleTvAudioNames = new string[]{	"Conexant TvAudio", "Items TV Audio"};
		public static string[] PossibleTvTunerNames = new string[]{	"Conexant TvTuner", "Items TV Tuner"};


		/// <summary>
		/// This flag is protected, unlike in the other card graphs, so derived classes can read it.
		/// </summary>
		protected bool isDisposed = false;
		/// <summary>
		/// The base disposal runs at most once, inside finally. The state becomes Disposed on every
		/// call.
		/// </summary>
		override protected void Dispose(bool disposing)
		{
			if (!isDisposed)
			{
				try	
				{
				}finally
				{
					base.Dispose (disposing);
				}
			}
			isDisposed=true;
				
			graphState = GraphState.Disposed;
		}
	
	}
}
