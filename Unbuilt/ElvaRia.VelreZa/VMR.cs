#region Using directives


#endregion

namespace ElvaRia.VelreZa
{
	/// <summary>
	/// Video mixing renderer usage
	/// </summary>
	public enum VMR
	{
        VMR7, 

        VMR9, 

        /// <summary>
        /// Enhanced Video Renderer, the alternative to the two mixing renderers above.
        /// </summary>
        EVR
    }
}
