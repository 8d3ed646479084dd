/*
 * Gives configuration extension methods access to the service collection.
 */
using Microsoft.Extensions.DependencyInjection;

namespace ElvaRia.Eventer.DependencyInjection
{
    public interface IEventerBuilder
    {
        IServiceCollection Services { get; }
    }
}
