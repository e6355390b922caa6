using System.Collections.Generic;
using braraVio.Common.Contracts.Configuration;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Metadata.Public
{
    /// <summary>
    /// The settings stored in the metadata database, per user and namespace.
    /// </summary>
    public interface IMetadataSettings : IList<IOrgSetting>
    {
        bool IsAutoSave { get; set; }

        string Load(IUser user, string nspace, string name);

        T Load<T>(IUser user, ref T instance) where T : class;

        void Save<T>(IUser user, T instance, bool canSaveToSystem = false) where T : class;

        void SaveChanges();
    }
}
