/*
 * An Entity Framework 6 convention that maps the non-public instance properties marked with
 * [Column], which EF does not map by default. For each type that has such properties, it
 * configures each one and sets the column name when the attribute gives one.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Entity.ModelConfiguration.Conventions;
using System.Linq;
using System.Reflection;

namespace braraVio.Common.Data.ComponentModel
{
    /// <summary>
    /// Maps the non-public properties that carry a <see cref="ColumnAttribute"/>, under the attribute's column name.
    /// </summary>
    public class NonPublicColumnAttributeConvention : Convention
    {
        public NonPublicColumnAttributeConvention()
        {
            // Having passes over types for which NonPublicColumns returns null, so Configure runs
            // only for types with at least one match.
            Types().Having(NonPublicColumns).Configure((configuration, properties) =>
            {
                foreach (var property in properties)
                {
                    var column = property.GetCustomAttribute<ColumnAttribute>(true);
                    var mapped = configuration.Property(property);
                    if (!string.IsNullOrEmpty(column.Name))
                        mapped.HasColumnName(column.Name);
                }
            });
        }

        private static IEnumerable<PropertyInfo> NonPublicColumns(Type type)
        {
            // DeclaredOnly counts an inherited property only on the type that declares it, so it
            // is configured once.
            var properties = type.GetProperties(BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.DeclaredOnly)
                .Where(p => p.GetCustomAttribute<ColumnAttribute>(true) != null)
                .ToList();
            // Returns null rather than an empty list because Having takes null as no match.
            return properties.Count == 0 ? null : properties;
        }
    }
}
