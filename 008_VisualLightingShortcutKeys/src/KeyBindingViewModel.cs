/*
 * Holds one command's editable shortcut: the current and default key with modifiers, plus a
 * cleared flag, from which a display string is derived. A captured key press becomes a proposed
 * binding that is sent through CollisionInteraction and applied only if the handler answers true.
 * The default and clear commands set the same three properties directly, so the display string
 * follows every change.
 */
using ReactiveUI;
using System.Collections.Generic;
using System.Linq;
using System.Reactive;
using System.Windows.Input;
using System.Runtime.InteropServices;
using System;
using Autofac.Core;

namespace VisualLightingShortcutKeys
{
    public class KeyBindingViewModel : ReactiveObject
    {
        private string _id;
        public string ID
        {
            get { return _id; }
            set { this.RaiseAndSetIfChanged(ref _id, value); }
        }

        private string _category;
        public string Category
        {
            get { return _category; }
            set { this.RaiseAndSetIfChanged(ref _category, value); }
        }

        private string _name;
        public string Name
        {
            get { return _name; }
            set { this.RaiseAndSetIfChanged(ref _name, value); }
        }

        private string _tag;
        public string Tag
        {
            get { return _tag; }
            set { this.RaiseAndSetIfChanged(ref _tag, value); }
        }

        private string _description;
        public string Description
        {
            get { return _description; }
            set { this.RaiseAndSetIfChanged(ref _description, value); }
        }
        private bool _bindingIsCleared;
        public bool BindingIsCleared
        {
            get { return _bindingIsCleared; }
            set { this.RaiseAndSetIfChanged(ref _bindingIsCleared, value); }
        }

        private ModifierKeys _modifiers;
        public ModifierKeys Modifiers {
            get { return _modifiers; }
            set { this.RaiseAndSetIfChanged(ref _modifiers, value); }
        }

        private Key _key;
        public Key Key
        {
            get { return _key; }
            set { this.RaiseAndSetIfChanged(ref _key, value); }
        }


        private ModifierKeys _defaultModifiers;
        public ModifierKeys DefaultModifiers
        {
            get { return _defaultModifiers; }
            set { this.RaiseAndSetIfChanged(ref _defaultModifiers, value); }
        }

 

        private Key _defaultKey;
        public Key DefaultKey
        {
            get { return _defaultKey; }
            set { this.RaiseAndSetIfChanged(ref _defaultKey, value); }
        }

        /// <summary>
        /// This is the read-only output of the WhenAnyValue pipeline set up in the constructor;
        /// nothing assigns it directly.
        /// </summary>
        private readonly ObservableAsPropertyHelper<string> _displayValue;

        public string DisplayValue => _displayValue.Value;


        private bool _isSelected;
        public bool IsSelected
        {
            get { return _isSelected; }
            set { this.RaiseAndSetIfChanged(ref _isSelected, value); }
        }
        private int _sortOrder;
        public int SortOrder
        {
            get { return _sortOrder; }
            set { this.RaiseAndSetIfChanged(ref _sortOrder, value); }
        }

        /// <summary>
        /// The input pairs the command ID with the proposed display string, and the handler's bool
        /// decides whether the key press is applied.
        /// </summary>
        private readonly Interaction<KeyValuePair<string, string>, bool> _collisionInteraction;

        public Interaction<KeyValuePair<string, string>, bool> CollisionInteraction
        {
            get { return _collisionInteraction; }
        }


        public ReactiveCommand<KeyEventArgs, Unit> PreviewKeyDownCommand;
        public ReactiveCommand<Unit, Unit> ApplyApplicationDefaultCommand { get; private set; }
        public ReactiveCommand<Unit, Unit> ClearBindingCommand { get; private set; }

        public ReactiveCommand<Unit, Unit> CreateAdditionalBinding { get; private set; }


        /// <summary>
        /// Pressed without modifiers, these keys clear the binding instead of being recorded.
        /// </summary>
        static private IEnumerable<Key> _abortKeys = new List<Key>
        {
            Key.Delete,
            Key.Back,
            Key.Escape,
            Key.F1
        };
        /// <summary>
        /// A bare modifier press is not a complete shortcut, so these keys are ignored until a main
        /// key arrives.
        /// </summary>
        static private IEnumerable<Key> _modifierKeys = new List<Key>
        {
            Key.LeftCtrl,
            Key.RightCtrl,
            Key.LeftAlt,
            Key.RightAlt,
            Key.LeftShift,
            Key.RightShift,
            Key.LWin,
            Key.RWin
        };

        private string ComposeDisplayValue(Key key, ModifierKeys modifiers, bool bindingIsCleared)
        {

            // Modifier names appear in the map's enumeration order, not the order they were
            // pressed; for Shift|Control the map gives "Ctrl+Shift".
            string modifiersString = string.Join("+",
                KeyBindingParser.ModifierToStringMap
                    .Where(mapItem => modifiers.HasFlag(mapItem.Key))
                    .Select(mapItem => mapItem.Value)
            );
            // Empty parts are dropped, so with no modifiers the result is the key name alone, for
            // example "F5" rather than "+F5".
            string keyString = string.Join("+",
                new[] { modifiersString, KeyBindingParser.ConvertKeyToString(key) }.Where(x => !string.IsNullOrEmpty(x))
            );

            // A cleared binding always shows as empty text, whatever Key and Modifiers hold.
            return (bindingIsCleared) ? string.Empty : keyString;
        }

        public KeyBindingViewModel()
        {
            _collisionInteraction = new Interaction<KeyValuePair<string, string>, bool>();

            // DisplayValue is recomputed whenever Key, Modifiers or BindingIsCleared changes,
            // which keeps the text box in step with all three commands.
            _displayValue = this
                .WhenAnyValue(x => x.Key, x => x.Modifiers, x => x.BindingIsCleared, ComposeDisplayValue)
                .ToProperty(this, x => x.DisplayValue);

            PreviewKeyDownCommand = ReactiveCommand.Create<KeyEventArgs, Unit>(evt =>
            {
                // Marking the event handled stops the text box from inserting the typed character,
                // so its text comes only from DisplayValue.
                evt.Handled = true;

                var key = evt.Key;
                var modifiers = evt.KeyboardDevice.Modifiers;

                // With Alt held, WPF reports Key.System and puts the real key in SystemKey; Alt+F
                // gives System here and F in SystemKey.
                if (key == Key.System)
                {
                    key = evt.SystemKey;
                }

                //Clear binding on backspace, delete, F1.
                if (modifiers == ModifierKeys.None && _abortKeys.Contains(key))
                {
                    // Ctrl+Delete does not reach this branch because modifiers must be None; it is
                    // treated as an ordinary shortcut.
                    Key = Key.None;
                    Modifiers = ModifierKeys.None;
                    BindingIsCleared = true;
                    return Unit.Default;
                }
                //check if pressed key was a modifier key -> then wait for actual key
                if (_modifierKeys.Contains(key))
                {
                    return Unit.Default;
                }

                // The proposal is composed with cleared forced to false, so it is never empty.
                // State changes only inside the callback and only when the handler returns true,
                // so a rejected collision leaves the old binding untouched. ReactiveUI throws if
                // no handler is registered for the interaction.
                _collisionInteraction.Handle(new KeyValuePair<string, string>(ID, ComposeDisplayValue(key, modifiers, false)))
                .Subscribe(shouldContinue =>
                {
                    if (shouldContinue)
                    {
                        Modifiers = modifiers;
                        Key = key;
                        BindingIsCleared = false;
                    }
                });
                return Unit.Default;
            });
            // Restores DefaultKey and DefaultModifiers and unclears the binding; no collision
            // check is made here.
            ApplyApplicationDefaultCommand = ReactiveCommand.Create<Unit, Unit>(evt =>
            {
                Key = DefaultKey;
                Modifiers = DefaultModifiers;
                BindingIsCleared = false;
                return Unit.Default;
            });
            ClearBindingCommand = ReactiveCommand.Create<Unit, Unit>(evt =>
            {
                Modifiers = ModifierKeys.None;
                Key = Key.None;
                BindingIsCleared = true;

                return Unit.Default;
            });

            // Executes without changing any state.
            CreateAdditionalBinding = ReactiveCommand.Create<Unit, Unit>(evt =>
            {
                return Unit.Default;
            });
        }
    }
}
