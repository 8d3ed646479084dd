/*
 * Describes one chapter file by extension, checksum, LibraryFileStatus and an approximate size
 * held as a long.
 */
using System.Xaml;

namespace ElvaRia.LocalCache.Manager.DataAccess.Models
{
    public class ChapterData : BaseData
    {
        public string FileExtension { get; set; }
        public string Checksum { get; set; }
        public LibraryFileStatus FileStatus { get; set; }
        public long ApproximateSize { get; set; }
    }
}
