/*
 * Embedded COM interop declaration of Outlook's Attachment interface, matched by GUID through
 * TypeIdentifier. It exposes the read-only Parent, marshalled as IDispatch, and FileName,
 * marshalled as BSTR, each bound to its DispId.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Outlook
{
#pragma warning disable CS1591
	[Guid("00063007-0000-0000-C000-000000000046")]
	[TypeIdentifier]
	[ComImport]
	public interface Attachment
	{
		[DispId(113)]
		object Parent
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(113)]
			[return: MarshalAs(UnmanagedType.IDispatch)]
			get;
		}

		[DispId(14084)]
		string FileName
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(14084)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

	}
}
