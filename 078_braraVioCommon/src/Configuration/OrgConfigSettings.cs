/*
 * Maps a settings element with encryption, location and storage attributes. The configuration
 * system converts the attribute text into the EncryptionType and SettingsStorageType values that
 * the typed properties return.
 */
using System.Configuration;

using braraVio.Common.ComponentModel;
using braraVio.Common.Crypto;

namespace braraVio.Common.Configuration
{
    public class OrgConfigSettings : ConfigurationElement
    {
        #region Constants

        public const string SettingsStorageTypeName = "storage";
        public const string SettingsLocationName = "location";
        public const string SettingsEncryptionName = "encryption";
        #endregion

        #region Properties

        [ConfigurationProperty(SettingsEncryptionName)]
        public EncryptionType EncryptionType { get { return (EncryptionType)this[SettingsEncryptionName]; } set { this[SettingsEncryptionName] = value; } }


        [ConfigurationProperty(SettingsLocationName)]
        public string Location { get { return (string)this[SettingsLocationName]; } set { this[SettingsLocationName] = value; } }


        /// <summary>
        /// Each property reads the XML attribute named by its constant above, so renaming a
        /// constant changes which attribute is read from the config file.
        /// </summary>
        [ConfigurationProperty(SettingsStorageTypeName)]
        public SettingsStorageType StorageType { get { return (SettingsStorageType)this[SettingsStorageTypeName]; } set { this[SettingsStorageTypeName] = value; } }

        #endregion
    }
}
