/*
 * Entry point callers use to publish an event.
 */
using System.Threading.Tasks;

namespace ElvaRia.Eventer.Publisher
{
    public interface IEventPublisher
    {
        Task PublishAsync(Event evt);
    }

}
