/*
 * Tracks how long each chapter of a running file search takes and turns that into a remaining-time
 * estimate on a TimeInfoViewModel. When the FileSearchProgress looked up at construction reports a
 * new LastResult, the file name is parsed into a chapter id. The previous chapter's timing is
 * closed and a new one opened. The byte size of chapters from that chapter's record onward, minus
 * chapters already finished, is multiplied by the average ticks per mebibyte. SearchState changes
 * into closing or removal states write a final value instead. GetViewModel must be called before
 * events have any effect, and every write to the view model goes through DispatchUtil.Dispatch.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel.Design;
using System.ComponentModel;
using ElvaRia.Upload.Components;
using ElvaRia.Upload.Accelerate.DataContracts;
using ElvaRia.Upload.Accelerate.Wpf.Models;
using ElvaRia.Upload.Accelerate.Wpf.ViewModels;

namespace ElvaRia.Upload.Accelerate.Wpf.ViewModelControllers
{
    /// <summary>
    /// Estimates the remaining scan time from the average ticks per mebibyte of chapters already
    /// finished and writes it to a TimeInfoViewModel.
    /// </summary>
    internal class TimeInfoViewModelController : IDisposable, IServiceProvider
    {
        private bool disposed = false;
        private ServiceContainer services = null;
        private object accessLock = null;
        private TimeInfoViewModel viewModel = null;
        /// <summary>
        /// Id of the chapter currently being timed; it stays zero until the first positive chapter
        /// id arrives, which is how UpdateChapterTimeSpent recognises the first chapter.
        /// </summary>
        private int lastChapterId;
        /// <summary>
        /// Ten seconds; a finished chapter must take longer than this to count toward the average.
        /// </summary>
        private TimeSpan minimumTimeSpent;
        /// <summary>
        /// Chapter id mapped to its start time and, once the next chapter begins, its end time; the
        /// dictionary also serves as the lock for these updates.
        /// </summary>
        private Dictionary<int, TimeSpanInfo> chapterTimeSpentList;
        #region IDisposable

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            // Guards against repeat calls so the container is disposed once, and any exception
            // from disposing it is swallowed.
            if (!this.disposed)
            {
                try { this.services.Dispose(); }
                catch { }
                this.disposed = true;
            }
        }

        #endregion

        #region IServiceProvider

        object IServiceProvider.GetService(Type serviceType)
        {
            return this.services != null ? this.services.GetService(serviceType) : null;
        }

        #endregion

        #region Constructor

        public TimeInfoViewModelController(IServiceProvider parentProvider)
        {
            // The container is created with parentProvider as its parent, so services not
            // registered here are looked up from the parent.
            this.services = new ServiceContainer(parentProvider);
            this.accessLock = new object();
            this.minimumTimeSpent = new TimeSpan(0, 0, 10);
            this.chapterTimeSpentList = new Dictionary<int, TimeSpanInfo>();

            FileSearchProgress searchProgress = this.GetService<FileSearchProgress>();
            if (searchProgress != null)
            {
                // The handler is attached only if a FileSearchProgress was found at construction;
                // otherwise this controller never updates its view model.
                searchProgress.PropertyChanged += new PropertyChangedEventHandler(searchProgress_PropertyChanged);
            }
        }

        ~TimeInfoViewModelController()
        {
            // The object went out of scope and finalized is called
            // Lets call dispose in to release unmanaged resources 
            // the managed resources will anyway be released when GC 
            // runs the next time.
            Dispose(false);
        }

        #endregion

        public LibraryViewModel GetViewModel()
        {
            // Double-checked locking, so concurrent first callers share one TimeInfoViewModel
            // instance.
            if (this.viewModel == null)
            {
                lock (this.accessLock)
                {
                    if (this.viewModel == null)
                    {
                        this.viewModel = new TimeInfoViewModel();
                    }
                }
            }
            return this.viewModel;
        }

        #region Search Progress

        private void searchProgress_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Events that arrive before GetViewModel has run are dropped entirely, including their
            // chapter timing.
            if (this.viewModel != null)
            {
                // Exceptions from either update are swallowed, so a failure never reaches the code
                // that raised the event.
                try
                {
                    FileSearchProgress searchProgress = (FileSearchProgress)sender;

                    if (e.PropertyName == "LastResult")
                    {
                        this.UpdateSearchProgressByLastResult(searchProgress);
                    }
                    else if (e.PropertyName == "SearchState")
                    {
                        this.UpdateSearchProgressBySearchState(searchProgress);
                    }
                }
                catch
                {
                }
            }
        }

        private void UpdateChapterTimeSpent(int chapterId)
        {
            lock (this.chapterTimeSpentList)
            {
                // For the first chapter, only a start time is recorded. TimeRemained is set to
                // TimeSpan.MinValue, which the view model shows as its estimating text, because no
                // chapter has finished yet.
                if (this.lastChapterId <= 0)
                {
                    DateTime now = DateTime.UtcNow;
                    TimeSpanInfo chapterTimeSpanInfo = new TimeSpanInfo() { StartTime = now };

                    // If a chapter id is seen again after other chapters, Add throws on the
                    // duplicate key and the handler's catch drops that event.
                    this.chapterTimeSpentList.Add(chapterId, chapterTimeSpanInfo);
                    this.lastChapterId = chapterId;

                    DispatchUtil.Dispatch(() =>
                        {
                            this.viewModel.TimeRemained = TimeSpan.MinValue;
                        });
                }
                else if (this.lastChapterId != chapterId)
                {
                    DateTime now = DateTime.UtcNow;

                    if (this.chapterTimeSpentList.ContainsKey(this.lastChapterId))
                    {
                        TimeSpanInfo lastChapterTimeSpanInfo = this.chapterTimeSpentList[this.lastChapterId];
                        lastChapterTimeSpanInfo.EndTime = now;
                    }

                    TimeSpanInfo chapterTimeSpanInfo = new TimeSpanInfo() { StartTime = now };
                    this.chapterTimeSpentList.Add(chapterId, chapterTimeSpanInfo);
                    this.lastChapterId = chapterId;
                }
            }
        }

        /// <summary>
        /// Get chapter id by file path.
        /// </summary>
        /// <param name="filePath">File path.</param>
        /// <returns>Chapter Id</returns>
        private int GetChapterId(string filePath)
        {
            // Only file names that are whole integers yield a chapter; for example, "0042.mp4"
            // gives 42 and "intro.mp4" gives 0, and callers skip anything not above zero.
            int chapterId = 0;
            string fileName = System.IO.Path.GetFileNameWithoutExtension(filePath);
            int.TryParse(fileName, out chapterId);
            return chapterId;
        }

        /// <summary>
        /// Get record id by chapter id
        /// </summary>
        /// <param name="chapterId">Chapter id</param>
        /// <returns>Record id</returns>
        private int GetRecordId(int chapterId)
        {
            ILibraryInfoManager localLibrary = this.GetService<ILibraryInfoManager>();
            return localLibrary.GetRecordId(chapterId);
        }

        /// <summary>
        /// Get summed size remained of chapters.
        /// </summary>
        /// <param name="recordId">Record id from which so far, accumulate size of chapters.</param>
        /// <returns>Size of remained chapters.</returns>
        private long GetNumberOfChapterSizeRemained(int recordId)
        {
            ILibraryInfoManager localLibrary = this.GetService<ILibraryInfoManager>();
            // all record id from local file library
            IEnumerable<int> recordIds = localLibrary.GetRecordIds();
            IDictionary<int, LibraryVideoChapterInfo> chapters = localLibrary.GetChapters();

            // The given record and every record with a higher id count as not yet done.
            IEnumerable<int> remainedRecordIds = recordIds.Where(
                r =>
                {
                    return (r >= recordId);
                });

            // Inner join by record id, giving each remaining record's chapters with their byte
            // sizes; chapters whose record is absent from GetRecordIds drop out.
            var chapterByRecordIds = remainedRecordIds.Join
                (chapters,
                recordIdRemained => recordIdRemained,
                chapterInfoPair => chapterInfoPair.Value.Record.Id,
                (recordIdRemained, chapterInfoPair) => new
                {
                    ChapterId = chapterInfoPair.Key,
                    Size = chapterInfoPair.Value.Size,
                    RecordId = recordIdRemained
                });

            // Among those chapters, ones with an end time are finished and their sizes are
            // subtracted. The current chapter has no end time yet, so its full size stays in the
            // remainder.
            var touchedChapterIds = chapterByRecordIds
                .Join(this.chapterTimeSpentList,
                    chapterByRecord => chapterByRecord.ChapterId,
                    touchedChapterId => touchedChapterId.Key,
                    (chapterByRecord, touchedChapterId) => new { chapterByRecord, touchedChapterId })
                .Where(c => c.touchedChapterId.Value != null && c.touchedChapterId.Value.EndTime.HasValue)
                .Select(c => new { ChapterId = c.chapterByRecord.ChapterId, Size = c.chapterByRecord.Size });

            // For example, with chapters of 100, 200 and 300 MB on the current record, and the
            // first already finished, the result is 600 − 100 = 500 MB.
            long sizeRemained = chapterByRecordIds.Select(c => c.Size).Sum()
                - touchedChapterIds.Select(c => c.Size).Sum();

            return sizeRemained;
        }

        /// <summary>
        /// The TimeSpan returned holds ticks per mebibyte (1,048,576 bytes), not a duration. It is zero when no finished
        /// chapter took longer than minimumTimeSpent.
        /// </summary>
        private TimeSpan GetAverageChapterTimeSpent()
        {
            ILibraryInfoManager localLibrary = this.GetService<ILibraryInfoManager>();
            IEnumerable<int> recordIds = localLibrary.GetRecordIds();
            IDictionary<int, LibraryVideoChapterInfo> chapters = localLibrary.GetChapters();

            // Only closed chapters lasting over minimumTimeSpent qualify, so the chapter in
            // progress and very short chapters never shape the average.
            var chapterTimeSpentArray = from chapterTimeSpent in this.chapterTimeSpentList
                                        where chapterTimeSpent.Value != null
                                            && chapterTimeSpent.Value.EndTime.HasValue
                                            && (chapterTimeSpent.Value.EndTime.Value - chapterTimeSpent.Value.StartTime.Value) > this.minimumTimeSpent
                                        select new
                                        {
                                            Id = chapterTimeSpent.Key,
                                            TimeSpent = chapterTimeSpent.Value.EndTime.Value - chapterTimeSpent.Value.StartTime.Value
                                        };

            // Joining with the library supplies each qualifying chapter's byte size, used as the
            // denominator.
            var chapterTimeSpanByActualSize = from chapterTimeSpent in chapterTimeSpentArray
                                              join chapterInfo in chapters on chapterTimeSpent.Id equals chapterInfo.Key
                                              select new { Id = chapterInfo.Key, Size = chapterInfo.Value.Size };

            long totalSize = chapterTimeSpanByActualSize.Select(c => c.Size).Sum();
            // Returning zero makes the caller's estimate zero ticks, which TimeInfoViewModel
            // renders as empty text.
            if (totalSize <= 0)
            {
                return new TimeSpan();
            }
            long totalTicks = chapterTimeSpentArray.Sum(t => t.TimeSpent.Ticks);
            // Floating-point division. For example, 900,000,000 ticks over 450,000,000 bytes gives
            // 2,097,152 ticks per mebibyte.
            TimeSpan timePerSize = new TimeSpan((long)((double)totalTicks * 1048576 / totalSize));

            return timePerSize;
        }

        private void UpdateSearchProgressByLastResult(FileSearchProgress searchProgress)
        {
            RepositoryFileInfo lastSearchResult = searchProgress.LastResult;

            if (lastSearchResult != null)
            {
                int chapterId = this.GetChapterId(lastSearchResult.FilePath);
                // Files whose names do not parse to a positive chapter id are ignored, with no
                // timing and no estimate.
                if (chapterId <= 0)
                {
                    return;
                }

                // Timing is updated before the record lookup, so chapter switches are recorded
                // even when no record id is found.
                this.UpdateChapterTimeSpent(chapterId);

                int remainedRecordId = this.GetRecordId(chapterId);
                if (remainedRecordId <= 0)
                {
                    return;
                }

                // calculate size of chapters remained
                long remainedChapterSize = this.GetNumberOfChapterSizeRemained(remainedRecordId);

                // use average time per size to calculate time remained for estimate.
                TimeSpan timePerSize = this.GetAverageChapterTimeSpent();

                DispatchUtil.Dispatch(() =>
                {
                    // Ticks per mebibyte times mebibytes left. For example, 2,097,152 × 150,000,000
                    // / 1,048,576 = 300,000,000 ticks, which is 30 seconds.
                    this.viewModel.TimeRemained = new TimeSpan((long)((double)timePerSize.Ticks * remainedChapterSize / 1048576));
                });
            }
        }

        private void UpdateSearchProgressBySearchState(FileSearchProgress searchProgress)
        {
            bool complete = false;
            // TimeSpan.MinValue is the default, so CheckingClose and SearchingClose show the
            // estimating text. Disposed, Closing and Removed write zero, which clears the text.
            // Other states leave the displayed value unchanged.
            TimeSpan timeRemained = TimeSpan.MinValue;

            switch (searchProgress.SearchState)
            {
                case FileSearchStates.CheckingClose:
                    complete = true;
                    break;
                case FileSearchStates.SearchingClose:
                    complete = true;
                    break;
                case FileSearchStates.Disposed:
                    complete = true;
                    timeRemained = new TimeSpan();
                    break;
                case FileSearchStates.Closing:
                    complete = true;
                    timeRemained = new TimeSpan();
                    break;
                case FileSearchStates.Removed:
                    complete = true;
                    timeRemained = new TimeSpan();
                    break;
                default:
                    break;
            }

            if (complete)
            {
                DispatchUtil.Dispatch(() =>
                {
                    this.viewModel.TimeRemained = timeRemained;
                });
            }
        }

        #endregion
    }
}
