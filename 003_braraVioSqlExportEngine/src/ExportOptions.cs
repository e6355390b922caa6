/*
 * Two flag sets for export options: ExportOptionsEnum, visible to COM callers, and
 * ExportOptionsInternal, which the engine tests. The public bits 0x1 to 0x400 have the same values
 * as the internal options of matching meaning, so a cast between the two enums keeps them.
 */
using System;
using System.Runtime.InteropServices;

namespace braraVio.SqlExport.Engine;

[ComVisible(true)]
[Guid("ED328596-659B-4F7C-AC57-1427CC9EF555")]
[Flags]
public enum ExportOptionsEnum
{
	OSE_EXPORT_FROM_ODB = 0x1,
	OSE_EXPORT_FROM_SQL = 0x2,
	OSE_EXPORT_MAKE_CONSISTENT = 0x4,
	/// <summary>
	/// A zero member: HasFlag(StructureOnly) is true for any value, and it is what remains when no
	/// other bit is set.
	/// </summary>
	OSE_EXPORT_STRUCTURE_ONLY = 0x0,
	OSE_EXPORT_SCRIPTS_ONLY = 0x8,
	OSE_EXPORT_DROP_EXISTING_SQL_DB = 0x40,
	OSE_EXPORT_IGNORE_MISSING_OBJECTS = 0x80,
	OSE_EXPORT_FORCE_REINDEX = 0x200,
	OSE_EXPORT_FORCE_NO_REUSE = 0x400,
	// The names that the GUI (123) gives the same options.
	ExportFromOdb = OSE_EXPORT_FROM_ODB,
	ExportFromSql = OSE_EXPORT_FROM_SQL,
	MakeConsistent = OSE_EXPORT_MAKE_CONSISTENT,
	StructureOnly = OSE_EXPORT_STRUCTURE_ONLY,
	ExecuteScriptsOnly = OSE_EXPORT_SCRIPTS_ONLY,
	DeleteExisting = OSE_EXPORT_DROP_EXISTING_SQL_DB,
	ExportMissingObjects = OSE_EXPORT_IGNORE_MISSING_OBJECTS,
	ForceIndex = OSE_EXPORT_FORCE_REINDEX,
	ForceTableRebuild = OSE_EXPORT_FORCE_NO_REUSE
}


[Flags]
public enum ExportOptionsInternal
{
	/// <summary>
	/// SwitchesBase equals DropExistingSqlDb, and PrivateBase equals RebuildIndexes. Bits from
	/// PrivateBase upward exist only in the internal enum.
	/// </summary>
	SwitchesBase = 0x40,
	PrivateBase = 0x800,
	StructureOnly = 0x0,
	ExportFromOdb = 0x1,
	ExportFromSql = 0x2,
	MakeConsistent = 0x4,
	ScriptsOnly = 0x8,
	DropExistingSqlDb = 0x40,
	IgnoreMissingObjects = 0x80,
	ForceReindex = 0x200,
	ForceNoReuse = 0x400,
	RebuildIndexes = 0x800,
	CheckUniqueIndexes = 0x1000,
	OpenImportConnection = 0x2000,
	ImportDocumentsFromSql = 0x4000,
	RecordsFromOdb = 0x8000,
	RecordsFromSql = 0x10000,
	RenameSourceSqlDb = 0x40000,
	FailIfSourceIsSql = 0x80000,
	FailIfSourceIsKs = 0x100000,
	ExportInplace = 0x200000,
	UseDbConnectionString = 0x400000,
	NestedReadPermissionTriggers = 0x800000,
	DebugReadPermissionTriggers = 0x1000000,
	LinkedTableTenantsStorage = 0x2000000,
	UpdateFullTexts = 0x4000000,
	/// <summary>
	/// The Ex members are combinations. ExportFromOdbEx is RebuildIndexes | CheckUniqueIndexes |
	/// RecordsFromOdb | CopyOdb | FailIfSourceIsSql. ExportFromSqlEx is OpenImportConnection |
	/// ImportDocumentsFromSql | RecordsFromSql | CopyOdb | FailIfSourceIsSql. MakeConsistentEx is
	/// IgnoreMissingObjects | OpenImportConnection | RecordsFromSql | RenameSourceSqlDb |
	/// FailIfSourceIsKs | ExportInplace | UseDbConnectionString.
	/// </summary>
	ExportFromOdbEx = 0xa9800,
	ExportFromSqlEx = 0xb6000,
	MakeConsistentEx = 0x752080,
	CopyOdb = 0x20000,
	// The GUI's (123) test of a database file opens it with no option set.
	Test = StructureOnly
}
