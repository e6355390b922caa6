using System.Runtime.InteropServices;

namespace braraVio.Interop.DbServer
{
	/// <summary>enum OrgDbTransactionTypesEnum</summary>
	[TypeIdentifier("b0a04808-c47f-462e-84f3-00636d889e24", "braraVio.Interop.DbServer.OrgDbTransactionTypesEnum")]
	public enum OrgDbTransactionTypesEnum
	{
		/// <summary>const 0</summary>
		ORGDB_XTYPE_ALL = 0x0,
		/// <summary>const 1</summary>
		ORGDB_XTYPE_KS = 0x1,
		/// <summary>const 2</summary>
		ORGDB_XTYPE_SQL = 0x2,
		/// <summary>const 4</summary>
		ORGDB_XTYPE_TABLE = 0x4,
		/// <summary>const 8</summary>
		ORGDB_XTYPE_DOCUMENT = 0x8,
		/// <summary>const -2147483648</summary>
		ORGDB_XTYPE_LOCKNOW = -2147483648
	}
}
