/*
 * Adds handlers for an event type, either as an object or as a delegate.
 */
using System;
using System.Threading.Tasks;

namespace ElvaRia.Eventer.Handler
{
    public interface IHandlerRegistrar
    {
        void RegisterHandler<T>(IEventHandler<T> handler) where T : Event;
        void RegisterHandler<T>(Func<T, Task> handlerFunc) where T : Event;
    }
}
