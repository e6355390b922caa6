/*
 * Declares a COM-imported interface for a form control, so every call is forwarded to the native
 * object identified by the Guid and each member carries a DispId for late-bound callers. Most
 * values are other COM objects (ParserRequest, PersistVar), read through get-only properties or
 * get_ methods and written through separate set_ methods that take the value marshaled as a
 * VARIANT. With no InterfaceType attribute the interface is dual, so its declaration order defines
 * the vtable slots.
 */
namespace braraVio.Interop.Data
{
	using System;
	using System.Reflection;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;
	using braraVio.Interop.DbServer;

	[Guid("8d553ee8-520c-498a-a00f-5faafe5d7b7f")]
	[TypeLibType(4176)]
	[DefaultMember("Value")]
	[ComImport]
	public partial interface _FormControl
	{
		/// <summary>
		/// Member order must match the native vtable; inserting, removing or reordering a
		/// declaration shifts every later slot and makes calls land on the wrong native method.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030003)]
		void Drop();
		/// <summary>
		/// This is the read side of DispId 0x60030007; set_ParserRequest, which shares the DispId,
		/// is the write side and takes an object marshaled as a VARIANT rather than a typed
		/// interface.
		/// </summary>
		[DispId(0x60030007)]
		ParserRequest ParserRequest { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030007)] [return: MarshalAs(UnmanagedType.Interface)] get; }
		/// <summary>
		/// If the caller omits them, the index defaults to 0 and the large-icon flag to false.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003000d)]
		void SetIcon([In, MarshalAs(UnmanagedType.BStr)] string bstrFileName, [In] int lIndex = 0, [In] bool bLargeIcon = false);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030022)]
		void SetFocus();
		/// <summary>
		/// Returns the name as a BSTR, and the out flag reports the same user-macro flag that
		/// SetMacroName accepts.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030023)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetMacroName([Out, Optional] out bool pbUserMacro);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030024)]
		void SetMacroName([In, MarshalAs(UnmanagedType.BStr)] string bstrMacroName, [In, Optional] bool bUserMacro);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003002a)]
		void SaveIcon([In, MarshalAs(UnmanagedType.BStr)] string bstrFileName);
		/// <summary>
		/// The getter returns a managed Array marshaled from a SAFEARRAY, and set_CustomProps on
		/// the same DispId writes one, passing the array by reference.
		/// </summary>
		[DispId(0x60030031)]
		Array CustomProps { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030031)] get; }
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030031)]
		void set_CustomProps([In] ref Array ppsaData);
		/// <summary>
		/// The ToolTip and ViewState ParserRequest members use different DispIds from ToolTipPrq
		/// and ViewStatePrq, so each pair reaches a distinct native property.
		/// </summary>
		[DispId(0x60030035)]
		ParserRequest ToolTipParserRequest { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030035), TypeLibFunc(0x40)] [return: MarshalAs(UnmanagedType.Interface)] get; }
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030037)]
		[TypeLibFunc(0x40)]
		[return: MarshalAs(UnmanagedType.Interface)]
		ParserRequest get_ViewStateParserRequest();
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030007)]
		void set_ParserRequest([In, MarshalAs(UnmanagedType.Struct)] object ppParserRequest);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030035)]
		[TypeLibFunc(0x40)]
		void set_ToolTipParserRequest([In, MarshalAs(UnmanagedType.Struct)] object ppParserRequest);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030037)]
		[TypeLibFunc(0x40)]
		void set_ViewStateParserRequest([In, MarshalAs(UnmanagedType.Struct)] object ppParserRequest);
		[DispId(0x60030042)]
		ParserRequest FontPrq { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030042)] [return: MarshalAs(UnmanagedType.Interface)] get; }
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030042)]
		void set_FontPrq([In, MarshalAs(UnmanagedType.Struct)] object ppFontPrq);
		/// <summary>
		/// Unlike the other object-valued properties, this one returns a PersistVar and is written
		/// through set_LookupValues as a VARIANT.
		/// </summary>
		[DispId(0x60030045)]
		PersistVar LookupValues { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030045)] [return: MarshalAs(UnmanagedType.Interface)] get; }
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030045)]
		void set_LookupValues([In, MarshalAs(UnmanagedType.Struct)] object ppPersistVar);
		/// <summary>
		/// If Options is omitted, the call uses ORGDATA_SETCONTROLVALUE_NORMAL.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003004b)]
		void SetValue([In, MarshalAs(UnmanagedType.Struct)] object varValue, [In] OrgDataSetControlValueOptionsEnum Options = OrgDataSetControlValueOptionsEnum.ORGDATA_SETCONTROLVALUE_NORMAL);
		/// <summary>
		/// The getter is declared as a plain method rather than a property, so callers invoke
		/// get_ToolTipPrq() directly.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003004d)]
		[return: MarshalAs(UnmanagedType.Interface)]
		ParserRequest get_ToolTipPrq();
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003004d)]
		void set_ToolTipPrq([In, MarshalAs(UnmanagedType.Struct)] object ppPrq);
		[DispId(0x6003004f)]
		ParserRequest ViewStatePrq { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003004f)] [return: MarshalAs(UnmanagedType.Interface)] get; }
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003004f)]
		void set_ViewStatePrq([In, MarshalAs(UnmanagedType.Struct)] object ppPrq);
	}
}
