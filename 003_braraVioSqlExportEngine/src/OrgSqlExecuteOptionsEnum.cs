using System;

namespace braraVio.SqlExport.Engine;

/// <summary>
/// How a command runs on the SQL connection: NoRecords runs it without a result set, CantIgnoreErrors
/// marks a command whose failure stops the export, Replicate one that changes a replicated table.
/// </summary>
[Flags]
public enum OrgSqlExecuteOptionsEnum
{
	Normal = 0x0,
	CantIgnoreErrors = 0x1,
	NoRecords = 0x2,
	Replicate = 0x4
}
