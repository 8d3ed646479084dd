/*
 * Standalone publisher and registrar for use without dependency injection. Each instance builds
 * its own handler factory, in-memory bus and publisher, so handlers registered on one Eventer run
 * only for events published through that same instance.
 */
using ElvaRia.Eventer.Bus;
using ElvaRia.Eventer.Handler;
using ElvaRia.Eventer.Publisher;
using System;
using System.Threading.Tasks;

namespace ElvaRia.Eventer
{
    public class Eventer : IEventPublisher, IHandlerRegistrar
    {
        private readonly IHandlerRegistrar _registrar;
        private readonly IEventPublisher _publisher;

        public Eventer()
        {
            var handlerFactory = new DefaultEventHandlerFactory();
            var eventBus = new InMemoryEventBus(handlerFactory);

            // The same factory is this registrar and the runner inside the bus.
            _registrar = handlerFactory;
            _publisher = new EventPublisher(eventBus);
        }

        public Task PublishAsync(Event evt)
            => _publisher.PublishAsync(evt);

        public void RegisterHandler<T>(IEventHandler<T> handler) where T : Event
            => _registrar.RegisterHandler(handler);

        public void RegisterHandler<T>(Func<T, Task> handlerFunc) where T : Event
            => _registrar.RegisterHandler(handlerFunc);
    }
}
