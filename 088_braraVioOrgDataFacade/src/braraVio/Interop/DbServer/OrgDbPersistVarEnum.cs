/*
 * Storage kinds for a persisted variable; TypeIdentifier gives the enum a COM type-equivalence
 * identity, so matching embedded interop copies count as one type.
 */
namespace braraVio.Interop.DbServer
{
    using System.Runtime.InteropServices;

	[TypeIdentifier("b0a04808-c47f-462e-84f3-00636d889e24", "braraVio.Interop.DbServer.OrgDbPersistVarEnum")]
	public enum OrgDbPersistVarEnum
	{
		ORGDB_PERSISTVAR_NORMAL = 0,
		ORGDB_PERSISTVAR_ARRAY = 1,
		ORGDB_PERSISTVAR_DYNAMICARRAY = 2,
		ORGDB_PERSISTVAR_NOFIXRELATIONS = 32, // 0x00000020
	}
}
