using System;

namespace CALVEMEX
{
    /// <summary>
    /// A reader that holds the Video Object Layer of the last video it read.
    /// </summary>
    interface IVideoReader : IDisposable
    {
        VideoObjectLayer VideoObject { get; }

        void Close();
    }

    /// <summary>
    /// The MPEG-4 Part 2 Video Object Layer header of a video.
    /// </summary>
    struct VideoObjectLayer
    {
    }
}
