/*
 * Forwards events to the bus. A null event throws on the call itself, not as a faulted task.
 */
using System;
using System.Threading.Tasks;
using ElvaRia.Eventer.Bus;

namespace ElvaRia.Eventer.Publisher
{
    internal class EventPublisher : IEventPublisher
    {
        private readonly IEventBus _eventBus;

        public EventPublisher(IEventBus eventBus)
        {
            _eventBus = eventBus;
        }

        public Task PublishAsync(Event evt)
        {
            if (evt == null)
                throw new ArgumentNullException(nameof(evt));

            return _eventBus.PublishAsync(evt);
        }
    }
}
