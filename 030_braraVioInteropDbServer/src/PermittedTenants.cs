using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace braraVio.Interop.DbServer {
	/// <summary>
	/// PermittedTenants collection.
	/// </summary>
	[ComImport]
	[Guid("67AC7923-D27C-4090-8E5D-C2255860B795")]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface PermittedTenants : OrgDbCollection
	{
		//	Properties
		/// <summary>
		/// Number of item objects in the collection.
		/// </summary>
		[DispId(1610743808)]
		int Count
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1610743808)]
			get;
		}

		/// <summary>
		/// _NewEnum [Restricted]
		/// </summary>
		[DispId(-4)]
		[TypeLibFunc((short)1)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", MarshalCookie = "")]
		new System.Collections.IEnumerator GetEnumerator();

		//	Methods
		/// <summary>
		/// Refresh the collection. <em>DATA may be destroyed.</em>
		/// </summary>
		[DispId(1610809344)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		new void Refresh();

		//	Properties
		/// <summary>
		/// Parent object.
		/// </summary>
		[DispId(1610874880)]
		Table Parent
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			[DispId(1610874880)]
			get;
		}

		[DispId(0)]
		Tenant this[[MarshalAs(UnmanagedType.Struct)] [In] object varItem]
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			[DispId(0)]
			get;
		}

		//	Methods
		/// <summary>
		/// Add a new tenant object to the permitted users collection.
		/// </summary>
		/// <param name="varTenant">
		/// [in,optional]<br />
		/// Enum: AnsiString, Number or Recordset.<br />
		/// String:&#160;Name of a valid tenant on this database.<br />
		/// Number: Index of a valid tenant on this database.<br />
		/// Recordset: Current record in the recordset must contain fields<br />
		/// tenantName, Name or&#160;tenant, <br />Tenant or&#160;tuid, <br />tuId or<br />tuID.
		/// </param>
		[DispId(1610874882)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void Add(
			[Optional][MarshalAs(UnmanagedType.Struct)][In]object varTenant);

		/// <summary>
		/// Remove a Tenant object from the permitted users collection.
		/// </summary>
		/// <param name="varTenant">
		/// [in,optional]<br />
		/// Enum: AnsiString, Number or Recordset.<br />
		/// String: Name of a valid tenant on this database.<br />
		/// Number: Index of a valid tenant on this database.<br />
		/// Recordset: Current record in the recordset must contain<br />
		/// field tuid, tuId or tuID.
		/// </param>
		[DispId(1610874883)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void Remove(
			[Optional][MarshalAs(UnmanagedType.Struct)][In]object varTenant);

		/// <summary>
		/// Returns true if specified tenant is a member of this collection.
		/// </summary>
		/// <param name="varTenant">
		/// [in,optional]<br />
		/// Enum: AnsiString, Number or Recordset.<br />
		/// AnsiString:&#160;Name of a valid tenant name on this database.<br />
		/// Number: Index of a valid tenant on this database.<br />
		/// Recordset: Current record in the recordset must contain field<br />
		/// memberTo, tuid, tuId or tuID.
		/// </param>
		/// <returns>
		/// True if specified tenant is a member of this collection.
		/// </returns>
		[DispId(1610874884)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		bool IsMember(
			[Optional][MarshalAs(UnmanagedType.Struct)][In]object varTenant);

		/// <summary>
		/// Get or Set <b>True</b> if all&#160;<em>New</em>&#160;Tenant objects<br />
		/// are implicitly added to this collection (Parser only, default&#160;<b>True</b>).
		/// </summary>
		[DispId(1610874885)]
		bool IncludeNew
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1610874885)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1610874885)]
			[param:In]
			set;
		}

	}
}
