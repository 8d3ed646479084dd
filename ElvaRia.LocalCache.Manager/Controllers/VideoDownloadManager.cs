/*
 * Queues video downloads for a local cache and runs them on one background thread that respects a
 * configured nightly window and a cap on concurrent jobs. Callers add or cancel jobs keyed by the
 * library video's Id, and those jobs sit in a dictionary shared with the manager thread under a
 * single lock. Every 150 ms the thread drops jobs flagged as ended, then starts queued jobs while
 * the running count is under the cap. Job events update each row's view model and mark the job
 * ended so the next pass cleans it up. Counters feed a "successful/total" summary shown through a
 * controller resolved from the service container.
 */
using ElvaRia.LocalCache.Manager.Models;
using ElvaRia.LocalCache.Manager.Models.ControllerDataModels;
using ElvaRia.LocalCache.Manager.ViewModelControllers;
using ElvaRia.LocalCache.Manager.ViewModels;
using ElvaRia.Upload.Components;
using ElvaRia.Upload.Components.Scheduler;
using System;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Linq;
using System.Threading;
using System.Windows;

namespace ElvaRia.LocalCache.Manager.Controllers
{
    /// <summary>
    /// Disposal stops the manager thread and all jobs, so an instance must be disposed for its
    /// foreground thread to end.
    /// </summary>
    public class VideoDownloadManager : IDisposable, IServiceProvider
    {
        /// <summary>
        /// Makes Dispose idempotent, so the finalizer and an explicit Dispose don't stop the
        /// manager twice.
        /// </summary>
        private bool disposed = false;
        private readonly ServiceContainer services = null;
        /// <summary>
        /// Volatile so the manager thread sees the flag set by the disposing thread and leaves its
        /// loop. Public entry points also return early once it is set.
        /// </summary>
        private volatile bool _stopping;
        /// <summary>
        /// Guards _downloadJobs, _currentRunningJobCount and _totalDownloads across caller threads
        /// and the manager thread.
        /// </summary>
        private readonly object _accessLocker;
        private Thread _downloadManagerThread;
        private Dictionary<int, VideoDownloadJob> _downloadJobs;
        /// <summary>
        /// Changed only by the manager thread inside _accessLocker. It rises when a job is started
        /// and falls when a started job is removed.
        /// </summary>
        private int _currentRunningJobCount;
        private int _totalDownloads;
        private int _successfulDownloads;
        /// <summary>
        /// Guards only _successfulDownloads, which job-completion handlers increment.
        /// </summary>
        private readonly object _successfulCountLock;
        /// <summary>
        /// Replaced by UpdateSchedule and by the manager thread once a window's finish time has
        /// passed. The thread rereads it on each pass.
        /// </summary>
        private Schedule _currentSchedule;

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Errors from stopping the thread or disposing the container are swallowed so that
        /// disposal always ends with the flag set. Both the finalizer path and the explicit path do
        /// the same work.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposed)
            {
                try
                {
                    StopDownloadManager();
                }
                catch
                { }
                try
                {
                    services.Dispose();
                }
                catch
                { }               
                disposed = true;
            }
        }

        /// <summary>
        /// Explicit implementation, so the manager itself casts to IServiceProvider to reach it.
        /// Lookups go through a ServiceContainer built on the parent provider and fall back to that
        /// parent.
        /// </summary>
        object IServiceProvider.GetService(Type serviceType)
        {
            if (services != null)
            {
                return services.GetService(serviceType);
            }
            else
            {
                return null;
            }
        }

        public string BinaryDataDirPath { get; set; }

        public string LocalCacheDataDirPath { get; set; }

        /// <summary>
        /// Defaults to zero, and the manager loop starts nothing until it is set above zero.
        /// </summary>
        public int MaximumConcurrentJobs { get; set; }

        /// <summary>
        /// The paths and the job cap should be set soon after construction, because the manager
        /// thread starts right away. The paths are copied into each job when that job is created.
        /// </summary>
        public VideoDownloadManager(IServiceProvider parentProvider)
        {
            services = new ServiceContainer(parentProvider);
            _successfulCountLock = new object();
            _accessLocker = new object();
            _downloadJobs = new Dictionary<int, VideoDownloadJob>();
            // The schedule is loaded before the thread starts, because the loop reads it on its
            // first pass.
            _currentSchedule = SchedulerUtility.LoadSchedule(ScheduleApplicationName.LibraryContentCache);

            if (_currentSchedule.ScheduleOption == ScheduleType.None)
            {
                Logger.Log(null, "No schedule is configured for local cache download.", "{414D852E-5152-4406-8172-16588A2A3D2D}");
            }
            else
            {
                Logger.Log(null, string.Format("A nightly schedule is successfully loaded (Start Time: {0}; End Time: {1})", _currentSchedule.StartTime, _currentSchedule.FinishTime), "{92313A96-0669-4BE6-91DC-CAD040CCF15B}");
            }
                        
            // The thread is left as a foreground thread, so it keeps the process alive until
            // StopDownloadManager ends it.
            _downloadManagerThread = new Thread(new ThreadStart(PerformDownloadTask));
            _downloadManagerThread.Start();
        }

        ~VideoDownloadManager()
        {
            Dispose(false);
        }

        /// <summary>
        /// A video already in the queue with the same Id gets no second job and no count change,
        /// but its row is still reset to the waiting state below.
        /// </summary>
        public void AddNewDownloadJob(LibraryVideoNodeViewModel vnViewModel, bool retry = false)
        {
            if (_stopping)
            {
                return;
            }

            if (vnViewModel == null)
            {
                return;
            }
           
            // Assumes the node wraps a LibraryVideo. Its Id is the dictionary key that every other
            // method uses to find the job.
            LibraryVideo lv = (LibraryVideo)vnViewModel.LibraryTreeNodeBaseData;

            lock (_accessLocker)
            {
                if (!_downloadJobs.ContainsKey(lv.Id))
                {
                    VideoDownloadJob newJob = CreateNewDownloadJob(vnViewModel);
                    _downloadJobs.Add(lv.Id, newJob);

                    // Increment the total progress count for non-retry case unless the content had not associated media file in library
                    if (!retry && !lv.ErrorOut)
                    {
                        _totalDownloads++;
                    }
                }
            }

            // The label reflects the schedule at the moment of adding. UpdateDownloadStatusMessage
            // relabels queued rows if the schedule later changes.
            if (_currentSchedule.ScheduleOption == ScheduleType.None)
            {
                vnViewModel.Message = "Pending";
            }
            else
            {
                vnViewModel.Message = "Download Scheduled";
            }

            vnViewModel.ErrorMessage = string.Empty;
            vnViewModel.CancelIconVisibility = Visibility.Visible;
            vnViewModel.DownloadIconVisibility = Visibility.Collapsed;
            vnViewModel.RetryVisibility = Visibility.Collapsed;
            vnViewModel.IsSelectOptionEnabled = false;
        }

        /// <summary>
        /// A queued job is ended at once and its row reset here. A job already past Queued is only
        /// flagged and stopped, and its row is reset later by DownloadJob_JobCancelled. In both
        /// cases the manager loop removes the job once JobEnded is set.
        /// </summary>
        public void CancelJob(LibraryVideoNodeViewModel videoNodeViewModel)
        {
            if (_stopping)
            {
                return;
            }

            if (videoNodeViewModel == null)
            {
                return;
            }

            LibraryVideo lv = (LibraryVideo)videoNodeViewModel.LibraryTreeNodeBaseData;

            lock (_accessLocker)
            {
                VideoDownloadJob job;
                if (!_downloadJobs.TryGetValue(lv.Id, out job))
                {
                    Logger.Log(null, string.Format("Unable to cancel the download task as the content cannot be located in the download queue (Content ID: {0})", lv.Id), "{56CC9231-5B23-40E5-B6D0-1BA3B3CDDEBD}");
                    return;
                }

                // Runs for a job in any state, so cancelling one of three counted jobs turns the
                // summary total from 3 into 2.
                _totalDownloads--;

                if (job.CurrentState == JobState.Queued)
                {
                    job.JobEnded = true;
                    job.VideoNodeVM.Message = string.Empty;
                    job.VideoNodeVM.ErrorMessage = string.Empty;
                    job.VideoNodeVM.Progress = 0;
                    job.VideoNodeVM.ProgressVisibility = Visibility.Collapsed;
                    job.VideoNodeVM.RetryVisibility = Visibility.Collapsed;
                    job.VideoNodeVM.DownloadIconVisibility = Visibility.Collapsed;
                    job.VideoNodeVM.CancelIconVisibility = Visibility.Collapsed;
                    job.VideoNodeVM.IsChecked = false;
                    job.VideoNodeVM.IsSelectOptionEnabled = true;
                }
                else
                {
                    job.CurrentState = JobState.Cancelling;
                    job.Stop();
                }
            }
        }

        /// <summary>
        /// Behaves like CancelJob for every job at once: queued ones end immediately, and the rest
        /// are flagged Cancelling and stopped.
        /// </summary>
        public void CancelAllJobs()
        {
            try
            {
                IEnumerable<VideoDownloadJob> jobs;
                lock (_accessLocker)
                {
                    // This LINQ query is deferred and is evaluated inside the lock by the foreach,
                    // so it sees the dictionary as it is under the lock.
                    jobs = from j in _downloadJobs.Values
                           where j.CurrentState == JobState.Queued
                           select j;

                    foreach (VideoDownloadJob job in jobs)
                    {
                        job.JobEnded = true;
                        job.VideoNodeVM.Message = string.Empty;
                        job.VideoNodeVM.ErrorMessage = string.Empty;
                        job.VideoNodeVM.Progress = 0;
                        job.VideoNodeVM.ProgressVisibility = Visibility.Collapsed;
                        job.VideoNodeVM.RetryVisibility = Visibility.Collapsed;
                        job.VideoNodeVM.DownloadIconVisibility = Visibility.Collapsed;
                        job.VideoNodeVM.CancelIconVisibility = Visibility.Collapsed;
                        job.VideoNodeVM.IsChecked = false;
                        job.VideoNodeVM.IsSelectOptionEnabled = true;
                    }

                    var allOtherJobs = from j in _downloadJobs.Values
                                       where j.CurrentState != JobState.Queued
                                       select j;

                    foreach (VideoDownloadJob job in allOtherJobs)
                    {
                        job.CurrentState = JobState.Cancelling;
                        job.Stop();
                    }

                    // Takes the whole dictionary count off the total, including jobs that have
                    // ended but that the manager loop has not removed yet.
                    _totalDownloads = _totalDownloads - _downloadJobs.Count();
                }
            }
            catch (Exception ex)
            {
                Logger.Log(ex, null, "{68629BF5-C448-40C4-A313-1CB2FF920CE3}");
            }
        }

        public ScheduleType GetCurrentScheduleType()
        {
            if (_currentSchedule != null)
            {
                return _currentSchedule.ScheduleOption;
            }

            return ScheduleType.None;
        }

        /// <summary>
        /// The new schedule is persisted first and then made current. The manager thread picks it
        /// up on its next pass, within about 150 ms.
        /// </summary>
        public void UpdateSchedule(ScheduleType newScheduleOption)
        {
            Schedule updatedSchedule = SchedulerUtility.InitializeSchedule(newScheduleOption);
            SchedulerUtility.UpdateSchedule(ScheduleApplicationName.LibraryContentCache, updatedSchedule);
            _currentSchedule = updatedSchedule;

            UpdateDownloadStatusMessage(newScheduleOption);
        }

        /// <summary>
        /// Only rows still waiting are relabelled. Running and finished rows keep their progress or
        /// result messages.
        /// </summary>
        private void UpdateDownloadStatusMessage(ScheduleType scheduleType)
        {
            lock (_accessLocker)
            {
                // Affect downloads pending in the queue
                var queuedJobs = from j in _downloadJobs.Values
                                 where j.CurrentState == JobState.Queued
                                 select j;

                foreach (VideoDownloadJob job in queuedJobs)
                {
                    job.VideoNodeVM.Message = string.Empty;

                    // Any schedule option other than None or Nightly leaves the message empty and
                    // logs the unknown value.
                    switch (scheduleType)
                    {
                        case ScheduleType.None:
                            job.VideoNodeVM.Message = "Pending";
                            break;

                        case ScheduleType.Nightly:
                            job.VideoNodeVM.Message = "Download Scheduled";
                            break;

                        default:
                            Logger.Log(null, string.Format("Unable to update the download status message due to unknown schedule: {0}", scheduleType), "{114F9E87-9CD0-4037-AF78-3635ACA88100}");
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Waits up to 1.5 s for the loop to see _stopping and exit before aborting the thread.
        /// Jobs are stopped only after that, so the loop is no longer starting new ones.
        /// </summary>
        private void StopDownloadManager()
        {
            _stopping = true;

            if (!_downloadManagerThread.Join(1500))
            {
                _downloadManagerThread.Abort();
            }

            StopAllJobs();
            // The temporary download directory is removed after every job has been stopped and
            // disposed.
            VideoDownloadJob.DeleteTempCacheDownloadDirectory();
        }

        /// <summary>
        /// Manager loop. Each pass decides whether downloads may run now, removes ended jobs, then
        /// starts queued jobs up to MaximumConcurrentJobs. With no schedule, downloads may always
        /// run.
        /// </summary>
        private void PerformDownloadTask()
        {
            bool isScheduled = true;
            while (!_stopping)
            {
                if (_currentSchedule.ScheduleOption == ScheduleType.None)
                {
                    isScheduled = true;
                }
                else
                {
                    DateTime currentTime = DateTime.Now;
                    // Drops the seconds before comparing with the window. For example, 22:15:42
                    // becomes 22:15:00, so a start time of 22:15 matches during that whole minute.
                    currentTime = currentTime.AddSeconds(-currentTime.Second);

                    // Outside the window no job is started, but ended jobs are still removed
                    // below. Jobs that are already running are not stopped here.
                    if (currentTime < _currentSchedule.StartTime || currentTime > _currentSchedule.FinishTime)
                    {
                        isScheduled = false;

                        // Time to search for the next schedule
                        if (currentTime > _currentSchedule.FinishTime)
                        {
                            _currentSchedule = SchedulerUtility.GetNextSchedule(_currentSchedule.ScheduleOption);
                            Logger.Log(null, string.Format("A nightly schedule is set for the next run (Start Time: {0}; End Time: {1})", _currentSchedule.StartTime, _currentSchedule.FinishTime), "{2B135164-AD34-4466-B7F4-85C690FF8342}");
                        }
                    }
                    else
                    {
                        isScheduled = true;
                    }
                }

                lock (_accessLocker)
                {
                    if (_downloadJobs.Count > 0)
                    {
                        // Remove completed download jobs
                        var completedJobs = from job in _downloadJobs.Values.ToList()
                                            where job.JobEnded == true
                                            select job;

                        if ((completedJobs != null) && (completedJobs.Count() > 0))
                        {
                            foreach (VideoDownloadJob job in completedJobs)
                            {
                                if (job != null)
                                {
                                    LibraryVideo lv = (LibraryVideo)job.VideoNodeVM.LibraryTreeNodeBaseData;
                                    _downloadJobs.Remove(lv.Id);

                                    // Only jobs that were started took a running slot, so only
                                    // they free one. A job cancelled while queued never counted.
                                    if (job.JobHasStarted)
                                    {
                                        _currentRunningJobCount--;

                                        // Keeps the counter from going below zero, so the cap
                                        // check below stays meaningful.
                                        if (_currentRunningJobCount < 0)
                                        {
                                            _currentRunningJobCount = 0;
                                        }
                                    }

                                    job.Dispose();
                                }
                            }

                            // Called while _accessLocker is held. UpdateControlPanelDisplay takes
                            // the same lock again, which works because Monitor locks are reentrant
                            // on the same thread.
                            UpdateControlPanelDisplay();
                        }

                        // Peform download tasks        
                        var jobsToBeProcessed = from job in _downloadJobs.Values.ToList()
                                                where (job.CurrentState & JobState.Queued) > 0
                                                select job;

                        if (isScheduled && jobsToBeProcessed != null && jobsToBeProcessed.Count() > 0)
                        {
                            foreach (VideoDownloadJob job in jobsToBeProcessed)
                            {
                                // Jobs are started in dictionary order until the cap is reached.
                                // With a cap of 3, one job running and five queued, two are
                                // started and the loop breaks, and the rest wait for slots freed
                                // by a later removal pass.
                                if (_currentRunningJobCount >= MaximumConcurrentJobs)
                                {
                                    // No resources available, wait until resources become available
                                    break;
                                }
                                else
                                {
                                    job.Start();
                                    job.JobHasStarted = true;
                                    _currentRunningJobCount++;
                                    UpdateControlPanelDisplay();
                                }
                            }
                        }
                    }
                }

                // The pause sets how fast the loop reacts. Schedule changes, removals and starts
                // all happen at most about every 150 ms.
                Thread.Sleep(150);          // Suspend thread execution for a small portion of time - let other running threads to consume resources
            }
        }

        /// <summary>
        /// Returns null once stopping has begun. Otherwise the job starts in the Queued state, with
        /// the manager's current paths and the row's view model.
        /// </summary>
        private VideoDownloadJob CreateNewDownloadJob(LibraryVideoNodeViewModel videoNodeViewModel)
        {
            if (_stopping)
            {              
                return null;
            }

            VideoDownloadJob newJob = new VideoDownloadJob(this)
            {
                BinaryDataRootPath = BinaryDataDirPath,
                LocalCacheDataRootPath = LocalCacheDataDirPath,
                VideoNodeVM = videoNodeViewModel
            };

            newJob.CurrentState = JobState.Queued;

            // Attach event handling methods to intested events
            newJob.DownloadStarted += DownloadJob_JobStarted;
            // Every outcome handler sets JobEnded, and that is the only signal the manager loop
            // uses to remove and dispose a job.
            newJob.DownloadAborted += DownloadJob_JobAborted;
            newJob.DownloadCompleted += DownloadJob_JobCompleted;
            newJob.DownloadCancelled += DownloadJob_JobCancelled;
          
            return newJob;
        }

        /// <summary>
        /// Called only from StopDownloadManager, after the manager thread has been joined or
        /// aborted. It stops and disposes every job and then empties the dictionary.
        /// </summary>
        private void StopAllJobs()
        {
            if (_downloadJobs.Count > 0)
            {
                foreach (KeyValuePair<int, VideoDownloadJob> job in _downloadJobs)
                {
                    job.Value.Stop();
                    job.Value.Dispose();
                }

                _downloadJobs.Clear();
            }
        }

        // Event handling methods to respond to events from workers
        private void UpdateControlPanelDisplay()
        {
            // Stays -1 only if reading the count throws, in which case the catch logs and nothing
            // is displayed.
            int totalJobs = -1;

            try
            {
                lock(_accessLocker)
                {
                    totalJobs = _downloadJobs.Count;
                }

                // Resolved through this manager's container, so a controller registered in the
                // parent provider is found by the container's fallback.
                var vmController = (this as IServiceProvider).GetService<LibraryContentViewModelController>();
                vmController.UpdateControlPanelView(false, totalJobs);

                // Update PM display
                string displayText = string.Empty;
                lock (_successfulCountLock)
                {
                    // Reads as successful/total. For example, with three jobs added, one cancelled
                    // and one finished, the summary shows 1/2.
                    displayText = string.Format("Downloads in progress - {0}/{1} successfully processed", _successfulDownloads, _totalDownloads);
                }
                vmController.UpdateControlPanelSummaryMessage(displayText);
            }
            catch (Exception ex)
            {
                Logger.Log(ex, null, "{A9BD480A-A64F-4CAD-83B8-1BAB68491D31}");
            }
        }

        private void DownloadJob_JobStarted(object sender, EventArgs e)
        {
            // do nothing
        }

        /// <summary>
        /// Marks the video ErrorOut, which stops AddNewDownloadJob from raising the total again
        /// when the same video is re-added. The row then shows the error and a retry option.
        /// </summary>
        private void DownloadJob_JobAborted(object sender, JobAbortedEventArgs e)
        {
            // Used when the event carries no message, so the row never shows an empty error.
            string errorMessage = "Unknown error";
            try
            {
                if (!string.IsNullOrEmpty(e.Message))
                {
                    errorMessage = e.Message;      
                }
               
                VideoDownloadJob job = (VideoDownloadJob)sender;
                if (job != null)
                {
                    LibraryVideo lv = (LibraryVideo)job.VideoNodeVM.LibraryTreeNodeBaseData;
                    lv.ErrorOut = true;
                    job.JobEnded = true;

                    job.VideoNodeVM.Message = string.Empty;
                    job.VideoNodeVM.ErrorMessage = errorMessage;
                    job.VideoNodeVM.RetryVisibility = Visibility.Visible;
                    job.VideoNodeVM.CancelIconVisibility = Visibility.Collapsed;
                    job.VideoNodeVM.DownloadIconVisibility = Visibility.Collapsed;
                    job.VideoNodeVM.ProgressVisibility = Visibility.Collapsed;
                    job.VideoNodeVM.Progress = 0;
                    job.VideoNodeVM.IsSelectOptionEnabled = true;
                }

                if (e.Exception != null)
                {
                    Logger.Log(e.Exception, null, "{5406F73D-D122-4F7E-A901-C52DF52139D5}");
                }
            }
            catch (Exception ex)
            {
                Logger.Log(ex, null, "{595ED56F-88B7-4D60-AE4F-7E13825094BC}");
            }
        }

        /// <summary>
        /// Sets Downloaded and makes the row non-checkable, so the finished video can't be selected
        /// for download again. The success count is raised under its own lock.
        /// </summary>
        private void DownloadJob_JobCompleted(object sender, JobCompletedEventArgs e)
        {
            try
            {
                VideoDownloadJob job = (VideoDownloadJob)sender;
                if (job != null)
                {
                    LibraryVideo dv = (LibraryVideo)job.VideoNodeVM.LibraryTreeNodeBaseData;
                    dv.Downloaded = true;
                    dv.ErrorOut = true;

                    // IsDownloadRequired is false when the cache files were already present. That
                    // case is still counted as a success.
                    if (e.IsDownloadRequired)
                    {
                        job.VideoNodeVM.Message = "Download completed";
                    }
                    else
                    {
                        job.VideoNodeVM.Message = "Local Cache files already exist";
                    }

                    job.VideoNodeVM.ErrorMessage = string.Empty;
                    job.VideoNodeVM.CancelIconVisibility = Visibility.Collapsed;
                    job.VideoNodeVM.DownloadIconVisibility = Visibility.Collapsed;
                    job.VideoNodeVM.ProgressVisibility = Visibility.Collapsed;
                    job.VideoNodeVM.IsChecked = false;
                    job.VideoNodeVM.IsCheckable = false;

                    job.JobEnded = true;

                    lock (_successfulCountLock)
                    {
                        _successfulDownloads++;
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Log(ex, null, "{EC00A0B9-408B-4AD3-87B8-1EA4C48E6563}");
            }
        }

        /// <summary>
        /// Clears ErrorOut, so a later AddNewDownloadJob for this video counts toward the total
        /// again. The row returns to its selectable, idle state.
        /// </summary>
        private void DownloadJob_JobCancelled(object sender, EventArgs e)
        {
            try
            {
                VideoDownloadJob job = (VideoDownloadJob)sender;
                if (job != null)
                {
                    LibraryVideo dv = (LibraryVideo)job.VideoNodeVM.LibraryTreeNodeBaseData;
                    dv.ErrorOut = false;

                    job.VideoNodeVM.Message = string.Empty;
                    job.VideoNodeVM.ErrorMessage = string.Empty;

                    job.VideoNodeVM.Progress = 0;
                    job.VideoNodeVM.ProgressVisibility = Visibility.Collapsed;
                    job.VideoNodeVM.CancelIconVisibility = Visibility.Collapsed;
                    job.VideoNodeVM.RetryVisibility = Visibility.Collapsed;
                    job.VideoNodeVM.DownloadIconVisibility = Visibility.Collapsed;
                    job.VideoNodeVM.IsChecked = false;
                    job.VideoNodeVM.IsSelectOptionEnabled = true;

                    job.JobEnded = true;

                    Logger.Log(null, string.Format("Cache download operation was cancelled by user (Content Title: {0})", dv.Title), "{DACD11F6-7D54-4CE6-8AC4-DBCEC47A5014}");
                }
            } 
            catch (Exception ex)
            {
                Logger.Log(ex, null, "{6F19A501-88B8-4DFD-A4B3-EF80A16C7915}");
            }
        }
    }
}
