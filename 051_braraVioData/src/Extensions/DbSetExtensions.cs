using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Common;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;

using Autofac;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;

namespace braraVio.Data.Extensions;

/// <summary>
/// Extensions for data readers
/// </summary>
public static class DbSetExtensions
{
  /// <summary>
  /// Creates a set of <see cref="T"/> based on the contents of the passed <see cref="DbDataReader"/>.
  /// </summary>
  public static IReadOnlyList<T> FromReader<T>(this DbDataReader reader, ILifetimeScope scope = null)
  {
    // Without a scope argument, entities are resolved from the ambient container scope, so each
    // row's object comes from the container rather than a constructor.
    scope ??= ComponentFactory.CurrentScope;
    var lstResult = new List<T>();

    var columnCount = reader.FieldCount;
    // Maps a ColumnAttribute name to the property carrying it. Two properties with the same column
    // name make ToDictionary throw before any row is read.
    var customizedProperties = typeof(T)
                                 .GetProperties(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance)
                                 .Where(p => p.GetCustomAttribute<ColumnAttribute>() != null)
                                 .ToDictionary(k => k.GetCustomAttribute<ColumnAttribute>().Name);

    while (reader.Read())
    {
      var values = new object[columnCount];
      reader.GetValues(values);

      // A new instance is resolved for every row; a registration that returns a shared instance
      // would make every list entry the same object, holding the last row.
      var item = scope.Resolve<T>();

      for (var i = 0; i < columnCount; i++)
      {
        var propertyName = reader.GetName(i);
        // Column names are matched exactly, case included, against public and non-public instance
        // properties; columns with no matching property are skipped.
        var property = typeof(T).GetProperty(propertyName, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance);

        if (property == null)
        {
          continue;
        }

        // A NotMapped property with the column's name is not set itself. The value goes to the
        // property whose ColumnAttribute name equals the column name, if there is one.
        if (property.GetCustomAttribute(typeof(NotMappedAttribute)) != null)
        {
          if (customizedProperties.ContainsKey(propertyName) && values[i] != DBNull.Value)
          {
            customizedProperties[propertyName].SetValue(item, values[i]);
          }
          continue;
        }

        // DBNull leaves the property at whatever value the resolved instance already had. Values
        // are assigned without conversion, so a type mismatch throws from SetValue.
        if (values[i] != DBNull.Value)
        {
          property.SetValue(item, values[i]);
        }
      }

      // Runs after all assignments, so setters that raise the modified flag do not leave a freshly
      // read entity marked as changed.
      typeof(T).GetProperty("IsModified")?.SetValue(item, false);

      lstResult.Add(item);
    }

    return lstResult.AsReadOnly();
  }

  /// <summary>
  /// Creates an enumerable list of the generic type
  /// based on the contents of the passed in <see cref="DbDataReader"/>.
  /// </summary>
  /// <typeparam name="T">the entity type to create</typeparam>
  /// <param name="reader">the <see cref="DbDataReader"/> instance</param>
  /// <param name="scope">the <see cref="ILifetimeScope"/> for autofac use during entity resolution</param>
  /// <returns>a read-only list of <see cref="T"/> objects</returns>
  /// <remarks>
  /// This members take in a generic type and a data reader and it will automatically create
  /// a list of generic types from the contents of the data reader. It will attempt to
  /// associate fields returned from the reader (column names) with properties on
  /// the target object, and if found attempt to assign the field values to the properties.
  /// </remarks>
  public static async Task<IReadOnlyList<T>> FromReaderAsync<T>(this DbDataReader reader, ILifetimeScope scope = null) where T : class
  {
    scope ??= ComponentFactory.CurrentScope;
    var result = new List<T>();

    var count = reader.FieldCount;

    var customizedProperties = typeof(T)
                                 .GetProperties(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance)
                                 .Where(p => p.GetCustomAttribute<ColumnAttribute>() != null)
                                 .ToDictionary(k => k.GetCustomAttribute<ColumnAttribute>().Name);

    // Iterate through results
    while (await reader.ReadAsync())
    {
      // get the values of the current row
      var values = new object[count];
      // The caller must not have read past this row; values are copied before any property is set.
      reader.GetValues(values);

      // make instance
      var entity = scope.Resolve<T>();

      for (var i = 0; i < count; i++)
      {
        var propertyName = reader.GetName(i);
        var property = typeof(T).GetProperty(propertyName, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance);

        if (property == null)
        {
          continue;
        }

        if (property.GetCustomAttribute(typeof(NotMappedAttribute)) != null)
        {
          if (customizedProperties.ContainsKey(propertyName) && values[i] != DBNull.Value)
          {
            customizedProperties[propertyName].SetValue(entity, values[i]);
          }
          continue;
        }

        if (values[i] != DBNull.Value)
        {
          property.SetValue(entity, values[i]);
        }
      }

      typeof(T).GetProperty("IsModified")?.SetValue(entity, false);

      result.Add(entity);
    }

    return result.AsReadOnly();
  }

  /// <summary>
  /// set value for an instance entity based on the contents of the passed <see cref="DbDataReader"/>.
  /// </summary>
  public static T SetValuesOn<T>(this DbDataReader reader, T instance, IDictionary<string, PropertyInfo> customMapping = null)
  {
    // Unlike FromReader, this does not advance the reader. The caller must already be on a row.
    instance = instance.ArgumentNotNull("Instance");
    var fieldCount = reader.FieldCount;

    if (customMapping == null)
    {
      customMapping = typeof(T)
                       .GetProperties(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance)
                       .Where(p => p.GetCustomAttribute<ColumnAttribute>() != null)
                       .ToDictionary(k => k.GetCustomAttribute<ColumnAttribute>().Name);
    }

    var values = new object[fieldCount];
    reader.GetValues(values);

    for (var i = 0; i < fieldCount; i++)
    {
      // DBNull becomes null, so a nullable property is cleared. A non-nullable value-type property
      // receiving null through the custom mapping makes SetValue throw.
      if (values[i] == DBNull.Value)
      {
        values[i] = null;
      }

      var propertyName = reader.GetName(i);
      if (customMapping.ContainsKey(propertyName))
      {
        var property = customMapping[propertyName];

        if (property.PropertyType == typeof(Guid?) && values[i] == DBNull.Value)
        {
          values[i] = null;
        }

        property.SetValue(instance, values[i]);
        continue;
      }

      var prop = typeof(T).GetProperty(propertyName, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance);

      // Only values already of the property's type are assigned; null or mismatched values leave
      // the property unchanged instead of throwing.
      if (prop == null || !prop.PropertyType.IsInstanceOfType(values[i]))
      {
        continue;
      }

      prop.SetValue(instance, values[i]);
    }

    typeof(T).GetProperty("IsModified")?.SetValue(instance, false);

    return instance;
  }

  /// <summary>
  /// Reads the next row of the passed <see cref="DbDataReader"/> and sets its values on the instance.
  /// </summary>
  public static async Task<T> SetValuesOnAsync<T>(this DbDataReader reader, T instance)
  {
    var fieldCount = reader.FieldCount;
    // Advances the reader first, so each call consumes one row. Past the last row it throws, as
    // the synchronous caller does when Read finds no row.
    if (!await reader.ReadAsync()) throw new InvalidOperationException("Reader has no data");

    var values = new object[fieldCount];
    reader.GetValues(values);

    for (var i = 0; i < fieldCount; i++)
    {
      var propertyName = reader.GetName(i);
      // Looks up public properties only, unlike the other mappers, and ignores ColumnAttribute
      // mappings.
      var prop = typeof(T).GetProperty(propertyName);

      if (prop == null || !prop.PropertyType.IsInstanceOfType(values[i]))
      {
        continue;
      }

      prop.SetValue(instance, values[i]);
    }

    typeof(T).GetProperty("IsModified")?.SetValue(instance, false);

    return instance;
  }
}
