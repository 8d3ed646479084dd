/*
 * Event categories numbered from 1, so an unset value 0 matches none.
 */
namespace ElvaRia.Eventer
{
    public enum EventType
    {
        Success = 1,
        Failure = 2,
        Information = 3,
        Error = 4,
    }
}
