namespace CaptureAndConvert.Graphs
{
    public delegate void AsyncDelegate();

    /// <summary>
    /// Init is first, so a new graph's default state is Init.
    /// </summary>
    public enum GraphState
    {
        Init,
        Building,
        Built,
        Running,
        Aborting,
        Complete,
        Disposed,
        Error,
        Paused,
        Stopped,
        /// <summary>
        /// Callers that wait for a disposed graph to let go of its resources read this name.
        /// </summary>
        ResourceReleased = Disposed
    }
}
