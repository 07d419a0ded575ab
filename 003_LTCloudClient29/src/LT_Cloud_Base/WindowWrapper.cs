/*
 * Wraps a raw window handle in the IWin32Window interface, handing the same pointer back from
 * Handle.
 */
using System;
using System.Windows.Forms;

namespace LT_Cloud_Base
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
