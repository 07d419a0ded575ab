/*
 * Wraps a raw window handle in an IWin32Window whose Handle returns that handle unchanged.
 */
using System;
using System.Windows.Forms;

namespace LightLossFactorForm
{
    public class WindowWrapper : IWin32Window
    {
        private IntPtr _hwnd;

        public WindowWrapper(IntPtr handle)
        {
            _hwnd = handle;
        }

        public IntPtr Handle
        {
            get { return _hwnd; }
        }
    }
}
