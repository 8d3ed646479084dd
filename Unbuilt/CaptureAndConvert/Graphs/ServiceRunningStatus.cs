/*
 * Service running states numbered upward from UNDEFINED at 0 to RESERVED at 6.
 */
namespace CaptureAndConvert.Graphs
{
	public enum ServiceRunningStatus
	{
		UNDEFINED = 0x00,
		NOT_RUNNING,
		STARTS_SOON,
		PAUSING,
		RUNNING,
		OFF_AIR,
		RESERVED
	}
}
