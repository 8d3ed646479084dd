/*
 * Stores handlers keyed by event type and runs them. Registration wraps each typed handler in a
 * delegate over Event that casts to T. HandleAsync copies the matching list under its lock and
 * starts every handler. It returns a task that completes once all of them do.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace ElvaRia.Eventer.Handler
{
    internal class DefaultEventHandlerFactory : IHandlerRunner, IHandlerRegistrar
    {
        private readonly ConcurrentDictionary<Type, List<Func<Event, Task>>> _handlers = new ConcurrentDictionary<Type, List<Func<Event, Task>>>();

        public void RegisterHandler<T>(IEventHandler<T> handler) where T : Event
            => RegisterHandler<T>(handler.HandleEventAsync);

        public void RegisterHandler<T>(Func<T, Task> handlerFunc) where T : Event
        {
            Task wrappedFunc(Event e) => handlerFunc((T)e);
            var type = typeof(T);

            // The shared List is only changed or read while holding its own lock.
            var list = _handlers.GetOrAdd(type, key => new List<Func<Event, Task>>());
            lock (list)
                list.Add(wrappedFunc);
        }

        public Task HandleAsync(Event evt)
        {
            var type = evt.GetType();

            // Lookup uses the exact runtime type, so handlers registered for a base type do not
            // run for derived events. When nothing matches, an already completed task is returned.
            if (!_handlers.TryGetValue(type, out var handlers))
                return Task.FromResult(0);

            Func<Event, Task>[] snapshot;
            lock (handlers)
                snapshot = handlers.ToArray();
            return Task.WhenAll(snapshot.Select(h => h(evt)));
        }
    }
}
