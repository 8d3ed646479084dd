/*
 * Video entry with an integer ObjectType, a TrackingCode and its Chapters array.
 */
namespace ElvaRia.LocalCache.Manager.DataAccess.Models
{
    public class VideoData : BaseData
    {
        public int ObjectType { get; set; }
        public string TrackingCode { get; set; }
        public ChapterData[] Chapters { get; set; }
    }
}
