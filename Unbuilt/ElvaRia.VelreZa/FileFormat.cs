#region Using directives


#endregion

namespace ElvaRia.VelreZa
{
    /// <summary>
    /// file format 
    /// </summary>
    public enum FileFormat
    {
        /// <summary>iso format only supported in desktop mode </summary>
        mpg,

		/// <summary>DVR-MS format supported in desktop and booklet mode</summary>
        dvrms,

		/// <summary>ts</summary>
        ts,

        /// <summary>wmv format</summary>
        wmv,

        /// <summary>am4p format </summary>
        m4p,

        /// <summary>
        /// Audio Video Interleave files.
        /// </summary>
        avi,

		/// <summary>Quick Time </summary>
        qt,

        /// <summary>
        /// Any file format not listed above.
        /// </summary>
        other
    }
}
