namespace braraVio.SqlExport.Engine.ComponentModel;

/// <summary>
/// SQL Server major versions, as SERVERPROPERTY('ProductVersion') gives them.
/// </summary>
public enum SqlServerVersion
{
	Version2K = 8,
	Version2K5 = 9
}
