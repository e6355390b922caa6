namespace braraVio.Common.ComponentModel;

/// <summary>
/// Where the settings are stored (attribute "storage" of the settings configuration element):
/// in the XML file at its "location", or in the database.
/// </summary>
public enum SettingsStorageType
{
    Xml,
    Database
}
