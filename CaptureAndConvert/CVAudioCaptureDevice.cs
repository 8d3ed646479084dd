/*
 * Defines the audio bitrate choices, whose values equal their kilobits per second with Other as
 * zero, and the numbered audio inputs a capture device offers.
 */
namespace CaptureAndConvert
{
    public enum AudioBitrates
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
        Other = 0
    }

    public enum AudioInput
    {
        HDMI = 4,
        Stereo35mm = 3,
        Digital = 2,
        StereoRca = 1,
        Tv = 0
    }
}
