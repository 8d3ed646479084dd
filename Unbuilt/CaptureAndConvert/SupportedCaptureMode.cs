/*
 * Capture modes: composite input is 0, analogue TV is 1 and DVB-T TV is 2.
 */
namespace CaptureAndConvert
{
	public enum SupportedCaptureMode
	{
		Composite = 0x00,
		AnalougeTV = 0x01,
		DvbtTV = 0x02
	}
}
