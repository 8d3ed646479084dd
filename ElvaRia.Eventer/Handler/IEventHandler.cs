/*
 * Handles events of type T; the in modifier lets a base-type handler stand where a derived one is
 * expected.
 */
using System.Threading.Tasks;

namespace ElvaRia.Eventer.Handler
{
    public interface IEventHandler<in T> where T : Event
    {
        Task HandleEventAsync(T evt);
    }
}
