/*
 * Exposes a read-only COM dual interface over a server object, reading one VARIANT value, one
 * integer and six doubles through property getters that the runtime forwards to that object.
 */
namespace braraVio.Interop.DbServer
{

    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// The Guid must match the interface identifier the COM server exposes, or the cast from the
    /// COM object to this interface fails.
    /// </summary>
    [ComImport]
    [Guid("47A4FA1D-4BBF-4A9B-96DD-840CF19B0AD1")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface SumResult
    {
        
        /// <summary>
        /// Returned as a VARIANT, so callers must check the boxed runtime type before use.
        /// </summary>
        [DispId(1610743808)]
        object Group
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743808)]
            [return: MarshalAs(UnmanagedType.Struct)]
            get;
        }

        [DispId(1610743809)]
        int Count
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743809)]
            get;
        }

        /// <summary>
        /// Member order must follow the server's vtable for early-bound calls, and each DispId must
        /// match for late-bound dispatch, so reordering or renumbering breaks callers.
        /// </summary>
        [DispId(1610743810)]
        double Sum
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743810)]
            get;
        }

        [DispId(1610743811)]
        double Min
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743811)]
            get;
        }

        [DispId(1610743812)]
        double Max
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743812)]
            get;
        }

        [DispId(1610743813)]
        double Avg
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743813)]
            get;
        }

        [DispId(1610743814)]
        double StDev
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743814)]
            get;
        }

        [DispId(1610743815)]
        double Var
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743815)]
            get;
        }
    }
}
