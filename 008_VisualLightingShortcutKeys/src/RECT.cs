/*
 * Holds two integer structs, a rectangle given by its four edges and a point. Sequential layout
 * keeps the fields in declared order in memory, so the structs can be passed to native code that
 * expects that layout.
 */
using System;
using System.Runtime.InteropServices;

namespace VisualLightingShortcutKeys
{
    [Serializable, StructLayout(LayoutKind.Sequential)]
    public struct RECT
    {
        public int Left;
        public int Top;
        public int Right;
        public int Bottom;

        public RECT(int left, int top, int right, int bottom)
        {
            Left = left;
            Top = top;
            Right = right;
            Bottom = bottom;
        }
    }

    [Serializable, StructLayout(LayoutKind.Sequential)]
    public struct POINT
    {
        public int X;
        public int Y;

        public POINT(int x, int y)
        {
            X = x;
            Y = y;
        }
    }
}
