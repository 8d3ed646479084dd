namespace CaptureAndConvert.VelreZa
{
	/// <summary>
	/// An enumeration representing the state transitions that CVPlayer can go through.
	/// </summary>
	public enum PlayerState
	{
		/// <summary>
		/// Implicit values follow declaration order: playing 0, stopped 1, paused 2.
		/// </summary>
		playing,
		stopped,
		paused,
		Closed,
		Running,
		PLAYER_STATE_PLAYING = playing
	};
}
