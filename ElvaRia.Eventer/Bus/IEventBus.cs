/*
 * Contract for handing a published event to its handlers asynchronously.
 */
using System.Threading.Tasks;

namespace ElvaRia.Eventer.Bus
{
    public interface IEventBus
    {
        Task PublishAsync(Event evt);
    }
}
