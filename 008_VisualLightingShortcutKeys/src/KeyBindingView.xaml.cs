/*
 * Wires the key binding editor's text box and buttons to its view model while the control is
 * active. Key presses go to the view model's key handler, its display string flows back into the
 * box, and the two buttons run the default and clear commands.
 */
using System.Reactive;
using System.Linq;
using System.Windows.Controls;
using System.Windows.Input;
using ReactiveUI;
using System.Reactive.Linq;
using VisualLightingShortcutKeys;
using System.Reactive.Disposables;

namespace VisualLightingShortcutKeys
{
    public class KeyBindingViewBase : ReactiveUserControl<KeyBindingViewModel> { }

    public partial class KeyBindingView : KeyBindingViewBase
    {
        public KeyBindingView()
        {
            InitializeComponent();

            // Every subscription is added to disp, so it is disposed when the view deactivates and
            // events stop reaching a view model the control no longer shows.
            this.WhenActivated(disp =>
            {
                Input.Focus();

                // PreviewKeyDown lets the view model see each key before the text box acts on it.
                var previewKeyDown = Observable
                    .FromEventPattern<KeyEventHandler, KeyEventArgs>(evt => Input.PreviewKeyDown += evt, evt => Input.PreviewKeyDown -= evt)
                    .Select(evt => evt.EventArgs);

                //Handle keydown events
                previewKeyDown
                    .InvokeCommand(ViewModel, vm => vm.PreviewKeyDownCommand)
                    .DisposeWith(disp);

                //update value when binding changes
                this.OneWayBind(ViewModel,
                    vm => vm.DisplayValue,
                    v => v.Input.Text)
                    .DisposeWith(disp);

                //handle apply application default click
                this.BindCommand(ViewModel,
                    vm => vm.ApplyApplicationDefaultCommand,
                    v => v.ApplyApplicationDefaultButton)
                    .DisposeWith(disp);

                //handle clear binding click
                this.BindCommand(ViewModel,
                    vm => vm.ClearBindingCommand,
                    v => v.ClearButton)
                    .DisposeWith(disp);
            });
        }
    }
}
