/*
 * Declares the IDispatch-only COM contract that opens a form for a window handle and returns a
 * double.
 */
using System;

namespace WellaRa 
{
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    public interface ILLFformCOM
    {
        [System.Runtime.InteropServices.DispId(1)]
        double ShowForm(IntPtr handle);
    }
}
