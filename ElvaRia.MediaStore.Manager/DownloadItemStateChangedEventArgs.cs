/*
 * Carries the details of a change in a download item's state. The constructor sets only the id and
 * new state. The file path, asset id, error and video id stay at their defaults until a caller
 * assigns them.
 */
using System;

namespace ElvaRia.MediaStore.Manager
{
    public class DownloadItemStateChangedEventArgs
    {
        public string Id { get; set; }
        public string FilenamePath { get; set; }
        public string AssetId { get; set; }
        [Obsolete("Package data will be copied to the media store share folder.")]
        public int VideoId { get; set; }
        public DownloadItemState State { get; set; }
        public Exception Error { get; set; }

        public DownloadItemStateChangedEventArgs(
            string id,
            DownloadItemState state)
        {
            // Runs first so that FilenamePath and AssetId start as empty strings rather than null;
            // Id is then overwritten by the argument.
            Initialise();
            Id = id;
            State = state;
        }

        private void Initialise()
        {
            Id = string.Empty;
            FilenamePath = string.Empty;
            AssetId = string.Empty;
        }
    }
}
