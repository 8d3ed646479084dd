/*
 * Four image quality levels, with Default at 2, between Medium and High.
 */
namespace C1.C1Pdf {
	public enum ImageQualityEnum {
		Low,
		Medium,
		Default,
		High
	}
}
