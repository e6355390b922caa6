/*
 * Declares a COM-imported dual interface. Managed code uses it to read and write values on an
 * external COM object and to call two parameterless methods, ReloadRegistry and ReloadAllRegistry.
 * Each value is a get_ and set_ method pair that shares one DispId, so late-bound callers see the
 * pair as a single property, while early-bound calls go through the vtable slot by slot in
 * declaration order. The values are bool flags, BSTR strings, 32-bit integers and one
 * eTAPILineCallStates. No state is held on the managed side: every call passes through the runtime
 * callable wrapper to the COM object behind it.
 */
namespace SolsaNor {
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    
    
    /// <summary>
    /// ComImport means no managed class implements this interface. An instance exists only as a COM
    /// object wrapper, and casting the wrapper to this type asks the object for the Guid above; if
    /// the object refuses, the cast throws InvalidCastException. There is no InterfaceType
    /// attribute, so the runtime treats the interface as dual and binds early-bound calls by vtable
    /// position. Inserting, removing or reordering any member shifts every later slot, and calls
    /// then reach the wrong COM method.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("F2404287-715F-4818-9094-7EE033BC8A5F")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden | System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface _TAPIProvider {
        
        /// <summary>
        /// PreserveSig is not set, so the returned HRESULT is checked and a failure throws. The
        /// string is taken from the method's retval out parameter. The returned BSTR is copied into
        /// a managed string, and a null BSTR arrives as null. This getter shares DispId 1745027129
        /// with set_AKZ, making the two the get and put halves of one property.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1745027129)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_AKZ();
        
        /// <summary>
        /// Because the parameter is ref with In and Out, the string is marshaled to the callee as a
        /// BSTR, and whatever the callee leaves there is copied back into the caller's variable.
        /// The argument must be an assignable variable, not a literal or a property. For example,
        /// string s = "x"; p.set_AKZ(ref s); may change s.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1745027129)]
        void set_AKZ([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);

        /// <summary>
        /// With no MarshalAs attribute, COM interop marshals bool as VARIANT_BOOL. Zero reads as
        /// false and any nonzero value, normally -1, reads as true.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1745027128)]
        bool get_AllowBusy2Connected();

        /// <summary>
        /// The flag travels in and back out by reference, so the caller's bool can be overwritten
        /// after the call. The caller must pass a local or field, not a constant.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1745027128)]
        void set_AllowBusy2Connected([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027127)]
        bool get_AllowAccept();

        [System.Runtime.InteropServices.DispId(1745027127)]
        void set_AllowAccept([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027126)]
        bool get_AllowAnswer();

        [System.Runtime.InteropServices.DispId(1745027126)]
        void set_AllowAnswer([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027125)]
        bool get_AllowAnswer2();

        [System.Runtime.InteropServices.DispId(1745027125)]
        void set_AllowAnswer2([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027124)]
        bool get_AllowBlindTransfer();

        [System.Runtime.InteropServices.DispId(1745027124)]
        void set_AllowBlindTransfer([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        /// <summary>
        /// Unlike the Allow members around it, this pair carries a BSTR string rather than a bool.
        /// Code that handles the Allow values together must not assume they are all flags.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1745027123)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_AllowCharsInNumber();

        [System.Runtime.InteropServices.DispId(1745027123)]
        void set_AllowCharsInNumber([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);

        [System.Runtime.InteropServices.DispId(1745027122)]
        bool get_AllowCompleteCall();

        [System.Runtime.InteropServices.DispId(1745027122)]
        void set_AllowCompleteCall([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027121)]
        bool get_AllowCompleteConference();

        [System.Runtime.InteropServices.DispId(1745027121)]
        void set_AllowCompleteConference([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027120)]
        bool get_AllowCompleteTransfer();

        [System.Runtime.InteropServices.DispId(1745027120)]
        void set_AllowCompleteTransfer([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027119)]
        bool get_AllowConfigDialog();

        [System.Runtime.InteropServices.DispId(1745027119)]
        void set_AllowConfigDialog([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027118)]
        bool get_AllowDial();

        [System.Runtime.InteropServices.DispId(1745027118)]
        void set_AllowDial([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027117)]
        bool get_AllowDrop();

        [System.Runtime.InteropServices.DispId(1745027117)]
        void set_AllowDrop([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027116)]
        bool get_AllowDrop2();

        [System.Runtime.InteropServices.DispId(1745027116)]
        void set_AllowDrop2([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027115)]
        bool get_AllowForward();

        [System.Runtime.InteropServices.DispId(1745027115)]
        void set_AllowForward([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027114)]
        bool get_AllowGenerateDigits();

        [System.Runtime.InteropServices.DispId(1745027114)]
        void set_AllowGenerateDigits([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        /// <summary>
        /// AllowHold and EnableHold further down have separate DispIds, so to COM they are distinct
        /// properties. Nothing here links their values, and setting one does not set the other.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1745027113)]
        bool get_AllowHold();

        [System.Runtime.InteropServices.DispId(1745027113)]
        void set_AllowHold([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027112)]
        bool get_AllowHold2();

        [System.Runtime.InteropServices.DispId(1745027112)]
        void set_AllowHold2([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027111)]
        bool get_AllowMakeCall();

        [System.Runtime.InteropServices.DispId(1745027111)]
        void set_AllowMakeCall([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027110)]
        bool get_AllowMakeCall2();

        [System.Runtime.InteropServices.DispId(1745027110)]
        void set_AllowMakeCall2([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027109)]
        bool get_AllowPark();

        [System.Runtime.InteropServices.DispId(1745027109)]
        void set_AllowPark([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027108)]
        bool get_AllowPickup();

        [System.Runtime.InteropServices.DispId(1745027108)]
        void set_AllowPickup([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027107)]
        bool get_AllowPickup2();

        [System.Runtime.InteropServices.DispId(1745027107)]
        void set_AllowPickup2([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027106)]
        bool get_AllowPickupLocal();

        [System.Runtime.InteropServices.DispId(1745027106)]
        void set_AllowPickupLocal([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027105)]
        bool get_AllowRedirect();

        [System.Runtime.InteropServices.DispId(1745027105)]
        void set_AllowRedirect([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027104)]
        bool get_AllowSecureCall();

        [System.Runtime.InteropServices.DispId(1745027104)]
        void set_AllowSecureCall([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027103)]
        bool get_AllowSetupTransfer();

        [System.Runtime.InteropServices.DispId(1745027103)]
        void set_AllowSetupTransfer([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027102)]
        bool get_AllowSwapHold();

        [System.Runtime.InteropServices.DispId(1745027102)]
        void set_AllowSwapHold([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027101)]
        bool get_AllowUncompleteCall();

        [System.Runtime.InteropServices.DispId(1745027101)]
        void set_AllowUncompleteCall([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027100)]
        bool get_AllowUnhold();

        [System.Runtime.InteropServices.DispId(1745027100)]
        void set_AllowUnhold([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027099)]
        bool get_AllowUnhold2();

        [System.Runtime.InteropServices.DispId(1745027099)]
        void set_AllowUnhold2([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027098)]
        bool get_AllowUnpark();

        [System.Runtime.InteropServices.DispId(1745027098)]
        void set_AllowUnpark([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027097)]
        bool get_AllowUnpark2();

        [System.Runtime.InteropServices.DispId(1745027097)]
        void set_AllowUnpark2([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027096)]
        bool get_AllowUserUserInfo();

        [System.Runtime.InteropServices.DispId(1745027096)]
        void set_AllowUserUserInfo([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        /// <summary>
        /// DispIds in this block count down by one per pair. Every id must match the one the COM
        /// object publishes, because late-bound callers look members up by that number alone.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1745027095)]
        bool get_AllowAddressChange();

        [System.Runtime.InteropServices.DispId(1745027095)]
        void set_AllowAddressChange([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027094)]
        bool get_AllowConnectedID();

        [System.Runtime.InteropServices.DispId(1745027094)]
        void set_AllowConnectedID([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027093)]
        bool get_AllowHoldInConference();

        [System.Runtime.InteropServices.DispId(1745027093)]
        void set_AllowHoldInConference([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        /// <summary>
        /// The Automatic pairs follow the same VARIANT_BOOL pattern. Each getter returns the
        /// object's current value, and each setter may rewrite the caller's variable.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1745027092)]
        bool get_AutomaticAccept();

        [System.Runtime.InteropServices.DispId(1745027092)]
        void set_AutomaticAccept([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027091)]
        bool get_AutomaticOut();

        [System.Runtime.InteropServices.DispId(1745027091)]
        void set_AutomaticOut([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027090)]
        bool get_AutomaticResetAfterBusy();

        [System.Runtime.InteropServices.DispId(1745027090)]
        void set_AutomaticResetAfterBusy([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027089)]
        bool get_AutomaticResetAfterDisconnect();

        [System.Runtime.InteropServices.DispId(1745027089)]
        void set_AutomaticResetAfterDisconnect([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027088)]
        bool get_AutomaticResetAfterIdle();

        [System.Runtime.InteropServices.DispId(1745027088)]
        void set_AutomaticResetAfterIdle([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        /// <summary>
        /// FilterPrefixes is a BSTR string pair with the same in-and-out marshaling as AKZ. The
        /// format of its contents is not defined here.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1745027087)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_FilterPrefixes();

        [System.Runtime.InteropServices.DispId(1745027087)]
        void set_FilterPrefixes([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);

        /// <summary>
        /// IgnoreOrigin uses 1745027086 and the next pair uses 1745027083, so the ids are not
        /// contiguous. A member's id cannot be worked out from the one beside it.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1745027086)]
        bool get_IgnoreOrigin();

        [System.Runtime.InteropServices.DispId(1745027086)]
        void set_IgnoreOrigin([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        /// <summary>
        /// The enum is marshaled as its underlying integer. If the object returns a number that
        /// matches no named member of eTAPILineCallStates, the getter still returns that number
        /// cast to the enum.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1745027083)]
        eTAPILineCallStates get_LockCallInfo();

        /// <summary>
        /// The enum is passed by reference both ways, so after the call the caller's variable holds
        /// whatever integer the callee wrote.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1745027083)]
        void set_LockCallInfo([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref eTAPILineCallStates p0);

        /// <summary>
        /// DefaultOrigin takes 1745027081, skipping 1745027082 after LockCallInfo. The ids again
        /// show that the declaration order, not the id sequence, sets the vtable slots.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1745027081)]
        bool get_DefaultOrigin();

        [System.Runtime.InteropServices.DispId(1745027081)]
        void set_DefaultOrigin([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027080)]
        bool get_EnableConference();

        [System.Runtime.InteropServices.DispId(1745027080)]
        void set_EnableConference([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027079)]
        bool get_EnableTransfer();

        [System.Runtime.InteropServices.DispId(1745027079)]
        void set_EnableTransfer([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        [System.Runtime.InteropServices.DispId(1745027078)]
        bool get_EnableHold();

        [System.Runtime.InteropServices.DispId(1745027078)]
        void set_EnableHold([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref bool p0);

        /// <summary>
        /// Unlike the property pairs, this method's DispId comes from the 1610809404 range, which
        /// marks it as an ordinary method. It takes no arguments and returns nothing, and a failing
        /// HRESULT surfaces as an exception. Its position between property pairs fixes its vtable
        /// slot.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1610809404)]
        void ReloadRegistry();

        /// <summary>
        /// ReloadAllRegistry has the next DispId after ReloadRegistry and the same empty signature.
        /// The code here does not define how the two differ.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1610809405)]
        void ReloadAllRegistry();

        /// <summary>
        /// This string getter returns the object's current text for ReplaceNumberContaining. A null
        /// BSTR arrives as null and an empty BSTR as an empty string.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1745027077)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_ReplaceNumberContaining();

        [System.Runtime.InteropServices.DispId(1745027077)]
        void set_ReplaceNumberContaining([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);

        /// <summary>
        /// IgnoreNumberContaining follows the same BSTR rules. Its setter can replace the caller's
        /// string with the callee's copy.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1745027076)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_IgnoreNumberContaining();

        [System.Runtime.InteropServices.DispId(1745027076)]
        void set_IgnoreNumberContaining([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);

        /// <summary>
        /// The integer is marshaled as a plain 32-bit value. No unit or range is enforced on the
        /// managed side, so any int, including negatives, reaches the object unchanged.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1745027075)]
        int get_TransferDialDelay();

        [System.Runtime.InteropServices.DispId(1745027075)]
        void set_TransferDialDelay([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref int p0);

        /// <summary>
        /// LineMakeCallDelay is another 32-bit int pair. Its getter and setter share DispId
        /// 1745027074 like the other pairs.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1745027074)]
        int get_LineMakeCallDelay();

        [System.Runtime.InteropServices.DispId(1745027074)]
        void set_LineMakeCallDelay([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref int p0);

        /// <summary>
        /// RetryOpen is an int pair. The interface places no bounds on it, so validating the value
        /// is left to the COM object.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1745027073)]
        int get_RetryOpen();

        [System.Runtime.InteropServices.DispId(1745027073)]
        void set_RetryOpen([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref int p0);

        /// <summary>
        /// StringCorrection holds the last property slots and the lowest property DispId,
        /// 1745027072. Any member added after it must match the COM object's own vtable at that
        /// position, or early-bound calls will go astray.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1745027072)]
        int get_StringCorrection();

        [System.Runtime.InteropServices.DispId(1745027072)]
        void set_StringCorrection([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref int p0);
    }
}
