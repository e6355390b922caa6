using System;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Interop;

namespace braraVio.Shared.Windows.Behaviors
{
    public static class WindowBehaviors
    {
        private const int GWL_STYLE = -16;
        private const int WS_SYSMENU = 0x80000;

        [DllImport("user32.dll", SetLastError = true)]
        private static extern int GetWindowLong(IntPtr hWnd, int nIndex);

        [DllImport("user32.dll")]
        private static extern int SetWindowLong(IntPtr hWnd, int nIndex, int dwNewLong);

        /// <summary>
        /// Removes the system menu (icon, close box) from the window's title bar. Before the native
        /// window exists there is no handle and nothing is changed.
        /// </summary>
        public static void HideSystemMenu(Window window)
        {
            var hwnd = new WindowInteropHelper(window).Handle;
            if (hwnd == IntPtr.Zero) return;
            SetWindowLong(hwnd, GWL_STYLE, GetWindowLong(hwnd, GWL_STYLE) & ~WS_SYSMENU);
        }
    }
}
