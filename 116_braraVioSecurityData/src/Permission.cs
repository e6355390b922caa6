/*
 * Models a permission with a name, comment, built-in flag, Windows SID, per-culture display-name
 * translations and child permissions linked through PermissionsMap records. Translations is an
 * ObservableCollection whose CollectionChanged event sets IsModified; both object-id constructors
 * and Clone attach that handler. Editing an existing translation in place raises no event, so
 * AddTranslation(culture, value) sets IsModified itself. Child permissions are matched by ObjectId
 * when added or removed, and property groups come from SecurityFacade when it can supply one.
 * Permissions and Users throw NotSupportedException and are hidden from JSON.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Threading;

using Newtonsoft.Json;

using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Security.Contracts;

namespace braraVio.Security.Data
{
    [MetadataClass("D17EE3F4-B9BF-4F49-B0D6-1E49AE0ADC72")]
    public class Permission : BaseWithProperties, IPermission
    {
        #region Properties

        private string _comment;

        public string Comment
        {
            get => _comment;
            set
            {
                SetPropertyValue(ref _comment, value);
            }
        }

        public string DisplayName
        {
            // Lookup order: exact culture name, then two-letter language, then Name. Under UI
            // culture "de-CH" with translations for "de" and "fr", the "de-CH" search misses and
            // the "de" value is returned. A match whose Value is null also falls through.
            get => Translations.Any() ? Translations.FirstOrDefault(p => p.Culture == Thread.CurrentThread.CurrentUICulture.Name)?.Value ?? Translations.FirstOrDefault(p => p.Culture == Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName)?.Value ?? ((DataEntityBase)this).Name : ((DataEntityBase)this).Name;
            // Writes a translation for the full current culture name instead of changing Name, so
            // a read under another culture may not see it.
            set => AddTranslation(Thread.CurrentThread.CurrentUICulture.Name, value);
        }

        /// <summary>
        /// Gives "Permission." followed by the ObjectId without braces, which LoadPropertyGroup
        /// uses when it builds a new group.
        /// </summary>
        public override string GroupName => "Permission." + ObjectId.ToStringWithoutBraces();

        private bool _isBuiltIn;

        public bool IsBuiltIn
        {
            get => _isBuiltIn;
            set
            {
                SetPropertyValue(ref _isBuiltIn, value);
            }
        }

        /// <summary>
        /// JsonIgnore keeps the serializer from reading this getter, which always throws; Users
        /// below is handled the same way.
        /// </summary>
        [JsonIgnore]
        public IPermissions Permissions => throw new NotSupportedException();

        public ICollection<Translation> Translations { get; set; } = new ObservableCollection<Translation>();

        [JsonIgnore]
        public ICollection<User> PermissionUserInstances { get; private set; } = new ObservableCollection<User>();

        /// <summary>
        /// Has no initializer, unlike Translations. AddPermission, RemovePermission and
        /// SubPermissions need it assigned, while ClearPermissions, Clone and ToString check it for
        /// null.
        /// </summary>
        [JsonIgnore]
        public ICollection<PermissionsMap> SubPermissionInstances { get; set; }

        [JsonIgnore]
        public ICollection<PermissionsMap> OwnerInstances { get; set; }

        private System.Collections.Generic.IEnumerable<ITenant> _tenants;

        [JsonIgnore]
        public System.Collections.Generic.IEnumerable<ITenant> Tenants => _tenants;

        [JsonIgnore]
        public string TranslatedProperty => nameof(DisplayName);

        [JsonIgnore]
        public string TranslatedReferenceIdProperty => nameof(ObjectId);

        [JsonIgnore]
        public IUsers Users => throw new NotSupportedException();

        private string _windowsSid;

        public string WindowsSid
        {
            get => _windowsSid; set
            {
                SetPropertyValue(ref _windowsSid, value);
            }
        }

        #endregion

        [JsonIgnore]
        public IEnumerable<IUser> PermissionUsers => PermissionUserInstances;

        /// <summary>
        /// Projects each map to its PermissionInstance and copies the result into a new list, so
        /// changing the returned list leaves the maps untouched.
        /// </summary>
        public IEnumerable<IPermission> SubPermissions => SubPermissionInstances.Select(s => s.PermissionInstance).ToList();

        public void AddPermission(IPermission permission)
        {
            // Accepts only the concrete Permission type via Guard.
            var realPermission = Guard.ArgumentIsOfType<Permission>(permission);
            // Adding a child whose ObjectId is already mapped does nothing, so repeated calls
            // leave one map per child.
            if (SubPermissionInstances.FirstOrDefault(p => p.PermissionObjectId == realPermission.ObjectId) == null)
            {
                this.SubPermissionInstances.Add(new PermissionsMap() { OwnerObjectId = this.ObjectId, OwnerInstance = this, PermissionObjectId = realPermission.ObjectId, PermissionInstance = realPermission });
            }
        }

        public void ClearPermissions()
        {
            // Does nothing when the collection was never assigned.
            SubPermissionInstances?.Clear();
        }

        /// <summary>
        /// Collections are copied into new containers, so changing one in the clone leaves the
        /// source unchanged; the clone's translations mark the clone dirty.
        /// </summary>
        public override object Clone()
        {
            var retVal = (Permission)base.Clone();
            retVal._comment = _comment;
            retVal._isBuiltIn = _isBuiltIn;
            retVal._windowsSid = _windowsSid;
            if (OwnerInstances != null)
            {
                // The new lists hold the same PermissionsMap objects, so a map edited through the
                // clone is also edited in the source.
                retVal.OwnerInstances = new List<PermissionsMap>(this.OwnerInstances);
            }
            retVal.PermissionUserInstances = new ObservableCollection<User>(this.PermissionUserInstances);
            if (SubPermissionInstances != null)
            {
                retVal.SubPermissionInstances = new List<PermissionsMap>(this.SubPermissionInstances);
            }
            retVal.Translations = new ObservableCollection<Translation>(this.Translations);
            ((ObservableCollection<Translation>)retVal.Translations).CollectionChanged += retVal.OnCollectionChanged_SetDirty;
            // The clone starts unmodified; this instance keeps its pending changes.
            retVal.ClearIsModified();
            return retVal;
        }

        protected override IPropertyGroup LoadPropertyGroup()
        {
            // SecurityFacade may be null. When no group is returned, a new PropertyGroup is built
            // from ObjectId and GroupName.
            var propertyGroup = SecurityFacade?.GetPropertyGroup(ObjectId, true);
            if (propertyGroup == null)
            {
                propertyGroup = new PropertyGroup(ObjectId, GroupName, false);
            }

            return propertyGroup;
        }

        public void RemovePermission(IPermission permission)
        {
            // Matches by ObjectId only and accepts any IPermission. It removes the first matching
            // map and ignores a permission that has no map.
            var retVal = SubPermissionInstances.FirstOrDefault(p => p.PermissionObjectId == permission.ObjectId);
            if (retVal != null)
            {
                SubPermissionInstances.Remove(retVal);
            }
        }

        public void AddTranslation(ITranslation translation)
        {
            // Adding through the observable collection raises CollectionChanged and marks the
            // permission modified. This overload does no duplicate check on culture.
            Translations.Add(Guard.ArgumentIsOfType<Translation>(translation));
        }

        public void AddTranslation(string culture, string value)
        {
            var retVal = Translations.FirstOrDefault(p => p.Culture == culture);
            // An in-place edit raises no collection event, hence the explicit IsModified = true.
            if (retVal != null)
            {
                retVal.Value = value;
                IsModified = true;
            }
            else
            {
                // A new Translation is keyed by this permission's ObjectId and the given culture.
                AddTranslation(new Translation(this.ObjectId, culture) { Value = value });
            }
        }

        public void ClearTranslations()
        {
            // Clear raises a reset event, which also sets IsModified.
            this.Translations.Clear();
        }

        public void RemoveTranslation(string culture)
        {
            var retVal = Translations.FirstOrDefault(p => p.Culture == culture);
            if (retVal != null)
            {
                Translations.Remove(retVal);
            }
        }

        public override string ToString()
        {
            // For example, a permission named Admin with two children prints "Permission (shared):
            // <ObjectId> [Admin | sub=2]"; with no children, the " | sub=" part is left out.
            return $"Permission (shared): {ObjectId} [{Name}{(SubPermissionInstances != null && SubPermissionInstances.Count > 0 ? $" | sub={SubPermissionInstances.Count}" : string.Empty)}]";
        }

        #region Constructors

        public Permission() : base()
        {
            ((ObservableCollection<Translation>)Translations).CollectionChanged += OnCollectionChanged_SetDirty;

            ObjectId = Guid.NewGuid();
            // Resets the flag after ObjectId is assigned so a new instance starts unmodified; the
            // other constructors do not reset it.
            IsModified = false;
        }

        public Permission(Guid objectId) : base()
        {
            ((ObservableCollection<Translation>)Translations).CollectionChanged += OnCollectionChanged_SetDirty;

            ObjectId = objectId;
        }

        public Permission(Guid objectId, string name) : this(objectId)
        {
            Name = name;
        }

        public Permission(Guid objectId, string name, bool isBuiltIn) : this(objectId, name)
        {
            IsBuiltIn = isBuiltIn;
        }

        private void OnCollectionChanged_SetDirty(object sender, NotifyCollectionChangedEventArgs e)
        {
            IsModified = true;
        }

        #endregion

        /// <summary>
        /// Explicit interface member that reports the inherited IsNew value.
        /// </summary>
        bool IDataEntityBase.IsNew => base.IsNew;
    }
}
