/*
 * Capture quality presets, numbered from zero in declaration order.
 */
namespace CaptureAndConvert
{
    public enum CaptureQuality
    {
        DVD,
        VHS_SP,
        VHS_LP,
        AnalogTV
    }
}
