/*
 * Describes one column of table metadata: its SQL name, value type, string length, position,
 * owning table id, permission ids, lookup list, and the expressions used for default values and
 * save checks. Most settings are plain properties that raise change notification. Further settings
 * live in a property group, which is loaded through the shared metadata facade when one is
 * registered and otherwise built empty. IsStructuredData reads two named flags from that group.
 * Among this class's own members, only the three IsNo/IsDocument flags, IsStructuredData,
 * Position, StringLength and ValueType lack JsonIgnore and are serialized.
 */
using log4net;
using Newtonsoft.Json;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Metadata.Contracts;
using System;
using System.Linq;

namespace braraVio.Metadata.Shared
{
	/// <summary>
	/// Represents a single column of table metadata
	/// </summary>
	public class FieldDescriptor : BaseWithProperties, IFieldDescriptor
	{
		private string _comment;
		/// <summary>
		/// Filled on first use by the DataFacade property at the end of the class.
		/// </summary>
		private ISharedMetadataFacade _dataFacade;
		private string _defaultValueExpression;
		private bool _isDocument;
		private bool _isNoInput;
		private bool _isNoUpdate;
		private string _saveCheckErrorMessageExpression;
		private string _saveCheckExpression;
		private string _saveValueExpression;
		private int? _stringLength;
		private string _sqlName;
		private Guid _tableObjectId;
		private PropertyType _valueType;
		private Guid? _lookupObjectId;
		private PersistedVariable _lookupInstance;
		private int _position;
		private Guid? _updatePermissionObjectId;
		private Guid? _readPermissionObjectId;

		#region public properties

		[JsonIgnore]
		public string Comment
		{
			get
			{
				return _comment;
			}
			set
			{
				SetPropertyValue(ref _comment, value, nameof(Comment));
			}
		}

		[JsonIgnore]
		public string DefaultValueExpression
		{
			get
			{
				return _defaultValueExpression;
			}
			set
			{
				SetPropertyValue(ref _defaultValueExpression, value, nameof(DefaultValueExpression));
			}
		}

		[JsonIgnore]
		public override string GroupName
		{
			get
			{
				// GetType().Name makes the group name follow a subclass's name; for this class
				// itself it is "FieldDescriptor." followed by the ObjectId text.
				return GetType().Name + "." + ObjectId.ToStringWithoutBraces();
			}
		}

		[JsonIgnore]
		public bool HasLookupValues
		{
			get
			{
				// Guid.Empty counts as no lookup, the same as null.
				return _lookupObjectId.HasValue && _lookupObjectId.Value != Guid.Empty;
			}
		}

		public bool IsDocument
		{
			get
			{
				return _isDocument;
			}
			set
			{
				SetPropertyValue(ref _isDocument, value, nameof(IsDocument));
			}
		}

		public bool IsNoInput
		{
			get
			{
				return _isNoInput;
			}
			set
			{
				SetPropertyValue(ref _isNoInput, value, nameof(IsNoInput));
			}
		}

		public bool IsNoUpdate
		{
			get
			{
				return _isNoUpdate;
			}
			set
			{
				SetPropertyValue(ref _isNoUpdate, value, nameof(IsNoUpdate));
			}
		}

		public bool IsStructuredData
		{
			get
			{
				// Property instances are matched by name and the first match wins. A path flag of
				// true decides the result at once; a false, missing or non-bool path flag falls
				// through to the subject flag.
				var propertyValue = this.PropertyGroupInstance.PropertyInstances.FirstOrDefault(p => p.Name == "OSOVW_IsPathField")?.Value;
				if (propertyValue is bool asBool && asBool)
				{
					return true;
				}

				var property = this.PropertyGroupInstance.PropertyInstances.FirstOrDefault(p => p.Name == "OSOVW_IsSubjectField")?.Value;
				// The subject flag is returned as it is, true or false; a missing or non-bool
				// value gives false.
				if (property is bool subjectField)
				{
					return subjectField;
				}

				return false;
			}
		}

		[JsonIgnore]
		public virtual PersistedVariable LookupInstance
		{
			get
			{
				return _lookupInstance;
			}
			set
			{
				// The change is notified under LookupValues, the interface property that exposes
				// this same field.
				SetPropertyValue(ref _lookupInstance, value, nameof(LookupValues));
			}
		}

		[JsonIgnore]
		public Guid? LookupObjectId
		{
			get
			{
				return _lookupObjectId;
			}
			set
			{
				// This setter passes HasLookupValues, the property derived from this id, as the
				// changed name, not LookupObjectId.
				SetPropertyValue(ref _lookupObjectId, value, nameof(HasLookupValues));
			}
		}

		[JsonIgnore]
		public IPersistedVariable LookupValues
		{
			get
			{
				return LookupInstance;
			}
			set
			{
				// Null clears the lookup. Any other value goes through
				// Guard.ArgumentIsOfType<PersistedVariable> and is stored via LookupInstance, so
				// its change is notified as LookupValues.
				LookupInstance = value == null ? null : Guard.ArgumentIsOfType<PersistedVariable>(value);
			}
		}

		public int Position
		{
			get
			{
				return _position;
			}
			set
			{
				SetPropertyValue(ref _position, value, nameof(Position));
			}
		}

		[JsonIgnore]
		public Guid? ReadPermissionObjectId
		{
			get
			{
				return _readPermissionObjectId;
			}
			set
			{
				SetPropertyValue(ref _readPermissionObjectId, value, nameof(ReadPermissionObjectId));
			}
		}

		[JsonIgnore]
		public string SaveCheckErrorMessageExpression
		{
			get
			{
				return _saveCheckErrorMessageExpression;
			}
			set
			{
				SetPropertyValue(ref _saveCheckErrorMessageExpression, value, nameof(SaveCheckErrorMessageExpression));
			}
		}

		[JsonIgnore]
		public string SaveCheckExpression
		{
			get
			{
				return _saveCheckExpression;
			}
			set
			{
				SetPropertyValue(ref _saveCheckExpression, value, nameof(SaveCheckExpression));
			}
		}

		/// <summary>
		/// Expression to transform a value before saving
		/// </summary>
		[JsonIgnore]
		public string SaveValueExpression
		{
			get
			{
				return _saveValueExpression;
			}
			set
			{
				SetPropertyValue(ref _saveValueExpression, value, nameof(SaveValueExpression));
			}
		}

		public int? StringLength
		{
			get
			{
				return _stringLength;
			}
			set
			{
				SetPropertyValue(ref _stringLength, value, nameof(StringLength));
			}
		}

		[JsonIgnore]
		public string SqlName
		{
			get
			{
				return _sqlName;
			}
			set
			{
				SetPropertyValue(ref _sqlName, value, nameof(SqlName));
			}
		}

		[JsonIgnore]
		public Guid TableObjectId
		{
			get
			{
				return _tableObjectId;
			}
			set
			{
				SetPropertyValue(ref _tableObjectId, value, nameof(TableObjectId));
			}
		}

		[JsonIgnore]
		public Guid? UpdatePermissionObjectId
		{
			get
			{
				return _updatePermissionObjectId;
			}
			set
			{
				SetPropertyValue(ref _updatePermissionObjectId, value, nameof(UpdatePermissionObjectId));
			}
		}

		public PropertyType ValueType
		{
			get
			{
				return _valueType;
			}
			set
			{
				SetPropertyValue(ref _valueType, value, nameof(ValueType));
			}
		}
		#endregion

		#region public methods

		public FieldDescriptor()
			: this(Guid.NewGuid())
		{

		}


		public FieldDescriptor(Guid objectId)
			: base(objectId)
		{

		}

		/// <summary>
		/// Only DataProperty elements are accepted; they go into the property group through
		/// AddProperty. Any other type throws ArgumentException, and a null element throws
		/// NullReferenceException when its type name is read.
		/// </summary>
		public void Add(IDataEntityBase element)
		{
			if (element is DataProperty property)
			{
				AddProperty(property);
			}
			else
			{
				throw new ArgumentException("Cannot add an element of type '" + element.GetType().FullName + "'");
			}
		}

		protected override IPropertyGroup LoadPropertyGroup()
		{
			// The facade's stored group for this ObjectId is used first; with no facade, or a null
			// result, a new group keyed by ObjectId and GroupName is used instead.
			return DataFacade?.GetPropertyGroup(ObjectId, true) ?? (IPropertyGroup)new PropertyGroup(ObjectId, GroupName);
		}

		public void Remove(IDataEntityBase element)
		{
			// Same type rule as Add.
			if (element is DataProperty property)
			{
				RemoveProperty(property);
			}
			else
			{
				throw new ArgumentException("Cannot remove an element of type '" + element.GetType().FullName + "'");
			}
		}

		public override string ToString()
		{
			// A field named "Price" at position 3 gives "FieldDescriptor: Price@3|" followed by
			// the ObjectId in upper case.
			return string.Format("FieldDescriptor: {0}@{1}|{2}", Name, Position, ObjectId.ToString().ToUpperInvariant());
		}
        #endregion

		/// <summary>
		/// Resolved from the registered ISharedMetadataContext on first use and then cached; with
		/// no context registered the field stays null and the check repeats on every access.
		/// </summary>
		ISharedMetadataFacade DataFacade => _dataFacade ?? (_dataFacade = ComponentFactory.HasService<ISharedMetadataContext>() ? ComponentFactory.GetService<ISharedMetadataContext>().SharedMetadataFacade : null);

		/// <summary>
		/// Explicit IDataEntityBase.IsNew forwards to the inherited IsNew.
		/// </summary>
		bool IDataEntityBase.IsNew => IsNew;
	}
}
