/*
 * Finds a view for a view model by name: the name from viewModel.ToString() loses its trailing
 * "Model" and the resulting type is resolved through the Splat locator.
 */
using System;
using ReactiveUI;
using Splat;

namespace VisualLightingShortcutKeys.Core {
    public class AutofacViewLocator : IViewLocator, IEnableLogger {
        public IViewFor ResolveView<T>(T viewModel, string contract = null) {
            var viewModelTypeName = viewModel.ToString();
            // TrimEnd strips any trailing run of the letters M, o, d, e, l, for example
            // "App.MainViewModel" becomes "App.MainView".
            var viewTypeName = viewModelTypeName.TrimEnd("Model".ToCharArray());

            try {
                var viewType = Type.GetType(viewTypeName);
                if (viewType == null) {
                    return null;
                }

                return (IViewFor)Locator.Current.GetService(viewType, contract);
            } catch (Exception) {
                throw;
            }
        }
    }
}
