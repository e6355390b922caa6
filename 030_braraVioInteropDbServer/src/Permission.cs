using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace braraVio.Interop.DbServer {

	/// <summary>
	/// Permission object.
	/// </summary>
	[ComImport()]
	[Guid("BA8E48BE-7F6E-461F-AEF2-01CDC51BEA9F")]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface Permission
	{
		//	Properties
		/// <summary>
		/// (Internal use only) OID.
		/// </summary>
		[DispId(1610743808)]
		string _Oid
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.BStr)]
			[DispId(1610743808)]
			[TypeLibFunc((short)64)]
			get;
		}

		/// <summary>
		/// Parent object (*.Permissions).
		/// </summary>
		[DispId(1610743809)]
		Permissions Parent
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			[DispId(1610743809)]
			get;
		}

		//	Methods
		/// <summary>
		/// Drop this Permission object.
		/// </summary>
		[DispId(1610743810)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void Drop();

		//	Properties
		/// <summary>
		/// Name of the Permission.
		/// </summary>
		[DispId(1610743811)]
		string Name
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.BStr)]
			[DispId(1610743811)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1610743811)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		/// <summary>
		/// (Internal Use) Permitted Users.
		/// </summary>
		[DispId(1610743812)]
		PermittedUsers Users1
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			[DispId(1610743812)]
			[TypeLibFunc((short)65)]
			get;
		}

		/// <summary>
		/// (Internal Use) Windows Security Descriptor.
		/// </summary>
		[DispId(1610743813)]
		string WindowsSD
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.BStr)]
			[DispId(1610743813)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1610743813)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		//	Indexer Properties
		/// <summary>
		/// Returns True if the specified user is permitted.
		/// </summary>
		/// <param name="varUser">
		/// [in,optional]<br />
		/// Enum: Boolean, String, Number or Recordset.<br />
		/// Boolean: Boolean value True (-1).<br />
		/// String: Name of a valid user on this database.<br />
		/// Number: Index of a valid user on this database.<br />
		/// Recordset: Current record in the recordset must contain fields<br />
		/// memberName,&#160;Name or&#160;userName, <br />
		/// UserName or&#160;ID, <br />Id or&#160;uid, <br />uId or<br />uID.
		/// </param>
		/// <returns>
		/// True if the specified user is permitted.
		/// </returns>
		[DispId(1610743815)]
		[IndexerName("IsPermitted")]
		bool this[[Optional][MarshalAs(UnmanagedType.Struct)][In]object varUser]
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1610743815)]
			get;
		}

		//	Property Accessors
		/// <summary>
		/// <b>[Get]</b> Member Permissions.
		/// </summary>
		/// <param name="Type">
		/// [in]
		/// Enum: <em>OrgDbMemberPermissionsEnum</em>.<br />
		/// <see cref="braraVio.Interop.DbServer.OrgDbMemberPermissionsEnum"/>.<br />
		/// </param>
		/// <returns>
		/// The requested MemberPermissions object.<br />
		/// Note: A new MemberPermissions object is returned for each request.
		/// </returns>
		[DispId(1610743816)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		[SpecialName]
		MemberPermissions get_Permissions([Optional, DefaultParameterValue(OrgDbMemberPermissionsEnum.ORGDB_PERM_MEMBER), In]
											OrgDbMemberPermissionsEnum Type);

		/// <summary>
		/// <b>[Get]</b> Permitted Users.
		/// </summary>
		/// <param name="Type">
		/// [in]
		/// Enum: <em>OrgDbMemberPermissionsEnum</em>.<br />
		/// <see cref="braraVio.Interop.DbServer.OrgDbMemberPermissionsEnum"/>.<br />
		/// </param>
		/// <returns>
		/// The requested PermittedUsers object.<br />
		/// Note: A new PermittedUsers object is returned for each request.
		/// </returns>
		[DispId(1610743817)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		[SpecialName]
		PermittedUsers get_Users([Optional, DefaultParameterValue(OrgDbMemberPermissionsEnum.ORGDB_PERM_MEMBER), In]
									OrgDbMemberPermissionsEnum Type);

		//	Properties
		/// <summary>
		/// Properties for this Permission.
		/// </summary>
		/// <value>Read-only</value>
		[DispId(1610743819)]
		Properties Properties
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			[DispId(1610743819)]
			get;
		}

		/// <summary>
		/// Comment for the Permission.
		/// </summary>
		[DispId(1610743820)]
		string Comment
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.BStr)]
			[DispId(1610743820)]
			[TypeLibFunc((short)65)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1610743820)]
			[TypeLibFunc((short)65)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		/// <summary>
		/// Item index object in *.Parent collection.
		/// </summary>
		[DispId(1610743822)]
		int ItemIndex
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1610743822)]
			get;
		}
		
	}

}
