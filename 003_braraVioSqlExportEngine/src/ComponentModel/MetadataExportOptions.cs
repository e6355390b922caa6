/*
 * Bit flags that select which parts of a database an export writes, in three groups each covered
 * by a mask: metadata bits 0x1 to 0x80 (MetadataMask), layout and macro bits 0x100 to 0x2000
 * (LayoutMask), and document-processing bits 0x10000 to 0x800000 (DocumentsMask); the second block
 * of names are aliases with the same values.
 */
using System;

namespace braraVio.SqlExport.Engine.ComponentModel;

[Flags]
public enum MetadataExportOptions
{
	None = 0,
	Security = 1,
	Licenses = 2,
	Tables = 4,
	PersistVars = 8,
	CustomFunctions = 0x10,
	DatabaseOptions = 0x20,
	BinaryObjects = 0x40,
	Tenants = 0x80,
	MetadataMask = 0xff,
	LayoutFonts = 0x100,
	LayoutFrames = 0x200,
	LayoutSymbols = 0x400,
	LayoutWorkspaces = 0x800,
	LayoutWorkspaceGroups = 0x1000,
	UserMacros = 0x2000,
	/// <summary>
	/// VbaModules (0x4000) lies outside LayoutMask, and Verbose (0x8000) lies outside all three
	/// masks, so masking with LayoutMask drops both.
	/// </summary>
	VbaModules = 0x4000,
	LayoutMask = 0x3f00,
	DocumentsCreateIndexes = 0x10000,
	DocumentsRecreateIndexes = 0x20000,
	DocumentsCreateThumbs = 0x40000,
	DocumentsRecreateThumbs = 0x80000,
	DocumentsIsFastMode = 0x200000,
	DocumentsKeepTempFiles = 0x400000,
	DocumentsKeepTempFolder = 0x800000,
	/// <summary>
	/// DocumentsMask also spans bit 0x100000, which no member names.
	/// </summary>
	DocumentsMask = 0xff0000,
	Verbose = 0x8000,
	// The names that the GUI (123) gives the same options.
	MetadataUsersPermissions = Security,
	MetadataLicenses = Licenses,
	MetadataTables = Tables,
	MetadataPersistVars = PersistVars,
	MetadataCustomFunctions = CustomFunctions,
	Header = DatabaseOptions,
	MetadataBinaryObjects = BinaryObjects,
	MetadataTenants = Tenants,
	Workspaces = LayoutWorkspaces,
	WorkspaceGroups = LayoutWorkspaceGroups,
	CreateIndex = DocumentsCreateIndexes,
	ReCreateIndex = DocumentsRecreateIndexes,
	CreateThumbnails = DocumentsCreateThumbs,
	ReCreateThumbnails = DocumentsRecreateThumbs,
	IsFastExport = DocumentsIsFastMode,
	KeepTempFiles = DocumentsKeepTempFiles,
	KeepTempFolder = DocumentsKeepTempFolder
}
