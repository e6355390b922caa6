namespace braraVio.Common.ComponentModel;

/// <summary>
/// Where a setting's value is looked up: the user's own (private) value, the system-wide value,
/// or the user's value falling back to the system-wide one.
/// </summary>
public enum OrgDataSettingsLevel
{
    Private,
    PrivateSystem,
    System
}
