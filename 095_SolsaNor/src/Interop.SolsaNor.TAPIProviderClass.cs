/*
 * Declares a managed wrapper for a COM class found by a fixed CLSID. All of its members are extern
 * and have no managed body, so every call crosses into the COM object. All members but two are
 * halves of properties: a get_ method and a set_ method share a dispatch id, the getter returns
 * the value, and the setter receives it by reference. The values are flags, strings, one
 * enumeration and four integers, and the two parameterless methods use ids from a separate range.
 * The class has no fields, so anything a setter stores lives in the COM object, and a later getter
 * reads it back from there.
 */
namespace SolsaNor
{
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;
	
	
	/// <summary>
	/// Because the class is ComImport with this Guid, new asks COM for the class registered under
	/// that CLSID, and it throws a COMException if no such class is registered.
	/// ClassInterfaceType.None means no class interface is generated, so clients reach these
	/// members through _TAPIProvider or TAPIProvider. The compiler requires each signature here to
	/// match the interface member it implements.
	/// </summary>
	[ComImportAttribute()]
	[GuidAttribute("8002A0E4-D31D-486C-9868-D965FAB0CCA0")]
	[ClassInterfaceAttribute(ClassInterfaceType.None)]
	public class TAPIProviderClass : _TAPIProvider, TAPIProvider
	{
		
		/// <summary>
		/// The native BSTR that COM returns is converted into a managed string and then freed by
		/// the marshaller, so the caller holds nothing native. The shared DispId with set_AKZ below
		/// is what pairs the two into one property.
		/// </summary>
		[DispIdAttribute(1745027129)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_AKZ();
		
		/// <summary>
		/// Setters take their argument by ref with In and Out, so the value goes to COM and is
		/// marshalled back on return. The caller's variable may be overwritten with whatever the
		/// COM side leaves in it, and only an assignable variable can be passed, not a property or
		/// a constant. A null string is sent as a null BSTR.
		/// </summary>
		[DispIdAttribute(1745027129)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AKZ([In()] [Out()] [MarshalAs(UnmanagedType.BStr)] ref string p0);
		
		/// <summary>
		/// Boolean members use the default COM marshalling for bool, VARIANT_BOOL, so the native
		/// side sees -1 for true and 0 for false rather than 1 and 0.
		/// </summary>
		[DispIdAttribute(1745027128)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowBusy2Connected();
		
		/// <summary>
		/// Example: bool v = true; set_AllowBusy2Connected(ref v). After the call, v holds what the
		/// COM side wrote back, which can differ from true, and get_AllowBusy2Connected reads the
		/// stored value from the COM object.
		/// </summary>
		[DispIdAttribute(1745027128)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowBusy2Connected([In()] [Out()] ref bool p0);
		
		/// <summary>
		/// The dispatch ids fall mostly by one per property, starting from 1745027129 at AKZ. Both
		/// accessors of a property share an id, and no two properties reuse one.
		/// </summary>
		[DispIdAttribute(1745027127)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowAccept();
		
		[DispIdAttribute(1745027127)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowAccept([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027126)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowAnswer();
		
		[DispIdAttribute(1745027126)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowAnswer([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027125)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowAnswer2();
		
		[DispIdAttribute(1745027125)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowAnswer2([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027124)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowBlindTransfer();
		
		[DispIdAttribute(1745027124)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowBlindTransfer([In()] [Out()] ref bool p0);
		
		/// <summary>
		/// As with the other string getters, a null BSTR from COM arrives as a null string rather
		/// than an empty one, so callers must handle null.
		/// </summary>
		[DispIdAttribute(1745027123)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_AllowCharsInNumber();
		
		[DispIdAttribute(1745027123)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowCharsInNumber([In()] [Out()] [MarshalAs(UnmanagedType.BStr)] ref string p0);
		
		[DispIdAttribute(1745027122)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowCompleteCall();
		
		[DispIdAttribute(1745027122)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowCompleteCall([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027121)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowCompleteConference();
		
		[DispIdAttribute(1745027121)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowCompleteConference([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027120)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowCompleteTransfer();
		
		[DispIdAttribute(1745027120)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowCompleteTransfer([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027119)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowConfigDialog();
		
		[DispIdAttribute(1745027119)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowConfigDialog([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027118)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowDial();
		
		[DispIdAttribute(1745027118)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowDial([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027117)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowDrop();
		
		[DispIdAttribute(1745027117)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowDrop([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027116)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowDrop2();
		
		[DispIdAttribute(1745027116)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowDrop2([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027115)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowForward();
		
		[DispIdAttribute(1745027115)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowForward([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027114)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowGenerateDigits();
		
		[DispIdAttribute(1745027114)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowGenerateDigits([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027113)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowHold();
		
		[DispIdAttribute(1745027113)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowHold([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027112)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowHold2();
		
		[DispIdAttribute(1745027112)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowHold2([In()] [Out()] ref bool p0);
		
		/// <summary>
		/// Each get_ or set_ call here is a separate call into COM, because this class keeps
		/// nothing cached. Reading many flags costs one call per read.
		/// </summary>
		[DispIdAttribute(1745027111)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowMakeCall();
		
		[DispIdAttribute(1745027111)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowMakeCall([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027110)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowMakeCall2();
		
		[DispIdAttribute(1745027110)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowMakeCall2([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027109)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowPark();
		
		[DispIdAttribute(1745027109)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowPark([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027108)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowPickup();
		
		[DispIdAttribute(1745027108)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowPickup([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027107)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowPickup2();
		
		[DispIdAttribute(1745027107)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowPickup2([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027106)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowPickupLocal();
		
		[DispIdAttribute(1745027106)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowPickupLocal([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027105)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowRedirect();
		
		[DispIdAttribute(1745027105)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowRedirect([In()] [Out()] ref bool p0);
		
		/// <summary>
		/// None of these methods is marked PreserveSig, so a failing HRESULT from the COM side is
		/// raised as an exception instead of being returned. A setter that fails therefore throws
		/// instead of silently leaving the old value.
		/// </summary>
		[DispIdAttribute(1745027104)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowSecureCall();
		
		[DispIdAttribute(1745027104)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowSecureCall([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027103)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowSetupTransfer();
		
		[DispIdAttribute(1745027103)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowSetupTransfer([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027102)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowSwapHold();
		
		[DispIdAttribute(1745027102)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowSwapHold([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027101)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowUncompleteCall();
		
		[DispIdAttribute(1745027101)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowUncompleteCall([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027100)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowUnhold();
		
		[DispIdAttribute(1745027100)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowUnhold([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027099)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowUnhold2();
		
		[DispIdAttribute(1745027099)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowUnhold2([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027098)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowUnpark();
		
		[DispIdAttribute(1745027098)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowUnpark([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027097)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowUnpark2();
		
		[DispIdAttribute(1745027097)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowUnpark2([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027096)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowUserUserInfo();
		
		[DispIdAttribute(1745027096)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowUserUserInfo([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027095)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowAddressChange();
		
		[DispIdAttribute(1745027095)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowAddressChange([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027094)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowConnectedID();
		
		[DispIdAttribute(1745027094)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowConnectedID([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027093)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AllowHoldInConference();
		
		[DispIdAttribute(1745027093)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AllowHoldInConference([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027092)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AutomaticAccept();
		
		[DispIdAttribute(1745027092)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AutomaticAccept([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027091)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AutomaticOut();
		
		[DispIdAttribute(1745027091)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AutomaticOut([In()] [Out()] ref bool p0);
		
		/// <summary>
		/// AutomaticResetAfterBusy, AutomaticResetAfterDisconnect and AutomaticResetAfterIdle are
		/// three separate properties with ids 1745027090, 1745027089 and 1745027088. Setting one of
		/// them sends nothing for the other two.
		/// </summary>
		[DispIdAttribute(1745027090)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AutomaticResetAfterBusy();
		
		[DispIdAttribute(1745027090)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AutomaticResetAfterBusy([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027089)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AutomaticResetAfterDisconnect();
		
		[DispIdAttribute(1745027089)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AutomaticResetAfterDisconnect([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027088)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_AutomaticResetAfterIdle();
		
		[DispIdAttribute(1745027088)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_AutomaticResetAfterIdle([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027087)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_FilterPrefixes();
		
		/// <summary>
		/// As with every string setter, the text goes across as a BSTR by reference. Nothing on the
		/// managed side checks its format or length before it is sent.
		/// </summary>
		[DispIdAttribute(1745027087)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_FilterPrefixes([In()] [Out()] [MarshalAs(UnmanagedType.BStr)] ref string p0);
		
		[DispIdAttribute(1745027086)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_IgnoreOrigin();
		
		[DispIdAttribute(1745027086)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_IgnoreOrigin([In()] [Out()] ref bool p0);
		
		/// <summary>
		/// The ids jump here from 1745027086 to 1745027083, and again to 1745027081 below, so not
		/// every number in the run belongs to a member of this class. The enumeration travels as
		/// its underlying integer, so a value with no named member still arrives as an undefined
		/// eTAPILineCallStates, and switch code over it needs a default branch.
		/// </summary>
		[DispIdAttribute(1745027083)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern eTAPILineCallStates get_LockCallInfo();
		
		/// <summary>
		/// The enumeration is passed by ref with In and Out like the other setters, so the caller's
		/// variable receives any value the COM side writes back.
		/// </summary>
		[DispIdAttribute(1745027083)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_LockCallInfo([In()] [Out()] ref eTAPILineCallStates p0);
		
		[DispIdAttribute(1745027081)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_DefaultOrigin();
		
		[DispIdAttribute(1745027081)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_DefaultOrigin([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027080)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_EnableConference();
		
		[DispIdAttribute(1745027080)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_EnableConference([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027079)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_EnableTransfer();
		
		[DispIdAttribute(1745027079)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_EnableTransfer([In()] [Out()] ref bool p0);
		
		[DispIdAttribute(1745027078)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern bool get_EnableHold();
		
		[DispIdAttribute(1745027078)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_EnableHold([In()] [Out()] ref bool p0);
		
		/// <summary>
		/// This method and ReloadAllRegistry carry no SpecialName, so they are plain methods rather
		/// than property accessors. Their ids, 1610809404 and 1610809405, come from a separate
		/// range one apart. They take and return nothing, and any failure reported by COM surfaces
		/// as an exception.
		/// </summary>
		[DispIdAttribute(1610809404)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		public virtual extern void ReloadRegistry();
		
		[DispIdAttribute(1610809405)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		public virtual extern void ReloadAllRegistry();
		
		[DispIdAttribute(1745027077)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_ReplaceNumberContaining();
		
		[DispIdAttribute(1745027077)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_ReplaceNumberContaining([In()] [Out()] [MarshalAs(UnmanagedType.BStr)] ref string p0);
		
		[DispIdAttribute(1745027076)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_IgnoreNumberContaining();
		
		[DispIdAttribute(1745027076)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_IgnoreNumberContaining([In()] [Out()] [MarshalAs(UnmanagedType.BStr)] ref string p0);
		
		/// <summary>
		/// Integer members marshal as 32-bit signed values. Nothing here rejects a negative or
		/// out-of-range number before it is sent, so any limits are applied only by the COM side.
		/// </summary>
		[DispIdAttribute(1745027075)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern int get_TransferDialDelay();
		
		[DispIdAttribute(1745027075)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_TransferDialDelay([In()] [Out()] ref int p0);
		
		[DispIdAttribute(1745027074)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern int get_LineMakeCallDelay();
		
		/// <summary>
		/// Example: int d = 500; set_LineMakeCallDelay(ref d). On return, d holds whatever the COM
		/// side wrote back, and get_LineMakeCallDelay reads the stored value from the object.
		/// </summary>
		[DispIdAttribute(1745027074)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_LineMakeCallDelay([In()] [Out()] ref int p0);
		
		[DispIdAttribute(1745027073)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern int get_RetryOpen();
		
		[DispIdAttribute(1745027073)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_RetryOpen([In()] [Out()] ref int p0);
		
		/// <summary>
		/// StringCorrection holds the lowest id of the property run, 1745027072, while AKZ at the
		/// top holds the highest, 1745027129.
		/// </summary>
		[DispIdAttribute(1745027072)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern int get_StringCorrection();
		
		[DispIdAttribute(1745027072)]
		[MethodImplAttribute(MethodImplOptions.InternalCall)]
		[SpecialNameAttribute()]
		public virtual extern void set_StringCorrection([In()] [Out()] ref int p0);
	}
}
