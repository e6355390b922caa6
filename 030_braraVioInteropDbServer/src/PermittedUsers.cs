using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace braraVio.Interop.DbServer {
	/// <summary>
	/// PermittedUsers collection.
	/// </summary>
	[ComImport]
	[Guid("36015C85-4683-46F3-8B19-F233A31CD4E6")]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface PermittedUsers : OrgDbCollection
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
		Permission Parent
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			[DispId(1610874880)]
			get;
		}

		[DispId(0)]
		User this[[MarshalAs(UnmanagedType.Struct)] [In] object varItem]
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			[DispId(0)]
			get;
		}

		//	Methods
		/// <summary>
		/// Add a new user object to the permitted users collection.
		/// </summary>
		/// <param name="varUser">
		/// [in]
		/// Enum: AnsiString, Number or Recordset.<br />
		/// String:&#160;Name of a valid user on this database.<br />
		/// Number: Index of a valid user on this database.<br />
		/// Recordset: Current record in the recordset must contain fields<br />
		/// memberName, Name or&#160;userName, <br />UserName or&#160;ID, <br />Id or&#160;uid, <br />uId or<br />uID.
		/// </param>
		[DispId(1610874882)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void Add([MarshalAs(UnmanagedType.Struct)][In]object varUser);

		/// <summary>
		/// Remove a user object from the permitted users collection.
		/// </summary>
		/// <param name="varUser">
		/// [in]<br />
		/// Enum: AnsiString, Number or Recordset.<br />
		/// String: Name of a valid user on this database.<br />
		/// Number: Index of a valid user on this database.<br />
		/// Recordset: Current record in the recordset must contain <br />
		/// field uid, uId or uID.
		/// </param>
		[DispId(1610874883)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void Remove([MarshalAs(UnmanagedType.Struct)][In]object varUser);

		/// <summary>
		/// Returns true if specified user is a member of this collection.
		/// </summary>
		/// <param name="varUser">
		/// [in,optional]<br />
		/// Enum: AnsiString, Number or Recordset.<br />
		/// AnsiString:&#160;Name of a valid user name on this database.<br />
		/// Number: Index of a valid user on this database.<br />
		/// Recordset: Current record in the recordset must contain field<br />
		/// memberTo, uid, uId or uID.
		/// </param>
		/// <returns>
		/// True if specified user is a member of this collection.
		/// </returns>
		[DispId(1610874884)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		bool IsMember([Optional][MarshalAs(UnmanagedType.Struct)][In]object varUser);

		/// <summary>
		/// Permitted user type: MemberPermission or GrantUserPermission.<br />
		/// <br />
		/// See <see cref="braraVio.Interop.DbServer.OrgDbMemberPermissionsEnum"/>.<br />
		/// </summary>
		[DispId(1610874885)]
		OrgDbMemberPermissionsEnum Type
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1610874885)]
			get;
		}

	}
}
