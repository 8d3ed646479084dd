/*
 * Keeps an in-memory list of download items, lets only one transfer run at a time, and imports
 * finished downloads one after another through a queue of item ids. New items come in through the
 * AddDownload overloads. These turn away a duplicate asset, stamp the item with a licence key, and
 * then either start or queue it. Each item's StateChanged event comes back to StateChanged, which
 * moves the import queue forward, starts the next queued download and passes most changes on
 * through ItemStateChanged. The Perform methods are driven by row button clicks and turn the
 * reported state into pause, resume, cancel or clear calls on the item.
 */
using System;
using System.Collections;
using System.Web;
using System.Windows.Forms;
using ElvaRia.MediaStore.Components;
using FenviNor;

namespace ElvaRia.MediaStore.Manager
{
    public class DownloadManager
    {
        #region Constants

        /// <summary>
        /// Cap checked when a new item arrives: once one item is downloading or paused, later items
        /// are queued instead of started.
        /// </summary>
        private const int MAX_DOWNLOADS = 1;

        #endregion
        #region Privates

        /// <summary>
        /// Backing store for DatabasePath; it stays empty until the setter runs.
        /// </summary>
        private string databasePath = string.Empty;

        #endregion

        #region Database Downloading Management

        /// <summary>
        /// Every item added by any AddDownload overload, in insertion order. All state counts and
        /// id lookups scan this list, and GetNextDownloadItem picks the first queued item in this
        /// order, so queued downloads start first in, first out.
        /// </summary>
        private ArrayList Downloads { get; set; }

        /// <summary>
        /// Holds item ids as strings, not items. Only the entry at index 0 is ever started by
        /// BeginNextImport; the rest wait their turn.
        /// </summary>
        private ArrayList ImportQueue { get; set; }
        
        [System.Obsolete("Package data will be copied to the media store share folder.")]
        public int TargetFolderId { get; private set; }

        /// <summary>
        /// The setter writes the value through ManagerPersistentData as well as the field, so every
        /// assignment is persisted.
        /// </summary>
        public string DatabasePath
        {
            get
            {
                return this.databasePath;
            }
            set
            {
                this.databasePath = value;
                ManagerPersistentData.SetDatabasePath(value);
            }
        }

        public string BinaryDataPath { get; set; }

        public string PrimaryUrl { get; set; }

        /// <summary>
        /// True when no item is in the Importing state, so an empty list counts as complete. Items
        /// that are only queued for import do not make it false.
        /// </summary>
        public bool IsImportingComplete
        {
            get
            {
                foreach (DownloadItem item in Downloads)
                {
                    if (item.State == DownloadItemState.Importing)
                    {
                        return false;
                    }
                }
                return true;
            }
        }

        /// <summary>
        /// True only when no item is downloading, queued, failed or paused, so an empty list gives
        /// true. Cancelled and completed items never hold it back.
        /// </summary>
        public bool AreDownloadsComplete
        {
            get
            {
                if (GetNumberOfActiveDownloads() + GetNumberOfQueuedDownloads() +
                    GetNumberOfFailedDownloads() + GetNumberOfPausedDownloads() > 0)
                {
                    return false;
                }
                return true;
            }
        }

        [System.Obsolete("Package data will be copied to the media store share folder.")]
        public DownloadManager(string primaryUrl, int targetFolder)
        {
            // Initialise resets PrimaryUrl to empty, so it must run before the url argument is
            // assigned or the argument would be overwritten.
            Initialise();
            this.PrimaryUrl = primaryUrl;
            this.TargetFolderId = targetFolder;
        }

        public DownloadManager(string primaryUrl)
        {
            Initialise();
            this.PrimaryUrl = primaryUrl;
        }

        /// <summary>
        /// Creates both lists, which every other member assumes exist; both constructors call this
        /// first.
        /// </summary>
        private void Initialise()
        {
            this.Downloads = new ArrayList();
            this.ImportQueue = new ArrayList();
            this.BinaryDataPath = string.Empty;
            this.PrimaryUrl = string.Empty;

        }


        /// <summary>
        /// Builds a new item from query parameters. The aid, pid, tle and ord values are read
        /// without guards, while pkgid and siz fall back to empty and 0 when missing or unreadable.
        /// The title is stored URL-decoded.
        /// </summary>
        public void AddDownload(QueryString parameters, string userId)
        {
            string assetId = parameters["aid"].ToString();
            string priceId = parameters["pid"].ToString();

            string packageGuid = string.Empty;
            try
            {
                if (parameters["pkgid"] != null)
                {
                    packageGuid = parameters["pkgid"].ToString();
                }
            }
            catch (System.Exception)
            {}
            string title = HttpUtility.UrlDecode(parameters["tle"].ToString());
            string orderId = parameters["ord"].ToString();

            double size = 0; // NOTE: set to 0 meaning unknown download byte count
            try
            {
                // The siz value is taken as kilobytes and scaled to bytes, so siz=2048 gives 2048
                // * 1024 = 2,097,152. If the conversion throws, size stays 0, which means unknown
                // length.
                size = System.Convert.ToDouble(parameters["siz"]);
                size = size * 1024;
            }
            catch (System.Exception)
            { }

            // Turns the asset away when another item for it is still downloading, queued or
            // importing; CanContinueDownload has already shown the user a warning box.
            if (!this.CanContinueDownload(assetId))
            {
                MsUtilLog.RecordMessage(null, "Cannot find parameter 'aid' in download URL.", "{98DD4700-BF19-421c-9936-13ABC82E2C3F}");
                return;
            }

            CvNetEx netEx = new CvNetEx();
            CvLicense license = new CvLicense();
            // The licence object gets the current proxy before its Key is read. The key is then
            // saved through ManagerPersistentData and read back from there onto the item.
            license.Proxy = netEx.GetCurrentProxy();

            ManagerPersistentData.SetLicenceKey(license.Key);

            DownloadItem item = new DownloadItem(this.PrimaryUrl);
            // Format N with ToUpper gives 32 uppercase hex digits with no hyphens. GetDownloadItem
            // matches ids with case-sensitive Equals, so ids must keep this exact form.
            item.Id = System.Guid.NewGuid().ToString("N").ToUpper();
            item.AssetId = assetId;
            item.PriceId = priceId;
            item.PackageGuid = packageGuid;
            item.UserId = userId;
            item.Title = title;
            item.PurchaseOrderId = orderId;
            item.ContentLength = size;
            item.LicenceKey = ManagerPersistentData.LicenceKey;

            // These subscriptions route the item's state and progress back into this manager;
            // without them the import queue and next-download logic would never run for this item.
            item.StateChanged += new DownloadItemStateChangedHandler(this.StateChanged);
            item.ProgressChanged += new DownloadItemProgressChangedHandler(this.ProgressChanged);

            this.Downloads.Add(item);

            // ItemAdded fires before the item is started or queued, so subscribers see it in
            // whatever state it was created with.
            this.OnItemAdded(new DownloadManagerItemAddedEventArgs(item));
						
            // Downloads are queued so that only one runs at a time.
            if (this.GetNumberOfActiveDownloads() + this.GetNumberOfPausedDownloads() >= MAX_DOWNLOADS)
            {
                // Paused items count against the cap here, so one paused item makes a new item
                // queue even though nothing is transferring. BeginNextDownload counts only active
                // items.
                item.QueueForDownload();
            }
            else
            {
                item.BeginDownload();
            }
        }

        public void AddDownload(string url, string userId)
        {
            // Parses the url's query string and hands it to the parameter overload, so all of that
            // overload's rules apply.
            QueryString parameters = QueryString.FromUrl(url);
            this.AddDownload(parameters, userId);
        }

        /// <summary>
        /// Overwrites the item's Url with PrimaryUrl and keeps any existing Id, creating one only
        /// when it is null or empty. The same duplicate check and cap apply as for the parameter
        /// overload.
        /// </summary>
        public void AddDownload(DownloadItem item)
        {
            if (!CanContinueDownload(item.AssetId))
            {
                // Returns quietly here because the warning box has already been shown.
                return;
            }

            CvNetEx netEx = new CvNetEx();
            CvLicense license = new CvLicense();
            license.Proxy = netEx.GetCurrentProxy();

            ManagerPersistentData.SetLicenceKey(license.Key);

            item.Url = this.PrimaryUrl;
            if (item.Id == null || item.Id.Equals(string.Empty))
            {
                item.Id = System.Guid.NewGuid().ToString("N").ToUpper();
            }
            item.LicenceKey = ManagerPersistentData.LicenceKey;

            item.StateChanged += new DownloadItemStateChangedHandler(this.StateChanged);
            item.ProgressChanged += new DownloadItemProgressChangedHandler(this.ProgressChanged);

            this.Downloads.Add(item); 

            this.OnItemAdded(new DownloadManagerItemAddedEventArgs(item));

            // Downloads are queued so that only one runs at a time.
            if (this.GetNumberOfActiveDownloads() + this.GetNumberOfPausedDownloads() >= MAX_DOWNLOADS)
            {
                item.QueueForDownload();
            }
            else
            {
                item.BeginDownload();
            }
        }

        public void AddDownload(DownloadItem[] items)
        {
            // Each item goes through the single-item overload in array order. An item turned away
            // as a duplicate is skipped without stopping the loop.
            foreach (DownloadItem item in items)
            {
                this.AddDownload(item);
            }
        }

        public void ShowRepurchaseWarning(string title)
        {
            // The title is URL-decoded here, so callers pass the raw encoded form.
            string message = string.Format("Note that you have cancelled download for video '{0}'. You can re-download this video at any time.", HttpUtility.UrlDecode(title));

            MessageBox.Show(message , "Cancelled Download", MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        public void ShowRepurchaseWarning(DownloadItem item)
        {
            // No warning is shown when nothing was received, that is when BytesRead is 0 or less.
            if (item.BytesRead <= 0)
            {
                return;
            }

            ShowRepurchaseWarning(item.Title);
        }

        //Pause and makes available for resume:
        public DownloadItem[] PauseAndGetDownloadingItems()
        {
            // Collects items that are downloading, queued for download, failed or already paused,
            // calls Pause on each and returns them in list order. Importing and finished items are
            // left alone, and an empty list gives an empty array.
            ArrayList stateList = new ArrayList();

            foreach (DownloadItem item in this.Downloads)
            {
                if (item.State == DownloadItemState.Downloading ||
                    item.State == DownloadItemState.QueuedForDownload ||
                    item.State == DownloadItemState.Failed ||
                    item.State == DownloadItemState.Paused)
                {
                    item.Pause();
                    stateList.Add(item);
                }
            }

            return (DownloadItem[])stateList.ToArray(typeof(DownloadItem));
        }

        /// <summary>
        /// Each of these four counters scans the whole Downloads list for one exact state.
        /// </summary>
        private int GetNumberOfActiveDownloads()
        {
            int active = 0;

            foreach (DownloadItem item in this.Downloads)
            {
                if (item.State == DownloadItemState.Downloading)
                {
                    active++;
                }
            }

            return active;
        }

        private int GetNumberOfQueuedDownloads()
        {
            int queued = 0;

            foreach (DownloadItem item in this.Downloads)
            {
                if (item.State == DownloadItemState.QueuedForDownload)
                {
                    queued++;
                }
            }

            return queued;
        }

        private int GetNumberOfPausedDownloads()
        {
            int paused = 0;

            foreach (DownloadItem item in this.Downloads)
            {
                if (item.State == DownloadItemState.Paused)
                {
                    paused++;
                }
            }

            return paused;
        }

        private int GetNumberOfFailedDownloads()
        {
            int failedCount = 0;

            foreach (DownloadItem item in this.Downloads)
            {
                if (item.State == DownloadItemState.Failed)
                {
                    failedCount++;
                }
            }

            return failedCount;
        }

        /// <summary>
        /// Looks for another item with the same asset id, compared without regard to case, that is
        /// downloading, queued for download, queued for import or importing. The first match
        /// decides, while paused, failed, cancelled or completed items do not block. On a match it
        /// shows a warning naming that item's state and returns false.
        /// </summary>
        private bool CanContinueDownload(string videoId)
        {
            
            DownloadItem other = null;
            foreach (DownloadItem aDownloadItem in Downloads)
            {
                if (aDownloadItem.AssetId.Equals(videoId, StringComparison.InvariantCultureIgnoreCase))
                {
                    if (aDownloadItem.State == DownloadItemState.Downloading || 
                        aDownloadItem.State == DownloadItemState.QueuedForImport || 
                        aDownloadItem.State == DownloadItemState.Importing ||
                        aDownloadItem.State == DownloadItemState.QueuedForDownload)
                    {
                        other = aDownloadItem;
                        break;
                    }
                }
            }

            if (other == null)
            {
                return true;
            }

            // The stored title may still be URL-encoded, so it is decoded for display.
            string title = HttpUtility.UrlDecode(other.Title);

            string message = string.Empty;

            if (other.State == DownloadItemState.Downloading)
            {
                message = "The video '" + title + "' is currently being downloaded.";
            }
            else if (other.State == DownloadItemState.QueuedForImport)
            {
                message = "The video '" + title + "' is currently queued to be imported.";
            }
            else if (other.State == DownloadItemState.Importing)
            {
                message = "The video '" + title + "' is currently being imported.";
            }
            else if (other.State == DownloadItemState.QueuedForDownload)
            {
                message = "The video '" + title + "' is currently queued for download.";
            }
            else
            {
                message = "The video '" + title + "' cannot be downloaded.";
            }
                
            MessageBox.Show(message,
                            "Download Cancelled", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            return false;
        }

        /// <summary>
        /// Returns null when no item has this id; the match is exact and case-sensitive.
        /// </summary>
        private DownloadItem GetDownloadItem(string itemId)
        {
            DownloadItem item = null;

            foreach (DownloadItem aDownload in this.Downloads)
            {
                if (aDownload.Id.Equals(itemId))
                {
                    item = aDownload;
                    break;
                }
            }

            return item;
        }

        /// <summary>
        /// Returns the first queued item in insertion order, or null when none is queued.
        /// </summary>
        private DownloadItem GetNextDownloadItem()
        {
            foreach (DownloadItem item in this.Downloads)
            {
                if (item.State == DownloadItemState.QueuedForDownload)
                {
                    return item;
                }
            }

            return null;
        }

        private void FireAllImportsCompletedEvent()
        {
            // ImportsCompleted is raised only when the check finds no item left in the Importing
            // state.
            if (this.IsImportingComplete)
            {
                System.EventArgs e = new System.EventArgs();
                this.OnImportsCompleted(e);
            }            
        }

        /// <summary>
        /// Starts the import of the item at the head of the queue unless it is already importing,
        /// so calling this again while that import runs does nothing. An empty queue does nothing.
        /// </summary>
        private void BeginNextImport()
        {
            if (ImportQueue.Count > 0)
            {
                DownloadItem item = GetDownloadItem(ImportQueue[0].ToString());
								
                if (item.State != DownloadItemState.Importing)
                {
                    item.BeginImport();
                }
            }
        }

        /// <summary>
        /// Starts the first queued item only when nothing is downloading. Unlike the cap check in
        /// AddDownload, paused items do not block this.
        /// </summary>
        private void BeginNextDownload()
        {
            if (GetNumberOfActiveDownloads() <= 0)
            {
                DownloadItem item = GetNextDownloadItem();

                if (item != null)
                {
                    item.BeginDownload();
                }
            }
        }

        /// <summary>
        /// Used for resume: starts this particular item when nothing is downloading, and otherwise
        /// puts it back in the download queue.
        /// </summary>
        private void BeginNextDownload(DownloadItem item)
        {
            if (GetNumberOfActiveDownloads() <= 0)
            {
                item.BeginDownload();
            }
            else
            {
                item.QueueForDownload();
						}
        }

        /// <summary>
        /// A count of 1 after adding means the queue was empty, so this id is imported at once.
        /// Otherwise the item is only marked queued and waits until RemoveFromQueue reaches it. For
        /// example, ids A then B give A importing and B queued.
        /// </summary>
        private void AddToQueue(string id)
        {
            ImportQueue.Add(id);

            if (ImportQueue.Count <= 1)
            {
                BeginNextImport();
            }
            else
            {
                // update to Queued state in UI:
                DownloadItem item = GetDownloadItem(id);
                item.Queue();
            }
        }

        /// <summary>
        /// Removing an id that is not in an ArrayList does nothing, so this also serves items that
        /// never entered the import queue, such as cancelled downloads. The item's file is deleted
        /// either way, and the next import is started.
        /// </summary>
        private void RemoveFromQueue(string id)
        {
            ImportQueue.Remove(id);
            GetDownloadItem(id).DeleteFile();
            BeginNextImport();
        }

        #endregion

        public event DownloadManagerItemAddedHandler ItemAdded;
        /// <summary>
        /// Raises ItemAdded only when at least one handler is attached; the same pattern is used
        /// for the other three events.
        /// </summary>
        protected void OnItemAdded(DownloadManagerItemAddedEventArgs e)
        {
            if (ItemAdded != null)
            {
                this.ItemAdded(this, e);
            }
        }


        public event DownloadItemStateChangedHandler ItemStateChanged;
        protected void OnItemStateChanged(DownloadItemStateChangedEventArgs e)
        {
            if (this.ItemStateChanged != null)
            {
                this.ItemStateChanged(this, e);
            }
        }

        public event DownloadItemProgressChangedHandler ItemProgressChanged;
        protected void OnItemProgressChanged(DownloadItemProgressChangedEventArgs e)
        {
            if (this.ItemProgressChanged != null)
            {
                this.ItemProgressChanged(this, e);
            }
        }

        public event System.EventHandler ImportsCompleted;
        protected void OnImportsCompleted(System.EventArgs e)
        {
            if (this.ImportsCompleted != null)
            {
                this.ImportsCompleted(this, e);
            }
        }

        #region Download Manager Event Handling

        /// <summary>
        /// Paused, cancelled and failed rows all resume the same way. The state comes from the
        /// button event, not from the item, and any other state is ignored.
        /// </summary>
        public void PerformDownloadItemResume(ElvaRia.MediaStore.Manager.DownloadTableRowButtonClickedEventArgs e)
        {
            DownloadItem item = GetDownloadItem(e.Id);

            if (e.State == DownloadItemState.Paused)
            {
                this.BeginNextDownload(item);

            }
            else if (e.State == DownloadItemState.Cancelled)
            {
                this.BeginNextDownload(item);

            }
            else if (e.State == DownloadItemState.Failed)
            {
                this.BeginNextDownload(item);
            }
        }

        /// <summary>
        /// Pausing the active download frees the single slot, so the next queued item is started;
        /// pausing an item that is only queued needs no such step.
        /// </summary>
        public void PerformDownloadItemPause(ElvaRia.MediaStore.Manager.DownloadTableRowButtonClickedEventArgs e)
        {
            DownloadItem item = GetDownloadItem(e.Id);

            if (e.State == DownloadItemState.Downloading)
            {
                item.Pause();
                this.BeginNextDownload();

            } else if (e.State == DownloadItemState.QueuedForDownload)
            {
                item.Pause();
                
            }
        }

        /// <summary>
        /// Cancels in the four listed states, then shows the re-download note, which appears only
        /// when bytes had been received. Importing and other states are not handled here.
        /// </summary>
        public void PerformDownloadItemCancel(ElvaRia.MediaStore.Manager.DownloadTableRowButtonClickedEventArgs e)
        {
            DownloadItem item = GetDownloadItem(e.Id);

            if (e.State == DownloadItemState.Downloading)
            {
                item.CancelOperation();
                this.ShowRepurchaseWarning(item);
            }
            else if (e.State == DownloadItemState.QueuedForImport)
            {
                item.CancelOperation();
                this.ShowRepurchaseWarning(item);

            }
            else if (e.State == DownloadItemState.QueuedForDownload)
            {
                item.CancelOperation();
                this.ShowRepurchaseWarning(item);

            }
            else if (e.State == DownloadItemState.Paused)
            {
                item.CancelOperation();
                this.ShowRepurchaseWarning(item);
            }
        }

        /// <summary>
        /// Rows in the ImportComplete, Cancelled or Failed state call Remove on the item; other
        /// states are ignored.
        /// </summary>
        public void PerformDownloadItemClear(ElvaRia.MediaStore.Manager.DownloadTableRowButtonClickedEventArgs e)
        {
            DownloadItem item = GetDownloadItem(e.Id);

            if (e.State == DownloadItemState.ImportComplete)
            {
                item.Remove();
            }
            else if (e.State == DownloadItemState.Cancelled)
            {
                item.Remove();

            } 
            else if (e.State == DownloadItemState.Failed)
            {
                item.Remove();
            }
        }
                    
        /// <summary>
        /// Central handler for every item's state change. DownloadComplete moves the id into the
        /// import queue and frees the download slot but is not passed on to ItemStateChanged; every
        /// other state is passed on.
        /// </summary>
        private void StateChanged(object sender, DownloadItemStateChangedEventArgs e) 
        {
            if (e.State == DownloadItemState.DownloadComplete)
            {
                // The finished item is queued for import first, and then the freed slot goes to
                // the next queued download.
                this.AddToQueue(e.Id);
                this.BeginNextDownload();
            }
            else if (e.State == DownloadItemState.ImportComplete) 
            {
                // RemoveFromQueue deletes the item's file and starts the next import before
                // subscribers hear of the completion, and the all-imports check runs last.
                this.RemoveFromQueue(e.Id);
                this.OnItemStateChanged(e);
                this.FireAllImportsCompletedEvent();

            }
            else if (e.State == DownloadItemState.Cancelled)
            {
                // Cancelling also goes through RemoveFromQueue, so the item's file is deleted
                // whether or not it was in the import queue. After that the slot is offered to the
                // next queued download.
                this.RemoveFromQueue(e.Id);
                this.OnItemStateChanged(e);
                this.BeginNextDownload();
            }
            else if (e.State == DownloadItemState.Failed)
            {
                // removed from queue, but does not delete file automatically:
                this.ImportQueue.Remove(e.Id);
                // The next import starts at once, so a failed import does not stall the queue.
                this.BeginNextImport();
                this.OnItemStateChanged(e);

                this.BeginNextDownload();
            }
            else if (e.State == DownloadItemState.ClearedRemoved)
            {
                // item was cleared off UI and deleted.
                // the ClearRemove state signifies the item was removed but it
                // no longer exists in the table (which is very important when trying to locate from id).

                this.OnItemStateChanged(e);
                // A cleared item holds no place in the import queue, but starting the next
                // download is tried again in case a queued download was waiting.
                this.BeginNextDownload();
            }
            else
            {
                this.OnItemStateChanged(e);
            }
        }

        private void ProgressChanged(object sender, DownloadItemProgressChangedEventArgs e)
        {
            // Progress is passed on unchanged to ItemProgressChanged subscribers.
            this.OnItemProgressChanged(e);
        }

        #endregion
    }
}
