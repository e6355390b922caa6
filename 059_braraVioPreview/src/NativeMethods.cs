/*
 * Declares shell32's SHCreateItemFromParsingName, which builds an IShellItem from a path.
 * PreserveSig = false turns a failing HRESULT into an exception, and IidParameterIndex = 2 returns
 * the interface named by the third argument.
 */
namespace braraVio.Preview
{	
    using System;
    using System.Runtime.InteropServices;

    partial class PreviewControl
    {
        private static class NativeMethods
        {      
            [DllImport("shell32.dll", PreserveSig = false, CharSet = CharSet.Unicode)]
            public static extern void SHCreateItemFromParsingName(
                [In][MarshalAs(UnmanagedType.LPWStr)] string pszPath,
                [In] IntPtr pbc,
                [In][MarshalAs(UnmanagedType.LPStruct)] Guid iIdIShellItem,
                [Out][MarshalAs(UnmanagedType.Interface, IidParameterIndex = 2)] out IShellItem iShellItem);
        }
    }
}
