/*
 * Writes index metadata rows to SQL Server through raw ADO.NET commands on the connection owned by
 * a MetadataDataContext. A single descriptor can be deleted by ObjectId. A single descriptor can
 * also be inserted through a stored procedure, together with its property group and title
 * translations. A whole set can replace one table's stored indexes. Each method follows the same
 * ownership rule: if the connection is closed on entry, the method opens it, begins a transaction,
 * commits on success, rolls back on failure and closes it again; if the connection is already
 * open, the method joins whatever transaction is current and leaves commit and close to the
 * caller, so nested saves run inside the outer method's transaction.
 */
using System; 
using System.Collections.Generic; 
using System.Data; 
using System.Linq;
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
using braraVio.Common.Contracts;
using TB.ComponentModel;

namespace braraVio.Metadata.SqlProvider.Behaviors
{
    public static class IndexDescriptorBehavior
    {
        /// <summary>
        /// Guard.ArgumentIsOfType yields the descriptor as the concrete IndexDescriptor, and the
        /// call is forwarded to the typed overload below.
        /// </summary>
        public static async Task DropAsync(this IIndexDescriptor descriptor, MetadataDataContext context)
        {
            await DropAsync(Guard.ArgumentIsOfType<IndexDescriptor>(descriptor), context);
            
        }

        public static async Task DropAsync(this IndexDescriptor descriptor, MetadataDataContext context)
        {
            // closeOnExit is captured before anything opens the connection, so true means this
            // call owns the connection and the transaction it starts, while an already open
            // connection and its transaction belong to the caller.
            var closeOnExit = context.Database.GetDbConnection()?.State != ConnectionState.Open;
	        
            try
            {
                using (var command = context.Database.GetDbConnection().CreateCommand())
		        {
			        command.CommandType = CommandType.Text;
			        command.CommandText = "DELETE FROM [org].[IndexDescriptors] WHERE [ObjectId] = @objectId";
                    
                    command.Parameters.Add(command.CreateParameter("@objectId", descriptor.ObjectId));
			       
                   
                    // A transaction of its own is begun only when this call opened the connection,
                    // which makes the delete atomic; on a caller's open connection no new
                    // transaction is started.
                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }

			        // The raw command has to be enlisted explicitly in the current EF Core
			        // transaction; if the caller's open connection has no transaction, this is
			        // null and the command runs without one.
			        command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
			        await command.ExecuteNonQueryAsync();
			        if (context.Database.CurrentTransaction != null && closeOnExit) await context.Database.CurrentTransaction.CommitAsync();
		        }
            }
	        catch (Exception ex)
	        {
		        if (context.Database.CurrentTransaction != null && closeOnExit) await context.Database.CurrentTransaction.RollbackAsync();
		        // The failure is logged with the concrete type name, ObjectId and Name before the
		        // original exception is rethrown unchanged.
		        typeof(IndexDescriptorBehavior).Logger().Error(ex, $"FAILED dropping {descriptor.GetType().Name}: {descriptor.ObjectId}|{descriptor.Name}");
		        throw;
	        }
	        finally
	        {
		        if (closeOnExit) await context.Database.CloseConnectionAsync();
	        }
        }
        public static async Task SaveAsync(this IIndexDescriptor descriptor, MetadataDataContext context)
        {
            await SaveAsync(Guard.ArgumentIsOfType<IndexDescriptor>(descriptor), context);
        }

        /// <summary>
        /// Passes every descriptor column plus the context's current user to the insert procedure,
        /// then saves the dependent rows on the same connection.
        /// </summary>
        public static async Task SaveAsync(this IndexDescriptor descriptor, MetadataDataContext context)
        {
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                
                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "[org].[spInsertIndexDescriptor]";

                    command.Parameters.Add(command.CreateParameter("@currentUser", context.CurrentUserObjectId));
                    command.Parameters.Add(command.CreateParameter("@indexObjectId", descriptor.ObjectId));
                    command.Parameters.Add(command.CreateParameter("@tableObjectId", descriptor.TableObjectId));
                    command.Parameters.Add(command.CreateParameter("@name", descriptor.Name));
                    command.Parameters.Add(command.CreateParameter("@position", descriptor.Position));
                    command.Parameters.Add(command.CreateParameter("@isAutoCount", descriptor.IsAutoCount));
                    command.Parameters.Add(command.CreateParameter("@isUnique", descriptor.IsUnique));
                    command.Parameters.Add(command.CreateParameter("@stringLength", descriptor.StringLength));
                    command.Parameters.Add(command.CreateParameter("@sqlExpression", descriptor.SqlExpression));
                    command.Parameters.Add(command.CreateParameter("@parserExpression", descriptor.ParserExpression));
                    command.Parameters.Add(command.CreateParameter("@comment", descriptor.Comment));
                    command.Parameters.Add(command.CreateParameter("@staticTitle", descriptor.StaticTitle));
                    command.Parameters.Add(command.CreateParameter("@titleExpression", descriptor.TitleExpression));
                    command.Parameters.Add(command.CreateParameter("@titleObjectId", descriptor.TitleObjectId));
                    // The parameter is InputOutput, so the procedure can replace the UniqueId
                    // passed in and the new value is read back after execution.
                    command.Parameters.Add(command.CreateParameter("@uniqueId", descriptor.UniqueId, ParameterDirection.InputOutput));

                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }

                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                    await command.ExecuteNonQueryAsync();
                    // If the parameter or its value is null, UniqueId becomes -1; otherwise the
                    // returned value is converted to int.
                    descriptor.UniqueId = command.Parameters["@uniqueId"]?.Value?.To<int>() ?? -1;

                    // The dependent saves find the connection already open, so they join this
                    // transaction and neither commit nor close it; if either of them throws, the
                    // index row is rolled back too when this call owns the transaction.
                    if (descriptor.HasProperties)
                    {
                        await descriptor.PropertyGroupInstance.SaveAsync(context);
                    }
                    if (descriptor.HasTitleTranslations)
                    {
                        await descriptor.TitleTranslations.SaveAsync(context);

                    }

                    // The modified flag is cleared only after the index row and all dependent rows
                    // have been written without an exception.
                    descriptor.ClearIsModified();
                    if (context.Database.CurrentTransaction != null && closeOnExit) await context.Database.CurrentTransaction.CommitAsync();
                }

            }
            catch (Exception)
            {
                // Like the drop path, this rolls back only a transaction this method began,
                // leaving one started by the caller to the caller.
                if (context.Database.CurrentTransaction != null && closeOnExit)
                    await context.Database.CurrentTransaction.RollbackAsync();
                throw;
            }
            finally
            {
                if (closeOnExit) await context.Database.CloseConnectionAsync();
            }

        }

        /// <summary>
        /// Replaces the stored indexes of one table with the given set: every row whose
        /// TableObjectId matches the first descriptor's is deleted, and then each descriptor is
        /// inserted again through the single-item SaveAsync.
        /// </summary>
        public static async Task SaveAsync(this IEnumerable<IndexDescriptor> descriptors, MetadataDataContext context, bool reOrder = false)
        {
            Guard.ArgumentNotNull(descriptors, nameof(descriptors));

            // An empty set returns before anything is deleted, so passing no descriptors leaves
            // the stored rows untouched.
            if (!descriptors.Any())
                return;

            // With reOrder, positions are renumbered densely from 0 in the order of their current
            // Position; for example, Positions 5, 2 and 9 become 1, 0 and 2. The ObjectIds are
            // collected into a list first, so the order is fixed before any Position changes.
            if (reOrder)
            {
                int position = 0;
                var ordered = descriptors
                    .OrderBy(f => f.Position)
                    .Select(s => s.ObjectId)
                    .ToList();

                foreach (var o in ordered)
                {
                    var f = await descriptors.FindAsync(o);
                    if (f != null)
                        f.Position = position++;
                }

            }

            // Only the first descriptor's table is used for the delete below.
            var tableObjectId = descriptors.First().TableObjectId;
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.Text;
                    command.CommandText = "DELETE FROM [org].[IndexDescriptors] WHERE [TableObjectId] = @p0";

                    command.Parameters.Add(command.CreateParameter("@p0", tableObjectId));

                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }

                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                    await command.ExecuteNonQueryAsync();

                    // Each single save finds the connection open and joins this transaction, so
                    // the delete and all inserts commit or roll back together.
                    foreach (var descriptor in descriptors)
                        await descriptor.SaveAsync(context);

                    if (closeOnExit && context.Database.CurrentTransaction != null)
                        await context.Database.CurrentTransaction.CommitAsync();
                }
            }
            catch
            {
                // Any failure, in the delete or in a nested save, rolls back the whole replacement
                // when this method began the transaction; a caller-owned one is left to the caller.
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
