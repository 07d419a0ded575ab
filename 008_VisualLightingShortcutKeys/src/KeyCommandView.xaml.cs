/*
 * Shows one key-binding row and gives it an add-shortcut button. While the view is active, the
 * button appears only when the row's view model is selected, and clicking it runs that view
 * model's CreateAdditionalBinding command.
 */
using System.Windows.Controls;
using System.Windows;
using ReactiveUI;
using System.Reactive.Disposables;
using System.Reactive.Linq;

namespace VisualLightingShortcutKeys
{
    public class KeyCommandViewBase : ReactiveUserControl<KeyBindingViewModel>
    {
    }

    /// <summary>
    /// Interaction logic for KeyCommandView.xaml
    /// </summary>
    public partial class KeyCommandView : KeyCommandViewBase
    {
        public KeyCommandView()
        {
            InitializeComponent();

            this.WhenActivated((CompositeDisposable compositeDisposable) =>
            {
                // Hidden rather than Collapsed keeps the button's space, so the row's layout stays
                // the same as selection moves.
                this.OneWayBind(
                    ViewModel,
                    vm => vm.IsSelected,
                    v => v.AddShortcutEntry.Visibility,
                    isSelected => isSelected ? Visibility.Visible : Visibility.Hidden);

                this.BindCommand(ViewModel, vm => vm.CreateAdditionalBinding, v => v.AddShortcutEntry)
                    .DisposeWith(compositeDisposable);
            });
        }
    }
}
