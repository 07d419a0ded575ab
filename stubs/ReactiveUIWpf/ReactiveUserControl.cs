// A stand-in for ReactiveUI.WPF's ReactiveUserControl<TViewModel> (ReactiveUI.WPF is not served): a UserControl that is
// the IViewFor<TViewModel> of 008's views. It tells ReactiveUI's core when it is loaded / unloaded (ICanActivate, for
// WhenActivated) and when ViewModel changes (INotifyPropertyChanged, for the bindings).
using System;
using System.ComponentModel;
using System.Reactive;
using System.Reactive.Linq;
using System.Windows;
using System.Windows.Controls;

namespace ReactiveUI
{
    public class ReactiveUserControl<TViewModel> : UserControl, IViewFor<TViewModel>, ICanActivate, INotifyPropertyChanged
        where TViewModel : class
    {
        public static readonly DependencyProperty ViewModelProperty = DependencyProperty.Register(
            nameof(ViewModel), typeof(TViewModel), typeof(ReactiveUserControl<TViewModel>),
            new PropertyMetadata(null, (d, e) => ((ReactiveUserControl<TViewModel>)d).PropertyChanged?.Invoke(d, new PropertyChangedEventArgs(nameof(ViewModel)))));

        public event PropertyChangedEventHandler PropertyChanged;

        public TViewModel ViewModel
        {
            get => (TViewModel)GetValue(ViewModelProperty);
            set => SetValue(ViewModelProperty, value);
        }

        object IViewFor.ViewModel
        {
            get => ViewModel;
            set => ViewModel = (TViewModel)value;
        }

        public IObservable<Unit> Activated =>
            Observable.FromEventPattern<RoutedEventHandler, RoutedEventArgs>(h => Loaded += h, h => Loaded -= h).Select(_ => Unit.Default);

        public IObservable<Unit> Deactivated =>
            Observable.FromEventPattern<RoutedEventHandler, RoutedEventArgs>(h => Unloaded += h, h => Unloaded -= h).Select(_ => Unit.Default);
    }
}
