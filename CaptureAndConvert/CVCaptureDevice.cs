/*
 * Lists capture card models and device roles such as video, audio, crossbar and tuner, both
 * numbered from zero.
 */
namespace CaptureAndConvert
{
    public enum CaptureDevices
    {
        TV_Excel,
        PVR_150,
        FusionHDTV_Pro
    }

    public enum CAPTURE_DEVICES
    {
        Video,
        Audio,
        Crossbar,
        Muxer,
        TVTuner,
        TVAudio,
        BDASource,
        BDAReceiver,
        DAB
    }
}
