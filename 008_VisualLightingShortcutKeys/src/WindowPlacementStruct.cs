/*
 * WINDOWPLACEMENT uses sequential layout so that its fields keep the order required by the native
 * window-placement structure.
 */
using Splat;
using System;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Interop;
using VisualLightingShortcutKeys.Core;
using Point = System.Drawing.Point;

namespace VisualLightingShortcutKeys {
    #region SERIALIZABLE WINDOWPLACEMENT
    [Serializable]
    [StructLayout(LayoutKind.Sequential)]
    public struct WINDOWPLACEMENT {
        /// <summary>
        /// Native calls expect this to hold the structure's size.
        /// </summary>
        public int length;
        public int flags;
        public int showCmd;
        public POINT minPosition;
        public POINT maxPosition;
        public RECT normalPosition;
    }
    #endregion
}
