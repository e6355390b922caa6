/*
 * Models an application user entity with change tracking: most scalar settings are written through
 * SetPropertyValue, while two name-keyed property groups and a set of permission links are managed
 * by methods that set IsModified. Each property group is identified by a nullable group id and is
 * loaded on first access from SecurityFacade into an ObservableCollection. That collection's
 * events, and its items' PropertyChanged events, mark the user as modified. Adding to a group that
 * has no id first creates one and stamps it onto new items. Permissions are kept as UserPermission
 * links pairing this user's ObjectId with a permission ObjectId, and duplicates are skipped.
 */
using JetBrains.Annotations;
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Linq;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;

namespace braraVio.Security.Data
{
	/// <summary>
	///     Repräsentiert einen Benutzer, der bei der Anwendung angemeldet ist respektive werden kann.
	/// </summary>
	[MetadataClass("E95FB045-BA85-465F-99EA-BFBDB473D842")]
	public class User : BaseWithModificationInfo, IUser
	{
		private AdministrationMode _adminMode;
		private bool _canChangePassword;
		private string _comment;
		private string _displayName;
		private string _imageKey;
		private bool _isBuiltIn;
		private bool _isLocked;
		private bool _isRetired;
		private bool _mustChangePassword;
		private string _preferredLocale;
		private string _windowsSid;
		private string _windowsName;
		private Guid? _privatePropertiesId;
		private Guid? _publicPropertiesId;
		private string _password;
		private Guid _currentWorkspaceId;
		private Guid _mobileWorkspaceId;
		private ICollection<DataProperty> _publicPropertiesInstances;
		private ICollection<DataProperty> _privatePropertiesInstances;
		private string _lockReason;

		/// <summary>
		///     Legt fest ob der Benutzer und wie er die Administration nutzen kann.
		/// </summary>
		public AdministrationMode AdminMode
		{
			get => _adminMode;
			set => SetPropertyValue(ref _adminMode, value);
		}

		/// <summary>
		///		Legt fest ob der Benutzer sein Kennwort ändern kann.
		/// </summary>
		public bool CanChangePassword
		{
			get => _canChangePassword;
			set => SetPropertyValue(ref _canChangePassword, value);
		}

		public string Comment
		{
			get => _comment;
			set => SetPropertyValue(ref _comment, value);
		}

		public Guid CurrentWorkspaceId => _currentWorkspaceId;

		/// <summary>
		///     Repräsentiert den vollständigen Namen des Benutzern
		/// </summary>
		public string DisplayName
		{
			get => _displayName;
			set => SetPropertyValue(ref _displayName, value);
		}

		public bool HasPrivateProperties => PrivateProperties != null && PrivateProperties.Any();

		public bool HasPublicProperties => PublicProperties != null && PublicProperties.Any();

		public string ImageKey
		{
			get => _imageKey;
			set => SetPropertyValue(ref _imageKey, value);
		}

		/// <summary>
		/// True when any linked permission's instance is named Administratoren, compared
		/// case-insensitively with the invariant culture; a link whose PermissionInstance or Name
		/// is null counts as false. Links created by AssignPermission carry only ids, so they count
		/// here only once PermissionInstance is filled in.
		/// </summary>
		public bool IsAdministrator => UserPermissionInstances
			.Any(p => p.PermissionInstance?.Name?.Equals("Administratoren", StringComparison.InvariantCultureIgnoreCase) ?? false);

		public bool IsBuiltIn
		{
			get => _isBuiltIn;
			internal set => SetPropertyValue(ref _isBuiltIn, value);
		}

		public bool IsLocked
		{
			get => _isLocked;
			set => SetPropertyValue(ref _isLocked, value);
		}

		public bool IsRetired
		{
			get => _isRetired;
			set => SetPropertyValue(ref _isRetired, value);
		}

		public string LockReason
		{
			get => _lockReason;
			set => SetPropertyValue(ref _lockReason, value);
		}

		public Guid MobileWorkspaceId => _mobileWorkspaceId;
		/// <summary>
		///		Legt fest ob das Kennwort des Benutzers beim nächsten Login geändert werden muss.
		/// </summary>
		public bool MustChangePassword
		{
			get => _mustChangePassword;
			set => SetPropertyValue(ref _mustChangePassword, value);
		}

		public string Password
		{
			get => _password;
			set => SetPropertyValue(ref _password, value);
		}

		/// <summary>
		///		Gibt das Gebietsschema für die Anzeige an.
		/// </summary>
		/// <seealso href="https://en.wikipedia.org/wiki/List_of_ISO_639-1_codes">See List of ISO 639-1 codes on Wikipedia</seealso>
		public string PreferredLocale
		{
			get => _preferredLocale;
			set => SetPropertyValue(ref _preferredLocale, value);
		}

		/// <summary>
		/// Gibt den SID an, wenn der Benutzer mit einem Windows-Konto verknüpft ist.
		/// </summary>
		public string WindowsSid
		{
			get => _windowsSid;
			set => SetPropertyValue(ref _windowsSid, value);
		}

		/// <summary>
		/// Gibt den Namen an, wenn der Benutzer mit einem Windows-Konto verknüpft ist.
		/// </summary>
		public string WindowsName
		{
			get => _windowsName;
			set => SetPropertyValue(ref _windowsName, value);
		}

		public IPermissions Permissions => throw new NotImplementedException();

		/// <summary>
		/// Projects each link to its PermissionInstance, so links whose instance is not set yield
		/// null entries.
		/// </summary>
		public IEnumerable<IPermission> PermissionsEffective => UserPermissionInstances
			?.Select(s => s.PermissionInstance);

		public IDataProperties PrivateProperties => throw new NotImplementedException();

		/// <summary>
		/// Loaded once, on first read, from the group named by PrivatePropertiesId, after which the
		/// collection's Add and Remove events mark the user as modified. A collection assigned
		/// through the setter is used as is and gets none of these subscriptions, and a later
		/// change of PrivatePropertiesId does not reload an already loaded collection.
		/// </summary>
		public ICollection<DataProperty> PrivatePropertiesInstances
		{
			get
			{
				if (_privatePropertiesInstances == null)
				{
					_privatePropertiesInstances = LoadProperties(PrivatePropertiesId);
					((ObservableCollection<DataProperty>)_privatePropertiesInstances).CollectionChanged += OnCollectionChanged;
				}
				return _privatePropertiesInstances;
			}
			set => _privatePropertiesInstances = value;
		}

		public IEnumerable<IDataProperty> PrivatePropertiesCollection => PrivatePropertiesInstances;

		public Guid? PrivatePropertiesId
		{
			get => _privatePropertiesId;
			set => SetPropertyValue(ref _privatePropertiesId, value);
		}

		public IDataProperties PublicProperties => throw new NotImplementedException();

		public Guid? PublicPropertiesId
		{
			get => _publicPropertiesId;
			set => SetPropertyValue(ref _publicPropertiesId, value);
		}

		public IEnumerable<IDataProperty> PublicPropertiesCollection => PublicPropertiesInstances;

		/// <summary>
		/// Same lazy load and subscription scheme as PrivatePropertiesInstances, keyed by
		/// PublicPropertiesId.
		/// </summary>
		public ICollection<DataProperty> PublicPropertiesInstances
		{
			get
			{
				if (_publicPropertiesInstances == null)
				{
					_publicPropertiesInstances = LoadProperties(PublicPropertiesId);
					((ObservableCollection<DataProperty>)_publicPropertiesInstances).CollectionChanged += OnCollectionChanged;
				}
				return _publicPropertiesInstances;
			}
			set => _publicPropertiesInstances = value;
		}

		/// <summary>
		/// Returns an empty collection when no group id is set, or when SecurityFacade is null or
		/// returns no group; otherwise it copies the group's properties, keeping only those that
		/// are DataProperty instances.
		/// </summary>
		private ObservableCollection<DataProperty> LoadProperties(Guid? propertiesGroupId)
		{
			if (!propertiesGroupId.HasValue)
				return new ObservableCollection<DataProperty>();

			var entity = SecurityFacade?.GetPropertyGroup(propertiesGroupId.Value, true);
			var properties = entity == null 
				? new ObservableCollection<DataProperty>() 
				: new ObservableCollection<DataProperty>(entity.Properties.OfType<DataProperty>());
			// Loaded items are watched from the start; items added later are subscribed in
			// OnCollectionChanged.
			foreach (var item in properties)
				item.PropertyChanged += ElementOnPropertyChanged;
			return properties;
		}

		private void OnCollectionChanged(object sender, NotifyCollectionChangedEventArgs args)
		{
			// Only Add and Remove are handled; Replace, Move and Reset events neither change item
			// subscriptions nor set IsModified.
			switch (args.Action)
			{
				case NotifyCollectionChangedAction.Add:
					// Items that came from the store are subscribed when they are loaded; items
					// added later are subscribed here.
					foreach (var item in args.NewItems.OfType<DataProperty>())
						item.PropertyChanged += ElementOnPropertyChanged;
					IsModified = true;
					break;
				// Removed items are unsubscribed so later edits to them no longer mark this user
				// as modified.
				case NotifyCollectionChangedAction.Remove:
					foreach (var oldItem in args.OldItems.OfType<DataProperty>())
						oldItem.PropertyChanged -= ElementOnPropertyChanged;
					IsModified = true;
					break;
			}
		}

		/// <summary>
		/// A change to any property of a contained item, whatever its name, marks the user as
		/// modified.
		/// </summary>
		private void ElementOnPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
		{
			IsModified = true;
		}

		/// <summary>
		/// Upserts by name: names are matched case-insensitively with the current culture, and on a
		/// match only the existing item's Value is overwritten while the passed object is
		/// discarded. Example: with an item Color=red present, adding color=blue leaves one item,
		/// Color=blue.
		/// </summary>
		public void AddPrivateProperty(IDataProperty property)
		{
			var existingItem = PrivatePropertiesInstances.FirstOrDefault(p => p.Name.Equals(property.Name, StringComparison.CurrentCultureIgnoreCase));
			if (existingItem != null)
			{
				existingItem.Value = property.Value;
				return;
			}

			// Reading PrivatePropertiesInstances above has already loaded the collection for the
			// old id, or an empty one when there was none, so the id created here only tags new
			// items and causes no reload.
			if (PrivatePropertiesId == null || PrivatePropertiesId == Guid.Empty)
				PrivatePropertiesId = Guid.NewGuid();

			// The id must exist before this line because ReferenceObjectId ties the new item to
			// this group; the argument has to be a DataProperty for the guard and the cast below.
			Guard.ArgumentIsOfType<DataProperty>(property).ReferenceObjectId = PrivatePropertiesId.Value;
			PrivatePropertiesInstances.Add((DataProperty)property);
		}

		/// <summary>
		/// Same upsert rule as the IDataProperty overload, but a new item is built from name and
		/// value, with the group id passed to its constructor.
		/// </summary>
		public void AddPrivateProperty(string name, object value)
		{
			var existingItem = PrivatePropertiesInstances.FirstOrDefault(p => p.Name.Equals(name, StringComparison.CurrentCultureIgnoreCase));
			if (existingItem != null)
			{
				existingItem.Value = value;
				return;
			}

			if (PrivatePropertiesId == null || PrivatePropertiesId == Guid.Empty)
				PrivatePropertiesId = Guid.NewGuid();

			var newItem = new DataProperty(PrivatePropertiesId.Value, name, value);
			PrivatePropertiesInstances.Add(newItem);
		}

		/// <summary>
		/// Public counterpart of the IDataProperty overload of AddPrivateProperty, working on
		/// PublicPropertiesInstances and PublicPropertiesId.
		/// </summary>
		public void AddPublicProperty(IDataProperty property)
		{
			var existingItem = PublicPropertiesInstances.FirstOrDefault(p => p.Name.Equals(property.Name, StringComparison.CurrentCultureIgnoreCase));
			if (existingItem != null)
			{
				existingItem.Value = property.Value;
				return;
			}

			if (PublicPropertiesId == null || PublicPropertiesId == Guid.Empty)
				PublicPropertiesId = Guid.NewGuid();

			Guard.ArgumentIsOfType<DataProperty>(property).ReferenceObjectId = PublicPropertiesId.Value;
			PublicPropertiesInstances.Add((DataProperty)property);
		}

		/// <summary>
		/// Public counterpart of AddPrivateProperty taking a name and a value.
		/// </summary>
		public void AddPublicProperty(string name, object value)
		{
			var existingItem = PublicPropertiesInstances.FirstOrDefault(p => p.Name.Equals(name, StringComparison.CurrentCultureIgnoreCase));
			if (existingItem != null)
			{
				existingItem.Value = value;
				return;
			}

			if (PublicPropertiesId == null || PublicPropertiesId == Guid.Empty)
				PublicPropertiesId = Guid.NewGuid();

			var newItem = new DataProperty(PublicPropertiesId.Value, name, value);
			PublicPropertiesInstances.Add(newItem);
		}

		/// <summary>
		/// A Guid matches an item's ObjectId and a string matches its name case-insensitively with
		/// the current culture; any other value, null included, throws ArgumentException. When
		/// nothing matches nothing changes; a removal raises the collection's Remove event, which
		/// unsubscribes the item and sets IsModified.
		/// </summary>
		public void RemovePrivateProperty(
			// ReSharper disable once AnnotateCanBeNullParameter
			[NotNull] object objectIdOrName)
		{
			var existingItem = objectIdOrName switch
			{
				Guid objectId => PrivatePropertiesInstances.FirstOrDefault(p => p.ObjectId == objectId),
				string name => PrivatePropertiesInstances.FirstOrDefault(p => p.Name.Equals(name, StringComparison.CurrentCultureIgnoreCase)),
				_ => throw new ArgumentException()
			};
			if (existingItem != null)
				PrivatePropertiesInstances.Remove(existingItem);
		}

		/// <summary>
		/// Public counterpart of RemovePrivateProperty, with the same lookup and exception rules.
		/// </summary>
		public void RemovePublicProperty(
			// ReSharper disable once AnnotateCanBeNullParameter
			[NotNull] object objectIdOrName)
		{
			var existingItem = objectIdOrName switch
			{
				Guid objectId => PublicPropertiesInstances.FirstOrDefault(p => p.ObjectId == objectId),
				string name => PublicPropertiesInstances.FirstOrDefault(p => p.Name.Equals(name, StringComparison.CurrentCultureIgnoreCase)),
				_ => throw new ArgumentException()
			};
			if (existingItem != null)
				PublicPropertiesInstances.Remove(existingItem);
		}

		/// <summary>
		/// Accepts either a permission ObjectId or an IPermission whose ObjectId is used; any other
		/// argument, null included, throws ArgumentException.
		/// </summary>
		public void AssignPermission(object permission)
		{
			switch (permission)
			{
				case Guid objectId:
					AssignPermissionByObjectId(objectId);
					break;
				case IPermission item:
					AssignPermissionByObjectId(item.ObjectId);
					break;
				default:
					throw new ArgumentException();
			}
		}

		/// <summary>
		/// Same argument rules as AssignPermission; removing a permission that is not linked does
		/// nothing.
		/// </summary>
		public void DeletePermission(object permission)
		{
			switch (permission)
			{
				case Guid objectId:
					RemovePermissionByObjectId(objectId);
					break;
				case IPermission item:
					RemovePermissionByObjectId(item.ObjectId);
					break;
				default:
					throw new ArgumentException();
			}
		}

		public void Save()
		{
			throw new NotImplementedException();
		}

		public override string ToString() => $@"braraVio.Security.Data.User: {ObjectId}|{Name}|{DisplayName}";

		/// <summary>
		/// Creates a user with a freshly generated ObjectId.
		/// </summary>
		public User()
			: this(Guid.NewGuid())
		{
		}

		/// <summary>
		/// Initialized before any constructor body runs, so every constructor leaves a non-null,
		/// empty set. Links are found by comparing their id pair explicitly rather than by set
		/// equality.
		/// </summary>
		public ICollection<UserPermission> UserPermissionInstances { get; } = new HashSet<UserPermission>();

		public User(Guid objectId)
		{
			ObjectId = objectId;
		}

		/// <summary>
		/// Writes the name and built-in flag straight into the fields, skipping SetPropertyValue;
		/// IsBuiltIn has only an internal setter, so this constructor is the public way to set it.
		/// </summary>
		public User(Guid objectId, string name, bool isBuiltIn)
			: this(objectId)
		{
			_name = name;
			_isBuiltIn = isBuiltIn;
		}

		/// <summary>
		/// Looks the link up by the pair of user and permission ids, so assigning an already linked
		/// permission returns early and leaves IsModified untouched. The new link holds only ids;
		/// UserInstance and PermissionInstance stay unset.
		/// </summary>
		private void AssignPermissionByObjectId(Guid permissionObjectId)
		{
			var existingItem = UserPermissionInstances.FirstOrDefault(p => p.UserObjectId == ObjectId && p.PermissionObjectId == permissionObjectId);
			if (existingItem != null)
				return;

			var p = new UserPermission(ObjectId, permissionObjectId);
			UserPermissionInstances.Add(p);
			IsModified = true;
		}

		/// <summary>
		/// IsModified is set only when a link was actually removed.
		/// </summary>
		private void RemovePermissionByObjectId(Guid permissionObjectId)
		{
			var item = UserPermissionInstances.FirstOrDefault(p => p.UserObjectId == ObjectId && p.PermissionObjectId == permissionObjectId);
			if (item == null)
				return;

			UserPermissionInstances.Remove(item);
			IsModified = true;
		}
	}
}
