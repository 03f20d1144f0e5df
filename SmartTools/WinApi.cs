using System;
using System.Runtime.InteropServices;

namespace SmartTools
{
    public delegate void VoidDelegate();

    /// <summary>Windows calls and messages the host uses (user32 is mapped to libcoredll.so here).</summary>
    internal static class WinApi
    {
        public const int WM_EXITSIZEMOVE = 0x0232;

        [DllImport("user32.dll")]
        public static extern bool SetForegroundWindow(IntPtr hWnd);
    }
}
