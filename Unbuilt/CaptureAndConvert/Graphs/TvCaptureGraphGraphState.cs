using DirectShowLib;
using CaptureAndConvert.Utilities;
using osDetector = CaptureAndConvert.Utilities.OperatingSystemDetector;

namespace CaptureAndConvert.Graphs
{
	public partial class TvCaptureGraph : CaptureGraph
	{
	} // End of TvCaptureGraph class
} // End of namespace CaptureAndConvert.Graphs
