using System.Windows;
using ElvaRia.LocalCache.Manager.Models;

namespace ElvaRia.LocalCache.Manager.ViewModelControllers
{
    /// <summary>
    /// Texts and visibilities shown for the library tree nodes.
    /// </summary>
    static class TextUtil
    {
        public static Visibility GetCheckboxVisibility(bool? isCheckable)
        {
            return (isCheckable ?? false) ? Visibility.Visible : Visibility.Hidden;
        }

        /// <summary>
        /// The status line of a video that is not being downloaded.
        /// </summary>
        public static string GetMessage(LibraryVideo video)
        {
            if (video.Downloaded)
            {
                return "Local Cache files already exist";
            }
            if (!video.SyncOnline)
            {
                return "Not available in ElvaRia Online";
            }
            return string.Empty;
        }

        /// <summary>
        /// The per-video download icon shows for a video that can still be downloaded.
        /// </summary>
        public static Visibility GetDownloadIconVisibility(LibraryVideo video)
        {
            return (video.SyncOnline && !video.Downloaded) ? Visibility.Visible : Visibility.Collapsed;
        }
    }
}
