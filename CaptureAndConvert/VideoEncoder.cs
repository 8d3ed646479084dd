/*
 * Video encoder choices numbered from zero, with Other last.
 */
namespace CaptureAndConvert
{
    public enum VideoEncoder
    {
        DivX,
        XviD,
        Other
    }
}
