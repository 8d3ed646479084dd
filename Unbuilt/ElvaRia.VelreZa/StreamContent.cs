#region Using directives


#endregion

namespace ElvaRia.VelreZa
{
    /// <summary>
    /// content of the stream
    /// </summary>
    public enum StreamContent
    {
        /// <summary>Audio stream only freeze the Video decoder, display snapshot object directly</summary>
        audioStreamOnly,

        /// <summary>Video stream only freeze the audio decoder output</summary>
        videoStreamOnly,

        /// <summary>both audio and video exist</summary>
        bothStreams,

        /// <summary>no valid stream inside</summary>
        noStreams
    }
}
