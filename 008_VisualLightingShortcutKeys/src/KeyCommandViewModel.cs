/*
 * Defines a reactive view model with no properties or commands of its own.
 */
using ReactiveUI;

namespace VisualLightingShortcutKeys
{
    public class KeyCommandViewModel : ReactiveUI.ReactiveObject
    {
    }
}
