/*
 * Declares a COM collection coclass that foreach can walk. It raises events from the __TAPILines
 * source interface through __TAPILines_Event.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

namespace SolsaNor
{
    [ComImport, Guid("BE427F33-CF44-4646-8FD1-107B33CC84EB"), ClassInterface(ClassInterfaceType.None), ComSourceInterfaces("SolsaNor.__TAPILines\0\0")]
    public partial class TAPILinesClass : _TAPILines, TAPILines, __TAPILines_Event, IEnumerable
    {
        /// <summary>
        /// DispId -4 is the COM new-enum slot, and the custom marshaler wraps the returned
        /// IEnumVARIANT as an IEnumerator.
        /// </summary>
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [TypeLibFunc(TypeLibFuncFlags.FHidden), DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public virtual extern IEnumerator GetEnumerator();
    }
}
