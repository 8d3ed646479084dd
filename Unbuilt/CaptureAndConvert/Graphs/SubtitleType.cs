/*
 * Two subtitle kinds: text is 0 and bitmap is 1.
 */
namespace CaptureAndConvert.Graphs
{
	public enum SubtitleType
	{
		text,
		bitmap
	}
}
