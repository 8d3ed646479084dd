/*
 * Holds the service collection so extension methods like UseBus can change registrations made by
 * AddEventer.
 */
using Microsoft.Extensions.DependencyInjection;

namespace ElvaRia.Eventer.DependencyInjection
{
    public class EventerBuilder : IEventerBuilder
    {
        public IServiceCollection Services { get; }

        public EventerBuilder(IServiceCollection services)
        {
            Services = services;
        }
    }
}
