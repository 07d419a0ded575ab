/*
 * Builds the editable list of shortcut rows for the key-binding editor and writes the user's
 * changes back. The constructor reads the command list and the saved override bindings through
 * XmlDataService. Initialize turns them into KeyBindingViewModel rows, wires each row's
 * add-binding command and collision check, and wraps the list in a view grouped by Category and
 * ordered by SortOrder. The add-binding handler, the collision check and OK all query that one
 * shared row list. OK saves only rows that differ from defaults or belong to commands with several
 * rows, then shuts the application down.
 */
using ReactiveUI;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reactive;
using System.Reactive.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using VisualLightingShortcutKeys.DataLayer;

namespace VisualLightingShortcutKeys
{
    public class ApplicationViewModel : ReactiveUI.ReactiveObject, ReactiveUI.IScreen
    {
        /// <summary>
        /// Caps the number of distinct shortcuts per command and is also the SortOrder step between
        /// rows built at load; rows added later take the command's highest SortOrder plus one, so
        /// they fall between its last row and the next command's first.
        /// </summary>
        public const int MaxBindingPerCommand = 100;
        public RoutingState Router { get; private set; }

        XmlDataService _xmlDataService;

        public ReactiveCommand<Unit, Unit> CopyCommand { get; private set; }
        public ReactiveCommand<Unit, Unit> ResetDefaultsCommand { get; private set; }
        public ReactiveCommand<Unit, Unit> OKCommand { get; private set; }
        public ReactiveCommand<Unit, Unit> CancelCommand { get; private set; }
        public ReactiveCommand<SelectionChangedEventArgs, Unit> ItemSelectionChangedCommand { get; private set; }

        /// <summary>
        /// Backing list for every row; GroupedKeyBindingViewModels is a view over this same list,
        /// and the collision check, add-binding handler and OK all search it.
        /// </summary>
        List<KeyBindingViewModel> _keyBindingViewModels;

        KeyBindingViewModel _selectedItem;
        public KeyBindingViewModel SelectedItem { get => _selectedItem; set => this.RaiseAndSetIfChanged(ref _selectedItem, value); }

        ListCollectionView _groupedKeyBindingViewModels;
        public ListCollectionView GroupedKeyBindingViewModels { get => _groupedKeyBindingViewModels; private set => this.RaiseAndSetIfChanged(ref _groupedKeyBindingViewModels, value); }

        public ApplicationViewModel(XmlDataService xmlDataService)
        {
            _xmlDataService = xmlDataService;
            Router = new RoutingState();

            var availableCommandModels = _xmlDataService.ReadCommandModels(App.CommandsXmlFilePath);
            var keyBindingModels = _xmlDataService.ReadKeyBindingModels(App.KeyBindingsXmlFilePath);

            Initialize(availableCommandModels, keyBindingModels);
        }

        /// <summary>
        /// Replaces the row list and the view and recreates the commands, which is how
        /// ResetDefaults restores defaults. A command with no overrides gets one row carrying its
        /// default, while a command with overrides gets one row per distinct override instead, each
        /// still holding the default so OK can tell what changed.
        /// </summary>
        void Initialize(IEnumerable<CommandModel> availableCommandModels, IEnumerable<KeyBindingModel> keyBindingModels)
        {
            // The offset is increased before each row takes it, so rows get 100, 200, 300 in load
            // order; for example, a command with two overrides followed by a plain command yields
            // 100, 200, then 300.
            int sortOffset = 0;

            _keyBindingViewModels = new List<KeyBindingViewModel>();

            foreach (var commandModel in availableCommandModels)
            {
                // A null parse result, such as for a command without a default shortcut, becomes
                // Key.None and ModifierKeys.None below.
                var defaultKeyInfo = KeyBindingParser.ParseDisplayValue(commandModel.DefaultKeyBinding);
                var overrideKeyBindings = keyBindingModels.Where(x => x.CommandTag == commandModel.Tag).ToList();

                if (overrideKeyBindings.Count == 0)
                {
                    _keyBindingViewModels.Add(new KeyBindingViewModel {
                        ID = commandModel.ID,
                        Name = commandModel.Name,
                        Category = commandModel.Category,
                        Tag = commandModel.Tag,
                        Description = commandModel.Description,

                        BindingIsCleared = false,
                        Key = defaultKeyInfo != null ? defaultKeyInfo.Key : Key.None,
                        Modifiers = defaultKeyInfo != null ? defaultKeyInfo.Modifiers : ModifierKeys.None,

                        DefaultKey = defaultKeyInfo != null ? defaultKeyInfo.Key : Key.None,
                        DefaultModifiers = defaultKeyInfo != null ? defaultKeyInfo.Modifiers : ModifierKeys.None,

                        SortOrder = sortOffset += MaxBindingPerCommand
                    });
                }
                else
                {

                    foreach (var overrideKeyBinding in overrideKeyBindings)
                    {
                        // An override with an empty Value parses to no key and sets
                        // BindingIsCleared, so OK treats the row as differing from the default and
                        // still saves it.
                        var overrideKeyInfo = KeyBindingParser.ParseDisplayValue(overrideKeyBinding?.Value);

                        var key = overrideKeyInfo != null ? overrideKeyInfo.Key : Key.None;
                        var modifiers = overrideKeyInfo != null ? overrideKeyInfo.Modifiers : ModifierKeys.None;

                        // Skips an override equal in key, modifiers and tag to a row already
                        // built, so duplicate saved entries produce only one row.
                        if (!_keyBindingViewModels.Exists(model => model.Key == key && model.Modifiers == modifiers && model.Tag == overrideKeyBinding.CommandTag))
                        {
                            _keyBindingViewModels.Add(new KeyBindingViewModel
                            {
                                ID = commandModel.ID,
                                Name = commandModel.Name,
                                Category = commandModel.Category,
                                Tag = commandModel.Tag,
                                Description = commandModel.Description,

                                BindingIsCleared = (overrideKeyBinding != null && String.IsNullOrEmpty(overrideKeyBinding.Value)),
                                Key = key,
                                Modifiers = modifiers,

                                DefaultKey = defaultKeyInfo != null ? defaultKeyInfo.Key : Key.None,
                                DefaultModifiers = defaultKeyInfo != null ? defaultKeyInfo.Modifiers : ModifierKeys.None,

                                SortOrder = sortOffset += MaxBindingPerCommand,
                            });
                        }
                    }
                }
            }

            _keyBindingViewModels.ForEach(item =>
            {
                CreateAdditionalBinding(item);
                RegisterCollisionHandler(item);
            });

            // The view wraps the same list, so grouping by Category and sorting by SortOrder keeps
            // a command's rows together in load order, with added rows after them.
            GroupedKeyBindingViewModels = new ListCollectionView(_keyBindingViewModels);
            GroupedKeyBindingViewModels.GroupDescriptions.Add(new PropertyGroupDescription("Category"));
            GroupedKeyBindingViewModels.SortDescriptions.Add(new SortDescription("SortOrder", ListSortDirection.Ascending));

            ResetDefaultsCommand = ReactiveCommand.Create<Unit, Unit>(ResetDefaults);
            OKCommand = ReactiveCommand.Create<Unit, Unit>(OK);
            CancelCommand = ReactiveCommand.Create<Unit, Unit>(Cancel);

            // Only the first removed and first added items have IsSelected toggled, which controls
            // each row's add-shortcut button; the cast assumes the event came from a DataGrid.
            ItemSelectionChangedCommand = ReactiveCommand.Create<SelectionChangedEventArgs, Unit>((e) =>
            {
                var removed = (e.RemovedItems.Count == 0) ? null : (e.RemovedItems[0] as KeyBindingViewModel);
                var added = (e.AddedItems.Count == 0) ? null : (e.AddedItems[0] as KeyBindingViewModel);

                SelectedItem = (KeyBindingViewModel)((DataGrid)e.OriginalSource).SelectedValue;

                if (removed != null)
                {
                    removed.IsSelected = false;
                }

                if (added != null)
                {
                    added.IsSelected = true;
                }

                return Unit.Default;
            });
        }

        /// <summary>
        /// Handles a row's add-binding command by inserting a blank row for the same command. Rows
        /// are matched by ID, and once that command has 100 distinct DisplayValues the add is
        /// refused with a message.
        /// </summary>
        void CreateAdditionalBinding(KeyBindingViewModel item)
        {
            item.CreateAdditionalBinding.Subscribe(_ =>
            {
                // Can't create more than a maximum amount per Command
                if (_keyBindingViewModels.Where(model => model.ID == item.ID).GroupBy(model => model.DisplayValue).Count() >= MaxBindingPerCommand)
                {
                    MessageBox.Show(String.Format("Can't create more than '{0}' Shortcut per Command", MaxBindingPerCommand));
                    return;
                }

                // Only allow one of each ""
                if (_keyBindingViewModels.Where((model) => model.ID == item.ID && model.DisplayValue == "").Count() > 0)
                {
                    return;
                }

                // The new row sorts right after the command's last row: rows at 300 and 301 give
                // 302.
                int nextSortOrder = _keyBindingViewModels.Where(model => model.ID == item.ID).Select(model => model.SortOrder).Max() + 1;

                var newItem = new KeyBindingViewModel
                {
                    ID = item.ID,
                    Name = item.Name,
                    Category = item.Category,
                    Tag = item.Tag,

                    BindingIsCleared = false,

                    Key = Key.None,
                    Modifiers = ModifierKeys.None,

                    DefaultKey = item.DefaultKey,
                    DefaultModifiers = item.DefaultModifiers,

                    SortOrder = nextSortOrder
                };

                // Adds the new row through the view, which also stores it in _keyBindingViewModels.
                // Commits the new row to the view so it shows up grouped and sorted, then makes it
                // current.
                GroupedKeyBindingViewModels.AddNewItem(newItem);
                GroupedKeyBindingViewModels.CommitNew();
                GroupedKeyBindingViewModels.MoveCurrentTo(newItem);

                // The new row gets the same wiring, so it can add further rows and is checked for
                // collisions.
                CreateAdditionalBinding(newItem);
                RegisterCollisionHandler(newItem);
            });
        }

        /// <summary>
        /// Answers each row's collision interaction with true to accept a proposed shortcut or
        /// false to reject it. An empty value is always accepted. Otherwise the first row already
        /// showing the same DisplayValue rejects it, unless exactly one side is in the
        /// selection-mode group; for example, a value shared with a row of ID "212" is allowed when
        /// the input's Key is not in that group.
        /// </summary>
        void RegisterCollisionHandler(KeyBindingViewModel keyBindingViewModel)
        {
            keyBindingViewModel.CollisionInteraction.RegisterHandler(context =>
            {
                bool result = true;

                if (!String.IsNullOrEmpty(context.Input.Value))
                {
                    var collisions = _keyBindingViewModels.Where(vm => vm.DisplayValue == context.Input.Value);

                    foreach (var collision in collisions)
                    {
                        if (IsSelectionModeShortcutID(context.Input.Key) != IsSelectionModeShortcutID(collision.ID))
                        {
                            continue;
                        }

                        MessageBox.Show(
                            $"Can't use the key combination '{context.Input.Value}'; it is already in use by command '{collision.Name}' in the '{collision.Category}' section.",
                            "Binding Already Exists",
                            MessageBoxButton.OK,
                            MessageBoxImage.Warning);

                        result = false;
                        break;
                    }
                }

                context.SetOutput(result);
            });
        }

        /// <summary>
        /// Rebuilds with an empty override list so every command gets only its default row; nothing
        /// is written until OK.
        /// </summary>
        Unit ResetDefaults(Unit e)
        {
            var availableCommandModels = _xmlDataService.ReadCommandModels(App.CommandsXmlFilePath);
            var keyBindingModels = new List<KeyBindingModel>();

            Initialize(availableCommandModels, keyBindingModels);

            return Unit.Default;
        }

        /// <summary>
        /// Chooses what to persist. Multi-row commands contribute their distinct non-empty rows,
        /// and a row whose key or modifiers differ from the default, or which was cleared, is added
        /// only when its command is not already present. Each chosen row becomes a KeyBindingModel
        /// of tag and DisplayValue before the file is written and the application exits.
        /// </summary>
        Unit OK(Unit e)
        {
            var modelsThatDiffer = _keyBindingViewModels
                .Where(viewModel => viewModel.Key != viewModel.DefaultKey || viewModel.Modifiers != viewModel.DefaultModifiers || viewModel.BindingIsCleared)
                .ToList();

            // Takes rows of commands that have more than one row. Rows are de-duplicated by
            // DisplayValue within each command, keeping the first, and unbound rows are dropped.
            var extraBindings = _keyBindingViewModels
                .Where(viewModel => _keyBindingViewModels.Count(kb => kb.ID == viewModel.ID) > 1)
                .GroupBy(kb => new { kb.ID, kb.DisplayValue })
                .Select(group => group.First())
                .GroupBy(kb => kb.ID)
                .SelectMany(kb => kb)
                .Where(kb => kb.DisplayValue != "")
                .ToList();

            var allBindings = new List<KeyBindingViewModel>(extraBindings);

            modelsThatDiffer.ForEach(kb =>
            {
                if (!allBindings.Exists((dkb) => dkb.ID == kb.ID))
                {
                    allBindings.Add(kb);
                }
            });

            var keyBindingModels = allBindings.Select(vm => new KeyBindingModel { CommandTag = vm.Tag, Value = vm.DisplayValue }).ToList();
            _xmlDataService.SaveKeyBindingModels(App.KeyBindingsXmlFilePath, keyBindingModels);

            Application.Current.Shutdown();
            return Unit.Default;
        }

        /// <summary>
        /// Exits without writing, so edits made since load or reset are discarded.
        /// </summary>
        Unit Cancel(Unit e)
        {
            Application.Current.Shutdown();
            return Unit.Default;
        }

        // The selection mode keys use the same key + modifier combination
        // but invoke different commands when the selection mode is different,
        // so they must not be reported as collisions with other commands.
        bool IsSelectionModeShortcutID(string ID)
        {
            switch (ID)
            {
                case "210": case "211": case "212": case "213": case "214": case "215": case "216": case "217": case "218": case "219": case "220":
                    return true;
            }

            return false;
        }
    }
}
