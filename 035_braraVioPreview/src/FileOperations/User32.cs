/*
 * Declares the DestroyIcon import from User32.dll, used to release icon handles returned by the
 * shell.
 */
using System;
using System.Runtime.InteropServices;
using System.Security;

namespace braraVio.Preview.FileOperations
{
    [SuppressUnmanagedCodeSecurity]
    public class User32
    {
        [DllImport("User32.dll")]
        public static extern int DestroyIcon(IntPtr hIcon);
    }
}
