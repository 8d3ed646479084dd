#region Using directives


#endregion

namespace ElvaRia.VelreZa
{
	/// <summary>
	/// Summary description for AspectRatio.
	/// </summary>
    public enum AspectRatio
    {
        _16_by_9,

        _4_by_3,

        /// <summary>
        /// Any ratio other than 16:9 or 4:3.
        /// </summary>
        otherAR
    }
}
