/*
 * Implements ICVTunerInput with a single read-only property that returns the constant 3 for every
 * instance.
 */
using CaptureAndConvert.Utilities;
using DirectShowLib;

namespace CaptureAndConvert.Graphs
{
	public class CVVideoInputComposite : ICVTunerInput
		{
			#region Properties

			public int Crossbar0_Output1_Analog_Composite_Input
			{
				get { return 3; }
			}


			#endregion

		}
}
