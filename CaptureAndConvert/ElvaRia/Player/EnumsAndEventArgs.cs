namespace ElvaRia.Player
{
    /// <summary>
    /// An enumeration representing the state transitions that CVPlayer can go through.
    /// </summary>
    public enum CVPlayerState
    {
        /// <summary>
        /// Implicit values follow declaration order, so playing is 0 and the default value.
        /// </summary>
        playing,
        stopped,
        paused,
        fast_forward,
        rewind_play
    };

    //Player listener delegates -> pass in (arg1, arg2)
    public delegate void DebugMsgEventHandler(string msg);
    /// <summary>
    /// Called when playback fails, with the exception as its argument.
    /// </summary>
    public delegate void FailureEventHandler(SeamlessPlayerException spe);

    public enum AppSource
    {
        CVPlayer,
        CVLibrary
    };
    /// <summary>
    /// Carries an event code and its two parameters as ints.
    /// </summary>
    public delegate void DShowEvent(int eventCode, int param1, int param2);
}
