/*
 * Turns shortcut text such as "Ctrl+Shift+A" into a key and modifier flags and back, using one
 * name table for modifiers and WPF's KeyConverter for the main key.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Input;

namespace VisualLightingShortcutKeys
{
    public class KeyInfo
    {
        public Key Key;
        public ModifierKeys Modifiers;
    }
    public static class KeyBindingParser
    {
        public static Dictionary<ModifierKeys, string> ModifierToStringMap = new Dictionary<ModifierKeys, string>
        {
            { ModifierKeys.Alt, "Alt" },
            { ModifierKeys.Control, "Ctrl" },
            { ModifierKeys.Shift, "Shift" },
            { ModifierKeys.Windows, "Win" },
        };

        /// <summary>
        /// This is the reverse of the table above, so parsing accepts exactly the modifier names
        /// that display produces.
        /// </summary>
        public static Dictionary<string, ModifierKeys> StringToModifierMap = ModifierToStringMap.ToDictionary(
            pair => pair.Value,
            pair => pair.Key
        );

        static KeyConverter _keyConverter = new KeyConverter();

        public static KeyInfo ParseDisplayValue(string displayValue)
        {
            // Null or empty text means no binding, and null is returned instead of a KeyInfo.
            if (string.IsNullOrEmpty(displayValue))
            {
                return null;
            }

            var keyInfo = new KeyInfo();
            // Example: "Ctrl+Shift+A" splits into three parts; Ctrl and Shift are OR-ed into
            // Modifiers as Control|Shift, and "A" becomes the key.
            var parts = displayValue.Split('+');
            foreach (var part in parts)
            {
                if (StringToModifierMap.ContainsKey(part))
                {
                    keyInfo.Modifiers |= StringToModifierMap[part];
                }
            }
            // Only the first non-modifier part is used as the key; text made only of modifier
            // names, such as "Ctrl+Alt", has none, and First throws.
            var displayKey = parts.First(part => !StringToModifierMap.ContainsKey(part));
            keyInfo.Key = ConvertStringToKey(displayKey);

            return keyInfo;
        }

        public static Key ConvertStringToKey(string key)
        {
            return (Key)_keyConverter.ConvertFromString(key);
        }
        public static string ConvertKeyToString(Key key)
        {
            return _keyConverter.ConvertToString(key);
        }
    }
}
