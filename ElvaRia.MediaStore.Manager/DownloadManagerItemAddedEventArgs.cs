/*
 * Passes the newly added DownloadItem, given to the constructor, to whoever receives the event.
 */
namespace ElvaRia.MediaStore.Manager
{
    public class DownloadManagerItemAddedEventArgs
    {
        public DownloadItem Item { get; set; }

        public DownloadManagerItemAddedEventArgs(DownloadItem item)
        {
            Item = item;
        }
    }
}
