/*
 * Describes one database table for the add-in. FromSnapshot copies the name, write access and
 * display name from a snapshot, hands the primary master table to a COM release pool, and reads
 * the snapshot's property dictionary for a record filter, an item name and the XML search and
 * import configurations. SetProperties then scans the table's fields for a tree-structure marker.
 * The Is*Table flags are computed on each read from the deserialized configurations. The release
 * pool comes from the injected factory whenever PrimaryMaster is assigned.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio;
using Serialization = braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using XmlSer = System.Xml.Serialization;

namespace braraVio.Outlook.Synchronisation.Models.DTO.BraraVio
{
    /// <inheritdoc />
    internal sealed class TableInfo : ITableInfo<Serialization.SearchConfiguration, Serialization.ImportConfiguration>
    {
        /// <summary>
        /// Snapshot property key whose presence alone sets HasRecordFilter; its value becomes
        /// RecordFilterExpression only if it is a string.
        /// </summary>
        private const string ShowExpressionProperty = "OSOVW_ShowExpression";
        /// <summary>
        /// Field property that marks the tree path field when its lowercased value is true, wahr or
        /// 1.
        /// </summary>
        private const string TreeStructureFieldPropertyName = "OSOVW_IsPathField";
        private const string ItemNameProperty = "ItemName";
        /// <summary>
        /// Compared with ImportType.DataType, ignoring case under the current culture.
        /// </summary>
        private const string MessageDataType = "braraVio.Message";
        private const string AppointmentDataType = "braraVio.Appointment";

        private Table _primaryMaster;
        private readonly IInstanceFactory _factory;
        private IComReleasePool _releasePool;

        /// <summary>
        ///     Initializes a new instance of the <see cref="TableInfo" /> class.
        /// </summary>
        /// <param name="factory"></param>
        public TableInfo(IInstanceFactory factory)
        {
            _factory = factory;
            Children = new List<ITableInfo<Serialization.SearchConfiguration, Serialization.ImportConfiguration>>();
        }

        /// <inheritdoc cref="object" />
        ~TableInfo()
        {
            // Exceptions from Dispose are swallowed because an exception escaping a finalizer ends
            // the process.
            try
            {
                _releasePool?.Dispose();
            }
            catch (Exception)
            {
                // ignored
            }
        }

        /// <inheritdoc />
        public bool CanWrite { get; private set; }

        /// <inheritdoc />
        public string ItemName { get; private set; }

        /// <inheritdoc />
        public bool HasRecordFilter { get; private set; }

        /// <inheritdoc />
        public bool HasTreeStructure { get; set; }

        /// <inheritdoc />
        public string TreeStructureFieldName { get; set; }

        /// <inheritdoc />
        public string RecordFilterExpression { get; private set; }

        /// <inheritdoc />
        public string Name { get; private set; }

        /// <inheritdoc />
        public string DisplayName { get; private set; }

        /// <inheritdoc />
        public ITableInfo<Serialization.SearchConfiguration, Serialization.ImportConfiguration> Parent { get; set; }

        /// <inheritdoc />
        public IList<ITableInfo<Serialization.SearchConfiguration, Serialization.ImportConfiguration>> Children
        {
            get;
            private set;
        }

        /// <inheritdoc />
        public Table PrimaryMaster
        {
            get => _primaryMaster;
            private set
            {
                // The factory supplies a new pool on every assignment, and the stored table is
                // whatever Infuse returns for the value.
                _releasePool = _factory.Create<IComReleasePool>();
                _primaryMaster = _releasePool.Infuse(value);
            }
        }

        /// <inheritdoc />
        public bool IsImportTable => ImportConfig != null;

        /// <inheritdoc />
        public bool IsMessageImportTable =>
            IsImportTable && ImportConfig.ImportTypes.FirstOrDefault(x => string.Equals(x.DataType,
                MessageDataType, StringComparison.CurrentCultureIgnoreCase)) != null;

        /// <inheritdoc />
        public bool IsAppointmentImportTable =>
            IsImportTable && ImportConfig.ImportTypes.FirstOrDefault(x => string.Equals(x.DataType,
                AppointmentDataType, StringComparison.CurrentCultureIgnoreCase)) != null;

        // ReSharper disable once MemberCanBePrivate.Global
        /// <inheritdoc />
        public bool IsSearchTable => SearchConfig != null;

        /// <inheritdoc />
        public Serialization.SearchConfiguration SearchConfig { get; private set; }

        /// <inheritdoc />
        public Serialization.ImportConfiguration ImportConfig { get; private set; }

        /// <inheritdoc />
        public ITableInfo<Serialization.SearchConfiguration, Serialization.ImportConfiguration> FromSnapshot(
            ITableSnapshot snapshot)
        {
            Name = snapshot.Name;
            CanWrite = snapshot.CanWrite;
            DisplayName = snapshot.DisplayName;
            // This goes through the private setter, so the call needs a non-null factory and
            // registers the snapshot table with a fresh release pool.
            PrimaryMaster = snapshot.PrimaryMaster;

            var properties = snapshot.Properties;
            
            var hasSearchConfigProperty = properties.ContainsKey(Serialization.SearchConfiguration.PropertyName);
            var hasImportConfigProperty = properties.ContainsKey("ImportConfiguration");

            // A null or non-string value under the key still gives true, and
            // RecordFilterExpression is then set to null.
            HasRecordFilter = properties.ContainsKey(ShowExpressionProperty);
            if (properties.TryGetValue(ShowExpressionProperty, out var filterExpression))
                RecordFilterExpression = filterExpression as string;

            // ToString accepts any non-null value; if the key is absent, ItemName keeps whatever
            // it held before.
            if (properties.TryGetValue(ItemNameProperty, out var itemName)) ItemName = itemName?.ToString();

            // An absent key gives null and makes IsSearchTable or IsImportTable false. A present
            // key with an empty, non-string or unreadable value gives a new, empty configuration,
            // so the flag is true. For example, an ImportConfiguration entry holding an empty
            // string gives IsImportTable true while ImportTypes is still null.
            SearchConfig = hasSearchConfigProperty ? DeserializeSearchConfiguration(properties) : null;
            ImportConfig = hasImportConfigProperty ? DeserializeImportConfiguration(properties) : null;

            return this;
        }

        /// <inheritdoc />
        public void SetProperties(Table table)
        {
            // Every field is checked. If several carry the marker, the last one wins as
            // TreeStructureFieldName, and HasTreeStructure is never reset to false here.
            for (var i = 0; i < table.Fields.Count; i++)
            {
                var field = table.Fields[i];
                if (field.Properties.ContainsProperty(TreeStructureFieldPropertyName))
                {
                    var value = field.Properties.GetValue<string>(TreeStructureFieldPropertyName)?.ToString();
                    if (!string.IsNullOrWhiteSpace(value))
                    {
                        // Lowercasing lets values such as TRUE or Wahr match; a value like yes
                        // leaves both properties untouched.
                        value = value.ToLowerInvariant();
                        if (value.Equals("true") || value.Equals("wahr") || value.Equals("1"))
                        {
                            HasTreeStructure = true;
                            TreeStructureFieldName = field.Name;
                        }
                    }
                }
            }
        }

        private Serialization.ImportConfiguration DeserializeImportConfiguration(
            Dictionary<string, object> properties)
        {
            // The guards return an empty configuration rather than null for a missing key, a
            // non-string value or a whitespace-only string.
            if (!properties.TryGetValue("ImportConfiguration", out var import)) return new Serialization.ImportConfiguration();

            if (!(import is string searchImport)) return new Serialization.ImportConfiguration();

            if (string.IsNullOrWhiteSpace(searchImport)) return new Serialization.ImportConfiguration();

            var d = new XmlSer.XmlSerializer(typeof(Serialization.ImportConfiguration));
            using (var reader = new StringReader(searchImport))
            using (var xmlReader = new System.Xml.XmlTextReader(reader))
            {
                // Clearing the resolver stops the reader from fetching external DTDs or entities
                // that the stored XML refers to.
                xmlReader.XmlResolver = null;
                // CanDeserialize only checks that the root element is ImportConfiguration. Content
                // that passes this check but is malformed makes Deserialize throw
                // InvalidOperationException, and nothing here catches it.
                return d.CanDeserialize(xmlReader) ? (Serialization.ImportConfiguration) d.Deserialize(xmlReader) : new Serialization.ImportConfiguration();
            }
        }

        private Serialization.SearchConfiguration DeserializeSearchConfiguration(
            Dictionary<string, object> properties)
        {
            if (!properties.TryGetValue(Serialization.SearchConfiguration.PropertyName, out var configuration)) return new Serialization.SearchConfiguration();

            if (!(configuration is string searchConfiguration)) return new Serialization.SearchConfiguration();

            if (string.IsNullOrEmpty(searchConfiguration)) return new Serialization.SearchConfiguration();

            var d = new XmlSer.XmlSerializer(typeof(Serialization.SearchConfiguration));
            using (var reader = new StringReader(searchConfiguration))
            using (var xmlReader = new System.Xml.XmlTextReader(reader))
            {
                xmlReader.XmlResolver = null;
                // This uses the same root check and fallback as the import path, so a root that
                // does not match gives an empty SearchConfiguration.
                return d.CanDeserialize(xmlReader) ? (Serialization.SearchConfiguration) d.Deserialize(xmlReader) : new Serialization.SearchConfiguration();
            }
        }
    }
}
