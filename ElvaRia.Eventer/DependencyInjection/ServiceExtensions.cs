/*
 * Wires the eventer into dependency injection. AddEventer registers a single handler factory under
 * both the registrar and runner roles, so that handlers registered through one are run by the
 * other. ScanForHandlers needs the built provider to fill that factory, and UseBus swaps out the
 * default bus.
 */
using System;
using System.Reflection;
using ElvaRia.Eventer.Bus;
using ElvaRia.Eventer.Handler;
using ElvaRia.Eventer.Publisher;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.DependencyInjection.Extensions;

namespace ElvaRia.Eventer.DependencyInjection
{
    public static class ServiceExtensions
    {
        public static IEventerBuilder AddEventer(this IServiceCollection services)
        {
            // Using one instance for both interfaces is what connects registrations to the runner;
            // two instances would leave the runner empty.
            var handlerFactory = new DefaultEventHandlerFactory();

            services.AddSingleton<IHandlerRegistrar>(handlerFactory);
            services.AddSingleton<IHandlerRunner>(handlerFactory);

            services.AddTransient<IEventPublisher, EventPublisher>();
            services.AddTransient<IEventBus, InMemoryEventBus>();

            services.AddSingleton(p => new HandlerLocator(p));

            return new EventerBuilder(services);
        }

        public static void ScanForHandlers(this IServiceProvider serviceProvider, params Assembly[] assemblies)
        {
            var locator = serviceProvider.GetRequiredService<HandlerLocator>();
            locator.AddHandlers(assemblies);
        }

        public static void UseBus(this IEventerBuilder builder, Func<IServiceProvider, IEventBus> implementationFactory)
        {
            // Replace removes the first IEventBus registration, the transient in-memory bus, and
            // adds the factory as a singleton.
            builder.Services.Replace(ServiceDescriptor.Singleton(implementationFactory));
        }
    }
}
