using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace ElvaRia.Upload.Accelerate.DataContracts
{
    /// <summary>
    /// Base of the objects the engine shares with its UI: each change raises PropertyChanged.
    /// </summary>
    public abstract class ProgressBase : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected void SetValue<T>(ref T field, T value, string propertyName)
        {
            if (EqualityComparer<T>.Default.Equals(field, value))
            {
                return;
            }
            field = value;
            var handler = this.PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }

    public enum FileSearchStates
    {
        None,
        Started,
        Completed,
        Aborted,
        Cancelled,
        CheckingClose,
        SearchingClose,
        Disposed,
        Closing,
        Removed
    }

    /// <summary>
    /// A file found in the library repository; its name is "&lt;chapter id&gt;.&lt;extension&gt;".
    /// </summary>
    public class RepositoryFileInfo
    {
        public string FilePath { get; set; }
    }

    /// <summary>
    /// Progress of the search over the library server's files.
    /// </summary>
    public class FileSearchProgress : ProgressBase
    {
        private string activity;
        public string Activity { get { return this.activity; } set { SetValue(ref this.activity, value, "Activity"); } }

        private RepositoryFileInfo lastResult;
        public RepositoryFileInfo LastResult { get { return this.lastResult; } set { SetValue(ref this.lastResult, value, "LastResult"); } }

        private FileSearchStates searchState;
        public FileSearchStates SearchState { get { return this.searchState; } set { SetValue(ref this.searchState, value, "SearchState"); } }
    }

    public enum FileConversionStates
    {
        None,
        Preparing,
        Analysing,
        Converting,
        Converted,
        Aborted,
        Cancelled
    }

    /// <summary>
    /// Progress of the current file's conversion; Percentage runs from 0 to 1.
    /// </summary>
    public class FileConversionProgress : ProgressBase
    {
        private double percentage;
        public double Percentage { get { return this.percentage; } set { SetValue(ref this.percentage, value, "Percentage"); } }

        private FileConversionStates conversionState;
        public FileConversionStates ConversionState { get { return this.conversionState; } set { SetValue(ref this.conversionState, value, "ConversionState"); } }

        private Exception exception;
        public Exception Exception { get { return this.exception; } set { SetValue(ref this.exception, value, "Exception"); } }
    }

    public enum FileUploadStates
    {
        None,
        Preparing,
        Uploading,
        Uploaded,
        Aborted,
        Cancelled
    }

    /// <summary>
    /// Progress of the current file's upload; Percentage runs from 0 to 1.
    /// </summary>
    public class FileUploadProgress : ProgressBase
    {
        private double percentage;
        public double Percentage { get { return this.percentage; } set { SetValue(ref this.percentage, value, "Percentage"); } }

        private FileUploadStates uploadState;
        public FileUploadStates UploadState { get { return this.uploadState; } set { SetValue(ref this.uploadState, value, "UploadState"); } }

        private Exception exception;
        public Exception Exception { get { return this.exception; } set { SetValue(ref this.exception, value, "Exception"); } }
    }

    /// <summary>
    /// Overall progress of a sync run, in records.
    /// </summary>
    public class ProgressEventArgs : EventArgs
    {
        public enum States
        {
            Started,
            Progressing,
            Completed,
            Failed
        }

        public States State { get; set; }
        public long CurrentProgress { get; set; }
        public long TotalProgress { get; set; }
    }

    public class LibraryRecordInfo
    {
        public int Id { get; set; }
    }

    public class LibraryVideoChapterInfo
    {
        public LibraryRecordInfo Record { get; set; }

        /// <summary>Bytes.</summary>
        public long Size { get; set; }
    }

    /// <summary>
    /// What the engine knows of the library: records in sync order and their chapters.
    /// </summary>
    public interface ILibraryInfoManager
    {
        /// <summary>The record of a chapter; 0 when unknown.</summary>
        int GetRecordId(int chapterId);

        /// <summary>Record ids in ascending (sync) order.</summary>
        IEnumerable<int> GetRecordIds();

        /// <summary>Chapters by chapter id.</summary>
        IDictionary<int, LibraryVideoChapterInfo> GetChapters();
    }
}
