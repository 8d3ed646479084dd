#region Using directives


#endregion

namespace ElvaRia.VelreZa
{
	/// <summary>
	/// enum type to select which application using CVEditPlayer 
	/// </summary>
    public enum ApplicationSource
    {
        DVR, 

        /// <summary>
        /// Leading underscore because an identifier cannot start with a digit.
        /// </summary>
        _247Manager
    }
}
