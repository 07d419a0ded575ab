/*
 * Asks Windows which character a virtual key produces under given modifiers. It builds a 256-byte
 * keyboard state with the modifier keys marked down and passes that to ToAscii.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

namespace VisualLightingShortcutKeys
{
    public static class User32Interop
    {
        /// <summary>
        /// A set high bit in a key-state byte marks that key as pressed.
        /// </summary>
        const byte HighBit = 0x80;

        [DllImport("user32.dll")]
        static extern int ToAscii(uint uVirtKey, uint uScanCode, byte[] lpKeyState, [Out] StringBuilder lpChar, uint uFlags);

        public static char ToAscii(Keys key, Keys modifiers)
        {
            var buffer = new StringBuilder(2);

            int result = ToAscii((uint)key, 0, GetKeyState(modifiers), buffer, 0);
            // Any result other than exactly one character raises an exception.
            if (result == 1)
            {
                return buffer[0];
            }

            throw new Exception("Invalid key");
        }

        static byte[] GetKeyState(Keys modifiers)
        {
            var keyState = new byte[256];

            foreach (var key in (Keys[])Enum.GetValues(typeof(Keys)))
            {
                if ((modifiers & key) == key)
                {
                    int code = (int)key;
                    // The Keys modifier flags lie above the 0–255 virtual-key range, so Shift,
                    // Control and Alt are replaced by their virtual-key codes; any other such flag
                    // gets -1 and is skipped.
                    if ((uint)code > 255)
                    {
                        code = key == Keys.Shift ? (int)Keys.ShiftKey
                            : key == Keys.Control ? (int)Keys.ControlKey
                            : key == Keys.Alt ? (int)Keys.Menu
                            : -1;
                    }
                    if (code >= 0)
                    {
                        keyState[code] = HighBit;
                    }
                }
            }

            return keyState;
        }
    }
}
