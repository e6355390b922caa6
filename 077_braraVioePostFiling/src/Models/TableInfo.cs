/*
 * Describes a database table for the filing UI and is built from a live Table by FromTable. It
 * copies the name, display name and write access, reads optional table properties for a record
 * filter expression and an item name, evaluates the record label expression, and deserializes
 * search and import configurations stored as XML strings. The primary master table is held by a
 * pool the instance owns and disposes in its finalizer. FromTable does not set Parent, Children or
 * the tree-structure fields; they have internal setters.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Xml;
using System.Xml.Serialization;
using log4net;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing.Models.Serialization;
using braraVio.Interop.DbServer;
using braraVio.Interop.Extensions;

namespace braraVio.ePost.Filing.Models
{
  [System.Diagnostics.DebuggerDisplay("DisplayName = {DisplayName}")]
  public sealed class TableInfo
  {
    #region Constants

    private const string ShowExpressionProperty = "OSOVW_ShowExpression";
    private const string ItemNameProperty = "ItemName";
    private const string MessageDataType = "braraVio.Message";

    #endregion

    private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

    #region Constructors

    private TableInfo()
    {
      Children = new List<TableInfo>();
    }

    /// <summary>
    /// Disposes the pool that holds PrimaryMaster; errors are swallowed because an exception
    /// escaping a finalizer would end the process.
    /// </summary>
    ~TableInfo()
    {
      try
      {
        _pool?.Dispose();
      }
      catch (Exception)
      { }
    }
    #endregion

    #region Properties
    
    public bool CanWrite { get; private set; }

    public string ItemName { get; private set; }

    public string ItemExpression { get; private set; }

    public bool HasRecordFilter { get; private set; }

    public bool HasTreeStructure { get; internal set; }

    public string TreeStructureFieldName { get; internal set; }

    public string RecordFilterExpression { get; private set; }

    public string Name { get; private set; }

    public string DisplayName { get; private set; }

    public TableInfo Parent { get; internal set; }

    public IList<TableInfo> Children { get; private set; }

    private Table _primaryMaster;
    private ComReleasePool _pool;

    public Table PrimaryMaster
    {
      get { return _primaryMaster; }
      private set
      {
        // Each set creates a fresh pool and replaces the previous reference; FromTable sets it
        // once.
        _pool = new ComReleasePool();
        _primaryMaster = _pool.Infuse(value);
      }
    }

    public bool IsImportTable => ImportConfig != null;

    /// <summary>
    /// True only when an import configuration exists, its ImportTypes list is non-null, and some
    /// entry's DataType equals MessageDataType ignoring case, so "braraVio.MESSAGE" also matches.
    /// </summary>
    public bool IsMessageImportTable => IsImportTable
                           && ImportConfig.ImportTypes != null
                           && ImportConfig.ImportTypes.FirstOrDefault(x =>
                                string.Equals(x.DataType, MessageDataType,
                                  StringComparison.CurrentCultureIgnoreCase)) != null;

    public bool IsSearchTable => SearchConfig != null; 
    #endregion

    #region Methods
    
    public SearchConfiguration SearchConfig { get; private set; }

    public ImportConfiguration ImportConfig { get; private set; }

    internal static TableInfo FromTable(Table table)
    {
      TableInfo info = new TableInfo();
      using (var pool = new ComReleasePool())
      {
        var objectProperties = pool.Infuse(table.Properties);
        // Both presence checks are made up front, and the XML is deserialized only after every
        // other field is filled.
        bool hasSearchConfig = objectProperties.IsItem(SearchConfiguration.PropertyName);
        bool hasImportConfig = objectProperties.IsItem(ImportConfiguration.PropertyName);
        info.Name = table.Name;
        info.CanWrite = table.CanWrite;
        info.DisplayName = table.get_DisplayName();
        info.HasRecordFilter = objectProperties.IsItem(ShowExpressionProperty);
        if (info.HasRecordFilter)
        {
          var prop = pool.Infuse(objectProperties[ShowExpressionProperty]);
          info.RecordFilterExpression = prop.Value as string;
        }
        if (objectProperties.IsItem(ItemNameProperty))
        {
          // ToString accepts any non-null value, whereas RecordFilterExpression becomes null when
          // its value is not a string.
          info.ItemName = pool.Infuse(objectProperties[ItemNameProperty]).Value.ToString();
        }
        info.PrimaryMaster = table.PrimaryMaster;
        // A label that fails to evaluate is tolerated: the message goes to debug output and
        // ItemExpression stays null.
        try
        {
          var prq = pool.Infuse(table.GetRecordLabelPrq());
          info.ItemExpression = prq.Evaluate() as string;
        }
        catch (Exception ex)
        {
          System.Diagnostics.Debug.WriteLine(ex.Message);
        }

        info.SearchConfig = hasSearchConfig ? DeserializeSearchConfiguration(objectProperties) : null;
        info.ImportConfig = hasImportConfig ? DeserializeImportConfiguration(objectProperties) : null;
      }
      return info;
    }

    private static ImportConfiguration DeserializeImportConfiguration(Properties properties)
    {
      using (var pool = new ComReleasePool())
      {
        var prop = pool.Infuse(properties[ImportConfiguration.PropertyName]);

        XmlSerializer serializer = new XmlSerializer(typeof(ImportConfiguration));
        // XmlResolver is null so external resources such as DTDs are not resolved while the
        // property value is parsed.
        using (XmlReader reader = new XmlTextReader(new System.IO.StringReader((string)prop.Value)) { XmlResolver = null })
        {
          // CanDeserialize is true only at an ImportConfiguration root; otherwise an empty
          // configuration with null ImportTypes is returned, which IsMessageImportTable treats as
          // not a message import.
          if (serializer.CanDeserialize(reader))
            return (ImportConfiguration)serializer.Deserialize(reader);
          return new ImportConfiguration();
        }
      }
    }

    private static SearchConfiguration DeserializeSearchConfiguration(Properties properties)
    {
      using (var pool = new ComReleasePool())
      {
        var prop = pool.Infuse(properties[SearchConfiguration.PropertyName]);

        XmlSerializer serializer = new XmlSerializer(typeof(SearchConfiguration));
        using (XmlReader reader = new XmlTextReader(new System.IO.StringReader((string)prop.Value)) { XmlResolver = null })
        {
          if (serializer.CanDeserialize(reader))
            return (SearchConfiguration)serializer.Deserialize(reader);
          return new SearchConfiguration();
        }
      }
    }

    #endregion
  }
}
