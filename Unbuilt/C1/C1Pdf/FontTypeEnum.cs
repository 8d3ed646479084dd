/*
 * Three font handling choices, Standard, TrueType and Embedded, valued 0 to 2.
 */
namespace C1.C1Pdf {
	public enum FontTypeEnum {
		Standard,
		TrueType,
		Embedded
	}
}
