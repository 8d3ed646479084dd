/*
 * Numbers the video and audio input sources that a capture graph can route from.
 */
namespace CaptureAndConvert.Graphs
{
	// Video Inputs
	public enum VideoInput
	{
		Tv		  = 0x00,
		SVideo	  = 0x01,
		Composite = 0x02,
		DitigalTV = 0x03
	}

	// Audio Inputs
	public enum AudioInput
	{
		Tv			= 0x00,
		StereoRca	= 0x01,
		Digital		= 0x02,
		Stereo35mm	= 0x03
	}
}
