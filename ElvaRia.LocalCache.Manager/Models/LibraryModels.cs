using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;

namespace ElvaRia.LocalCache.Manager.Models
{
    /// <summary>
    /// Base of the observable models: a changed property raises PropertyChanged with its name.
    /// </summary>
    public abstract class ModelBase : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected void SetValue<T>(ref T field, T value, string propertyName)
        {
            if (EqualityComparer<T>.Default.Equals(field, value))
            {
                return;
            }
            field = value;
            var handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }

    /// <summary>
    /// A node of the library tree: category, video or chapter.
    /// </summary>
    public abstract class LibraryBaseData : ModelBase
    {
        public int Id { get; set; }
        public int ParentId { get; set; }

        private string _title;
        public string Title { get { return _title; } set { SetValue(ref _title, value, "Title"); } }
    }

    public class LibraryCategory : LibraryBaseData
    {
        public LibraryCategory()
        {
            LibraryCategories = new ObservableCollection<LibraryCategory>();
            LibraryVideos = new ObservableCollection<LibraryVideo>();
        }

        public ObservableCollection<LibraryCategory> LibraryCategories { get; private set; }
        public ObservableCollection<LibraryVideo> LibraryVideos { get; private set; }

        /// <summary>
        /// The selected videos of this category and of all its sub-categories.
        /// </summary>
        public IEnumerable<LibraryVideo> GetSelectedVideos()
        {
            return LibraryVideos.Where(v => v.Selected == true)
                .Concat(LibraryCategories.SelectMany(c => c.GetSelectedVideos()));
        }
    }

    public class LibraryVideo : LibraryBaseData
    {
        public LibraryVideo()
        {
            LibraryChapters = new ObservableCollection<LibraryChapter>();
        }

        private bool? _selected;
        public bool? Selected { get { return _selected; } set { SetValue(ref _selected, value, "Selected"); } }

        private bool _downloaded;
        public bool Downloaded { get { return _downloaded; } set { SetValue(ref _downloaded, value, "Downloaded"); } }

        /// <summary>
        /// Set once a download of this video has ended in error (or completed), so a retry is not
        /// counted again in the download total.
        /// </summary>
        public bool ErrorOut { get; set; }

        public bool IsVideoObject { get; set; }

        public string TrackingCode { get; set; }

        /// <summary>
        /// A video is on ElvaRia Online when it has a tracking code there.
        /// </summary>
        public bool SyncOnline { get { return !string.IsNullOrEmpty(TrackingCode); } }

        public ObservableCollection<LibraryChapter> LibraryChapters { get; private set; }
    }

    public class LibraryChapter : LibraryBaseData
    {
        public string Extension { get; set; }
        public long ApproximateSize { get; set; }
        public string ChapterChecksum { get; set; }
    }

    /// <summary>
    /// A message shown in the main view's error pane.
    /// </summary>
    public class ErrorMessage : ModelBase
    {
        private string _message;
        public string Message { get { return _message; } set { SetValue(ref _message, value, "Message"); } }
    }

    /// <summary>
    /// A message shown in the main view's notification pane.
    /// </summary>
    public class NotificationMessage : ModelBase
    {
        private string _message;
        public string Message { get { return _message; } set { SetValue(ref _message, value, "Message"); } }
    }

    public class LibraryDataManagerParameter
    {
        /// <summary>The category the library is loaded into.</summary>
        public LibraryCategory RootLibraryCategoryModel { get; set; }
    }

    public class LibraryDataManagerEventArgs : EventArgs
    {
        public LibraryDataManagerParameter Parameter { get; set; }
        public Exception Exception { get; set; }
    }
}

namespace ElvaRia.LocalCache.Manager.Models.ControllerDataModels
{
    public class JobAbortedEventArgs : EventArgs
    {
        /// <summary>Text shown on the video's row; empty shows "Unknown error".</summary>
        public string Message { get; set; }
        public Exception Exception { get; set; }
    }

    public class JobCompletedEventArgs : EventArgs
    {
        /// <summary>False when every chapter was already in the local cache.</summary>
        public bool IsDownloadRequired { get; set; }
    }
}
