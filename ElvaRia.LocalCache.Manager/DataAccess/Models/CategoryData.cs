/*
 * Category tree node: Children nest further categories, and Records list the videos it contains.
 */
namespace ElvaRia.LocalCache.Manager.DataAccess.Models
{
    public class CategoryData : BaseData
    {
        public CategoryData[] Children { get; set; }
        public VideoData[] Records { get; set; }
    }
}
