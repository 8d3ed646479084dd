/*
 * Video standards PAL and NTSC, plus Other, numbered from zero.
 */
namespace CaptureAndConvert
{
    public enum VideoStandard
    {
        PAL,
        NTSC,
        Other
    }
}
