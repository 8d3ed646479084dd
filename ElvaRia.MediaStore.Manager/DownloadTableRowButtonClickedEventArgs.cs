/*
 * Describes a click on a download table row button by the row's id. State and Action keep their
 * default enum values until a caller assigns them.
 */
namespace ElvaRia.MediaStore.Manager
{
    public class DownloadTableRowButtonClickedEventArgs
    {
        public string Id { get; set; }
        public DownloadItemState State { get; set; }
        public DownloadAction Action { get; set; }

        public DownloadTableRowButtonClickedEventArgs(
            string id)
        {
            // Id is first set to empty and then replaced, so a null argument still leaves Id null.
            Initialise();
            Id = id;
        }

        private void Initialise()
        {
            Id = string.Empty;
        }
    }
}
