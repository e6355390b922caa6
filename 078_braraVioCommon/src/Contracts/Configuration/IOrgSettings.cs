using System;
using System.Threading.Tasks;

using braraVio.Common.ComponentModel;

namespace braraVio.Common.Contracts.Configuration;

/// <summary>
/// Manages the settings of an instance of type <typeparamref name="T"/>.
/// </summary>
public interface IOrgSettings<T> where T : class
{
    /// <summary>
    /// Reads a single value of the namespace for the user, falling back to the given level.
    /// </summary>
    string? GetSettingsValue(Guid? userId, string nSpace, string name, OrgDataSettingsLevel fallbackLevel = OrgDataSettingsLevel.PrivateSystem, bool useEncryption = false);

    IOrgSettings<T> Load();

    Task<IOrgSettings<T>> LoadAsync();

    IOrgSettings<T> Save();

    Task<IOrgSettings<T>> SaveAsync();
}
