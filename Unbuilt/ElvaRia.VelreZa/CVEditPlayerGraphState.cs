#region Using directives


#endregion

namespace ElvaRia.VelreZa
{
    /// <summary>
    /// state of the CVEditPlayerGraph class
    /// </summary>
    public enum CVEditPlayerGraphState
    {
        /// <summary>after construction</summary>
        Init,

        /// <summary>call Build() but not finished</summary>
        BuildingPlaybackGraph,

        /// <summary>after Build()</summary>
        PlaybackGraphBuilt,

        /// <summary>after Run()</summary>
        Running,

        /// <summary>after Stop()</summary>
        Stopped,

        /// <summary>after Pause()</summary>
        Paused,

        /// <summary>after Dispose()</summary>
        Disposed, 

        /// <summary>for all exceptions</summary>
        Error
    }
}
