#region Using directives


#endregion

namespace ElvaRia.VelreZa
{
	/// <summary>
	/// state of the player.
	/// Here if the state of the player is stopped, the next play will start from the beginning
	/// if the state is paused, then play will start from the paused point.
	/// </summary>
    public enum PlayerState
    {
        /// <summary>
        /// Playing from stopped starts at the beginning; from paused it resumes at the paused
        /// point.
        /// </summary>
        playing,
        stopped,
        paused
    }
}
