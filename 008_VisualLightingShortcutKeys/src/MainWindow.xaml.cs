/*
 * Binds the window to an ApplicationViewModel taken from the Splat locator, which App.OnStartup
 * fills through Core.Startup.Configure before it creates this window.
 */
using System.Reactive.Linq;
using System.Windows;
using System.Windows.Controls;
using ReactiveUI;
using Splat;

namespace VisualLightingShortcutKeys
{
    /// <summary>
    /// The main window, the view of ApplicationViewModel: grouped rows, OK / Cancel / Reset, placement kept in the settings.
    /// </summary>
    public partial class MainWindow : Window, IViewFor<ApplicationViewModel>
    {
        public ApplicationViewModel ViewModel { get; set; }
        object IViewFor.ViewModel { get => ViewModel; set => ViewModel = (ApplicationViewModel)value; }

        public MainWindow()
        {
            InitializeComponent();
            // Resolved once here; every binding below targets this instance.
            ViewModel = Locator.Current.GetService<ApplicationViewModel>();

            this.OneWayBind(ViewModel, vm => vm.GroupedKeyBindingViewModels, v => v.KeyBindings.ItemsSource);
            this.BindCommand(ViewModel, vm => vm.OKCommand, v => v.OKButton);
            this.BindCommand(ViewModel, vm => vm.CancelCommand, v => v.CancelButton);
            this.BindCommand(ViewModel, vm => vm.ResetDefaultsCommand, v => v.ResetButton);

            // Each SelectionChanged event of the list is passed on as its
            // SelectionChangedEventArgs to ItemSelectionChangedCommand.
            Observable
                .FromEventPattern<SelectionChangedEventHandler, SelectionChangedEventArgs>(h => KeyBindings.SelectionChanged += h, h => KeyBindings.SelectionChanged -= h)
                .Select(evt => evt.EventArgs)
                .InvokeCommand(ViewModel, vm => vm.ItemSelectionChangedCommand);

            // SourceInitialized fires after the window handle exists but before the window is
            // shown, so the restored placement applies before first display; Closing saves it
            // while the window is still open.
            SourceInitialized += (s, e) => this.RestorePlacement();
            Closing += (s, e) => this.SavePlacement();
        }
    }
}
