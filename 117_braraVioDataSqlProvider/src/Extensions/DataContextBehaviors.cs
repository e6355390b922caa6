/*
 * Extension overloads that build a DbParameter through the command's own provider and set its name
 * plus a value, DbType, direction or SqlDbType. Each overload returns the parameter without adding
 * it, so callers still add it to the command's Parameters collection.
 */
using System;
using System.Data;
using System.Data.Common;

namespace braraVio.Data.SqlProvider.Extensions
{
    public static class DataContextBehaviors
    {
        #region  Interface DataContextBehaviors
        
        public static DbParameter CreateParameter(this DbCommand command, string name, object value)
        {
            DbParameter p = command.CreateParameter();
            p.ParameterName = name ;
            p.Value = value;
            return p;
        }

        public static DbParameter CreateParameter(this DbCommand command, string name, DbType dbType, ParameterDirection direction)
        {
            DbParameter p = command.CreateParameter();
            p.ParameterName = name;
            p.DbType = dbType;
            p.Direction = direction;
            return p;
        }

        public static DbParameter CreateParameter(this DbCommand command, string name, object value, ParameterDirection direction)
        {
            DbParameter p = command.CreateParameter();
            p.Direction = direction;
            p.ParameterName = name;
            p.Value = value;
            return p;
        }

        public static DbParameter CreateParameter(this DbCommand command, string name, object value, SqlDbType dbType)
        {
            DbParameter p = command.CreateParameter();
            // SqlDbType is not a member of the base DbParameter type, so it is set by reflection.
            // A provider whose parameter lacks that property throws here, before the name and
            // value are set.
            var sqlDbTypeProperty = p.GetType().GetProperty("SqlDbType");
            if( sqlDbTypeProperty == null)
                throw new InvalidOperationException($"Parameter of type '{p.GetType().Name}' does not have property 'SqlDbType'");
            sqlDbTypeProperty.SetValue(p, dbType);
            p.ParameterName = name;
            p.Value = value;
            return p;
        }

        #endregion
        
    }
}
