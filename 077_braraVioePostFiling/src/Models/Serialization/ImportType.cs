/*
 * XML-serializable configuration read from table properties: an import configuration lists data
 * types with field mappings, and a search configuration lists conditions and categories, each
 * category carrying groups and search expressions. Scalar properties map to XML attributes, and
 * lists map to a wrapper element with named child items. A default-constructed instance has null
 * lists.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace braraVio.ePost.Filing.Models.Serialization
{
  [XmlRoot("ImportType")]
  public sealed class ImportType
  {
    [XmlAttribute("DataType")]
    public string DataType { get; set; }

    [XmlArray("FieldMappings"), XmlArrayItem("FieldMapping", typeof(FieldMapping))]
    public List<FieldMapping> FieldMappings { get; set; }
  }

  [XmlRoot("Group")]
  [System.Diagnostics.DebuggerDisplay("Name = {Name}, Header = {Header}")]
  public sealed class GroupInfo
  {
    /// <summary>
    /// One shared fallback instance; its properties are settable, so a change to it shows in every
    /// record that references it. Kind is set in code because XML never carries it.
    /// </summary>
    internal static readonly GroupInfo Default = new GroupInfo { Header = "Allgemein", Kind = GroupKind.Default, Name = "default" };

    [XmlAttribute("IsExpanded")]
    public bool IsExpanded { get; set; }

    [XmlAttribute("Name")]
    public string Name { get; set; }

    [XmlAttribute("Header")]
    public string Header { get; set; }

    /// <summary>
    /// Excluded from XML, so deserialized groups keep the enum's default value.
    /// </summary>
    [XmlIgnore]
    public GroupKind Kind { get; set; }
  }

  [System.Diagnostics.DebuggerDisplay("Query = {Query}, Target = {Target}")]
  [XmlRoot("FieldMapping")]
  public sealed class FieldMapping
  {
    [XmlAttribute("Target")]
    public string Target { get; set; }

    [XmlAttribute("Query")]
    public string Query { get; set; }

    /// <summary>
    /// Written and read as the enum member's name in the QueryType attribute.
    /// </summary>
    [XmlAttribute("QueryType")]
    public Outlook.Synchronisation.Shared.Enums.BraraVio.QueryType QueryType { get; set; }
  }

  [XmlRoot("ImportConfiguration")]
  public sealed class ImportConfiguration
  {
    /// <summary>
    /// Name of the table property whose string value holds this configuration's XML.
    /// </summary>
    public const string PropertyName = "ImportConfiguration";

    [XmlArray("ImportTypes"), XmlArrayItem("ImportType", typeof(ImportType))]
    public List<ImportType> ImportTypes { get; set; }
  }

  [XmlRoot("SearchExpression")]
  [System.Diagnostics.DebuggerDisplay("Value = {Value}, CompareTo = {CompareTo}")]
  public sealed class SearchExpression
  {
    [XmlAttribute("Value")]
    public string Value { get; set; }

    [XmlAttribute("CompareTo")]
    public string CompareTo { get; set; }

    [XmlAttribute("GroupName")]
    public string GroupName { get; set; }
  }

  [XmlRoot("SearchCondition")]
  [System.Diagnostics.DebuggerDisplay("Description = {Description}")]
  public sealed class SearchCondition
  {
    [XmlAttribute("Description")]
    public string Description { get; set; }

    [XmlAttribute("Request")]
    public string Request { get; set; }
  }

  [XmlRoot("SearchConfiguration")]
  public sealed class SearchConfiguration
  {
    /// <summary>
    /// Table property name looked up for the search configuration XML.
    /// </summary>
    public const string PropertyName = "SearchConfiguration";

    [XmlArray("SearchConditions"), XmlArrayItem("SearchCondition", typeof(SearchCondition))]
    public List<SearchCondition> SearchConditions { get; set; }

    [XmlArray("SearchCategories"), XmlArrayItem("SearchCategory", typeof(SearchCategory))]
    public List<SearchCategory> SearchCategories { get; set; }
  }

  [XmlRoot("SearchCategory")]
  [System.Diagnostics.DebuggerDisplay("TypeName = {TypeName}")]
  public sealed class SearchCategory
  {
    [XmlAttribute("Name")]
    public string Name { get; set; }

    [XmlAttribute("Text")]
    public string Text { get; set; }

    [XmlAttribute("Image")]
    public string Image { get; set; }

    [XmlAttribute("TypeName")]
    public string TypeName { get; set; }

    [XmlArray("Groups"), XmlArrayItem("Group", typeof(GroupInfo))]
    public List<GroupInfo> Groups { get; set; }

    [XmlArray("SearchExpressions"), XmlArrayItem("SearchExpression", typeof(SearchExpression))]
    public List<SearchExpression> SearchExpressions { get; set; }
  }
}
