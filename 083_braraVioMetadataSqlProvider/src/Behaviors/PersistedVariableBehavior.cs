/*
 * Persists PersistedVariable metadata to SQL Server through raw commands on a
 * MetadataDataContext's connection. One method deletes a variable's row by ObjectId. The other
 * inserts the variable through a stored procedure, along with its value entries sent as a
 * table-valued parameter and its property group. Both follow the same ownership rule: if the
 * connection is closed on entry, the method opens it, runs under its own transaction, commits or
 * rolls back, and closes it; if the connection is already open, the command joins the current
 * transaction and commit and close stay with the caller.
 */
using System; 
using System.Data; 
using System.Data.Common;
using System.Threading.Tasks;
using Microsoft.Data.SqlClient;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage; 
using braraVio.Data.Shared; 
using braraVio.Data.SqlProvider;
using braraVio.Data.SqlProvider.Extensions;
using braraVio.Common.Diagnostics;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared.Behaviors;
using braraVio.Metadata.Shared;
using TB.ComponentModel;

namespace braraVio.Metadata.SqlProvider.Behaviors
{
    public static class PersistedVariableBehavior
    {
        /// <summary>
        /// The variable is checked to be a PersistedVariable and passed on to the typed Dropsync
        /// overload.
        /// </summary>
        public static async Task Dropsync(this IPersistedVariable variable, MetadataDataContext context)
        {
            await Dropsync(Guard.ArgumentIsOfType<PersistedVariable>(variable), context);
            
        }

        public static async Task Dropsync(this PersistedVariable variable, MetadataDataContext context)
        {
	        Guard.ArgumentNotNull(context, nameof(context));
		    // Captured before any open, so true means this call owns the connection and the
		    // transaction it begins below.
		    var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;
            
	        try
	        {
		        using (var command = context.Database.GetDbConnection().CreateCommand())
		        {
			        command.CommandType = CommandType.Text;
				   
			        command.CommandText = "DELETE FROM [org].[PersistedVariables] WHERE [ObjectId] = @objectId";
			       
                    command.Parameters.Add(command.CreateParameter("@objectId", variable.ObjectId));

                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }

			        // Enlists the command in the EF Core transaction explicitly; the value is null
			        // when an open connection was passed in without a transaction.
			        command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
			        await command.ExecuteNonQueryAsync();
			        if (context.Database.CurrentTransaction != null && closeOnExit) await context.Database.CurrentTransaction.CommitAsync();
		        }
	        }
	        catch (Exception ex)
	        {
		        if (context.Database.CurrentTransaction != null && closeOnExit) await context.Database.CurrentTransaction.RollbackAsync();
		        // Logs the concrete type, ObjectId and Name of the variable that failed to drop,
		        // then rethrows the original exception.
		        typeof(FieldDescriptorBehaviors).Logger().Error(ex, $"FAILED dropping {variable.GetType().Name}: {variable.ObjectId}|{variable.Name}");
		        throw;
	        }
	        finally
	        {
		        if (closeOnExit) await context.Database.CloseConnectionAsync();
	        }
        }

        public static async Task SaveAsync(this IPersistedVariable variable, MetadataDataContext context)
        {
            await SaveAsync(Guard.ArgumentIsOfType<PersistedVariable>(variable), context);
        }

        public static async Task SaveAsync(this PersistedVariable variable, MetadataDataContext context)
        {
            Guard.ArgumentNotNull(context, nameof(context));
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "[org].[spInsertPersistedVariable]";

                    command.Parameters.Add(command.CreateParameter("@currentUser", context.CurrentUserObjectId));
                    command.Parameters.Add(command.CreateParameter("@objectId", variable.ObjectId));
                    command.Parameters.Add(command.CreateParameter("@name", variable.Name));
                    command.Parameters.Add(command.CreateParameter("@tableObjectId", variable.TableDescriptorObjectId));
                    command.Parameters.Add(command.CreateParameter("@comment", variable.Comment));
                    command.Parameters.Add(command.CreateParameter("@valueType", variable.ValueType));
                    command.Parameters.Add(command.CreateParameter("@valueAsString", variable.ValueAsText));
                    command.Parameters.Add(command.CreateParameter("@systemType", variable.SystemType.FullName));
                    command.Parameters.Add(command.CreateParameter("@arraySeparator", variable.ArraySeparator));
                    command.Parameters.Add(command.CreateParameter("@expression", variable.Expression));
                    command.Parameters.Add(command.CreateParameter("@options", variable.Options));
                    command.Parameters.Add(command.CreateParameter("@isArray", variable.IsArray));
                    command.Parameters.Add(command.CreateParameter("@uniqueId", variable.UniqueId, ParameterDirection.InputOutput));

                    // Value entries are sent in one structured parameter with one row per entry,
                    // and the parameter is added only when HasValueEntries is true.
                    if (variable.HasValueEntries)
                    {
	                    var valueEntriesTable = new DataTable();
	                    valueEntriesTable.Columns.Add(new DataColumn("ownerObjectId", typeof(Guid)));
	                    valueEntriesTable.Columns.Add(new DataColumn("position", typeof(int)));
	                    valueEntriesTable.Columns.Add(new DataColumn("valueAsString", typeof(string)));
	                    valueEntriesTable.Columns.Add(new DataColumn("valueAsLong", typeof(long)));
	                    valueEntriesTable.Columns.Add(new DataColumn("valueAsFloat", typeof(double)));
	                    valueEntriesTable.Columns.Add(new DataColumn("valueAsDecimal", typeof(decimal)));
	                    valueEntriesTable.Columns.Add(new DataColumn("valueAsBool", typeof(bool)));
	                    valueEntriesTable.Columns.Add(new DataColumn("valueAsDateTime", typeof(DateTime)));

	                    foreach (var value in variable.ValueEntries)
	                    {
		                    var dr = valueEntriesTable.NewRow();
		                    // Every row carries the owning variable's ObjectId and the entry's
		                    // Position; of the typed value columns, only the non-null ones are
		                    // set, and the rest stay DBNull.
		                    dr["ownerObjectId"] = variable.ObjectId;
		                    dr["position"] = value.Position;
		                    if (value.ValueAsBool != null) dr["valueAsBool"] = value.ValueAsBool;
		                    // Dates earlier than SharedDataContext.MinimumSqlDateTime are stored
		                    // as that minimum, so DateTime.MinValue, for example, is raised to it;
		                    // later dates pass through unchanged.
		                    if (value.ValueAsDateTime != null) dr["valueAsDateTime"] = value.ValueAsDateTime < SharedDataContext.MinimumSqlDateTime ? SharedDataContext.MinimumSqlDateTime : value.ValueAsDateTime;
		                    if (value.ValueAsDecimal != null) dr["valueAsDecimal"] = value.ValueAsDecimal;
		                    if (value.ValueAsDouble != null) dr["valueAsFloat"] = value.ValueAsDouble;
		                    if (value.ValueAsLong != null) dr["valueAsLong"] = value.ValueAsLong;
		                    if (value.ValueAsString != null) dr["valueAsString"] = value.ValueAsString;
		                    valueEntriesTable.Rows.Add(dr);
	                    }

	                    // SqlDbType.Structured makes SqlClient send the DataTable as a
	                    // table-valued parameter of the stored procedure.
	                    var valueEntriesParameter = new SqlParameter("@valueEntries", valueEntriesTable) {SqlDbType = SqlDbType.Structured};
	                    command.Parameters.Add(valueEntriesParameter);
                    }

                    // A transaction is begun only when this call opened the connection; on a
                    // caller's open connection, the caller's transaction, if any, is used.
                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }

                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                    await command.ExecuteNonQueryAsync();
                    // Reads the procedure's id back from @uniqueId; a null value gives -1.
                    variable.UniqueId = command.Parameters["@uniqueId"].Value?.To<int>() ?? -1;
                    // The property group is saved while the connection is open, so its nested save
                    // joins this transaction instead of committing on its own, and a failure there
                    // rolls back the variable row as well when this call owns the transaction.
                    if (variable.HasProperties)
                    {
	                    await variable.PropertyGroupInstance.SaveAsync(context);
                    }

                    // The commit happens only after the variable row and its property group have
                    // been written, and only for a transaction this call began.
                    if (context.Database.CurrentTransaction != null && closeOnExit) await context.Database.CurrentTransaction.CommitAsync();
                }
            }
            catch (Exception)
            {
                // Only a transaction this method began is rolled back here.
                if (context.Database.CurrentTransaction != null && closeOnExit)
                    await context.Database.CurrentTransaction.RollbackAsync();
                throw;
            }
            finally
            {
                if (closeOnExit) await context.Database.CloseConnectionAsync();
            }
        }
    }
}
