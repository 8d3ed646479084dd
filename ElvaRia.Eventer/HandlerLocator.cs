/*
 * Finds concrete classes in the given assemblies that implement IEventHandler<T> and registers one
 * delegate per such interface. The delegate keeps no handler instance. On each publish it resolves
 * the class from the service provider and calls HandleEventAsync by reflection. For this reason
 * the handler classes must also be registered in the container. Scanning an assembly twice runs
 * each handler twice per event.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using ElvaRia.Eventer.Handler;

namespace ElvaRia.Eventer
{
    public class HandlerLocator
    {
        private readonly IServiceProvider _provider;

        public HandlerLocator(IServiceProvider provider)
        {
            _provider = provider;
        }

        public void AddHandlers(Assembly[] assemblies)
        {
            // After AddEventer this is the shared factory, so the registrations reach the runner.
            var registrar = (IHandlerRegistrar)_provider.GetService(typeof(IHandlerRegistrar));

            // Interfaces are abstract and so drop out here. A class implementing IEventHandler<A>
            // and IEventHandler<B> yields two registrations.
            var types = assemblies.SelectMany(assembly => assembly.GetTypes()
                    .Select(t => new {Type = t, Interfaces = GetHandlerInterfaces(t)})
                    .Where(x => x.Interfaces != null && x.Interfaces.Any() && !x.Type.GetTypeInfo().IsAbstract));

            foreach (var type in types)
                foreach (var @interface in type.Interfaces)
                    RegisterHandler(registrar, @interface, type.Type);
        }

        private void RegisterHandler(IHandlerRegistrar registrar, Type handlerInterface, Type handlerType)
        {
            // For IEventHandler<OrderPlaced>, eventType is OrderPlaced.
            var eventType = handlerInterface.GetGenericArguments()[0];

            var parameterType = typeof(Func<,>).MakeGenericType(eventType, typeof(Task));

            // Selects RegisterHandler<T>(Func<T, Task>). The IEventHandler<T> overload is excluded
            // because its parameter has one generic argument, not two. Single throws unless
            // exactly one method matches.
            var method = registrar.GetType()
                .GetMethods(BindingFlags.Public | BindingFlags.Instance)
                .Where(m => m.Name.Equals(nameof(IHandlerRegistrar.RegisterHandler)))
                .Where(m => m.IsGenericMethod)
                .Where(m => m.GetGenericArguments().Length == 1)
                .Where(m => m.GetParameters().Any(p => p.ParameterType.GetGenericArguments().Length == 2
                    && p.ParameterType
                            .GetGenericTypeDefinition()
                            .MakeGenericType(eventType, typeof(Task)) == parameterType))
                .Single()
                .MakeGenericMethod(eventType);

            // A Func<object, Task> is accepted as Func<eventType, Task> because Func's parameter
            // is contravariant.
            method.Invoke(registrar, new Func<object, Task>[] {
                (e) => {
                    // Tries the concrete class first, then the interface registrations of this class;
                    // if neither resolves, the handler's task faults when the event is published.
                    var handler = (_provider.GetService(handlerType)
                        ?? (_provider.GetService(typeof(IEnumerable<>).MakeGenericType(handlerInterface)) as IEnumerable<object>)
                            ?.FirstOrDefault(h => handlerType.IsInstanceOfType(h))
                        ?? (_provider.GetService(handlerInterface) is object single && handlerType.IsInstanceOfType(single) ? single : null))
                        ?? throw new Exception("Handler could not be resolved: " + handlerType.Name);

                    // The method is bound by name against the runtime argument, so a class
                    // handling several event types gets the matching overload.
                    return (Task)handlerType.InvokeMember(nameof(IEventHandler<Event>.HandleEventAsync),
                        BindingFlags.InvokeMethod, null, handler, new object[] { e });
                }
            });
        }

        private static IEnumerable<Type> GetHandlerInterfaces(Type type)
        {
            return type.GetInterfaces()
                .Where(i => i.GetTypeInfo().IsGenericType && i.GetGenericTypeDefinition() == typeof(IEventHandler<>));
        }
    }
}
