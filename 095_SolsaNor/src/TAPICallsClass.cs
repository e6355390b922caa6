/*
 * Wraps a COM collection coclass that foreach can walk. It raises events declared by the
 * __TAPICalls source interface, which callers reach through __TAPICalls_Event.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

namespace SolsaNor
{
    [Guid("CC1B1BCA-151D-493B-B07A-6C0242AAC33B"), ClassInterface(ClassInterfaceType.None), ComSourceInterfaces("SolsaNor.__TAPICalls\0\0"), ComImport]
    public partial class TAPICallsClass : _TAPICalls, TAPICalls, __TAPICalls_Event, IEnumerable
    {
        /// <summary>
        /// DispId -4 is the standard COM new-enum slot. The custom marshaler turns the returned
        /// IEnumVARIANT into an IEnumerator.
        /// </summary>
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [TypeLibFunc(TypeLibFuncFlags.FHidden), DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public virtual extern IEnumerator GetEnumerator();
    }
}
