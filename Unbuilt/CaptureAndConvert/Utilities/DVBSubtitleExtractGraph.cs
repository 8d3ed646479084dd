/*
 * Numbers the MPEG-2 demuxer output pins by position. Also defines a graph that takes a source and
 * a target file name, turns off doPS and records the target as outputFile.
 */
using DirectShowLib;
using CaptureAndConvert.Utilities;
using osDetector = CaptureAndConvert.Utilities.OperatingSystemDetector;

namespace CaptureAndConvert.Utilities
{
	public enum MPEG2_OUTPUT_PINS
	{
		VIDEO_PREVIEW = 0x00,
		AUDIO_PREVIEW = 0x01,
		TIF = 0x02,
		SECTIONSANDTABLE = 0x03,
		PSI = 0x04,
		FIFTH = 0x05,
		AVC = 0x06,
		AAC_LATM = 0x07
	}
}

namespace CaptureAndConvert.Graphs
{
	public class DVBSubtitleExtractGraph : Graph
	{
		public DVBSubtitleExtractGraph(string fileName, string outFile) : base(fileName)
		{
			this.doPS = false;
			this.outputFile = outFile;
		}
	} // End of DVBSubtitleExtractGraph class
}
