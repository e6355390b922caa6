/*
 * Declares a COM interface for an MSHTML document element, identified by its interface GUID,
 * exposing only the tag name, the parent element, and the inner and outer HTML markup.
 * TypeIdentifier makes it type-equivalent to other declarations with the same GUID, and each
 * string crosses the COM boundary as a BSTR.
 */
using System.Runtime.CompilerServices;

using System.Runtime.InteropServices;



namespace mshtml

{

    [ComImport]

    [Guid("3050F1FF-98B5-11CF-BB82-00AA00BDCE0B")]

    [TypeIdentifier]

    public interface IHTMLElement

    {

        [DispId(-2147417108)]

        string tagName { [DispId(-2147417108), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }



        /// <summary>
        /// Returns the same interface type, so callers can walk up the element tree.
        /// </summary>
        [DispId(-2147418104)]

        IHTMLElement parentElement { [DispId(-2147418104), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }



        [DispId(-2147417086)]

        string innerHTML { [DispId(-2147417086), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(-2147417086), MethodImpl(MethodImplOptions.InternalCall)] [param: In] [param: MarshalAs(UnmanagedType.BStr)] set; }



        [DispId(-2147417084)]

        string outerHTML { [DispId(-2147417084), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(-2147417084), MethodImpl(MethodImplOptions.InternalCall)] [param: In] [param: MarshalAs(UnmanagedType.BStr)] set; }

    }

}
