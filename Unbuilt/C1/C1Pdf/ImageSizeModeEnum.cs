/*
 * Three image size modes, Clip, Stretch and Scale, valued 0 to 2.
 */
namespace C1.C1Pdf {
	public enum ImageSizeModeEnum {
		Clip,
		Stretch,
		Scale,
	}
}
