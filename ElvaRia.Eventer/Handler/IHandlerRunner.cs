/*
 * Runs the handlers registered for an event's runtime type.
 */
using System.Threading.Tasks;

namespace ElvaRia.Eventer.Handler
{
    internal interface IHandlerRunner
    {
        Task HandleAsync(Event evt);
    }
}
