/*
 * Public compression choices that copy the C1Zip CompressionLevel values exactly, so casting
 * between them keeps the level: BestCompression is 9 and Default is -1.
 */
namespace C1.C1Pdf {
	public enum CompressionEnum {
		None = (int)C1.C1Zip.CompressionLevel.None,
		BestSpeed = (int)C1.C1Zip.CompressionLevel.BestSpeed,
		BestCompression = (int)C1.C1Zip.CompressionLevel.BestCompression,
		Default = (int)C1.C1Zip.CompressionLevel.Default,
	}
}
