/*
 * Persists property descriptors and property groups through raw ADO.NET commands on a
 * SharedDataContext's EF Core connection: a DELETE by ObjectId, spInsertProperty for one property
 * and spInsertProperties for a whole group. Each method follows the same sequence: build the
 * command, then open the connection and begin a transaction only if the connection was closed. It
 * then enlists the command in the current transaction, executes it and reads any output id, then
 * commits or rolls back and closes what it opened. Interface overloads narrow the argument with
 * Guard.ArgumentIsOfType and forward it to the concrete overloads.
 */
using System.Data;
using System.Threading.Tasks;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using Microsoft.Data.SqlClient;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;
using TB.ComponentModel;

namespace braraVio.Data.SqlProvider.Extensions
{
    public static class DataPropertyBehavior
    {
        #region  Interface DataPropertyBehavior
        
        public static async Task DropAsync(this IDataProperty descriptor, SharedDataContext context)
        {
            await DropAsync(Guard.ArgumentIsOfType<DataProperty>(descriptor), context);
        }

        /// <summary>
        /// Removes the row of [org].[Properties] whose ObjectId matches. The affected-row count is
        /// ignored, so a missing row is not treated as an error.
        /// </summary>
        public static async Task DropAsync(this DataProperty descriptor, SharedDataContext context)
        {
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;
            try
            {
                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.Text;
                    command.CommandText = @"DELETE FROM [org].[Properties] WHERE [ObjectId] = @objectId";

                    // The parameter is built directly as a SqlParameter, so this path needs the
                    // context's connection to be a SqlClient connection.
                    command.Parameters.Add(new SqlParameter("@objectId", descriptor.ObjectId));

                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }

                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                    await command.ExecuteNonQueryAsync();

                    if (context.Database.CurrentTransaction != null && closeOnExit)
                        await context.Database.CurrentTransaction.CommitAsync();
                }
            }
            catch (System.Exception ex)
            {
                // Rolls back only a transaction this method began; a caller's transaction is left
                // for the caller to roll back. The failure is then logged and rethrown.
                if (context.Database.CurrentTransaction != null && closeOnExit)
                    await context.Database.CurrentTransaction.RollbackAsync();
                typeof(DataPropertyBehavior).Logger().Error(ex, $"FAILED dropping {descriptor.GetType().Name}: {descriptor.ObjectId}|{descriptor.Name}");
                throw;
            }
            finally
            {
                if (closeOnExit)
                    await context.Database.CloseConnectionAsync();
            }
        }

        public static async Task SaveAsync(this IDataProperty property, SharedDataContext context)
        {
            await SaveAsync(Guard.ArgumentIsOfType<DataProperty>(property), context);
        }

        /// <summary>
        /// Sends one property to spInsertProperty. The value travels as text through ValueAsString
        /// and the system type as SystemTypeStringValue.
        /// </summary>
        public static async Task SaveAsync(this DataProperty property, SharedDataContext context)
        {
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "[org].[spInsertProperty]";

                    // The current user comes from the context, not from the property.
                    command.Parameters.Add(new SqlParameter("@currentUser", context.CurrentUserObjectId));
                    command.Parameters.Add(new SqlParameter("@objectId", property.ObjectId));
                    command.Parameters.Add(new SqlParameter("@referenceObjectId", property.ReferenceObjectId));
                    command.Parameters.Add(new SqlParameter("@name", property.Name));
                    command.Parameters.Add(new SqlParameter("@comment", property.Comment));
                    command.Parameters.Add(new SqlParameter("@isBuiltIn", property.IsBuiltIn));
                    command.Parameters.Add(new SqlParameter("@isHidden", property.IsHidden));
                    command.Parameters.Add(new SqlParameter("@valueType", property.PropertyType));
                    command.Parameters.Add(new SqlParameter("@systemType", property.SystemTypeStringValue));
                    command.Parameters.Add(new SqlParameter("@value", property.ValueAsString));
                    // Declared as Output, so the UniqueId passed in is not sent to the procedure;
                    // only the value the procedure assigns comes back.
                    command.Parameters.Add(new SqlParameter("@uniqueId", property.UniqueId) { Direction = ParameterDirection.Output });

                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }

                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                    await command.ExecuteNonQueryAsync();

                    // The output is read after execution and before the commit. For example, a
                    // returned 42 sets UniqueId to 42, while a missing parameter or a null Value
                    // gives -1.
                    property.UniqueId = command.Parameters["@uniqueId"]?.Value?.To<int>() ?? -1;

                    if (context.Database.CurrentTransaction != null && closeOnExit)
                        await context.Database.CurrentTransaction.CommitAsync();
                }
            }
            catch (System.Exception)
            {
                // Like the delete paths, this rolls back only a transaction this method began;
                // nothing is logged before rethrowing.
                if (context.Database.CurrentTransaction != null && closeOnExit)
                    await context.Database.CurrentTransaction.RollbackAsync();
                throw;
            }
            finally
            {
                if (closeOnExit)
                    await context.Database.CloseConnectionAsync();
            }
        }

        public static async Task SaveAsync(this IPropertyGroup propertyGroup, SharedDataContext context)
        {
            await SaveAsync(Guard.ArgumentIsOfType<PropertyGroup>(propertyGroup), context);
        }

        public static async Task SaveAsync(this PropertyGroup propertyGroup, SharedDataContext context)
        {
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                // These column names and types define the row shape the procedure receives, so
                // they must stay in step with what the procedure reads.
                var table = new DataTable();
                table.Columns.Add("ObjectId",typeof(System.Guid));
                table.Columns.Add("Name",typeof(string));
                table.Columns.Add("SystemType",typeof(string));
                table.Columns.Add("ValueType",typeof(short));
                table.Columns.Add("Value",typeof(string));

                // An empty group still produces a call, with a table that has no rows.
                foreach (var p in propertyGroup.Properties)
                {
                    var row = table.NewRow();
                    row["ObjectId"] = p.ObjectId;
                    row["Name"] = p.Name;
                    // Unlike the single-property save, this stores the raw SystemType and Value,
                    // not SystemTypeStringValue and ValueAsString.
                    row["SystemType"] = p.SystemType;
                    row["ValueType"] = p.PropertyType;
                    row["Value"] = p.Value;
                    table.Rows.Add(row);
                }

                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "[org].[spInsertProperties]";

                    command.Parameters.Add(new SqlParameter("@currentUser", context.CurrentUserObjectId));
                    command.Parameters.Add(new SqlParameter("@groupObjectId", propertyGroup.ObjectId));
                    command.Parameters.Add(new SqlParameter("@groupName", propertyGroup.Name));
                    // Both flags are always true, so every call asks the procedure to create the
                    // group and remove existing entries. What those flags do is decided inside the
                    // procedure.
                    command.Parameters.Add(new SqlParameter("@createGroup", true));
                    command.Parameters.Add(new SqlParameter("@removeExisting", true));
                    command.Parameters.Add(new SqlParameter("@dataProperties", table));
                    // Output only, as in the single save, so the group's current UniqueId is not
                    // sent.
                    command.Parameters.Add(new SqlParameter("@uniqueId", propertyGroup.UniqueId) { Direction = ParameterDirection.Output });
                    
                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }

                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                    await command.ExecuteNonQueryAsync();

                    // Follows the same rule as the single save: the returned id, or -1 when none
                    // comes back.
                    propertyGroup.UniqueId = command.Parameters["@uniqueId"]?.Value?.To<int>() ?? -1;

                    if (context.Database.CurrentTransaction != null && closeOnExit)
                        await context.Database.CurrentTransaction.CommitAsync();
                }
            }
            catch (System.Exception)
            {
                // Only a transaction this method began is rolled back.
                if (context.Database.CurrentTransaction != null && closeOnExit)
                    await context.Database.CurrentTransaction.RollbackAsync();
                throw;
            }
            finally
            {
                if (closeOnExit)
                    await context.Database.CloseConnectionAsync();
            }
        }

        #endregion
        
    }
}
