/*
 * Numbers MPEG-2 profiles and levels from zero; the last member of each enum is the undefined
 * value.
 */
namespace CaptureAndConvert.Graphs
{
	/// <summary>
	/// Summary description for MPEG2ProfileLevel.
	/// </summary>
	public enum MPEG2Profile
	{
		SIMPLE_PROFILE = 0x00,
		MAIN_PROFILE = 0x01, 
		SNR_SCALABLE_PROFILE = 0x02, 
		SPATIALLY_SCALABLE_PROFILE = 0x03, 
		HIGH_PROFILE = 0x04, 
		UNDEFINED_PROFILE = 0x05
	}

	public enum MPEG2Level
	{
		LOW_LEVEL = 0x00,
		MAIN_LEVEL = 0x01, 
		HIGH_1440_LEVEL = 0x02, 
		HIGH_LEVEL = 0x03, 
		UNDEFINED_PROFILE = 0x04
	}
}
