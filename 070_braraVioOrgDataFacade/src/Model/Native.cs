/*
 * Mirrors a native application-session record so it can be marshalled to and from unmanaged memory
 * in sequential layout. AppSessionData nests a WindowPlacement, which is built from NativePoint
 * and NativeRect, and an Area. Each hex comment is a byte offset, and changing a field's type,
 * marshalling or order moves all later offsets.
 */
namespace braraVio.OrgDataFacade.Model {
	using System;
	using System.Runtime.InteropServices;

	[StructLayout(LayoutKind.Sequential, CharSet=CharSet.Unicode)]
	internal struct AppSessionData {
		[MarshalAs(UnmanagedType.U4)]
		public uint Version; // 0x00000000
		/// <summary>
		/// WindowPlacement is 0x2C bytes (three uints, two 8-byte points and a 16-byte rect), so
		/// the first Guid starts at 4 + 0x2C = 0x30.
		/// </summary>
		public WindowPlacement Placement; // 0x00000004
		[MarshalAs(UnmanagedType.Struct)]
		public Guid ActiveWorkspaceGroupOid; // 0x00000030
		[MarshalAs(UnmanagedType.Struct)]
		public Guid ActiveWorkspaceOid; // 0x00000040
		[MarshalAs(UnmanagedType.Struct)]
		public Guid ActiveTableLayoutOid; // 0x00000050
		/// <summary>
		/// Dummy fills the four bytes between the last Guid, which ends at 0x60, and
		/// AreaObjectEditor at 0x64.
		/// </summary>
		public int Dummy; // 0x00000060
		public Area AreaObjectEditor; // 0x00000064
		[MarshalAs(UnmanagedType.I4)]
		public int SelectViewWidth; // 0x00000074
		public byte SelectViewOptions; // 0x00000078
		/// <summary>
		/// Sequential layout aligns this double to 8 bytes: SelectViewOptions ends at 0x79, so
		/// seven padding bytes place the double at 0x80.
		/// </summary>
		[MarshalAs(UnmanagedType.R8)]
		public double PopupMemoChars; // 0x00000080
		[MarshalAs(UnmanagedType.Struct)]
		public Guid CommandBarStateUse; // 0x00000088
		[MarshalAs(UnmanagedType.Struct)]
		public Guid CommandBarStateCfg; // 0x00000098
		/// <summary>
		/// UnmanagedType.Bool marshals as a four-byte Win32 BOOL, so the last field ends at 0xAC.
		/// Because the double needs 8-byte alignment, the marshalled size rounds up to 0xB0.
		/// </summary>
		[MarshalAs(UnmanagedType.Bool)]
		public bool UnminimizeCommandBar; // 0x000000A8
	}

	[StructLayout(LayoutKind.Sequential, CharSet=CharSet.Unicode)]
	internal struct Area {
		[MarshalAs(UnmanagedType.I4)]
		public int X; // 0x00000000
		[MarshalAs(UnmanagedType.I4)]
		public int Y; // 0x00000004
		[MarshalAs(UnmanagedType.I4)]
		public int Cx; // 0x00000008
		[MarshalAs(UnmanagedType.I4)]
		public int Cy; // 0x0000000C
	}

	[StructLayout(LayoutKind.Sequential, CharSet=CharSet.Unicode)]
	internal struct NativePoint {
		[MarshalAs(UnmanagedType.I4)]
		public int X; // 0x00000000
		[MarshalAs(UnmanagedType.I4)]
		public int Y; // 0x00000004
	}

	[StructLayout(LayoutKind.Sequential, CharSet=CharSet.Unicode)]
	internal struct NativeRect {
		[MarshalAs(UnmanagedType.I4)]
		public int Left; // 0x00000000
		[MarshalAs(UnmanagedType.I4)]
		public int Top; // 0x00000004
		[MarshalAs(UnmanagedType.I4)]
		public int Right; // 0x00000008
		[MarshalAs(UnmanagedType.I4)]
		public int Bottom; // 0x0000000C
	}

	/// <summary>
	/// Same field order and sizes as the Win32 WINDOWPLACEMENT structure.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet=CharSet.Unicode)]
	internal struct WindowPlacement {
		[MarshalAs(UnmanagedType.U4)]
		public uint Length; // 0x00000000
		[MarshalAs(UnmanagedType.U4)]
		public uint Flags; // 0x00000004
		[MarshalAs(UnmanagedType.U4)]
		public uint ShowCmd; // 0x00000008
		public NativePoint MinPosition; // 0x0000000C
		public NativePoint MaxPosition; // 0x00000014
		public NativeRect NormalPosition; // 0x0000001C
	}
}
