/*
 * Adapts an Autofac container to Splat's IDependencyResolver, so ReactiveUI and Splat lookups are
 * served by Autofac. Single and multiple lookups pick a default or named registration depending on
 * whether a contract is given. New registrations are merged into the already built container.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Splat;

namespace VisualLightingShortcutKeys.Core {
    public class AutofacDependencyResolver : IDependencyResolver {
        public readonly IContainer Container;

        public AutofacDependencyResolver(IContainer container) {
            Container = container;
        }

        public void Dispose() {

        }

        [System.Diagnostics.DebuggerNonUserCode]
        public object GetService(Type serviceType, string contract = null) {
            // Requests for this ReactiveUI type always get null, whatever the container holds.
            if (serviceType.FullName == "ReactiveUI.ICommandBinderImplementation") {
                return null;
            }

            // With no contract the default registration is resolved, otherwise the named one.
            // Null is returned if neither exists.
            object instance;
            return string.IsNullOrEmpty(contract) ? Container.ResolveOptional(serviceType) : (Container.TryResolveNamed(contract, serviceType, out instance) ? instance : null);
        }


        public IEnumerable<object> GetServices(Type serviceType, string contract = null) {
            if (serviceType.FullName == "ReactiveUI.ICommandBinderImplementation") {
                return null;
            }

            // For serviceType IScreen this builds IEnumerable<IScreen>, which Autofac resolves as
            // every registration of that service, or as an empty sequence when there is none.
            var enumerableType = typeof(IEnumerable<>).MakeGenericType(serviceType);

            return ((IEnumerable)(string.IsNullOrEmpty(contract) ? Container.Resolve(enumerableType) : Container.ResolveNamed(contract, enumerableType))).Cast<object>();
        }

        public void Register(Func<object> factory, Type serviceType, string contract = null) {
            // Each call uses a fresh builder whose registration is merged into Container by Update
            // below.
            var builder = new ContainerBuilder();

            if (string.IsNullOrEmpty(contract)) {
                // No lifetime is set, so Autofac's default applies and factory runs again on each
                // resolution.
                builder.Register(x => factory()).As(serviceType).AsImplementedInterfaces();
            } else {
                builder.Register(x => factory()).Named(contract, serviceType).AsImplementedInterfaces();
            }

            builder.Update(Container);
        }

        public bool HasRegistration(Type serviceType, string contract = null) {
            // An empty contract is treated like null and checks the default registration.
            return string.IsNullOrEmpty(contract) ? Container.IsRegistered(serviceType) : Container.IsRegisteredWithName(contract, serviceType);
        }

        public IDisposable ServiceRegistrationCallback(Type serviceType, string contract, Action<IDisposable> callback) {
            throw new NotImplementedException();
        }

        public void UnregisterCurrent(Type serviceType, string contract = null) {
            throw new NotImplementedException();
        }

        public void UnregisterAll(Type serviceType, string contract = null) {
            throw new NotImplementedException();
        }
    }
}
