using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Collections.ObjectModel;
using System.Data.Entity;
using System.Reflection;
using System.Text;
using System.Threading.Tasks;
using Autofac;
using log4net;
using TB.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Metadata.Extensions;
using braraVio.Metadata.Properties;
using braraVio.Security.Contracts.ComponentModel;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Common;
using braraVio.Data.Common.Extensions;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Contracts.ComponentModel;
using braraVio.Security.Contracts;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Metadata.Entity
{
	/// <summary>
	/// Represents a persisted variable.
	/// </summary>
	[Table("PersistedVariables")]
	public class PersistedVariable : EntityWithProperties, IPersistedVariable
	{
		#region Constructors

		/// <summary>
		/// Instantiates a new object.
		/// </summary>
		public PersistedVariable()
		{
			// implicit empty constructor
		}

		/// <summary>
		/// Instantiates a new object.
		/// </summary>
		/// <param name="name">The name.</param>
		public PersistedVariable(string name)
		{
			Name = name;
		}


		/// <summary>
		/// Instantiates a new object.
		/// </summary>
		/// <param name="objectId">The unique identifier.</param>
		/// <param name="name">The name.</param>
		public PersistedVariable(Guid objectId, string name)
			: this(name)
		{
			ObjectId = objectId;
		}

		#endregion
				
		#region Public properties

		/// <summary>
		/// Gets or set a comment providing more details about the usage of the variable.
		/// </summary>
		public string Comment
		{
			get { return _comment; }
			set { SetPropertyValue(ref _comment, value, nameof(Comment)); }
		}


		/// <summary>
		/// Gets the number of values contained in this instance. This includes all occurrences because it counts
		/// the number of entries in the array.
		/// </summary>
		public int CountValues
		{
			get { return ValueEntries.Count; }
		}


		/// <summary>
		/// Indicates if the value is an array type.
		/// </summary>
		/// <remarks>
		/// Even if this is an array type this does not mean that it can actually hold multiple values. The
		/// number of occurrences may still be limited by the <see cref="Options" />. If it is an array than the
		/// elements of the array have to be assigned repeatedly.
		/// The <see cref="Options" /> do indicate the array options of this variable.
		/// </remarks>
		public bool IsArray
		{
			get { return _isArray; }
			set { SetPropertyValue(ref _isArray, value, nameof(IsArray)); }
		}


		/// <inheritdoc />
		protected override ILog Logger => _logger;


		/// <summary>
		/// Gets or sets the options of this persisted variable.
		/// </summary>
		/// <remarks>
		/// The lower bits of the options indicate whether this variable is an array.
		/// </remarks>
		[NotMapped]
		public PersistVarOptions Options
		{
			get { return (PersistVarOptions) OptionsValue; }
			set
			{
				OptionsValue = (short) value;
				IsArray = ((int)value & 15) != 0;
			}
		}


		/// <summary>
		/// Gets or sets the options which define the behavior of this variable.
		/// </summary>/// <see cref="Options"/>
		[Column("Options")]
		internal short OptionsValue
		{
			get { return _optionsValue; }
			set { SetPropertyValue(ref _optionsValue, value, nameof(OptionsValue)); }
		}


		/// <summary>
		/// Gets or set the expression that will be evaluated each time this variable gets refreshed.
		/// </summary>
		public string Expression
		{
			get { return _expression; }
			set { SetPropertyValue(ref _expression, value, nameof(Expression)); }
		}


		/// <inheritdoc />
		protected override ILifetimeScope Scope => MetadataInstance.Scope;


		/// <summary>
		/// Gets or sets the application scope of this entry.
		/// </summary>
		[NotMapped]
		public ApplicationScope ScopeOfVisibility
		{
			get { return (ApplicationScope) (ScopeOfVisibilityValue ?? (short) ApplicationScope.Local); }
			set { ScopeOfVisibilityValue = (short) value; }
		}

		
		/// <summary>
		/// Internal member which gets or sets the scope which is visibility of the value of this variable.
		/// </summary>
		[Column("ApplicationScope")]
		internal short? ScopeOfVisibilityValue
		{
			get { return _scopeOfVisibilityValue; }
			set { SetPropertyValue(ref _scopeOfVisibilityValue, value, nameof(ScopeOfVisibility)); }
		}


		/// <summary>
		/// Gets or sets the system type of the value.
		/// </summary>
		[NotMapped]
		public Type SystemType
		{
			get { return Type.GetType(SystemTypeValue); }
			set { SystemTypeValue = value?.AssemblyQualifiedName; }
		}


		/// <summary>
		/// Internal member which gets or sets the system type as a text value.
		/// </summary>
		[Column("SystemType")]
		internal string SystemTypeValue
		{
			get { return _systemTypeValue; }
			set { SetPropertyValue(ref _systemTypeValue, value, nameof(SystemTypeValue)); }
		}


		/// <summary>
		/// Gets a reference to the table descriptor.
		/// </summary>
		[NotMapped]
		public ITableDescriptor Table
		{
			get
			{
				if (!TableDescriptorObjectId.HasValue || TableDescriptorObjectId.Value == Guid.Empty)
					return null;

				if (_tableDescriptor != null)
					return _tableDescriptor;

				using (var mc = CreateSafeDataContext<DataContext>())
					_tableDescriptor = mc.TableDescriptors.FirstOrDefault(p => p.ObjectId == TableDescriptorObjectId);

				return _tableDescriptor;
			}
			set
			{
				if (!(value is TableDescriptor))
					throw new NotSupportedException();

				TableDescriptor = (TableDescriptor) value;
				OnPropertyChanged(nameof(Table));
			}
		}


		/// <summary>
		/// Gets or sets the table descriptor of this persisted variable.
		/// </summary>
		[ForeignKey(nameof(TableDescriptorObjectId))]
		internal TableDescriptor TableDescriptor
		{
			get { return _tableDescriptor; }
			set
			{
				_tableDescriptor = value;
				TableDescriptorObjectId = _tableDescriptor?.ObjectId;
			}
		}


		/// <summary>
		/// Gets or sets the unique identifier of the table descriptor to which this persisted variable is member of.
		/// </summary>
		[Column(nameof(TableDescriptorObjectId))]
		public Guid? TableDescriptorObjectId
		{
			get { return _tableDescriptorObjectId; }
			set
			{
				if (_tableDescriptorObjectId == value)
					return;

				_tableDescriptorObjectId = value;
				OnPropertyChanged(nameof(Table));
			}
		}


		/// <summary>
		/// Gets or sets the type of the variable. This will always only change the value type, for an array
		/// type the value type returned will be <see cref="PropertyType.Array"/>.
		/// </summary>
		/// <seealso cref="ValueType"/>
		[NotMapped]
		public PropertyType ValueType
		{
			get { return (PropertyType)TypeValue; }
			set
			{
				if ((value & PropertyType.Array) == PropertyType.Array)
				{
					IsArray = true;
					value = (PropertyType)((int) value - (int) PropertyType.Array);
				}

				TypeValue = (short)value;

				if (string.IsNullOrEmpty(SystemTypeValue))
					SystemTypeValue = DetermineSystemTypeName(value);
			}
		}


		/// <summary>
		/// Gets or sets the type of the variable.
		/// </summary>
		[Column(nameof(ValueType))]
		internal short TypeValue
		{
			get { return _typeValue; }
			set { SetPropertyValue(ref _typeValue, value, nameof(TypeValue)); }
		}


		/// <summary>
		/// Gets the single value of this variable. This value may present the first element of an array only.
		/// </summary>
		/// <value>The value.</value>
		/// <exception cref="NotImplementedException">This operation is not supported if the options are set to
		/// <see cref="PersistVarOptions.Variable" />.</exception>
		/// <exception cref="SerializationException">This type cannot be serialized and is therefor not supported.</exception>
		/// <exception cref="InvalidOperationException">This operation is not supported if the options are set to
		///     <see cref="PersistVarOptions.Variable" />.</exception>
		[NotMapped]
		public object Value
		{
			get
			{
				if (Options == PersistVarOptions.Variable)
					throw new NotImplementedException();
				
				if (ValueEntry == null)
					return null;

				var formatter = new BinaryFormatter { Binder = new ValueTypeBinder() };
				using (var memory = new MemoryStream())
				{
					memory.Write(ValueEntry, 0, ValueEntry.Length);
					memory.Seek(0, SeekOrigin.Begin);

					return formatter.Deserialize(memory);
				}
			}
			set
			{
				_valuesArray = null;
				_valueAsText = null;

				if (Options == PersistVarOptions.Variable)
					throw new InvalidOperationException(
						string.Format(Resources.Error_InvalidOperationMode1, Options));

				if (value == null)
				{
					ValueEntry = null;
					ValueEntries.Clear();
					return;
				}

				if (!value.GetType().IsSerializable)
					throw new SerializationException(Resources.Error_TypeNotSupported);

				var formatter = new BinaryFormatter();
				using (var memory = new MemoryStream())
				{
					formatter.Serialize(memory, value);
					ValueEntry = memory.ToArray();
				}

				SystemType = DetermineSystemType(value.GetType());
				ValueType = DetermineValueType(SystemType);

				// update value entries
				PopulateValueEntries(value);
			}
		}


		/// <summary>
		/// Gets or sets the value as a binary format.
		/// </summary>
		[Column(nameof(Value))]
		internal byte[] ValueEntry
		{
			get { return _valueEntry; }
			set
			{
				if (_valueEntry == value)
					return;

				_valueEntry = value;
				_arrayValue = null;
				_valuesArray = null;
				OnPropertyChanged(nameof(Value));
				OnPropertyChanged(nameof(ValueAsArray));
				OnPropertyChanged(nameof(ValuesArray));
			}
		}


		/// <summary>
		/// Gets or the array of values if this variable is an array variable.
		/// </summary>
		internal virtual Collection<PersistedVariableValue> ValueEntries
		{
			get
			{
				if (_valueEntries == null)
				{
					_valueEntries = new ObservableCollection<PersistedVariableValue>();
					((ObservableCollection<PersistedVariableValue>) _valueEntries).CollectionChanged += (sender, args) => IsModified = true;
				}

				return _valueEntries;
			}
			set { _valueEntries = value; }
		}


		/// <summary>
		/// Gets or sets a separator string for arrays.
		/// </summary>
		public string ArraySeparator { get; set; } = ";";


		/// <summary>
		/// Gets the value of the variable depending on the options of the variable. The value is returned as an array.
		/// </summary>
		public Array ValueAsArray
		{
			get
			{
				if (_arrayValue != null)
					return _arrayValue;

				if (!IsArray)
					return _arrayValue = new[] {Value};

				if (Options == PersistVarOptions.Variable)
					throw new NotImplementedException();

				return ValuesArray;
			}
		}


		/// <summary>
		/// Gets values of the value entries as a common array.
		/// </summary>
		private Array ValuesArray
		{
			get
			{
				if (_valuesArray == null)
				{
					_valuesArray = Array.CreateInstance(SystemType, ValueEntries.Count);
					var ix = 0;
					object convertValue;
					foreach (var entry in ValueEntries.OrderBy(o => o.Position))
					{
						if (entry.Value.TryConvertTo(SystemType, out convertValue))
							_valuesArray.SetValue(convertValue, ix++);
					}
				}

				return _valuesArray;
			}
		}


		/// <summary>
		/// Gets or sets the value as a string.
		/// </summary>
		[Column("ValueAsString")]
		public string ValueAsText
		{
			get
			{
				if (string.IsNullOrEmpty(_valueAsText))
				{
					if (IsArray)
					{
						var data = new StringBuilder();
						foreach (var entry in ValueEntries.OrderBy(o => o.Position))
						{
							if (data.Length > 0)
								data.Append(ArraySeparator);

							string value = entry.Value.To<string>();
							data.Append(value);
						}

						_valueAsText = data.ToString();
					}
					else
						_valueAsText = Value.To<string>();
				}

				return _valueAsText;
			}
			internal set { _valueAsText = value; }
		}

		#endregion

		#region IContext implementation and abstract impl.

		/// <inheritdoc />
		protected override TContext CreateDataContext<TContext>()
		{
			return Scope.Resolve<TContext>(new TypedParameter(typeof(string), MetadataInstance.ConnectionString));
		}

		#endregion

		#region IEntityLifecycle implementation and abstract overrides

		/// <inheritdoc />
		public override void ResetToDefault()
		{
			Expression = null;
			SystemType = null;
			SystemTypeValue = null;
			TableDescriptor = null;
			Value = null;
			ValueType = PropertyType.Null;
			Properties.Clear();
		}


		/// <inheritdoc />
		public override void Save<TContext>(TContext context)
		{
			var dataContext = context.ArgumentIsOfType<DataContext>();
			if (CanUpdate == false)
				throw new UnauthorizedAccessException(Resources.Error_PermissionCantUpdate);

			if (UniqueId == 0)
			{
				Logger.Debug($"Adding entity {ObjectId} to the data store");
				dataContext.Entry(this).State = EntityState.Added;
			}
			else if (IsModified)
			{
				Logger.Debug($"Modifying entity {ObjectId}");

				// delete the stored entries this value no longer holds; the stored copies of the
				// ones it still holds are detached, so this value's own instances can be attached
				var entity = dataContext.PersistedVariables.Include(i => i.ValueEntries).FirstOrDefault(p => p.ObjectId == ObjectId);
				var storedEntries = entity?.ValueEntries.Select(p => p.ObjectId).ToList() ?? new List<Guid>();
				if (entity != null)
				{
					foreach (var entry in entity.ValueEntries.ToList())
						dataContext.Entry(entry).State = ValueEntries.Any(p => p.ObjectId == entry.ObjectId) ? EntityState.Detached : EntityState.Deleted;
					dataContext.Entry(entity).State = ReferenceEquals(entity, this) ? EntityState.Unchanged : EntityState.Detached;
				}

				// now save this value
				dataContext.Entry(this).State = EntityState.Modified;
				
				// and update the stored entries it still holds, create the others
				foreach (var entry in ValueEntries)
					dataContext.Entry(entry).State = storedEntries.Contains(entry.ObjectId) ? EntityState.Modified : EntityState.Added;
			}

			InternalDataProperties?.Save(context);
			IsModified = false;
		}


		/// <inheritdoc />
		public override Task SaveAsync<TContext>(TContext context)
		{
			throw new NotImplementedException();
		}

		#endregion

		#region Overrides of Object

		/// <inheritdoc />
		public override string ToString()
		{
			return $"PersistedVariable: {ObjectId} | {Name} | count={ValueEntries.Count}";
		}

		#endregion

		#region Private methods

		/// <summary>
		/// Creates a new value entry depending on the type of the provided value.
		/// </summary>
		/// <param name="value">The data value to create an entry for.</param>
		/// <returns>A filled entry for this value.</returns>
		private PersistedVariableValue CreateValueEntry(object value)
		{
			return new PersistedVariableValue(this).AssignValues(value);
		}

		/// <summary>
		/// Determines the system type depending on the provided base type. If the base type is an array the element
		/// type will be returned.
		/// </summary>
		/// <param name="valueType">The base type to determine the value type for.</param>
		/// <returns>The real value type, which is always a value type.</returns>
		private static Type DetermineSystemType(Type valueType)
		{
			if (valueType.IsValueType || valueType == typeof(string))
				return valueType;

			if (valueType.IsArray)
			{
				Type elementType = valueType.GetElementType();
				if (elementType == null)
					throw new InvalidOperationException();

				return elementType;
			}
			else if (typeof(IEnumerable).IsAssignableFrom(valueType))
			{
				Type[] generic = valueType.GetGenericArguments();
				if (generic.Length > 1)
					throw new NotSupportedException(Resources.Error_MultipleTypesNotSupportedInCollection,
						new IndexOutOfRangeException());

				return generic[0];
			}

			throw new NotSupportedException(string.Format(Resources.Error_TypeNotSupported, valueType.FullName));
		}


		/// <summary>
		/// Determines the system type name depending on the provided property type.
		/// </summary>
		/// <param name="valueType">The base value type.</param>
		/// <returns>The name of the system value type to use.</returns>
		/// <exception cref="InvalidCastException">If thre property type cannot be applied in a system value
		/// type name conversion.</exception>
		private static string DetermineSystemTypeName(PropertyType valueType)
		{
			if (!DataProperty.DefaultSystemTypes.ContainsKey(valueType))
				throw new InvalidCastException();

			return DataProperty.DefaultSystemTypes[valueType].AssemblyQualifiedName;
		}


		/// <summary>
		/// Determines the value type to use depending on the system type.
		/// </summary>
		/// <param name="type">The system type to parse and determine the value type for.</param>
		/// <returns>The property type of the provided system type.</returns>
		private static PropertyType DetermineValueType(Type type)
		{
			var systemType = DetermineSystemType(type);
			if (!DataProperty.DefaultValueTypes.ContainsKey(systemType))
				throw new NotSupportedException(
					string.Format(Resources.Error_TypeNotSupported, type.FullName),
					new InvalidCastException());

			return DataProperty.DefaultValueTypes[systemType];
		}


		/// <summary>
		/// Populates the value enteries with values.
		/// </summary>
		/// <param name="value">The desired value to set.</param>
		private void PopulateValueEntries(object value)
		{
			ValueEntries.Clear();
			if (IsArray)
			{
				if (value.IsConvertibleTo<Array>())
				{
					// type is an array type, create an entrie for each
					var array = value.To<Array>();
					for (var i = 0; i < array.GetLength(0); i++)
					{
						var entry = CreateValueEntry(array.GetValue(i));
						entry.Position = i;
						ValueEntries.Add(entry);
					}
				}
				else if (value is IEnumerable enumerable)
				{
					var i = 0;
					var enumerator = enumerable.GetEnumerator();
					while (enumerator.MoveNext())
					{
						var entry = CreateValueEntry(enumerator.Current);
						entry.Position = i++;
						ValueEntries.Add(entry);
					}
				}
				else
					throw new InvalidCastException();
			}
			else
				ValueEntries.Add(CreateValueEntry(value));
		}

		#endregion

		private static readonly ILog _logger = typeof(PersistedVariable).Logger();

		#region Private fields

		private Array _arrayValue;
		private string _comment;
		private bool _isArray;
		private short _typeValue;
		private Guid? _tableDescriptorObjectId;
		private TableDescriptor _tableDescriptor;
		private string _expression;
		private short _optionsValue;
		private short? _scopeOfVisibilityValue;
		private string _systemTypeValue;
		private string _valueAsText;
		private byte[] _valueEntry;
		private Collection<PersistedVariableValue> _valueEntries;
		private Array _valuesArray;

		#endregion

		/// <summary>
		/// Restricts reading a stored value to the types the setter accepts: the types of
		/// <see cref="DataProperty.DefaultValueTypes"/>, arrays of them, and the framework's collections of them
		/// with their comparers.
		/// </summary>
		private sealed class ValueTypeBinder : SerializationBinder
		{
			private static bool IsAllowedType(Type type)
			{
				while (type.IsArray)
					type = type.GetElementType();
				return DataProperty.DefaultValueTypes.ContainsKey(type) ||
				       ((type.Namespace == "System.Collections.Generic" || type.Namespace == "System.Collections.ObjectModel") &&
				        type.GetGenericArguments().All(IsAllowedType));
			}

			public override Type BindToType(string assemblyName, string typeName)
			{
				var type = Type.GetType(string.IsNullOrEmpty(assemblyName) ? typeName : typeName + ", " + assemblyName, false);
				if (type == null || !IsAllowedType(type))
					throw new SerializationException("Type not permitted: " + typeName);
				return type;
			}
		}
	}
}
