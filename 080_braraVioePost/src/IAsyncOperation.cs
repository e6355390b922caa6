using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace braraVio.ePost
{
    /// <summary>
    /// Define the IAsyncOperation interface.
    /// <para>
    /// IAsyncOperation : IUnknown
    /// {
    ///     HRESULT SetAsyncMode([in] BOOL fDoOpAsync);
    ///     HRESULT GetAsyncMode([out] BOOL* pfIsOpAsync);
    ///     HRESULT StartOperation([in] IBindCtx* pbcReserved);
    ///     HRESULT InOperation([out] BOOL* pfInAsyncOp);
    ///     HRESULT EndOperation([in] HRESULT hResult, [in] IBindCtx* pbcReserved, [in] DWORD dwEffects);
    /// };
    /// </para>
    /// </summary>
    [Guid("3D8B0590-F691-11d2-8EA9-006097DF5BD4"), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    internal interface IAsyncOperation
    {
        /// <summary>
        /// Sets the async mode.
        /// </summary>
        /// <param name="fDoOpAsync">The f do op async.</param>
        void SetAsyncMode([In] int fDoOpAsync);

        /// <summary>
        /// Gets the async mode.
        /// </summary>
        /// <param name="pfIsOpAsync">The pf is op async.</param>
        void GetAsyncMode(out int pfIsOpAsync);

        /// <summary>
        /// Starts the operation.
        /// </summary>
        /// <param name="pbcReserved">The pbc reserved.</param>
        void StartOperation([In] IBindCtx pbcReserved);

        /// <summary>
        /// Ins the operation.
        /// </summary>
        /// <param name="pfInAsyncOp">The pf in async op.</param>
        void InOperation(out int pfInAsyncOp);

        /// <summary>
        /// Ends the operation.
        /// </summary>
        /// <param name="hResult">The h result.</param>
        /// <param name="pbcReserved">The pbc reserved.</param>
        /// <param name="dwEffects">The dw effects.</param>
        void EndOperation([In] int hResult, [In] IBindCtx pbcReserved, [In] UInt32 dwEffects);
    }
}
