/*
 * Uses reflection to reach the ObjectContext behind an entity, and wraps TB.ComponentModel's
 * IsConvertibleTo and To into Try-style conversions.
 */
using System;
using System.Reflection;
using System.Data.Entity.Core.Objects;

using TB.ComponentModel;

namespace braraVio.Data.Common.Extensions;

public static class DbContextExtensions
{
  public static ObjectContext GetObjectContextFromEntity(this object entity)
  {
    FieldInfo objectContextFieldInfo = entity.GetType().GetField("_entityWrapper");

    // Entity types without a field named "_entityWrapper" give null instead of throwing.
    if (objectContextFieldInfo == null)
    {
      return null;
    }
    var wrapper = objectContextFieldInfo.GetValue(entity);


    // Reads the wrapper's "Context" property and casts it to ObjectContext.
    return (ObjectContext)wrapper.GetType().GetProperty("Context").GetValue(wrapper, null);
  }  
}

public static class TypeConverterExtensions
{
  public static bool TryConvertTo(this object value, Type targetType, out object converted)
  {
    // The out value is set before the check, so a false result leaves it null.
    converted = null;
    if (!value.IsConvertibleTo(targetType))
    {
      return false;
    }

    converted = value.To(targetType);
    return true;
  }

  public static bool TryConvertTo<T>(this object value, out T converted)
  {
    converted = default;
    if (!value.IsConvertibleTo<T>())
    {
      return false;
    }

    converted = value.To<T>();
    return true;
  }
}
