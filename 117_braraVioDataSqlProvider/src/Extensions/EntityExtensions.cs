/*
 * Reflection helpers over EF Core queries and entity objects. ToSql renders the SQL text of a LINQ
 * query, and ClearIsModified resets an IsModified flag on any object whose static type has one.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Query;
using Microsoft.EntityFrameworkCore.Query.SqlExpressions;

namespace braraVio.Data.SqlProvider.Extensions
{
    public static class EntityExtensions
    {
        #region Interface EntityExtensions
        
        public static string ToSql<TEntity>(this IQueryable<TEntity> query)
        {
            // Asking the provider for an enumerator builds the query's relational command cache
            // without moving to a row. The private fields _relationalCommandCache,
            // _selectExpression and _querySqlGeneratorFactory are EF Core internals, so if any of
            // them is renamed or absent, this method throws InvalidOperationException.
            var enumerator = query.Provider.Execute<IEnumerable<TEntity>>(query.Expression).GetEnumerator();
            var type = enumerator.GetType();
            var relationalCommandCacheField = type.GetField("_relationalCommandCache", BindingFlags.NonPublic | BindingFlags.Instance) 
                ?? throw new InvalidOperationException($"cannot find field _relationalCommandCache on type {type.Name}");
            var relationalCommandCache = relationalCommandCacheField.GetValue(enumerator);
            var relationalCommandCacheType = relationalCommandCache.GetType();
            var selectExpressionField = relationalCommandCacheType.GetField("_selectExpression", BindingFlags.NonPublic | BindingFlags.Instance)
                ?? throw new InvalidOperationException($"cannot find field _selectExpression on type {type.Name}");
            var querySqlGeneratorFactoryField = relationalCommandCacheType.GetField("_querySqlGeneratorFactory", BindingFlags.NonPublic | BindingFlags.Instance);
            if (querySqlGeneratorFactoryField == null)
                throw new InvalidOperationException($"cannot find field _querySqlGeneratorFactory on type {type.Name}");
            var selectExpression = selectExpressionField.GetValue(relationalCommandCache) as SelectExpression
                ?? throw new InvalidOperationException("could not get SelectExpression");
            var factory = querySqlGeneratorFactoryField.GetValue(relationalCommandCache) as IQuerySqlGeneratorFactory
                ?? throw new InvalidOperationException("could not get IQuerySqlGeneratorFactory");
            // A fresh SQL generator turns the stored SelectExpression into a command. Only its
            // CommandText is returned, without any parameter values.
            var sqlGenerator = factory.Create();
            var command = sqlGenerator.GetCommand(selectExpression);
            return command.CommandText;
        }

        /// <summary>
        /// The property is looked up on the static type T, public or not. When T has no IsModified
        /// property the call does nothing, even if the runtime object has one, for example when T
        /// is a base or interface type that lacks it.
        /// </summary>
        public static void ClearIsModified<T>(this T element)
        {
            var propertyInfo = typeof(T)
                .GetProperty("IsModified", BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance); 
            if (propertyInfo != null)
                propertyInfo.SetValue(element, false);
        }

        #endregion
        
    }
}
