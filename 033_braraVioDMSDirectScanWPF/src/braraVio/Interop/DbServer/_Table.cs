/*
 * Declares a managed view of a COM table interface, identified by its GUID, for finding a record
 * by a string oid, writing with a navigation mode, reading or setting a string oid, and reaching a
 * Properties object, with missing XML doc warnings suppressed around it.
 */
#pragma warning disable 1591

namespace braraVio.Interop.DbServer
{
    /// <summary>
    /// ComImport with TypeIdentifier lets the runtime treat this interface as equivalent to other
    /// types carrying the same GUID, so the GUID must match the COM server's interface exactly.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImport]
    [global::System.Runtime.InteropServices.Guid("AAC36741-4782-4029-951A-EAB885745F3B")]
    [global::System.Runtime.InteropServices.TypeIdentifier]
    public interface _Table
    {
        /// <summary>
        /// The oid is passed as a BSTR, and Nav falls back to ORGDB_NAV_NORMAL when a caller omits
        /// it.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(1610743828)]
        bool FindOid([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrOid, [global::System.Runtime.InteropServices.In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);

        [global::System.Runtime.InteropServices.DispId(1610743832)]
        void Write([global::System.Runtime.InteropServices.In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);

        [global::System.Runtime.InteropServices.DispId(1610743840)]
        string RecordOid {
            // The getter and setter share the property's DispId, as paired COM property accessors
            // do.
            [global::System.Runtime.InteropServices.DispId(1610743840)]
            [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            [global::System.Runtime.InteropServices.DispId(1610743840)]
            [param: global::System.Runtime.InteropServices.In]
            [param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }

        [global::System.Runtime.InteropServices.DispId(1610743859)]
        Properties Properties
        {
            // The result arrives as a COM interface pointer, and no setter is declared.
            [global::System.Runtime.InteropServices.DispId(1610743859)]
            [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
    }

}
#pragma warning restore 1591
