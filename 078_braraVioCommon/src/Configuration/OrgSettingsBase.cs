/*
 * Provides the shared settings store and the reflection step for per-type settings managers. The
 * non-generic base owns one static AllSettings list, so every OrgSettings<T>, whatever T is, fills
 * and clears the same list. The generic base wraps an instance of T and, when constructed,
 * catalogs the properties of T that are marked with OrgDataSettingAttribute; loading and saving
 * are left to subclasses.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;

using braraVio.Common.ComponentModel;
using braraVio.Common.Contracts.Configuration;

namespace braraVio.Common.Configuration;
public abstract class OrgSettingsBase
{
    private static IList<IOrgSetting>? _allSettings;
    public static IList<IOrgSetting> AllSettings
    {
        get
        {
            // Created on first read, so callers get a list rather than null.
            return _allSettings ??= new List<IOrgSetting>();
        }
    }
    public virtual bool CanSaveToSystem { get; set; }
}
public abstract class OrgSettingsBase<T> :
    OrgSettingsBase,
    IOrgSettings<T>,
    INotifyPropertyChanged where T : class
{
    protected IDictionary<PropertyInfo, OrgDataSettingAttribute?> ManagedProperties = new Dictionary<PropertyInfo, OrgDataSettingAttribute?>();
    public abstract string? GetSettingsValue(Guid? userId, string nSpace, string name, OrgDataSettingsLevel fallbackLevel = OrgDataSettingsLevel.PrivateSystem, bool useEncryption = false);
    public abstract IOrgSettings<T> Load();
    public abstract Task<IOrgSettings<T>> LoadAsync();
    public abstract IOrgSettings<T> Save();
    public abstract Task<IOrgSettings<T>> SaveAsync();
    public T Instance { get; set; }
    public bool IsModified { get; protected set; }
    public string? NSpace { get; protected set; }
    #region INotifyPropertyChanged Members
    private event PropertyChangedEventHandler? _propertyChanged;
    public event PropertyChangedEventHandler? PropertyChanged
    {
        add => _propertyChanged += value;
        remove => _propertyChanged -= value;
    }
    protected virtual void OnPropertyChanged([CallerMemberName] string? propertyName = null)
    {
        IsModified = true;
        _propertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
    }
    #endregion
    protected OrgSettingsBase(T instance)
    {
        Instance = instance;
        // CreateMembers runs before any derived constructor body, so the UserObjectId that
        // OrgSettings<T> constructors set is assigned after the catalog is built.
        CreateMembers();
    }
    protected void CreateMembers()
    {
        // A fresh dictionary on each call lets CreateMembers run again without Dictionary.Add
        // throwing on properties already present.
        ManagedProperties = new Dictionary<PropertyInfo, OrgDataSettingAttribute?>();
        var properties = typeof(T).GetProperties();
        foreach (var property in properties)
        {
            if (property.GetCustomAttribute(typeof(OrgDataSettingAttribute)) is not OrgDataSettingAttribute attribute) continue;
            ManagedProperties.Add(property, attribute);
        }
        // NSpace is the full name of T, e.g. a class Options in namespace App gives "App.Options".
        NSpace = typeof(T).FullName;
    }
    public Guid? UserObjectId { get; set; }
}
