using System.Runtime.InteropServices;

namespace braraVio.Interop.DbServer
{
	/// <summary>enum OrgDbOpenEnum</summary>
	[TypeIdentifier("b0a04808-c47f-462e-84f3-00636d889e24", "braraVio.Interop.DbServer.OrgDbOpenEnum")]
	public enum OrgDbOpenEnum
	{
		/// <summary>const 0</summary>
		ORGDB_OPEN_NORMAL = 0x0,
		/// <summary>const 16</summary>
		ORGDB_OPEN_EXCLUSIVE = 0x10,
		/// <summary>const 32</summary>
		ORGDB_OPEN_READONLY = 0x20,
		/// <summary>const 256</summary>
		ORGDB_OPEN_NEWSESSION = 0x100,
		/// <summary>const 8192</summary>
		ORGDB_OPEN_AUTOCOMPACT = 0x2000,
		/// <summary>const 16384</summary>
		ORGDB_OPEN_DELETEJOURNAL = 0x4000,
		/// <summary>const 65536</summary>
		ORGDB_OPEN_ADMIN_DATABASE = 0x10000,
		/// <summary>const 131072</summary>
		ORGDB_OPEN_ADMIN_USERS = 0x20000,
		/// <summary>const 196608</summary>
		ORGDB_OPEN_ADMIN_ALL = 0x30000
	}
}
