/*
 * Declares a settings store with typed reads by name and namespace, scoped writes, and synchronous
 * or asynchronous saving.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using braraVio.Data.Contracts.ComponentModel;

namespace braraVio.Data.Contracts
{
    public interface IAppSettings
    {
        ICollection<IAppSetting> Settings { get; }

        T GetValue<T>(string name, string nspace = null);
        /// <summary>
        /// This overload adds a fallback, autosave (false by default) and scope (User by default).
        /// </summary>
        T GetValue<T>(string name, T fallback, bool autosave = false, string nspace = null,
            AppSettingsScope scope = AppSettingsScope.User);
        void Save();
        Task SaveAsync();
        void SetValue(string name, object value, AppSettingsScope scope = AppSettingsScope.User, string nspace = null);
    }
}
