namespace braraVio.SqlExport.Engine;

/// <summary>
/// The two record read permissions: the user list and the permission list of a table.
/// </summary>
public enum PermissionTypes
{
	User,
	Permission
}
