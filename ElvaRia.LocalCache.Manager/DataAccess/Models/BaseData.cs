/*
 * Id, ParentId and Title shared by the category, video and chapter models.
 */
namespace ElvaRia.LocalCache.Manager.DataAccess.Models
{
    public class BaseData
    {
        public int ParentId { get; set; }
        public int Id { get; set; }
        public string Title { get; set; }
    }
}
