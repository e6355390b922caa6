/*
 * Holds one setting as a key/value record made of a namespace, a name, an optional user id, the
 * intended value type, and the value kept as a string. Each tracked property setter skips equal
 * values and otherwise calls OnPropertyChanged, which both marks the setting modified and raises
 * PropertyChanged. ToXmlNode and the XElement constructor map the same attribute names in both
 * directions, so a setting written by one can be read by the other; OrgSettings uses them to save
 * and load the shared settings list.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Xml.Linq;

using log4net;

using braraVio.Common.Contracts.Configuration;
using braraVio.Common.Diagnostics;

namespace braraVio.Common.Configuration;
/// <summary>
/// Describes a the value of a particular property of an object of a type.
/// </summary>
/// <remarks>
/// Instances of this type are actually noting more than key/value pairs.
/// </remarks>
public class OrgSetting :
    IOrgSetting,
    INotifyPropertyChanged
{
    private static readonly ILog _logger = typeof(OrgSetting).Logger();
    private string? _value;
    private Guid? _userId;
    private string? _comment;
    private string? _nSpace;
    private string? _name;
    private Type? _valueType;
    #region INotifyPropertyChanged Members
    private event PropertyChangedEventHandler? _propertyChanged;
    public event PropertyChangedEventHandler? PropertyChanged
    {
        add => _propertyChanged += value;
        remove => _propertyChanged -= value;
    }
    ///<summary>
    /// Notifies clients that a property value has changed.
    ///</summary>
    ///<param name="propertyName">Name of the property used to notify clients.</param>
    protected virtual void OnPropertyChanged([CallerMemberName] string? propertyName = null)
    {
        // Constructors assign through the setters, so a newly built setting is already marked
        // modified; the public constructor sets NSpace, which sets IsModified to true. This class
        // never resets the flag.
        IsModified = true;
        _propertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
    }
    #endregion
    public string? Comment
    {
        get => _comment;
        set
        {
            // Equal assignments return early, so they neither fire PropertyChanged nor mark the
            // setting modified.
            if (_comment == value)
            {
                return;
            }
            _comment = value;
            OnPropertyChanged();
        }
    }
    /// <inheritdoc />
    public bool IsModified { get; protected set; }
    public string? NSpace
    {
        get => _nSpace;
        set
        {
            if (_nSpace == value)
            {
                return;
            }
            _nSpace = value;
            OnPropertyChanged();
        }
    }
    /// <summary>
    /// Gets or sets the unique ID of the setting.
    /// </summary>
    public Guid ObjectId { get; set; }
    public string? Name
    {
        get => _name;
        set
        {
            if (_name == value)
            {
                return;
            }
            _name = value;
            OnPropertyChanged();
        }
    }
    public Type? ValueType
    {
        get => _valueType;
        set
        {
            if (_valueType == value)
            {
                return;
            }
            _valueType = value;
            OnPropertyChanged();
        }
    }
    /// <summary>
    /// !!! INTERNAL USE ONLY !!!
    /// </summary>
    public int UniqueId { get; internal set; }
    public Guid? UserObjectId
    {
        get => _userId;
        set
        {
            if (_userId == value)
            {
                return;
            }
            _userId = value;
            OnPropertyChanged();
        }
    }
    public string? Value
    {
        get => _value;
        set
        {
            if (_value == value)
            {
                return;
            }
            _value = value;
            OnPropertyChanged();
        }
    }
    /// <inheritdoc />
    public bool Find(int userId, string nspace)
    {
        return true;
    }
    /// <inheritdoc />
    public bool Save()
    {
        return true;
    }
    public XElement ToXmlNode()
    {
        XElement element = new(XName.Get("value"));
        // UserObjectId is written only when present and Comment only when non-empty; ObjectId and
        // UniqueId are not written. A null NSpace or Name makes the XAttribute constructor throw,
        // and a null ValueType throws at FullName.
        if (UserObjectId != null) element.Add(new XAttribute(XName.Get("userObjectId"), UserObjectId.Value));
        element.Add(new XAttribute(XName.Get("nspace"), NSpace!));
        element.Add(new XAttribute(XName.Get("name"), Name!));
        element.Add(new XAttribute(XName.Get("type"), ValueType!.FullName!));
        // A null Value is written as the text "null", which the XML constructor reads back as that
        // four-letter string, not as null.
        element.Add(new XAttribute(XName.Get("value"), Value ?? "null"));
        if (!string.IsNullOrEmpty(Comment)) element.Add(new XAttribute(XName.Get("comment"), Comment));
        return element;
    }
    internal OrgSetting()
    {
    }
    /// <summary>
    /// Ctor to initialize from an XML node.
    /// </summary>
    /// <param name="node"></param>
    internal OrgSetting(XElement node)
    {
        // Attribute names are matched case-insensitively, so "UserObjectId" and "userobjectid"
        // both set UserObjectId; unknown names are logged and ignored.
        foreach (XAttribute attribute in node.Attributes())
        {
            switch (attribute.Name.LocalName.ToLowerInvariant())
            {
                case "nspace":
                    NSpace = attribute.Value;
                    break;
                case "name":
                    Name = attribute.Value;
                    break;
                case "value":
                    Value = attribute.Value;
                    break;
                case "comment":
                    Comment = attribute.Value;
                    break;
                case "userobjectid":
                    // An unparsable GUID leaves UserObjectId null instead of failing the whole
                    // node.
                    if (!Guid.TryParse(attribute.Value, out Guid userId)) break;
                    UserObjectId = userId;
                    break;
                case "type":
                    // With throwOnError false, an unresolvable type name leaves ValueType null,
                    // and ToXmlNode then throws for this setting.
                    ValueType = Type.GetType(attribute.Value, false);
                    break;
                default:
                    _logger.Warn($"Unknown attribute in node: {attribute.Name.LocalName}.");
                    break;
            }
        }
    }
    /// <summary>
    /// Assigns through the setters, so each argument that differs from null marks the setting
    /// modified.
    /// </summary>
    public OrgSetting(Guid? userObjectId, string nspace, string name, Type type, string? value, string? comment)
    {
        Comment = comment;
        NSpace = nspace;
        Name = name;
        UserObjectId = userObjectId;
        ValueType = type;
        Value = value;
    }
}
/// <summary>
/// Describes the value of a single setting of a particular type.
/// </summary>
/// <typeparam name="T">The type this setting value describes.</typeparam>
public class OrgSetting<T> : OrgSetting,
    IOrgSetting<T> where T : class
{
    public OrgSetting()
    {
    }
}
