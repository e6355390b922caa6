/*
 * Declares the dual COM interface for a single native binary item held in a BinaryObjects
 * collection, carrying name and title text, a size, read and write permissions, properties and its
 * data. Data moves either as BSTR strings through Read and Write, which take an offset and a byte
 * count, or as arrays through ReadBytes and WriteBytes. Every member is an InternalCall stub that
 * forwards through the COM wrapper, and member order fixes the vtable slots.
 */
namespace braraVio.Interop.DbServer
{
	using System;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;

	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("D87CE565-E1DA-4362-8A63-48E441F36494"), ComImport]
	public interface BinaryObject
	{
		/// <summary>
		/// Marked restricted in the type library, so late-bound scripting hosts are not meant to
		/// call it, but early-bound C# still can.
		/// </summary>
		[DispId(1610743808)]
		string _Oid
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1610743808)]
			[TypeLibFunc(TypeLibFuncFlags.FRestricted)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(1610743809)]
		BinaryObjects Parent
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1610743809)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(1610743810)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void Drop();

		[DispId(1610743811)]
		string Name
		{
			[DispId(1610743811)]
			[return: MarshalAs(UnmanagedType.BStr)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
			// The setter is restricted and hidden while the getter is public, so Name can be read
			// freely but renaming is kept out of type library browsers and scripting.
			[DispId(1610743811)]
			[TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
			[param: MarshalAs(UnmanagedType.BStr), In]
			[MethodImpl(MethodImplOptions.InternalCall)]
			set;
		}

		[DispId(1610743812)]
		string Title
		{
			[DispId(1610743812)]
			[return: MarshalAs(UnmanagedType.BStr)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
			[DispId(1610743812)]
			[param: MarshalAs(UnmanagedType.BStr), In]
			[MethodImpl(MethodImplOptions.InternalCall)]
			set;
		}

		[DispId(1610743814)]
		int Bytes
		{
			[DispId(1610743814)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
			[DispId(1610743814)]
			[param: In]
			[MethodImpl(MethodImplOptions.InternalCall)]
			set;
		}

		/// <summary>
		/// Returns the requested range as a BSTR; Write below is its counterpart and takes the same
		/// offset and byte count plus the string to store.
		/// </summary>
		[DispId(1610743816)]
		[TypeLibFunc(TypeLibFuncFlags.FRestricted)]
		[return: MarshalAs(UnmanagedType.BStr)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		string Read([In] int lOffset, [In] int lBytes);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[TypeLibFunc(TypeLibFuncFlags.FRestricted)]
		[DispId(1610743817)]
		void Write([In] int lOffset, [In] int lBytes, [MarshalAs(UnmanagedType.BStr), In] string bstrData);

		[DispId(1610743818)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void Lock();

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610743819)]
		void Unlock();

		[DispId(1610743820)]
		bool CanRead
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1610743820)]
			get;
		}

		[DispId(1610743821)]
		bool CanWrite
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1610743821)]
			get;
		}

		/// <summary>
		/// The accessors are declared as separate SpecialName methods because the getter returns a
		/// Permission interface while the setter takes a VARIANT, and a single C# property type
		/// cannot express both.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1610743822)]
		[return: MarshalAs(UnmanagedType.Interface)]
		Permission get_ReadPermission();

		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1610743822)]
		void set_ReadPermission([MarshalAs(UnmanagedType.Struct), In] object ppPermission);

		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1610743824)]
		[return: MarshalAs(UnmanagedType.Interface)]
		Permission get_WritePermission();

		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1610743824)]
		void set_WritePermission([MarshalAs(UnmanagedType.Struct), In] object ppPermission);

		[DispId(1610743826)]
		string DisplayName1
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1610743826)]
			[TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610743827)]
		Array ReadBytes([In] int lOffset, [In] int lBytes);

		/// <summary>
		/// The array is passed by reference, so the native side may replace the SAFEARRAY that the
		/// caller sees after the call.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610743828)]
		void WriteBytes([In] ref Array ppsaData);

		/// <summary>
		/// IndexerName turns this indexed property into a C# indexer that is compiled under the
		/// name DisplayName; Options falls back to ORGDB_DISPLAYNAME_NORMAL when it is not given.
		/// </summary>
		[DispId(1610743829)]
		[IndexerName("DisplayName")]
		string this[[In] OrgDbDisplayNameEnum Options = OrgDbDisplayNameEnum.ORGDB_DISPLAYNAME_NORMAL]
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1610743829)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		/// <summary>
		/// This has the same split as the permissions: the getter returns a ParserRequest
		/// interface, but the setter accepts a VARIANT.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1610743830)]
		[return: MarshalAs(UnmanagedType.Interface)]
		ParserRequest get_TitlePrq();

		[DispId(1610743830)]
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName]
		void set_TitlePrq([MarshalAs(UnmanagedType.Struct), In] object ppTitlePrq);

		[DispId(1610743832)]
		string StaticTitle
		{
			[DispId(1610743832)]
			[return: MarshalAs(UnmanagedType.BStr)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
			[DispId(1610743832)]
			[param: MarshalAs(UnmanagedType.BStr), In]
			[MethodImpl(MethodImplOptions.InternalCall)]
			set;
		}

		[DispId(1610743835)]
		Properties Properties
		{
			[DispId(1610743835)]
			[return: MarshalAs(UnmanagedType.Interface)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(1610743836)]
		string Comment
		{
			[TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1610743836)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
			[param: MarshalAs(UnmanagedType.BStr), In]
			[DispId(1610743836)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			set;
		}

		[DispId(1610743838)]
		int ItemIndex
		{
			[DispId(1610743838)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}
	}
}
