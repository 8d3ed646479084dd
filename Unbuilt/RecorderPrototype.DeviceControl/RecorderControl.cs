/*
 * Declares the callback signatures for failure, completion and graph events, plus the enums that
 * select video and audio inputs, capture quality, and the master stream of the AVI mux.
 */
using RecorderPrototype.DirectShowFilters;
using DirectShowLib;
using RecorderPrototype.DeviceControl;
using DirectX.Capture;

namespace RecorderPrototype.DeviceControl
{
	public delegate void OnFailure(RecorderException re);
	public delegate void OnComplete();
	public delegate void OnEvent(int eventCode, int param1, int param2);

	public enum VideoInput
	{
		Tv,
		SVideo,
		Composite,
	}

	public enum AudioInput
	{
		Tv,
		StereoRca,
		Digital,
	}

	public enum CaptureQuality
	{
		DVD,
		VHS_SP,
		VHS_LP,
		AnalogTV,
	}

	/// <summary>
	/// MpegConvertGraph stores this as an int and defaults it to Audio.
	/// </summary>
	public enum AviMuxMasterStream
	{
		Audio,
		Video,
	}
}
