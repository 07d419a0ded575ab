/*
 * Builds the Autofac container for the application and installs it as the Splat locator.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Windows;
using Autofac;
using VisualLightingShortcutKeys.DataLayer;
using ReactiveUI;
using Splat;
using VisualLightingShortcutKeys;

namespace VisualLightingShortcutKeys.Core {
    public static class Startup {
        public static void Configure() {
            var builder = new ContainerBuilder();
            var currentAssembly = Assembly.GetExecutingAssembly();

            builder.RegisterAssemblyTypes(currentAssembly)
                .Where(t => t.GetTypeInfo().ImplementedInterfaces.Any(i => i.IsGenericType && i.GetGenericTypeDefinition() == (typeof(IViewFor<>))))
                .AsSelf()
                .AsImplementedInterfaces();

            // Catches every remaining type whose name ends in "Model", including the data models
            // such as KeyBindingModel, each resolved as a new instance.
            builder.RegisterAssemblyTypes(currentAssembly)
                .Where(
                    t =>
                        t != typeof(ApplicationViewModel) &&
                        t.GetTypeInfo().Name.EndsWith("Model"))
                .AsSelf()
                .AsImplementedInterfaces();

            // Excluded from the scan above so it is registered only once, as one shared instance.
            builder.RegisterType<ApplicationViewModel>().AsSelf().SingleInstance();

            // Every IScreen implementer is a singleton and is exposed both as itself and as
            // IScreen.
            builder.RegisterAssemblyTypes(currentAssembly)
                .Where(t => t.GetTypeInfo().ImplementedInterfaces.Any(x => x == typeof(IScreen)))
                .AsSelf()
                .As<IScreen>()
                .SingleInstance();

            builder.RegisterType<XmlDataService>().AsSelf().SingleInstance();

            var autofacResolver = new AutofacDependencyResolver(builder.Build());

            // ReactiveUI and Splat then add their default registrations to this container through
            // the resolver.
            Locator.SetLocator(autofacResolver);

            autofacResolver.InitializeReactiveUI();
            autofacResolver.InitializeSplat();

            // Registered after InitializeReactiveUI, so this registration is added later and, as
            // Autofac's default, is the one returned for IViewLocator.
            Locator.CurrentMutable.RegisterLazySingleton(() => new AutofacViewLocator(), typeof(IViewLocator));
        }
    }
}
