#region Using directives


#endregion

namespace ElvaRia.VelreZa
{
    /// <summary>
    /// enum types for video format
    /// </summary>
    public enum VideoFormat
    {
        avi,

        mpeg1,

        mpeg2,

        dvrms,

        qt,

        wmv,

        h264,

        /// <summary>
        /// Any format not listed above.
        /// </summary>
        other
    }
}
