/*
 * Lists MP3 bitrates whose numeric values equal their rate in kbps.
 */
namespace CaptureAndConvert
{
	public enum MP3Bitrates
	{
		_16kbps = 16,
		_32kbps = 32,
		_48kbps = 48,
		_64kbps = 64,
		_80kbps = 80,
		_96kbps = 96,
		_112kbps = 112,
		_128kbps = 128,
		_160kbps = 160,
		_192kbps = 192,
		_224kbps = 224,
		_256kbps = 256,
		_320kbps = 320,
		/// <summary>
		/// Being zero, Other is also the default value of this enum.
		/// </summary>
		Other = 0,
	}
}
