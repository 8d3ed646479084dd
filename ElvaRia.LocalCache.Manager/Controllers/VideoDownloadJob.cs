/*
 * Brings the local cache of one library video or audio title up to the highest resolution that
 * every chapter offers online, working on a dedicated thread started by Start. The worker reads
 * the title from the bound view model and fetches chapter metadata through a client resolved from
 * the job's service container. It compares that metadata with the cache files found on disk and
 * downloads each missing or lower-resolution chapter into a temp folder. When a download finishes,
 * a handler copies the temp file into the cache folder, encrypts it there and deletes the temp
 * copy. Progress goes to the view model. The outcome is reported through the completed, cancelled
 * or aborted events, driven by a JobState field that the worker, the transfer callbacks and
 * outside callers read and set.
 */
using ElvaRia.LocalCache.Manager.Models;
using ElvaRia.LocalCache.Manager.Models.ControllerDataModels;
using ElvaRia.LocalCache.Manager.ViewModels;
using ElvaRia.Upload.Components;
using ElvaRia.Upload.Components.Controller;
using ElvaRia.Upload.Components.Controller.Database;
using ElvaRia.Upload.Components.Controller.Files;
using ElvaRia.Upload.Components.Data;
using ElvaRia.Upload.Components.Net.Download;
using FenviNor;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using ElvaRia.Library.Api.Client;

namespace ElvaRia.LocalCache.Manager.Controllers
{
    /// <summary>
    /// Acts as its own IServiceProvider so the worker can look up the metadata client through
    /// GetService. LocalCacheDataRootPath and VideoNodeVM have to be set before Start, because the
    /// worker reads both as soon as it runs.
    /// </summary>
    public class VideoDownloadJob:IDisposable, IServiceProvider
    {
        #region Constants

        /// <summary>
        /// Relative folder under the machine-wide CommonApplicationData folder. Start and
        /// DeleteTempCacheDownloadDirectory both combine it with that folder, so they address the
        /// same temp directory.
        /// </summary>
        private const string TEMP_DOWNLOAD_DIR_PATH = @"ElvaRia\LocalCacheManager"; 
        /// <summary>
        /// Appended to each temp download file name. DownloadFinished strips it with
        /// Path.GetFileNameWithoutExtension to get the cache file name, so
        /// CV_abc_MP4_720.cache.download becomes CV_abc_MP4_720.cache.
        /// </summary>
        private const string TEMP_DOWNLOAD_EXTENSION = ".cache.download"; 

        #endregion

        #region Dispose
        
        //Track whether Dispose has been called.
        private bool disposed = false;

        /// <summary>
        /// Only marks the job disposed. It does not stop the worker thread or abort a running
        /// transfer; Stop and the cancellation handlers do that.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            // This object will be cleaned up by the Dispose method.
            // Therefore, you should call GC.SupressFinalize to
            // take this object off the finalization queue
            // and prevent finalization code for this object
            // from executing a second time.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Repeated calls leave the flag set, and no other resource is released here, whatever the
        /// value of disposing.
        /// </summary>
        private void Dispose(bool disposing)
        {
            // Check to see if Dispose has already been called.
            if (!this.disposed)
            {
                //Note: disposing has been done.
                disposed = true;
            }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// The container is built over parentProvider, so any service not added to this container
        /// is looked up in the parent. The lock object guards the CurrentState property.
        /// </summary>
        public VideoDownloadJob(IServiceProvider parentProvider)
        {
            this.services = new ServiceContainer(parentProvider);
            this._syncLocker = new object();
        }

        #endregion

        #region Thread Control Members

        /// <summary>
        /// The temp directory is resolved, and created if needed, on the calling thread before the
        /// worker starts, so DoDownloadWork can rely on _downloadTempDirPath being set. Each call
        /// creates a new foreground Thread, which keeps the process alive until it ends.
        /// </summary>
        public void Start()
        {
            this._downloadTempDirPath = GetCacheDownloadRootTempDirPath();

            this._downloadThread = new Thread(this.DoDownloadWork);
            this._downloadThread.Start();
        }

        /// <summary>
        /// Aborts only the transfer currently in flight, if there is one, and does not change
        /// CurrentState. If the downloader or copier then raises its cancelled event, the handlers
        /// below delete the temp file, abort the worker thread and raise DownloadCancelled.
        /// </summary>
        public void Stop()
        {
            // The worker clears both fields after each Execute or ExecuteFileCopy call, so a null
            // here means no transfer of that kind is running.
            if (null != this._currentDownloader)
            {
                this._currentDownloader.Abort();
            }

            if (null != this._currentFileCopier)
            {
                this._currentFileCopier.Abort();
            }
        }

        /// <summary>
        /// Static, so it can be called without a job instance. It removes the whole temp tree, and
        /// any failure is written to the console only.
        /// </summary>
        public static void DeleteTempCacheDownloadDirectory()
        {
            string commonAppDataFolderPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
            string tempFolderPath = Path.Combine(commonAppDataFolderPath, VideoDownloadJob.TEMP_DOWNLOAD_DIR_PATH);

            try
            {
                if (Directory.Exists(tempFolderPath))
                {
                    // Recursive delete. If a file is locked the call throws and the catch below
                    // swallows the error, so the directory may be left partly removed.
                    Directory.Delete(tempFolderPath, true);
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.ToString());
            }
        }

        /// <summary>
        /// Runs on the job thread and reports failures through DownloadAborted instead of throwing.
        /// Each failure carries a user message and an exception that names the title and tracking
        /// code. The steps must run in this order: metadata, then the common resolution, then the
        /// local cache scan, then GetDownloadRequiredChapters. That last step also flags obsolete
        /// cache files, which are deleted only after a Completed run. The finally block removes
        /// each recorded temp file that is not locked, whatever the outcome.
        /// </summary>
        private void DoDownloadWork()
        {
            //The temp files will be stored in this repository
            List<string> tempDownloadedFilePathRepository = new List<string>();

            try
            {
                //Update state
                this._currentState = JobState.Starting;
                // The view model is written from this worker thread here and throughout the run.
                // The node data read next is cast with as, so a value that is not a LibraryVideo
                // becomes null and the first TrackingCode access throws into the outer catch.
                this._videoNodeVM.Message = "Starting to download...";

                //Get video instance from the DB
                LibraryVideo currentVideo = this._videoNodeVM.LibraryTreeNodeBaseData as LibraryVideo;

                // The proxy is read once per run and reused for the metadata call and every
                // chapter download. A failed lookup leaves it null.
                this._currentProxy = GetCurrentProxySettings();

                //Get the video metadata from ElvaRia Online
                ElvaRia.Library.Api.Client.Video onlineVideo = GetOnlineVideo(currentVideo.TrackingCode);

                // A null result, a null chapter list or zero chapters all fall through to the
                // final else branch, which reports a network or service problem.
                if (null != onlineVideo && onlineVideo.Chapters != null && onlineVideo.Chapters.Count() > 0)
                {
                    //Determine the highest resolution of all the chapters
                    DataLocations highestOnlineResolution = GetHighestOnlineResolution(onlineVideo);

                    // Unknown means no single resolution has a URL in every chapter, so there is
                    // no one file name suffix or link column to download. The job stops before
                    // touching the cache.
                    if (highestOnlineResolution == DataLocations.Unknown)
                    {
                        //Video Resolutions are incosinstent ragnig between chapters
                        string message = "Unable to Determine Video Resolution - Please run COSA to correct this.";
                        string errorMsg = String.Format("No common resolution is applied for all chapters (Video Title: {0}; Tracking Code: {1})", onlineVideo.Title, currentVideo.TrackingCode);
                        Exception error = new Exception(errorMsg);

                        //The exception will stop the download task
                        OnJobAborted(new JobAbortedEventArgs
                        {
                            Message = message,
                            Exception = error
                        });

                        return;
                    }

                    // Only video titles log the chosen resolution; audio titles skip this entry.
                    if (currentVideo.IsVideoObject)
                    {
                        Logger.Log(null, String.Format(@"The video's highest Online resolution is {0} (Video Title: {1}; Tracking Code: {2})", highestOnlineResolution, onlineVideo.Title, currentVideo.TrackingCode), "{C43F2145-8271-4472-AE31-36BC89FD792E}");
                    }

                    //Find out the local cache files
                    IEnumerable<LocalCacheVideo> cacheVideos = GetLocalCacheFiles(onlineVideo);

                    // GetLocalCacheFiles returns null only when its scan threw. An empty
                    // collection is a valid result meaning nothing is cached yet.
                    if (null == cacheVideos)
                    {
                        string message = "Local Cache repository is inaccessible";
                        string errorMsg = String.Format(@"Unable to access the local cache contents (Content Title: {0}; Tracking Code: {1})", onlineVideo.Title, currentVideo.TrackingCode);
                        Exception error = new Exception(errorMsg);

                        OnJobAborted(new JobAbortedEventArgs
                        {
                            Message = message,
                            Exception = error
                        });

                        return;
                    }

                    //Debugging purposes - Log the online chapter versus the local cache chapter
                    if (currentVideo.IsVideoObject)
                    {
                        // cacheVideos counts files, not distinct chapters, so a chapter cached at
                        // two resolutions counts twice in this log line.
                        Logger.Log(null, String.Format(@"The video contains {0} chapters in ElvaRia Online and {1} chapters in Local Cache repository (Video Title: {2}; Tracking Code: {3})", onlineVideo.Chapters.Count(), cacheVideos.Count(), onlineVideo.Title, currentVideo.TrackingCode), "{D1C72BA6-3A7C-4F6D-A634-243907D21377}");
                    }
                    else
                    {
                        Logger.Log(null, String.Format(@"The audio contains {0} chapters in ElvaRia Online and {1} chapters in Local Cache repository (Audio Title: {2}; Tracking Code: {3})", onlineVideo.Chapters.Count(), cacheVideos.Count(), onlineVideo.Title, currentVideo.TrackingCode), "{BA57DA07-2707-4618-ADCF-ECC7B65822F8}");
                    }

                    //Find out the chapters that require downloading for local cache 
                    IEnumerable<LibraryChapter> downloadRequiredChapters = GetDownloadRequiredChapters(cacheVideos, highestOnlineResolution);

                    // Null again means the comparison threw. An empty result means every chapter
                    // already has a file at or above the target resolution.
                    if (null == downloadRequiredChapters)
                    {
                        string message = "Unable to determine chapters requiring cache download";
                        string errorMsg = String.Format(@"Unable to determine the chapters that require online downloading for local cache (Content Title: {0}; Tracking Code: {1})", onlineVideo.Title, currentVideo.TrackingCode);
                        Exception error = new Exception(errorMsg);

                        OnJobAborted(new JobAbortedEventArgs
                        {
                            Message = message,
                            Exception = error
                        });

                        return;
                    }

                    // Fixes the denominator of the (n/total) progress text used by both progress
                    // handlers.
                    this._totalChapters = downloadRequiredChapters.Count();

                    if (currentVideo.IsVideoObject)
                    {
                        Logger.Log(null, String.Format(@"The video has {0} chapters requiring local cache download (Video Title: {1}; Tracking Code: {2})", downloadRequiredChapters.Count(), onlineVideo.Title, currentVideo.TrackingCode), "{EFFFBA94-A6CF-49B5-B2B1-D99EFA84B90C}");
                    }
                    else
                    {
                        Logger.Log(null, String.Format(@"The audio has {0} chapters requiring local cache download (Audio Title: {1}; Tracking Code: {2})", downloadRequiredChapters.Count(), onlineVideo.Title, currentVideo.TrackingCode), "{917DD16E-93CF-4589-84DC-B39A905A260E}");
                    }

                    //Update the state
                    this._currentState = JobState.InProgress;

                    //Indicates if the download is required
                    JobCompletedEventArgs jobCompletedEventArgs = new JobCompletedEventArgs
                    {
                        IsDownloadRequired = false
                    };

                    // With nothing to download, the job goes straight to Completed with
                    // IsDownloadRequired left false, but obsolete cache files are still deleted
                    // below.
                    if (downloadRequiredChapters.Count() > 0)
                    {
                        //Display the progress bar
                        this._videoNodeVM.ProgressVisibility = Visibility.Visible;

                        // Enumerating the ConcurrentBag does not follow the chapter order, so
                        // chapters may download in any order.
                        foreach (LibraryChapter chapter in downloadRequiredChapters)
                        {
                            try
                            {
                                //Count the downloaded chapters
                                this._currentProcessingChapter++;

                                // The counter is bumped before this check, so it holds the 1-based
                                // index of the chapter being worked on, for example 2 on the
                                // second pass. Cancelling is set from outside through
                                // CurrentState. Breaking here leaves the state as Cancelling,
                                // which leads to DownloadCancelled after the loop.
                                if (this.CurrentState == JobState.Cancelling)
                                {
                                    break;
                                }

                                //Get appropriate download link
                                string downloadLink = GetDownloadLink(chapter.ChapterChecksum, onlineVideo, highestOnlineResolution);

                                // An empty link means no online chapter matched this checksum.
                                // That aborts the whole job rather than skipping the chapter.
                                if (!string.IsNullOrEmpty(downloadLink))
                                {
                                    // Checksum abc at HighRes gives
                                    // CV_abc_MP4_1080.cache.download. Because the same chapter and
                                    // resolution always produce the same name, IsFileInUse can
                                    // detect another job writing that file.
                                    string fileName = string.Format("CV_{0}_MP4_{1}{2}", chapter.ChapterChecksum, ConvertToResolutionValue(highestOnlineResolution), VideoDownloadJob.TEMP_DOWNLOAD_EXTENSION);
                                    string tempDownloadedFilePath = Path.Combine(this._downloadTempDirPath, fileName);

                                    // Drops references left from the previous chapter so Stop does
                                    // not act on a transfer from an earlier chapter.
                                    if (null != _currentDownloader)
                                    {
                                        this._currentDownloader = null; 
                                    }

                                    if (null != this._currentFileCopier)
                                    {
                                        this._currentFileCopier = null;
                                    }

                                    //This scenario could happen when this chapter is being downloaded in a separate content title
                                    //Simply ignore the chapter file so as the upload workflow can continue
                                    if (IsFileInUse(tempDownloadedFilePath))
                                    {
                                        // Logged so the skipped chapter can be traced; no event is
                                        // raised for it.
                                        Logger.Log(null, String.Format(@"The local cache download for chapter - {0} is skipped as the same chapter file might be downloading in another content title (Content Title: {1}; Tracking Code: {2})", chapter.ChapterChecksum, onlineVideo.Title, currentVideo.TrackingCode), "{417F945E-C2F2-465A-9552-91B2AFE7B4F0}");

                                        // Continues without adding the path to the cleanup list,
                                        // so the finally block does not delete a file another job
                                        // is writing. The job can still end Completed with
                                        // IsDownloadRequired set.
                                        continue;
                                    }

                                    //A list of files will be cleaned up at the end of iteration
                                    if (null != tempDownloadedFilePathRepository)
                                    {
                                        // Recorded before the download starts, so even a partly
                                        // written file is removed in the finally block.
                                        tempDownloadedFilePathRepository.Add(tempDownloadedFilePath);
                                    }

                                    //Initialize the video downloader
                                    this._currentDownloader = new VideoDownloader(downloadLink, tempDownloadedFilePath);
                                    this._currentDownloader.Proxy = _currentProxy;
                                    this._currentDownloader.ConnectionTimeout = 300;

                                    // The handlers are attached before Execute because
                                    // DownloadFinished is where the copy into the cache and the
                                    // encryption happen. Without them the temp file would only be
                                    // deleted by the finally block.
                                    this._currentDownloader.ProgressChanged += VideoDownloader_DownloadProgressChanged;
                                    this._currentDownloader.DownloadFinished += VideoDownloader_DownloadFinished;
                                    this._currentDownloader.DownloadExceptionThrown += VideoDownloader_DownloadExceptionThrown;
                                    this._currentDownloader.DownloadCancelled += VideoDownloader_DownloadCancelled;

                                    // A second cancellation check covers the time spent setting up
                                    // the downloader. The path is already in the cleanup list,
                                    // although nothing has been written yet.
                                    if (this.CurrentState == JobState.Cancelling)
                                    {
                                        break;
                                    }

                                    //Start downloading
                                    this._currentDownloader.Execute();
                                    // Once Execute returns the reference is cleared, so Stop has
                                    // nothing to abort between chapters.
                                    this._currentDownloader = null;

                                    // Aborted here is set by
                                    // VideoDownloader_DownloadExceptionThrown or
                                    // FileCopierAsync_FileCopyErrorOccurred, which have already
                                    // raised DownloadAborted, so the loop just stops.
                                    if (_currentState == JobState.Aborted)
                                    {
                                        break;
                                    }
                                }
                                else
                                {
                                    //No download is applicable for the current chapter
                                    this._currentState = JobState.Aborted;

                                    string message = "No download link is available";
                                    // The message is passed as argument 3 so it leads the text,
                                    // followed by the checksum, title and tracking code.
                                    string errorMsg = String.Format(@"{3} possibly due to the mismatched chapter checksum between ElvaRia Online and Local ElvaRia Publisher (Local CVDB Chapter Checksum: {0}; Content Title: {1}; Tracking Code: {2})", chapter.ChapterChecksum, onlineVideo.Title, currentVideo.TrackingCode, message);
                                    Exception error = new Exception(errorMsg);

                                    //The exception will stop the download task
                                    OnJobAborted(new JobAbortedEventArgs
                                    {
                                        Message = message,
                                        Exception = error
                                    });
                                    break;
                                }
                            }
                            catch (ThreadAbortException abortException)
                            {
                                //Ignore the dispatcher error when the task is cancelled
                                if (this._currentState != JobState.Cancelling && this._currentState != JobState.Cancelled)
                                {
                                    // The runtime re-raises ThreadAbortException at the end of
                                    // this catch, so control still leaves the loop and reaches the
                                    // outer handler and the finally cleanup. When the abort comes
                                    // from a cancellation, the state check keeps it from being
                                    // reported as a failure.
                                    OnJobAborted(new JobAbortedEventArgs
                                    {
                                        Exception = abortException
                                    });
                                }
                            }

                            catch (Exception ex)
                            {
                                // Any other failure inside a chapter ends the whole job, not just
                                // this chapter.
                                this._currentState = JobState.Aborted;
                               
                                OnJobAborted(new JobAbortedEventArgs
                                {
                                    Exception = ex
                                });

                                break;
                            }
                        }

                        // Still InProgress means the loop did not break for an abort or a cancel,
                        // even if every chapter was skipped as in use. IsDownloadRequired then
                        // reports that the chapter list was not empty.
                        if (this._currentState == JobState.InProgress)
                        {
                            jobCompletedEventArgs.IsDownloadRequired = true;
                            this._currentState = JobState.Completed;
                        }
                    }
                    else
                    {
                        this._currentState = JobState.Completed;
                    }

                    // Obsolete files are removed only after a Completed run, so a failed or
                    // cancelled job keeps the lower-resolution cache files it would have replaced.
                    if (this._currentState == JobState.Completed)
                    {
                        //Job is completed - Clean up the optolescent files
                        IEnumerable<LocalCacheVideo> cleanUpRequiredCacheVideos = cacheVideos.Where(lcf => lcf.CanDelete).Select(lcf => lcf);

                        // CanDelete was set by GetDownloadRequiredChapters for files below the
                        // target resolution. Each failed delete is logged and does not stop the
                        // other deletes or the completed event.
                        foreach (LocalCacheVideo cv in cleanUpRequiredCacheVideos)
                        {
                            try
                            {
                                File.Delete(cv.ChapterCacheFilePath);
                            }
                            catch (Exception fex)
                            {
                                Logger.Log(fex, null, "{4E0183AE-5A80-445A-8C71-80F0424A8D60}");
                            }
                        }

                        OnDownloadCompleted(jobCompletedEventArgs);
                    }   
                    else if(this._currentState == JobState.Cancelling)
                    {
                        // Reached only when the loop broke on Cancelling. An Aborted state raises
                        // nothing more here, because DownloadAborted was already raised.
                        OnDownloadCancelled(EventArgs.Empty);
                    }
                }
                else
                {
                    // Covers a null metadata result, including failures that GetOnlineVideo caught
                    // and logged, and also metadata with no chapters.
                    string message = "Unable to retrieve content details from ElvaRia Online";
                    string errorMsg = String.Format("Unable to retrieve content details from ElvaRia Online due to possible network or service outage. Please make sure the proxy settings is valid if any (Tracking Code: {0}).", currentVideo.TrackingCode);
                    Exception error = new Exception(errorMsg);

                    OnJobAborted(new JobAbortedEventArgs
                    {
                        Message = message,
                        Exception = error
                    });
                }
            }
            catch (ThreadAbortException abortException)
            {
                //Ignore the thread error when the task is cancelled
                if (this._currentState != JobState.Cancelling && this._currentState != JobState.Cancelled)
                {
                    OnJobAborted(new JobAbortedEventArgs
                    {
                        Exception = abortException
                    });
                }
            }
            catch (Exception exception)
            {
                OnJobAborted(new JobAbortedEventArgs
                {
                    Exception = exception
                });
            }
            finally
            {
                // The list is created before the try, so it is never null here. Cleanup runs after
                // success, abort and cancel alike.
                if (null != tempDownloadedFilePathRepository)
                {
                    //Clean up the temporary downloaded files
                    foreach(string tempDownloadedFilePath in tempDownloadedFilePathRepository)
                    {
                        try
                        {
                            if (File.Exists(tempDownloadedFilePath))
                            {
                                // A file that IsFileInUse reports as locked is left in place;
                                // DeleteTempCacheDownloadDirectory can remove the folder later.
                                if (!IsFileInUse(tempDownloadedFilePath))
                                {
                                    File.Delete(tempDownloadedFilePath);
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            Logger.Log(ex, null, "{0E380F28-A907-4522-BFF7-B0009EDE75FE}");
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Gets the online video object which contains all the online chapter details
        /// </summary>
        /// <param name="trackingCode">The tracking code is requried to retrieve the video metadata</param>
        /// <returns>The onlien video intance</returns>
        private ElvaRia.Library.Api.Client.Video GetOnlineVideo(string trackingCode)
        {
            ElvaRia.Library.Api.Client.Video onlineVideo = null;

            try
            {
                // GetService<T> resolves through this job's container, which falls back to the
                // parent provider given to the constructor. A missing client is logged, not
                // thrown.
                IWebplayerApiClient webplayerApiService = this.GetService<IWebplayerApiClient>();

                // Assigning WebRequest.DefaultWebProxy below changes the default for the whole
                // process, not just this job, and uses whatever GetCurrentProxySettings produced
                // for this run.
                if (!string.IsNullOrEmpty(trackingCode) && null != webplayerApiService)
                {
                    //Sets the system wide proxy so that all calling components will honor the system proxy settings
                    System.Net.WebRequest.DefaultWebProxy = this._currentProxy;

                    // Any exception from the client is caught and logged, so the caller sees null
                    // and reports a service or network problem.
                    onlineVideo = webplayerApiService.GetVideoMetadataByTrackingCode(trackingCode);
                }
                else
                {
                    string message = null;

                    if (string.IsNullOrEmpty(trackingCode))
                    {
                        message = "Invalid tracking code.";
                    }
                    else
                    { 
                        message = "Uable to get Webplayer API service.";
                    }

                    Logger.Log(null, message, "{50FA4E4B-BB62-4F02-80A6-1D66039B8F4D}");
                }
            }
            catch (Exception ex)
            {
                Logger.Log(ex, null, "{71C288C4-4845-4A98-BD05-580F30A92BDD}");
            }
            return onlineVideo;
        }

        /// <summary>
        /// Gets the current proxy settings
        /// </summary>
        /// <returns>The proxy instance</returns>
        private IWebProxy GetCurrentProxySettings()
        {
            IWebProxy proxy = null;

            try
            {
                // CvNetEx is disposed right after the proxy is read, while the returned IWebProxy
                // is kept by the job.
                using (FenviNor.CvNetEx netEx = new CvNetEx())
                {
                    proxy = netEx.GetCurrentProxy();
                }
            }
            catch (Exception ex)
            {
                Logger.Log(ex, null, "{38BC9A5C-2019-421F-86B4-E4F63B63A9E6}");
            }

            // Null when the lookup threw. That null is then passed on to each downloader and to
            // the default web proxy.
            return proxy;
        }

        /// <summary>
        /// Gets the highest chapter resolution from all chapters
        /// </summary>
        /// <param name="onlineVideo">The online Video instance</param>
        /// <returns>The highest resolution available for all chapters</returns>
        private DataLocations GetHighestOnlineResolution(ElvaRia.Library.Api.Client.Video onlineVideo)
        {
            // Stays Unknown when no level is shared by every chapter, or when counting throws.
            DataLocations highestResolution = DataLocations.Unknown;

            try
            {
                // Checks run from 1080p down and stop at the first level every chapter has, with
                // the flag set and a non-empty URL. For example, 3 chapters with 2 offering 1080p
                // and all 3 offering 720p give MediumResHigh. With zero chapters every count
                // equals zero and HighRes would result; the caller only calls this when there is
                // at least one chapter.
                int totalChapterCount = onlineVideo.Chapters.Count();

                //Check 1080p            
                int count1080p = onlineVideo.Chapters.Where(c =>  c.Has1080p && !string.IsNullOrEmpty(c.Url1080p)).Count();

                if (count1080p == totalChapterCount)
                {
                    highestResolution = DataLocations.HighRes;
                }
                else
                {
                    //Check 720p
                    int count720p = onlineVideo.Chapters.Where(c => c.Has720p && !string.IsNullOrEmpty(c.Url720p)).Count();

                    if (count720p == totalChapterCount)
                    {
                        highestResolution = DataLocations.MediumResHigh;
                    }
                    else
                    {
                        //Check 480p
                        int count480p = onlineVideo.Chapters.Where(c => c.Has480p && !string.IsNullOrEmpty(c.Url480p)).Count();

                        if (count480p == totalChapterCount)
                        {
                            highestResolution = DataLocations.MediumRes;
                        }
                        else
                        {
                            //Check 360p
                            int count360p = onlineVideo.Chapters.Where(c => c.Has360p && !string.IsNullOrEmpty(c.Url360p)).Count();

                            if (count360p == totalChapterCount)
                            {
                                highestResolution = DataLocations.MediumResLow;
                            }
                            else
                            {
                                //Check 240p
                                int count240p = onlineVideo.Chapters.Where(c => c.Has240p && !string.IsNullOrEmpty(c.Url240p)).Count();

                                if (count240p == totalChapterCount)
                                {
                                    highestResolution = DataLocations.LowRes;
                                }
                            }
                        }
                    }
                }
            }
            catch(Exception ex)
            {
                Logger.Log(ex, null, "{5E3354E0-9302-4D0C-87E3-EFE53D2DE953}");
            }

            return highestResolution;
        }

        /// <summary>
        /// Determines the local file resolution
        /// </summary>
        /// <param name="onlineVideo">The online video instance</param>
        /// <returns>The local cache files of all online chapters with their resolutions</returns>
        private IEnumerable<LocalCacheVideo> GetLocalCacheFiles(ElvaRia.Library.Api.Client.Video onlineVideo)
        {
            // A ConcurrentBag, because the parallel loop adds from several threads at once; its
            // order is arbitrary.
            ConcurrentBag<LocalCacheVideo> cacheVideos = null;

            try
            {
                cacheVideos = new ConcurrentBag<LocalCacheVideo>();

                // Parallel.ForEach wraps a failure in any chapter in an AggregateException, and
                // the catch turns that into null for the whole scan.
                Parallel.ForEach(onlineVideo.Chapters, c =>
                {
                    //Get a list of all cached files
                    IEnumerable<string> localCachedFilePaths = CacheFileUtility.EnumerateLocalCacheVideoFiles(this.LocalCacheDataRootPath, c.CheckSum); 

                    // A chapter can have several cached files, and each becomes its own entry
                    // keyed by the online checksum. Chapters with nothing cached add no entry.
                    if (null != localCachedFilePaths && localCachedFilePaths.Count() > 0)
                    {
                        string resolution = null;

                        LocalCacheVideo cacheVideo = null;

                        foreach (string localVideoFile in localCachedFilePaths)
                        {
                            // A resolution string other than 240, 360, 480, 720 or 1080 becomes
                            // Unknown through ConvertToDataLocation.
                            resolution = CacheFileUtility.ParseLocalCacheFileResolution(localVideoFile);

                            // CanDelete starts false; only GetDownloadRequiredChapters marks
                            // entries as obsolete.
                            cacheVideo = new LocalCacheVideo
                            {
                                ChapterChecksum = c.CheckSum,
                                ChapterCacheFilePath = localVideoFile,
                                ChapterResolution = this.ConvertToDataLocation(resolution),
                                CanDelete = false
                            };

                            cacheVideos.Add(cacheVideo);
                        }
                    }
                });
            }
            catch (Exception ex)
            {
                // Null, rather than an empty bag, tells the caller the scan failed. Entries added
                // before the failure are discarded.
                cacheVideos = null;
                Logger.Log(ex, null, "{036A03FB-1ABB-47C0-A0C9-E208358DC00B}");
            }

            return cacheVideos;
        }

        /// <summary>
        /// Converts the given resolution to its corresponding DataLocation enumeration value
        /// </summary>
        /// <param name="resolution">Either the values are: 240, 360, 480, 720, 1080</param>
        /// <returns>The possible values are defined by the DataLocations enumeration</returns>
        private DataLocations ConvertToDataLocation(string resolution)
        {
            // Inverse of ConvertToResolutionValue. The string must match exactly, so a value such
            // as 1080p or a padded number maps to Unknown.
            DataLocations dataLocations = DataLocations.Unknown;

            switch (resolution)
            {
                case "240":
                    dataLocations = DataLocations.LowRes;
                    break;
                case "360":
                    dataLocations = DataLocations.MediumResLow;
                    break;
                case "480":
                    dataLocations = DataLocations.MediumRes;
                    break;
                case "720":
                    dataLocations = DataLocations.MediumResHigh;
                    break;
                case "1080":
                    dataLocations = DataLocations.HighRes;
                    break;
                default:
                    Logger.Log(null, String.Format ("The given resolution cannot be recognized: {0}", resolution), "{A54ED29D-0767-4269-AA09-C0797504C4BA}");
                    break;
            }
          
            return dataLocations;
        }

        /// <summary>
        /// Maps a DataLocations value to the number used in cache file names, for example MediumRes
        /// to 480. Unknown or any other value gives an empty string and a log entry.
        /// </summary>
        private string ConvertToResolutionValue(DataLocations location)
        {
            string resolution = "";

            switch (location)
            {
                case DataLocations.LowRes:
                    resolution = "240";
                    break;
                case DataLocations.MediumResLow:
                    resolution = "360";
                    break;
                case DataLocations.MediumRes:
                    resolution = "480";
                    break;
                case DataLocations.MediumResHigh:
                    resolution = "720";
                    break;
                case DataLocations.HighRes:
                    resolution = "1080";
                    break;
                default:
                    Logger.Log(null, String.Format("The given data location cannot be recognized: {0}", location), "{F419F907-785F-44D2-98D8-200660878831}");
                    break;
            }

            return resolution;
        }

        /// <summary>
        /// Determines the chapters that require local cache from online downloading
        /// </summary>
        /// <param name="cacheVideos">The current local cached files</param>
        /// <param name="highestOnlineResolution">The highest online resolution</param>
        /// <returns>A list of chapters that contains chapters require local cache downloading</returns>
        private IEnumerable<LibraryChapter> GetDownloadRequiredChapters(IEnumerable<LocalCacheVideo> cacheVideos, DataLocations highestOnlineResolution)
        {
            // Iterates the chapters of the local library record, not the online list. Cache
            // entries and chapters are matched by checksum, ignoring case.
            ConcurrentBag<LibraryChapter> chapters = null;

            try
            {
                LibraryVideo currentVideo = this._videoNodeVM.LibraryTreeNodeBaseData as LibraryVideo;
                chapters = new ConcurrentBag<LibraryChapter>();

                //Note: The foreach statement is not thread safe if the source collection is modified, therefore we mustn't update the source collection.
                Parallel.ForEach(currentVideo.LibraryChapters, c =>
                {
                    // The first test catches a chapter with no cache file at all. The second
                    // catches a chapter whose files all compare below the target in the enum's
                    // underlying order. The else if means a chapter is added at most once.
                    if (!cacheVideos.Any(cv => string.Compare(cv.ChapterChecksum, c.ChapterChecksum, true) == 0))
                    {
                        chapters.Add(c);
                    }
                    else if (!cacheVideos.Any(cv => string.Compare(cv.ChapterChecksum, c.ChapterChecksum, true) == 0 && cv.ChapterResolution >= highestOnlineResolution))
                    {
                        chapters.Add(c);
                    }

                    //Determine the not required local cache for the scenario -
                    // 1. the same chapter checksum 
                    // 2. and the cached file is smaller than the online file.
                    IEnumerable<LocalCacheVideo> obsoleteCacheVideos = cacheVideos.Where(cv => string.Compare(cv.ChapterChecksum, c.ChapterChecksum, true) == 0).Select(cv => cv);

                    // Runs for every chapter, needed or not. Any cached file of this checksum that
                    // compares below the target is marked CanDelete, which changes the
                    // LocalCacheVideo objects that DoDownloadWork later filters for cleanup. A
                    // chapter with one file below the target and one at it gets only the lower
                    // file marked, and is not downloaded.
                    foreach (LocalCacheVideo cv in obsoleteCacheVideos)
                    {
                        if (cv.ChapterResolution < highestOnlineResolution)
                        {
                            cv.CanDelete = true;
                        }
                    }
                });
            }
            catch (Exception ex)
            {
                // Null signals the failure to the caller, as in GetLocalCacheFiles.
                chapters = null;
                Logger.Log(ex, null, "{3B37613C-6048-49B4-9037-058B984D6FC5}");
            }

            return chapters;
        }

        /// <summary>
        /// Gets the appropriate online download link from the given video instance
        /// </summary>
        /// <param name="onlineVideo">The online video instance</param>
        /// <param name="requiredResolution">The required resolution (E.g. 1080,720,480,360,240)</param>
        private string GetDownloadLink(string checksum, ElvaRia.Library.Api.Client.Video onlineVideo, DataLocations requiredResolution)    
        {
            // Stays null for an unrecognized resolution, for a checksum that no online chapter
            // has, or when an exception is thrown. The caller treats any of these as a job abort.
            string downloadLink = null;
   
            try
            {
                //Get download link
                switch (requiredResolution)
                {
                    case DataLocations.LowRes:
                        // Each case takes the first online chapter whose checksum matches,
                        // ignoring case, and returns its URL for that level. FirstOrDefault gives
                        // null when nothing matches, while a match has a non-empty URL because
                        // GetHighestOnlineResolution required that of every chapter of the same
                        // object.
                        downloadLink = onlineVideo.Chapters.Where(c => string.Compare(c.CheckSum, checksum, true) == 0).Select(c => c.Url240p).FirstOrDefault();
                        break;
                    case DataLocations.MediumResLow:
                        downloadLink = onlineVideo.Chapters.Where(c => string.Compare(c.CheckSum, checksum, true) == 0).Select(c => c.Url360p).FirstOrDefault();
                        break;
                    case DataLocations.MediumRes:
                        downloadLink = onlineVideo.Chapters.Where(c => string.Compare(c.CheckSum, checksum, true) == 0).Select(c => c.Url480p).FirstOrDefault();
                        break;
                    case DataLocations.MediumResHigh:
                        downloadLink = onlineVideo.Chapters.Where(c => string.Compare(c.CheckSum, checksum, true) == 0).Select(c => c.Url720p).FirstOrDefault();
                        break;
                    case DataLocations.HighRes:
                        downloadLink = onlineVideo.Chapters.Where(c => string.Compare(c.CheckSum, checksum, true) == 0).Select(c => c.Url1080p).FirstOrDefault();
                        break;
                    default:
                        Logger.Log(null, string.Format("Unrecognized resolution: {0}", requiredResolution), "{7838C5FD-E41D-41A8-9349-F10B6513FB8C}");
                        break;
                }
            }
            catch(Exception ex)
            {
                Logger.Log(ex, null, "{A227D82E-83B9-4D30-B10B-7EA32CE48418}");
            }

            return downloadLink;
        }

        /// <summary>
        /// Creating the folder here lets each temp download write into it without its own checks. A
        /// failure here propagates to the caller of Start.
        /// </summary>
        private string GetCacheDownloadRootTempDirPath()
        {
            string commonAppDataFolderPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
            string tempFolderPath = Path.Combine(commonAppDataFolderPath, VideoDownloadJob.TEMP_DOWNLOAD_DIR_PATH);

            if (!Directory.Exists(tempFolderPath))
            {
                Directory.CreateDirectory(tempFolderPath);
            }

            return tempFolderPath;
        }

        /// <summary>
        /// Gets the full path of the directory for all cached video files
        /// </summary>
        private string GetLocalCacheDirPath()
        {
            // The cache folder is derived from LocalCacheDataRootPath by FilePathFinder and
            // created on demand, because DownloadFinished copies into it.
            string localCachePath = FilePathFinder.GetCachedFileDirPath(this.LocalCacheDataRootPath);

            if (!Directory.Exists(localCachePath))
            {
                Directory.CreateDirectory(localCachePath);
            }

            return localCachePath;
        }

        /// <summary>
        /// Opens the file with FileMode.Open, which by FileStream defaults asks for read-write
        /// access and lets others only read. An IOException, such as a sharing violation, reports
        /// the file as in use. A missing file or an empty path returns false, and other exception
        /// types such as UnauthorizedAccessException are not caught.
        /// </summary>
        private bool IsFileInUse(string filePath)
        {
            try
            {
                if (!string.IsNullOrEmpty(filePath) && File.Exists(filePath))
                {
                    using (FileStream fileStream = new FileStream(filePath, FileMode.Open))
                    {
                    }
                }
                return false;
            }
            catch (IOException)
            {
                //file is in use
                return true;
            }
        }

        #endregion

        #region Event Hanlders

        ///<summary>
        /// Updates the progress for the downloading file in percentage
        ///</summary>
        private void VideoDownloader_DownloadProgressChanged(object sender, DownloadProgressChangedEventArgs e)
        {
            // Writes the view model from whatever thread the downloader raises the event on. The
            // text reads, for example, Downloading (2/5) 40% for the second of five chapters at 40
            // percent.
            this._videoNodeVM.Progress = e.ProgressPercentage;
            this._videoNodeVM.Message = String.Format(@"Downloading ({1}/{2}) {0}%", e.ProgressPercentage, this._currentProcessingChapter, this._totalChapters);
        }

        private void VideoDownloader_DownloadFinished(object sender, EventArgs e)
        {
            try
            {
                // The SavePath is the temp path built in DoDownloadWork.
                VideoDownloader downloader = (VideoDownloader)sender;

                string sourceFilePath = downloader.SavePath;
                // GetFileNameWithoutExtension removes only the trailing .download, so the cache
                // file keeps the CV_, checksum, MP4 and resolution parts and the .cache ending.
                string destinationFilePath = Path.Combine(this.GetLocalCacheDirPath(), Path.GetFileNameWithoutExtension(sourceFilePath));

                //If the file already existed, make sure to ignore the copying work
                if (File.Exists(destinationFilePath))
                {
                    // An existing cache file is left untouched and not re-encrypted. The temp copy
                    // stays until the finally block in DoDownloadWork deletes it.
                    Logger.Log(null, string.Format(@"The file has already existed in the local cache repository: {0}", destinationFilePath), "{CC9F3BA7-C42A-45DF-A4D7-A814534ABEA3}");
                    return;
                }

                // The copier is held in the field while it runs so Stop can abort it. Its finished
                // handler encrypts the destination and deletes the temp source.
                this._currentFileCopier = new FileCopierAsync(sourceFilePath, destinationFilePath);
                this._currentFileCopier.ProgressChanged += FileCopierAsync_CopyProgressChanged;
                this._currentFileCopier.FileCopyErrorOccurred += FileCopierAsync_FileCopyErrorOccurred;
                this._currentFileCopier.FileCopyFinished += FileCopierAsync_FileCopyFinished;
                this._currentFileCopier.FileCopyCancelled += FileCopierAsync_FileCopyCancelled;
                this._currentFileCopier.ExecuteFileCopy();
                this._currentFileCopier = null;
            }
            catch(Exception ex)
            {
                // Failures in this handler are only logged. They neither set Aborted nor raise
                // DownloadAborted, so the job can still complete.
                Logger.Log(ex, null, "{10492456-E928-4ADE-8CB2-7F825CF3B037}");
            }
        }

        private void VideoDownloader_DownloadExceptionThrown(object sender, AsyncCompletedEventArgs e)
        {
            // Setting Aborted is what makes the loop in DoDownloadWork break after Execute
            // returns. Clearing the field keeps Stop from aborting the failed downloader.
            this._currentState = JobState.Aborted;
            this._currentDownloader = null;

            OnJobAborted(new JobAbortedEventArgs
                            {
                                Message = "Download error",
                                Exception = e.Error
                            });
        }

        /// <summary>
        /// Clean file object after download has been cancelled
        /// </summary>
        private void VideoDownloader_DownloadCancelled(object sender, EventArgs e)
        {
            try
            {
                // Removes the partial temp file. The finally block ends the job as cancelled even
                // when the delete fails.
                VideoDownloader downloader = (VideoDownloader)sender;


                //Check if the temp file has been downloaded
                string tempDownloadedFilePath = downloader.SavePath;

                if (File.Exists(tempDownloadedFilePath))
                {
                    File.Delete(tempDownloadedFilePath);
                }
            }
            catch (Exception ex)
            {
                Logger.Log(ex, null, "{E1D85DC7-0A01-4163-855D-D7170B292A34}");
            }
            finally
            {
                //Clean up is done, so we must explicitly stop the downloader thread, otherwise the Threadpool may hang the subsequent download task in the queue for starting
                if (null != this._downloadThread)
                {
                    // Thread.Abort raises ThreadAbortException in the worker, whose catch blocks
                    // check for Cancelling or Cancelled before reporting anything. Clearing the
                    // field makes a later cancellation handler skip the abort.
                    this._downloadThread.Abort();
                    this._downloadThread = null;
                }

                // Set after the cleanup attempt, just before subscribers hear about the cancel.
                this._currentState = JobState.Cancelled;

                OnDownloadCancelled(EventArgs.Empty);
            }
        }

        private void FileCopierAsync_CopyProgressChanged(object sender, FileCopyProgressChangedEventArgs e)
        {
            // Uses the same counters as the download text, for example Copying (2/5) 75%.
            this._videoNodeVM.Progress = e.ProgressPercentage;
            this._videoNodeVM.Message = String.Format(@"Copying ({1}/{2}) {0}%", e.ProgressPercentage, this._currentProcessingChapter, this._totalChapters);

        }

        private void FileCopierAsync_FileCopyErrorOccurred(object sender, FileCopyErrorArgs e)
        {
            // Marks the job Aborted, so DoDownloadWork stops after the current chapter and skips
            // the completed event and the obsolete-file cleanup.
            this._currentState = JobState.Aborted;

            OnJobAborted(new JobAbortedEventArgs
            {
                Message = "File copy error",
                Exception = e.Error
            });
        }

        private void FileCopierAsync_FileCopyFinished(object sender, EventArgs e)
        {
            // Encryption is done in place on the cache file after the copy. The temp source is
            // deleted in finally whether or not encryption succeeded.
            FileCopierAsync fileCopier = (FileCopierAsync)sender;

            try
            {
                string destinationFilePath = fileCopier.DestinationFilePath;

                if(File.Exists(destinationFilePath))
                {
                    using(CvCrypto cvCrypto=new CvCrypto())
                    {
                        cvCrypto.EncryptFile(destinationFilePath);
                    }
                }
                else
                {
                    Logger.Log(null, String.Format (@"Unable to locate the file in local cache repository: {0}", destinationFilePath), "{263EA80A-A5E3-4495-8291-F373973E25C0}");
                }
            }
            catch (Exception ex)
            {
                Logger.Log(ex, null, "{3140CDD2-AE3B-44EC-B1F0-967C2007412C}");
            }
            finally
            {
                //Delete the copied file. E.g. *.cache.download
                try
                {
                    // A failed delete is only logged. The worker's finally block tries the same
                    // path again later.
                    File.Delete(fileCopier.SourceFilePath);
                }
                catch (Exception ex)
                {
                    Logger.Log(ex, "Failed to delete the downloaded file", "{C375940D-6A62-4269-AD8E-EED3558ADB10}");
                }
            }
        }
    
        private void FileCopierAsync_FileCopyCancelled(object sender, EventArgs e)
        {
            try
            {
                // Only the temp source is deleted here; a partly copied destination in the cache
                // folder is not touched.
                FileCopierAsync fileCopier = (FileCopierAsync)sender;

                //Check if a downloaded file is existed
                string sourceFilePath = fileCopier.SourceFilePath;

                if (File.Exists(sourceFilePath))
                {
                    //Only deletes the corrupted file from the local cache folder (Temp download folder)
                    File.Delete(sourceFilePath);
                }
            }
            catch (Exception ex)
            {
                Logger.Log(ex, null, "{F51EDB8B-47CC-43F7-BDB0-D45B7DD41EB8}");
            }
            finally
            {
                //Clean up is done, so we must explicitly stop the downloader thread, otherwise the Threadpool may hang the subsequent download task in the queue for starting
                if (null != this._downloadThread)
                {
                    // Ends the worker the same way as after a download cancel, leaving the job
                    // Cancelled.
                    this._downloadThread.Abort();
                    this._downloadThread = null;
                }

                this._currentState = JobState.Cancelled;

                OnDownloadCancelled(EventArgs.Empty);
            }
        }

        #endregion

        #region Properties

        public string BinaryDataRootPath { get; set; }
        /// <summary>
        /// Root passed to CacheFileUtility for the cache scan and to FilePathFinder for the cache
        /// folder; set it before Start.
        /// </summary>
        public string LocalCacheDataRootPath { get; set; }

        #endregion

        #region Data Members

        /// <summary>
        /// Hold the transfer in progress so Stop, called on another thread, can abort it; each is
        /// null between transfers.
        /// </summary>
        private VideoDownloader _currentDownloader;
        private FileCopierAsync _currentFileCopier;

        /// <summary>
        /// Set by Start; every temp file name is combined with it.
        /// </summary>
        private string _downloadTempDirPath;
 
        /// <summary>
        /// Taken by the CurrentState accessors. Code in this class that assigns _currentState
        /// directly does not take it.
        /// </summary>
        private readonly object _syncLocker;
        /// <summary>
        /// The worker thread created by Start; the cancellation handlers abort it and set the field
        /// to null.
        /// </summary>
        private Thread _downloadThread;

        /// <summary>
        /// Progress counters for the (n/total) text. The total is the number of chapters needing
        /// download, and the current index goes up once per pass of the chapter loop.
        /// </summary>
        private int _totalChapters;
        private int _currentProcessingChapter;

        #endregion

        #region IServiceProvider Members

        /// <summary>
        /// Built over the parent provider in the constructor. It is protected, so a derived class
        /// can add services to it.
        /// </summary>
        protected ServiceContainer services;
        /// <summary>
        /// Answers from the container, which asks the parent provider for types it does not hold.
        /// Returns null when neither has the service or the container is null.
        /// </summary>
        public object GetService(Type serviceType)
        {
            if (this.services != null)
            {
                return this.services.GetService(serviceType);
            }
            return null;
        }

        #endregion

        #region Events

        public event EventHandler DownloadStarted;

        protected virtual void OnDownloadStarted(EventArgs e)
        {
            // Copy to a temporary variable to be thread-safe.
            EventHandler handler = this.DownloadStarted;
            if (handler != null)
                handler(this, e);
        }

        /// <summary>
        /// Raised from the worker thread after a Completed run. IsDownloadRequired tells whether
        /// any chapter needed downloading.
        /// </summary>
        public event EventHandler<JobCompletedEventArgs> DownloadCompleted;

        protected virtual void OnDownloadCompleted(JobCompletedEventArgs e)
        {
            // Copy to a temporary variable to be thread-safe.
            EventHandler<JobCompletedEventArgs> handler = this.DownloadCompleted;
            if (handler != null)
                handler(this, e);
        }

        /// <summary>
        /// Raised by the worker after a Cancelling break, or by the cancellation handler of the
        /// downloader or the copier.
        /// </summary>
        public event EventHandler DownloadCancelled;

        protected virtual void OnDownloadCancelled(EventArgs e)
        {
            // Copy to a temporary variable to be thread-safe.
            EventHandler handler = this.DownloadCancelled;
            if (handler != null)
                handler(this, e);
        }

        /// <summary>
        /// Raised on each failure path. Message is left unset when the cause was an unexpected
        /// exception, so subscribers should read Exception as well.
        /// </summary>
        public event EventHandler<JobAbortedEventArgs> DownloadAborted;

        /// <summary>
        /// Named OnJobAborted, but it raises DownloadAborted.
        /// </summary>
        protected virtual void OnJobAborted(JobAbortedEventArgs e)
        {
            // Copy to a temporary variable to be thread-safe.
            EventHandler<JobAbortedEventArgs> handler = this.DownloadAborted;
            if (handler != null)
                handler(this, e);
        }

        #endregion

        #region Job Management Members

        /// <summary>
        /// Marked volatile so reads from other threads see the newest value without a lock; the
        /// setter writes only when the value changes.
        /// </summary>
        private volatile bool _jobEnded;
        public bool JobEnded
        {
            get
            {
                return this._jobEnded;
            }
            set
            {
                if (this._jobEnded != value)
                {
                    this._jobEnded = value;
                }
            }
        }

        /// <summary>
        /// Same volatile, write-on-change pattern as JobEnded.
        /// </summary>
        private volatile bool _jobStarted;
        public bool JobHasStarted
        {
            get
            {
                return this._jobStarted;
            }
            set
            {
                if (this._jobStarted != value)
                {
                    this._jobStarted = value;
                }
            }
        }

        private JobState _currentState;
        /// <summary>
        /// The worker polls this for Cancelling but never sets that value itself. A caller sets
        /// Cancelling here to make the loop stop before the next chapter, after which the worker
        /// raises DownloadCancelled.
        /// </summary>
        public JobState CurrentState
        {
            get
            {
                JobState currentState;

                lock (this._syncLocker)
                {
                    currentState = this._currentState;
                }

                return currentState;
            }
            set
            {
                lock (this._syncLocker)
                {
                    if (this._currentState != value)
                    {
                        this._currentState = value;
                    }
                }
            }
        }

        private LibraryVideoNodeViewModel _videoNodeVM;

        /// <summary>
        /// Supplies the library data the worker reads, and receives Message, Progress and
        /// ProgressVisibility updates from the worker thread and from the transfer callbacks.
        /// </summary>
        public LibraryVideoNodeViewModel VideoNodeVM
        {
            get
            {
                return _videoNodeVM;
            }
            set
            {
                if (this._videoNodeVM != value)
                {
                    this._videoNodeVM = value;
                }
            }
        }

        /// <summary>
        /// Set at the start of each run and shared by the metadata call and every VideoDownloader.
        /// </summary>
        private IWebProxy _currentProxy;

        #endregion
    }
}
