/*
 * Changes the native Win32 styles of a WPF window through user32 calls. Each method gets the
 * window's handle from WindowInteropHelper, reads a style word with GetWindowLong, changes bits in
 * it and writes it back with SetWindowLong, so the window must already have a handle.
 */
using System;

using System.Windows;

using System.Windows.Interop;

using System.Windows.Threading;



namespace braraVio.CRM.HtmlEditor

{

    internal static class WindowExtensions

    {

        [System.Runtime.InteropServices.DllImport("user32.dll")]

        internal static extern int SetWindowLong(IntPtr hwnd, int index, int value);



        [System.Runtime.InteropServices.DllImport("user32.dll")]

        internal static extern int GetWindowLong(IntPtr hwnd, int index);



        [System.Runtime.InteropServices.DllImport("user32.dll")]

        private static extern bool SetWindowPos(IntPtr hwnd, IntPtr hwndInsertAfter, int x, int y, int width, int height, uint flags);



        internal static void HideMinimizeAndMaximizeButtons(this Window window)

        {

            var hwnd = new WindowInteropHelper(window).Handle;

            const int GWL_STYLE = -16;

            const int WS_MAXIMIZEBOX = 0x10000;

            const int WS_MINIMIZEBOX = 0x00020000;

            // Clearing both bits with AND NOT leaves every other style bit as it was: a style of
            // 0x16CF0000 becomes 0x16CC0000.
            long currentStyle = GetWindowLong(hwnd, GWL_STYLE);

            SetWindowLong(hwnd, GWL_STYLE, (int)(currentStyle & ~WS_MAXIMIZEBOX & ~WS_MINIMIZEBOX));

        }

        

        internal static void RemoveIcon(this Window window)

        {

            var hwnd = new WindowInteropHelper(window).Handle;



            // Change Extended window style to remove Icon

            const int GWL_EXSTYLE = -20;



            const int WS_EX_DLGMODALFRAME = 0x0001;

            const int SWP_NOSIZE = 0x0001;

            const int SWP_NOMOVE = 0x0002;

            const int SWP_NOZORDER = 0x0004;

            const int SWP_FRAMECHANGED = 0x0020;

            var exStyle = GetWindowLong(hwnd, GWL_EXSTYLE);

            SetWindowLong(hwnd, GWL_EXSTYLE, exStyle | WS_EX_DLGMODALFRAME);



            // The new extended style is drawn only after SetWindowPos with SWP_FRAMECHANGED. The
            // other flags keep position, size and Z order, so the zero coordinates are ignored.
            SetWindowPos(hwnd, IntPtr.Zero, 0, 0, 0, 0, SWP_NOMOVE | SWP_NOSIZE | SWP_NOZORDER | SWP_FRAMECHANGED);

        }

    }

}
