namespace ElvaRia.MediaStore.Manager
{
    /// <summary>
    /// Life cycle of a download item, from being added through download and import.
    /// </summary>
    public enum DownloadItemState
    {
        Pending,
        QueuedForDownload,
        Downloading,
        Paused,
        DownloadComplete,
        QueuedForImport,
        Importing,
        ImportComplete,
        Cancelled,
        Failed,
        ClearedRemoved
    }

    /// <summary>
    /// What a button of the download list asks for.
    /// </summary>
    public enum DownloadAction
    {
        Resume,
        Pause,
        Cancel,
        Clear
    }

    public delegate void DownloadManagerItemAddedHandler(object sender, DownloadManagerItemAddedEventArgs e);
    public delegate void DownloadTableRowButtonClickedHandler(object sender, DownloadTableRowButtonClickedEventArgs e);
    public delegate void PurchaseConfirmationHandler(object sender, PurchaseConfirmationEventArgs e);
    public delegate void PackagePurchaseConfirmationHandler(object sender, PackagePurchaseConfirmationEventArgs e);
}
