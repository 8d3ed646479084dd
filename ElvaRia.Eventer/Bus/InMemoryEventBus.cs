/*
 * Dispatches each event to the handler runner on the thread pool.
 */
using System.Threading.Tasks;
using ElvaRia.Eventer.Handler;

namespace ElvaRia.Eventer.Bus
{
    internal class InMemoryEventBus : IEventBus
    {
        private readonly IHandlerRunner _handlerRunner;

        public InMemoryEventBus(IHandlerRunner handlerRunner)
        {
            _handlerRunner = handlerRunner;
        }

        /// <summary>
        /// Task.Run unwraps the runner's task, so this completes only when the handlers do.
        /// </summary>
        public Task PublishAsync(Event evt)
            => Task.Run(() => _handlerRunner.HandleAsync(evt));
    }
}
