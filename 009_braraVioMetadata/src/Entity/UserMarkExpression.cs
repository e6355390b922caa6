/*
 * Represents a named expression bound to one table descriptor through TableObjectId, with an
 * integer position. The descriptor is loaded lazily through a data context resolved from the
 * metadata Autofac scope, then cached. Setting the descriptor keeps the foreign key in step with
 * it. Save checks update permission and the owning table, attaches or reuses the descriptor, and
 * hands off to the base save. SaveAsync instead runs a stored procedure on the context's own
 * connection, joins any current transaction, and reads back the generated unique id.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data;
using System.Data.Entity;
using System.Linq;
using System.Threading.Tasks;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts.Entity;
using braraVio.Metadata.Contracts;
using braraVio.Common.Contracts;
using braraVio.Common.Diagnostics;
using braraVio.Common.Contracts.Json;
using Newtonsoft.Json;
using braraVio.Metadata.Properties;
using log4net;
using Autofac;
using braraVio.Data.Contracts;
using System.Data.SqlClient;
using TB.ComponentModel;

namespace braraVio.Metadata.Entity
{
    [Table(nameof(UserMarkExpressions))]
    public sealed class UserMarkExpression : ExpressionWithModificationInfo, IUserMarkExpression
    {

        #region Fields

        /// <summary>
        /// One logger is shared by all instances and is returned by the Logger override.
        /// </summary>
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(UserMarkExpression));
        private int _position;
        /// <summary>
        /// Holds the cached descriptor for TableEntry, where null means it has not been loaded yet.
        /// </summary>
        private TableDescriptor _tableEntry;

        #endregion

        #region Properties

        protected override ILog Logger
        {
            get
            {
                return _logger;
            }
        }

        [NotMapped]
        public ITableDetails MarkingTable
        {
            get
            {
                return TableEntry;
            }
            set
            {
                // An ITableDetails that is not a TableDescriptor casts to null, which sets
                // TableObjectId to Guid.Empty.
                TableEntry = value as TableDescriptor;
            }
        }

        public int Position
        {
            get
            {
                return this._position;
            }
            set
            {
                SetPropertyValue(ref this._position, value);
            }
        }

        protected override ILifetimeScope Scope
        {
            get
            {
                return MetadataInstance.Scope;
            }
        }

        protected override TContext CreateDataContext<TContext>()
        {
            // The metadata connection string is passed as a typed string parameter, so the
            // resolved context connects to the metadata database.
            return Scope.Resolve<TContext>(new TypedParameter(typeof(string), MetadataInstance.ConnectionString));
        }

        [ForeignKey(nameof(TableObjectId))]
        public TableDescriptor TableEntry
        {
            get
            {
                // A lookup that finds nothing leaves the cache null, so every get queries again.
                // Assigning TableObjectId directly does not reset a cached descriptor.
                if (_tableEntry != null)
                {
                    return _tableEntry;
                }
                using (DataContext context = CreateDataContext<DataContext>())
                {
                    // The descriptor comes from a short-lived context, so it is not tracked by any
                    // context later passed to Save.
                    _tableEntry = context.TableDescriptors.FirstOrDefault(p => p.ObjectId == this.TableObjectId);
                }
                return _tableEntry;
            }
            set
            {
                _tableEntry = value;
                // Assigning null stores Guid.Empty as the key.
                this.TableObjectId = value != null ? value.ObjectId : Guid.Empty;
            }
        }

        #endregion

        public Guid TableObjectId { get; set; }
        #region Life and death

        public UserMarkExpression() : base() { }
        public UserMarkExpression(Guid tableObjectId) : base() { this.TableObjectId = tableObjectId; }
        /// <summary>
        /// The table goes through MarkingTable, so a non-TableDescriptor leaves TableObjectId as
        /// Guid.Empty.
        /// </summary>
        public UserMarkExpression(ITableDescriptor table, string name) : this()
        {
            MarkingTable = table;
            base.Name = name;
        }
        public UserMarkExpression(Guid objectId, Guid tableObjectId) : base (objectId)
        {
            this.TableObjectId = tableObjectId;
        }

        public UserMarkExpression(Guid objectId, Guid tableObjectId, string name) : base(objectId)
        {
            base.Name = name;
            // Only this overload also sets the static title, using the name.
            base.StaticTitle = name;
            this.TableObjectId = tableObjectId;
        }
        #endregion

        #region Data accessing functions

        public override void Save<TContext>(TContext context)
        {
            if (!CanUpdate)
            {
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantUpdate);
            }
            // This getter may query the database when no descriptor is cached yet.
            if (TableEntry == null)
            {
                throw new InvalidOperationException(Resources.Error_NoOwningTable);
            }
            // Local searches only the entities this context already tracks and runs no query.
            // Reusing a tracked descriptor avoids attaching a second instance with the same key.
            // An untracked one is marked Unchanged so that the base save does not insert it.
            var trackedTableDescriptor = context.Set<TableDescriptor>().Local.FirstOrDefault(p => p.ObjectId == this.TableObjectId);
            if (trackedTableDescriptor == null)
            {
                context.Entry(TableEntry).State = EntityState.Unchanged;
            }
            else
            {
                _tableEntry = trackedTableDescriptor;
            }
            base.Save(context);
        }
        public override async Task SaveAsync<TContext>(TContext context)
        {
            DataContext dataContext = Guard.ArgumentIsOfType<DataContext>(context);
            // This flag is recorded so that the finally block closes the connection only if this
            // method opened it.
            bool wasClosed = dataContext.Database.Connection.State != ConnectionState.Open;
            var transaction = dataContext.Database.CurrentTransaction;
            try
            {
                if (wasClosed)
                {
                    await dataContext.Database.Connection.OpenAsync();
                }
                using (var command = dataContext.Database.Connection.CreateCommand())
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "[org].[spInsertUserMarkExpression]";
                    // The command joins the context's current transaction, or runs without one
                    // when the transaction is null.
                    command.Transaction = transaction?.UnderlyingTransaction;
                    command.Parameters.Add(new SqlParameter("@currentUser", CurrentUser.ObjectId));
                    command.Parameters.Add(new SqlParameter("@objectId", ObjectId));
                    command.Parameters.Add(new SqlParameter("@tableObjectId", TableObjectId));
                    command.Parameters.Add(new SqlParameter("@name", Name));
                    command.Parameters.Add(new SqlParameter("@expression", Expression));
                    command.Parameters.Add(new SqlParameter("@staticTitle", StaticTitle));
                    command.Parameters.Add(new SqlParameter("@titleExpression", TitleExpression));
                    command.Parameters.Add(new SqlParameter("@titleObjectId", TitleObjectId));
                    command.Parameters.Add(new SqlParameter("@comment", Comment));
                    // Parameters.Add returns the new parameter's index, which is used here to
                    // fetch the parameter object.
                    var uniqueIdParam = command.Parameters[command.Parameters.Add(new SqlParameter("@uniqueId", SqlDbType.Int))];
                    uniqueIdParam.Direction = ParameterDirection.Output;
                    // The prepared command and SaveAssociatedAsync are passed to the base save,
                    // which runs them.
                    await base.SaveAsync(dataContext, command, SaveAssociatedAsync, false);
                    // The output value is read only after the base save completes, then converted
                    // to int.
                    this.UniqueId = command.Parameters["@uniqueId"].Value.To<int>();
                };
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                // Any failure rolls back the context's current transaction, including one the
                // caller started, before the exception is rethrown.
                transaction?.Rollback();
                throw;
            }
            finally
            {
                if (wasClosed)
                {
                    dataContext.Database.Connection.Close();
                }
            }
        }
        #endregion

        #region System.Object

        public override string ToString()
        {
            // For example, name "A" at position 2 gives "UserMarkExpression: {objectId}
            // [{tableObjectId}] | A | 2".
            return string.Format("UserMarkExpression: {0} [{1}] | {2} | {3}", ObjectId, TableObjectId, Name, Position);
        }
        #endregion
    }
}
