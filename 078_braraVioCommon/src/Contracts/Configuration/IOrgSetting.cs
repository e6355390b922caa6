namespace braraVio.Common.Contracts.Configuration;

/// <summary>
/// A single key/value setting (implemented by braraVio.Common.Configuration.OrgSetting and by the
/// stored setting entity of the metadata database).
/// </summary>
public interface IOrgSetting
{
    /// <summary>
    /// True once any value of the setting has been changed.
    /// </summary>
    bool IsModified { get; }

    /// <summary>
    /// Stores the setting; returns true on success.
    /// </summary>
    bool Save();
}

/// <summary>
/// A setting that belongs to the settings of type <typeparamref name="T"/>.
/// </summary>
public interface IOrgSetting<T> : IOrgSetting where T : class
{
}
