/*
 * Stores a named, typed value in the Properties table and ties it to another object through
 * ReferenceObjectId. The value is kept as a string in ValueField, alongside the CLR type name in
 * SystemTypeValue and a PropertyType code in ValueType. Assigning Value fills all three, and
 * reading Value converts the string back to that type. Two lookup tables map CLR types to codes
 * and codes back to CLR types; the static conversion helpers use the second table. Save registers
 * the entity with an Entity Framework context after looking it up, while SaveAsync sends the
 * fields to a stored procedure instead.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data;
using System.Data.Entity;
using System.Data.SqlClient;
using System.Threading.Tasks;

using Autofac;

using log4net;

using Newtonsoft.Json;

using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;

using TB.ComponentModel;

namespace braraVio.Data.Common.Entity
{
  [Table("Properties")]
  public class DataProperty : DataEntityWithModificationInfo, IDataProperty
  {
    private static readonly ILog _logger = LoggerExtensions.Logger(typeof(DataProperty));
    private string _name;

    /// <summary>
    /// Value's setter indexes this table with the exact runtime type, so any type not listed here
    /// (an enum, byte[], a derived class) throws KeyNotFoundException. Note that ulong maps to
    /// FloatValue, and char and Guid map to StringValue.
    /// </summary>
    public static readonly IDictionary<Type, PropertyType> DefaultValueTypes
     = new Dictionary<Type, PropertyType>
    {
      { typeof(bool), PropertyType.BooleanValue },
      { typeof(char), PropertyType.StringValue },
      { typeof(string), PropertyType.StringValue },
      { typeof(object), PropertyType.StringValue },

      { typeof(byte), PropertyType.IntegerValue },
      { typeof(short), PropertyType.IntegerValue },
      { typeof(int), PropertyType.IntegerValue },
      { typeof(long), PropertyType.IntegerValue },
      { typeof(ushort), PropertyType.IntegerValue },
      { typeof(uint), PropertyType.IntegerValue },
      { typeof(ulong), PropertyType.FloatValue },

      { typeof(float), PropertyType.FloatValue },
      { typeof(double), PropertyType.FloatValue },
      { typeof(decimal), PropertyType.FloatValue },

      { typeof(DateTime), PropertyType.DateTimeValue },
      { typeof(TimeSpan), PropertyType.DateTimeValue },

      { typeof(Guid), PropertyType.StringValue }
    };

    /// <summary>
    /// Gives the CLR type the static conversion helpers target for each code. FixedFloatValue maps
    /// to decimal, but DefaultValueTypes never produces that code, so a decimal assigned through
    /// Value is stored as FloatValue.
    /// </summary>
    public static readonly IDictionary<PropertyType, Type> DefaultSystemTypes
     = new Dictionary<PropertyType, Type>
    {
      { PropertyType.BooleanValue, typeof(bool) },
      { PropertyType.DateTimeValue, typeof(DateTime) },
      { PropertyType.FixedFloatValue, typeof(decimal) },
      { PropertyType.FloatValue, typeof(double) },
      { PropertyType.IntegerValue, typeof(int) },
      { PropertyType.StringValue, typeof(string) },
      { PropertyType.None, typeof(string) }
    };

    [Column("Comment")]
    public string Comment
    {
      get => _comment;
      set => SetPropertyValue
      (ref _comment, value, nameof(Comment));
    }

    public bool IsBuiltIn
    {
      get => _isBuiltIn;
      set => SetPropertyValue
      (ref _isBuiltIn, value, nameof(IsBuiltIn));
    }

    public bool IsHidden
    {
      get => _isHidden;
      set => SetPropertyValue
      (ref _isHidden, value, nameof(IsHidden));
    }

    protected override ILog Logger => _logger;

    [Column("Name")]
    [MaxLength(250)]
    public override string Name
    {
      get => _name;
      set => SetPropertyValue
      (ref _name, value, nameof(Name));
    }

    /// <summary>
    /// Typed view of the mapped short ValueType column; only ValueType reaches the database.
    /// </summary>
    [NotMapped]
    public PropertyType PropertyType
    {
      get => (PropertyType) ValueType;
      set => ValueType = (short) value;
    }

    [NotMapped]
    protected override ILifetimeScope Scope => ComponentFactory.CurrentScope;

    /// <summary>
    /// An empty stored name yields object, and an exception from Type.GetType is logged and also
    /// yields object. Type.GetType(string) returns null rather than throwing when the name cannot
    /// be found from this assembly or the core library, and that null passes straight through.
    /// </summary>
    [NotMapped]
    public Type SystemType
    {
      get
      {
        if ( string.IsNullOrEmpty(SystemTypeValue) ) { return typeof(object); }

        try { return Type.GetType(SystemTypeValue); } catch ( Exception e ) {
          _logger.Error(e, $"FAILED recovering Type from {SystemTypeValue}!");

          return typeof(object);
        }
      }
    }

    [Column("SystemType")]
    internal string SystemTypeValue { get; set; }

    /// <summary>
    /// The change is announced under the name PropertyType, the public view of this column, not
    /// under ValueType.
    /// </summary>
    [Column("ValueType")]
    internal short ValueType
    {
      get => _valueType;
      set => SetPropertyValue
      (ref _valueType, value, nameof(PropertyType));
    }

    private bool _isBuiltIn;
    private string _comment;
    private short _valueType;
    private bool _isHidden;

    [Column("ReferenceObjectId")]
    public Guid ReferenceObjectId
    {
      get => _referenceObjectId;
      set => SetPropertyValue
      (ref _referenceObjectId, value, nameof(ReferenceObjectId));
    }

    /// <summary>
    /// The getter converts the stored string to SystemType with the To extension. If nothing was
    /// ever assigned, SystemType is object.
    /// </summary>
    [NotMapped]
    public object Value
    {
      get => ValueField.To(SystemType);
      set
      {
        if ( value != null ) {
          var valueType = value.GetType();

          #region Modification of (Computed)PropertyType

          // This lookup runs before any field is written, so an unlisted type throws and leaves
          // the property unchanged.
          PropertyType = DefaultValueTypes[valueType];

          #endregion

          // Only the full name is stored, without the assembly, and SystemType later resolves it
          // with Type.GetType.
          SystemTypeValue = valueType.FullName;
          // DateTime is converted to UTC and written in the universal sortable pattern with
          // optional fractional seconds, for example 2020-01-02 03:04:05Z, so it parses back
          // independently of culture. Every other type is converted with To<string>.
          ValueField      = Equals(valueType, typeof(DateTime))
            ? ( ( (DateTime) value ).ToUniversalTime().ToString
            ("yyyy'-'MM'-'dd HH':'mm':'ss.FFFFFFF'Z'", UniversalTypeConverter.DefaultCulture) )
            : value.To<string>();
        }
        else {
          // Null clears the type name and the string, so SystemType reads back as object.
          // PropertyType keeps its previous code because this branch never touches it.
          SystemTypeValue = string.Empty;
          ValueField      = string.Empty;
        }
      }
    }

    /// <summary>
    /// Held separately: neither Value nor ValueField reads or writes this field.
    /// </summary>
    public string ValueAsString
    {
      get => _valueAsString;
      set => _valueAsString = value;
    }

    /// <summary>
    /// This is the persisted string form of Value. The equality check suppresses repeated
    /// notifications, and a change is announced as Value because Value is computed from this field.
    /// </summary>
    [Column("Value")]
    public string ValueField
    {
      get => _valueField;
      set {
        if ( _valueField == value ) { return; }

        _valueField = value;

        OnPropertyChanged(nameof(Value));
      }
    }

    private Guid _referenceObjectId;

    private string _valueField;
    private string _valueAsString;

    /// <summary>
    /// Accepts names made of dot-separated segments of word characters, where single hyphens may
    /// sit between characters. For example, "a.b-c" matches, but "a..b", "-a" and "a-" do not.
    /// </summary>
    public const string PropertyNameValidationExpression
     = @"^([\w\d]+(\-?[\w\d]+)*\.?)*[\w\d]+(\-?[\w\d]+)*$";

    [ForeignKey(nameof(ReferenceObjectId))]
    public object ReferencingEntity { get; set; }

    /// <summary>
    /// Throws KeyNotFoundException for a code that is not in DefaultSystemTypes. Otherwise it
    /// defers to IsConvertibleTo against the mapped type.
    /// </summary>
    public static bool CanConvertToPropertyValue
    (object value, PropertyType propertyType)
    {
      var systemType = DefaultSystemTypes[propertyType];

      return value.IsConvertibleTo(systemType);
    }

    /// <summary>
    /// The copy constructor copies only ObjectId, Comment, Name, ReferenceObjectId and Value, so
    /// IsBuiltIn and IsHidden start false on the clone.
    /// </summary>
    public object Clone() { return new DataProperty(this); }

    /// <summary>
    /// Converts without checking first; TryConvertToPropertyValue is the checked variant.
    /// </summary>
    public static object ConvertToPropertyValue
    (string value, PropertyType propertyType)
    {
      var systemType = DefaultSystemTypes[propertyType];

      return value.To(systemType);
    }

    /// <summary>
    /// This entity never builds its own context; callers pass one to Save or SaveAsync.
    /// </summary>
    protected override TContext CreateDataContext<TContext>() {
      throw new NotSupportedException
      (string.Format
      (Resources.Error_CreationNotSupportedUseInstead, "method from derived class"));
    }

    /// <summary>
    /// Find first checks instances the context already tracks, then the database. A missing row
    /// attaches this instance as Added. A modified existing row copies this instance's values onto
    /// the tracked copy, leaving this instance detached. An unmodified row is marked Unchanged.
    /// Nothing is written until the caller saves the context.
    /// </summary>
    public override void Save<TC>(TC context) {
      // Persist Data!

      var queriedProperty = context.Set<DataProperty>().Find(ObjectId);

      if ( queriedProperty == null ) {
        _logger.Debug($"{GetType().Name} adding ObjectId {ObjectId} ...");


        // Adding (detached) entity to context!

        context.Entry(this).State = EntityState.Added;
      }
      else {
        if ( IsModified ) {
          _logger.Debug($"{GetType().Name} updating ObjectId {ObjectId} ...");


          // Updating (attached) queried entity with values from entity!

          context.Entry(queriedProperty).CurrentValues.SetValues(this);
          // Setting the state to Modified flags every property, so the UPDATE writes all columns,
          // not only those that SetValues changed.
          context.Entry(queriedProperty).State = EntityState.Modified;
        }
        else {
          _logger.Debug($"{GetType().Name} skipping ObjectId {ObjectId} ...");


          // Nothing to do, entity unchanged!

          context.Entry(queriedProperty).State = EntityState.Unchanged;
        }
      }

      // Cleared on every path, including Added, so a later Save sees no modification until a
      // property changes again.
      IsModified = false;
    }

    public override async Task SaveAsync<TC>(TC context) {
      #region Setup read-write command for stored procedure

      var command = context.Database.Connection.CreateCommand();

      try {
        command.CommandType = CommandType.StoredProcedure;
        command.CommandText = "[org].[spInsertProperty]";

        command.Parameters.Add(new SqlParameter
        ("@currentUser", CurrentUser.ObjectId));

        #region Assign properties to parameters of stored procedure

        command.Parameters.Add(new SqlParameter("@objectId", ObjectId));
        command.Parameters.Add(new SqlParameter("@referenceObjectId", ReferenceObjectId));
        command.Parameters.Add(new SqlParameter("@name", Name));
        command.Parameters.Add(new SqlParameter("@comment", Comment));
        command.Parameters.Add(new SqlParameter("@isBuiltIn", IsBuiltIn));
        command.Parameters.Add(new SqlParameter("@isHidden", IsHidden));
        command.Parameters.Add(new SqlParameter("@valueType", ValueType));
        // This comes from the resolved type, not the stored string, so an empty SystemTypeValue is
        // sent as "System.Object".
        command.Parameters.Add(new SqlParameter("@systemType", SystemType.FullName));
        command.Parameters.Add(new SqlParameter("@value", ValueField));

        command.Parameters.Add(new SqlParameter
        ("@uniqueId", SqlDbType.Int) { Direction = ParameterDirection.Output });

        #endregion

        #endregion

        await SaveAsync(context, command);
      }
      finally { command?.Dispose(); }
    }

    /// <summary>
    /// Produces the type name, the ObjectId without braces, a pipe and the Name.
    /// </summary>
    public override string ToString()
      => GetType().Name + ": " + ObjectId.ToStringWithoutBraces() + "|" + Name;

    public static bool TryConvertToPropertyValue
    (string value, PropertyType propertyType, out object propertyValue)
    {
      var systemType = DefaultSystemTypes[propertyType];

      // Assigned before the check so the out value is defined as null whenever false is returned.
      propertyValue = null;

      if ( !value.IsConvertibleTo(systemType) ) { return false; }

      propertyValue = value.To(systemType);

      return true;
    }

    #region Constructors

    public DataProperty() { }

    public DataProperty(Guid objectId) { ObjectId = objectId; }

    /// <summary>
    /// Assigning Value also sets PropertyType and SystemTypeValue from the runtime type of
    /// item.Value. A null value leaves PropertyType at its default and SystemTypeValue empty.
    /// </summary>
    public DataProperty(IDataProperty item) {
      ObjectId          = item.ObjectId;
      Comment           = item.Comment;
      Name              = item.Name;
      ReferenceObjectId = item.ReferenceObjectId;
      Value             = item.Value;
    }

    public DataProperty(Guid referenceObjectId, string name) : this() {
      Name              = name;
      ReferenceObjectId = referenceObjectId;
    }

    public DataProperty(Guid referenceObjectId, string name, bool isBuiltIn)
     : this()
    {
      Name              = name;
      ReferenceObjectId = referenceObjectId;
      IsBuiltIn         = isBuiltIn;
    }

    public DataProperty(Guid objectId, Guid referenceObjectId, string name, bool isBuiltIn)
     : this()
    {
      ObjectId          = objectId;
      Name              = name;
      ReferenceObjectId = referenceObjectId;
      IsBuiltIn         = isBuiltIn;
    }

    /// <summary>
    /// Sets PropertyType but not SystemTypeValue, so SystemType reads as object until Value is
    /// assigned.
    /// </summary>
    public DataProperty
    (Guid         objectId, Guid referenceObjectId, string name, PropertyType propertyType,
     bool         isBuiltIn)
     : this()
    {
      ObjectId          = objectId;
      Name              = name;
      ReferenceObjectId = referenceObjectId;
      PropertyType      = propertyType;
      IsBuiltIn         = isBuiltIn;
    }

    #endregion
  }
}
