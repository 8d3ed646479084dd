/*
 * Property bag for one cached chapter: checksum, cache file path, a DataLocations value and a
 * deletion flag.
 */
using ElvaRia.Upload.Components.Controller.Database;
namespace ElvaRia.LocalCache.Manager.Controllers
{
    class LocalCacheVideo
    {
        public string ChapterChecksum { get; set; }

        public string ChapterCacheFilePath { get; set; }

        public DataLocations ChapterResolution { get; set; }

        public bool CanDelete { get; set; }
    }
}
