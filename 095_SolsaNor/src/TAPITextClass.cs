/*
 * Exposes a COM-implemented text service to .NET. Creating a TAPITextClass activates the COM class
 * registered under the attribute GUID, and every member is an extern stub whose call the runtime
 * forwards to that COM object through the _TAPIText and TAPIText interfaces. Init and
 * TAPIErrorText are plain methods. The thirty-six get_ members are property getters: each takes
 * one enum value, all but get_TAPIVersion also take an optional separator string, and each returns
 * a BSTR marshaled into a managed string. No state is kept on the managed side; anything that
 * carries over between calls, such as what Init receives, lives in the COM object.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace SolsaNor
{
    /// <summary>
    /// The class has no managed body. ComImport turns construction into COM activation of this
    /// GUID. ClassInterfaceType.None means no class interface is generated, so late-bound callers
    /// reach members only through the implemented interfaces and the DispId on each member. The
    /// type library flags mark the class as creatable, as an application object, and as having a
    /// predeclared instance.
    /// </summary>
    [Guid("B351291C-42C2-485B-98A0-AF11A789565E")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FAppObject | TypeLibTypeFlags.FCanCreate | TypeLibTypeFlags.FPreDeclId)]
    [ComImport]
    public class TAPITextClass : _TAPIText, TAPIText
    {
        // Methods
        [DispId(0x60030025), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Init([In, Out, MarshalAs(UnmanagedType.BStr)] ref string parent);
        /// <summary>
        /// The error code is passed by reference, so the COM side can write a new value back into
        /// the caller's variable. On a COM import the compiler also accepts a plain value or a
        /// constant here by creating a hidden temporary. In that case anything written back to the
        /// code is discarded.
        /// </summary>
        [DispId(0x60030026), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string TAPIErrorText([In, Out] ref eTAPIErrors ErrorCode);
        /// <summary>
        /// Separator is optional with a default of ", ", so a call may pass only the value. It is
        /// also ref with In and Out, so the COM side can replace a separator string the caller
        /// supplies. A literal passed in its place goes through a temporary and loses any such
        /// update.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x68030023)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineAddressMode([In, Out] ref eTAPILineAddressMode Value, [In, Out, Optional, DefaultParameterValue(", "), MarshalAs(UnmanagedType.BStr)] ref string Separator);
        /// <summary>
        /// SpecialName with the get_ prefix marks this, like every other get_ member, as the
        /// accessor of a COM property that takes arguments. No matching property declaration exists
        /// on the class, so C# code calls the get_ method by name.
        /// </summary>
        [DispId(0x68030022), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineAddressSharing([In, Out] ref eTAPILineAddressSharing Value, [In, Out, Optional, DefaultParameterValue(", "), MarshalAs(UnmanagedType.BStr)] ref string Separator);
        /// <summary>
        /// IDispatch-based callers find a member by its DispId. Changing or swapping an id would
        /// send such callers to a different member or to none. Among the getters the ids fall by
        /// one per declaration, from 0x68030023 on get_TAPILineAddressMode down to 0x68030000 on
        /// get_TAPIVersion.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030021), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineAddressState([In, Out] ref eTAPILineAddressState Value, [In, Out, Optional, DefaultParameterValue(", "), MarshalAs(UnmanagedType.BStr)] ref string Separator);
        /// <summary>
        /// Attribute order inside the brackets differs from member to member, here with In before
        /// Optional, and has no effect. Every Separator parameter carries the same In, Out,
        /// Optional, ", " default and BStr settings.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030020), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineAddrFeature([In, Out] ref eTAPILineAddrFeature Value, [In, Optional, Out, DefaultParameterValue(", "), MarshalAs(UnmanagedType.BStr)] ref string Separator);
        /// <summary>
        /// The enum is marshaled as its underlying integer. A number that matches no declared
        /// member of eTAPILineAnswerMode still reaches the COM side unchanged, because C# does not
        /// restrict enum variables to their named values.
        /// </summary>
        [DispId(0x6803001f), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineAnswerMode([Out, In] ref eTAPILineAnswerMode Value, [Out, In, DefaultParameterValue(", "), Optional, MarshalAs(UnmanagedType.BStr)] ref string Separator);
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6803001e)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineBearerMode([Out, In] ref eTAPILineBearerMode Value, [In, Out, Optional, DefaultParameterValue(", "), MarshalAs(UnmanagedType.BStr)] ref string Separator);
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6803001d)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineBusyMode([In, Out] ref eTAPILineBusyMode Value, [In, Out, MarshalAs(UnmanagedType.BStr), Optional, DefaultParameterValue(", ")] ref string Separator);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6803001c), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineCallComplCond([Out, In] ref eTAPILineCallComplCond Value, [In, Out, DefaultParameterValue(", "), Optional, MarshalAs(UnmanagedType.BStr)] ref string Separator);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6803001b), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineCallComplMode([In, Out] ref eTAPILineCallComplMode Value, [Out, In, Optional, DefaultParameterValue(", "), MarshalAs(UnmanagedType.BStr)] ref string Separator);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6803001a), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineCallFeature([Out, In] ref eTAPILineCallFeature Value, [Out, In, DefaultParameterValue(", "), Optional, MarshalAs(UnmanagedType.BStr)] ref string Separator);
        /// <summary>
        /// This getter takes its own enum type, separate from the one used by
        /// get_TAPILineCallFeature. C# has no implicit conversion between enum types, so a value of
        /// one type must be cast explicitly before it can be passed to the other getter.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x68030019)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineCallFeature2([Out, In] ref eTAPILineCallFeature2 Value, [Optional, Out, In, DefaultParameterValue(", "), MarshalAs(UnmanagedType.BStr)] ref string Separator);
        [DispId(0x68030018), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineCallInfoState([In, Out] ref eTAPILineCallInfoState Value, [Out, In, MarshalAs(UnmanagedType.BStr), Optional, DefaultParameterValue(", ")] ref string Separator);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030017), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineCallOrigin([Out, In] ref eTAPILineCallOrigin Value, [DefaultParameterValue(", "), Optional, MarshalAs(UnmanagedType.BStr), Out, In] ref string Separator);
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030016)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineCallParamFlags([Out, In] ref eTAPILineCallParamFlags Value, [Out, In, DefaultParameterValue(", "), Optional, MarshalAs(UnmanagedType.BStr)] ref string Separator);
        /// <summary>
        /// A null BSTR returned by the COM side arrives as a null string rather than an empty one.
        /// Callers that concatenate or measure the result should allow for both.
        /// </summary>
        [DispId(0x68030015), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineCallPartyID([Out, In] ref eTAPILineCallPartyID Value, [Out, In, DefaultParameterValue(", "), Optional, MarshalAs(UnmanagedType.BStr)] ref string Separator);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030014), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineCallPrivilege([Out, In] ref eTAPILineCallPrivilege Value, [Out, In, DefaultParameterValue(", "), Optional, MarshalAs(UnmanagedType.BStr)] ref string Separator);
        [DispId(0x68030013), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineCallReason([Out, In] ref eTAPILineCallReason Value, [Out, In, DefaultParameterValue(", "), Optional, MarshalAs(UnmanagedType.BStr)] ref string Separator);
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030012)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineCallStates([Out, In] ref eTAPILineCallStates Value, [In, Out, DefaultParameterValue(", "), Optional, MarshalAs(UnmanagedType.BStr)] ref string Separator);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030011), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineConnectedMode([In, Out] ref eTAPILineConnectedMode Value, [Out, In, Optional, DefaultParameterValue(", "), MarshalAs(UnmanagedType.BStr)] ref string Separator);
        [DispId(0x68030010), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineDevCapFlags([In, Out] ref eTAPILineDevCapFlags Value, [In, Out, Optional, DefaultParameterValue(", "), MarshalAs(UnmanagedType.BStr)] ref string Separator);
        /// <summary>
        /// After the call, the caller's Value variable holds whatever the COM side left in it,
        /// because the enum is marshaled in and back out. Code that reuses the same variable across
        /// several calls sees those updates.
        /// </summary>
        [SpecialName, DispId(0x6803000f), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineDevState([In, Out] ref eTAPILineDevState Value, [Out, In, DefaultParameterValue(", "), Optional, MarshalAs(UnmanagedType.BStr)] ref string Separator);
        [SpecialName, DispId(0x6803000e), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineDialToneMode([In, Out] ref eTAPILineDialToneMode Value, [In, Out, Optional, DefaultParameterValue(", "), MarshalAs(UnmanagedType.BStr)] ref string Separator);
        [DispId(0x6803000d), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineDigitMode([Out, In] ref eTAPILineDigitMode Value, [DefaultParameterValue(", "), Optional, MarshalAs(UnmanagedType.BStr), Out, In] ref string Separator);
        [SpecialName, DispId(0x6803000c), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineDisconnectMode([Out, In] ref eTAPILineDisconnectMode Value, [In, Out, Optional, DefaultParameterValue(", "), MarshalAs(UnmanagedType.BStr)] ref string Separator);
        [SpecialName, DispId(0x6803000b), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineFeature([In, Out] ref eTAPILineFeature Value, [In, Out, DefaultParameterValue(", "), Optional, MarshalAs(UnmanagedType.BStr)] ref string Separator);
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6803000a)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineForwardMode([In, Out] ref eTAPILineForwardMode Value, [DefaultParameterValue(", "), Optional, MarshalAs(UnmanagedType.BStr), Out, In] ref string Separator);
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030009)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineMediaMode([Out, In] ref eTAPILineMediaMode Value, [Out, In, Optional, DefaultParameterValue(", "), MarshalAs(UnmanagedType.BStr)] ref string Separator);
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030008)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineOfferingMode([Out, In] ref eTAPILineOfferingMode Value, [Optional, Out, In, DefaultParameterValue(", "), MarshalAs(UnmanagedType.BStr)] ref string Separator);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030007), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineParkMode([In, Out] ref eTAPILineParkMode Value, [Out, In, DefaultParameterValue(", "), Optional, MarshalAs(UnmanagedType.BStr)] ref string Separator);
        [DispId(0x68030006), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineRemoveFromConfCaps([Out, In] ref eTAPILineRemoveFromConfCaps Value, [DefaultParameterValue(", "), Optional, MarshalAs(UnmanagedType.BStr), Out, In] ref string Separator);
        /// <summary>
        /// These declarations do not use PreserveSig. A failing HRESULT from the COM object is
        /// therefore turned by the runtime into a .NET exception, such as COMException, and the
        /// caller gets no string back for that call.
        /// </summary>
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030005)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineSpecialInfo([Out, In] ref eTAPILineSpecialInfo Value, [In, Out, DefaultParameterValue(", "), Optional, MarshalAs(UnmanagedType.BStr)] ref string Separator);
        [DispId(0x68030004), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineStates([In, Out] ref eTAPILineStates Value, [In, Out, DefaultParameterValue(", "), Optional, MarshalAs(UnmanagedType.BStr)] ref string Separator);
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030003)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineToneMode([In, Out] ref eTAPILineToneMode Value, [In, Out, Optional, DefaultParameterValue(", "), MarshalAs(UnmanagedType.BStr)] ref string Separator);
        [SpecialName, DispId(0x68030002), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPILineTransferMode([Out, In] ref eTAPILineTransferMode Value, [In, Out, DefaultParameterValue(", "), Optional, MarshalAs(UnmanagedType.BStr)] ref string Separator);
        /// <summary>
        /// Same shape as the line getters, but the argument type is eTAPIPhoneStates. Values from
        /// the line-state enums cannot be passed here without an explicit cast.
        /// </summary>
        [DispId(0x68030001), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPIPhoneStates([In, Out] ref eTAPIPhoneStates Value, [DefaultParameterValue(", "), Optional, MarshalAs(UnmanagedType.BStr), In, Out] ref string Separator);
        /// <summary>
        /// This is the only getter without a Separator parameter, so a call passes just the
        /// eTAPIVersions value, still by reference with In and Out. Its DispId, 0x68030000, is the
        /// lowest among the getters.
        /// </summary>
        [SpecialName, DispId(0x68030000), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TAPIVersion([In, Out] ref eTAPIVersions Value);
    }
}
