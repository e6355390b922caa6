using Autofac;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Contracts.ComponentModel;
using braraVio.Metadata.Properties;
using System;
using System.Data;
using System.Data.Entity;
using System.Data.Entity.Infrastructure;
using System.Data.SqlClient;
using System.Linq;
using System.Threading.Tasks;
using TB.ComponentModel;

namespace braraVio.Metadata.Entity
{
    /// <summary>
    /// Expression module for the sum entity.
    /// </summary>
    public class SumExpression
        : ExpressionWithModificationInfo,
          ISumExpression
    {
        #region Fields

        private static readonly ILog _logger = braraVio.Common.Diagnostics.LoggerExtensions.Logger( typeof( SumExpression ) );
        private String _conditionExpression;
        private String _groupByExpression;
        private Int32 _options;
        private TableDescriptor _tableEntry;
        private Guid? _tableObjectId;

        #endregion Fields

        #region Properties

        /// <summary>
        /// An expression that evaluates to a boolean value that determines if a specific entity should be evaluated by the expression.
        /// </summary>
        public String ConditionExpression
        {
            get
            {
                return _conditionExpression;
            }
            set
            {
                SetPropertyValue( ref _conditionExpression, value );
            }
        }

        /// <summary>
        /// The expression that evaluates the values to which the aggregate function is applied.
        /// </summary>
        public String GroupByExpression
        {
            get
            {
                return _groupByExpression;
            }
            set
            {
                SetPropertyValue( ref _groupByExpression, value );
            }
        }

        /// <summary>
        /// Gets the logger of the entity.
        /// </summary>
        /// <value>The logger.</value>
        protected override ILog Logger
        {
            get
            {
                return _logger;
            }
        }

        /// <summary>
        /// Misc. options for this expression.
        /// </summary>
        public SumExpressionOption Options
        {
            get
            {
                // Options is a view over OptionsValue, so change notification comes from the
                // integer setter and both properties stay consistent.
                return (SumExpressionOption)OptionsValue;
            }
            set
            {
                OptionsValue = (int)value;
            }
        }

        /// <summary>
        /// Integer value of the options for this expression.
        /// </summary>
        public Int32 OptionsValue
        {
            get
            {
                return _options;
            }
            set
            {
                SetPropertyValue( ref _options, value );
            }
        }

        /// <summary>
        /// Gets the scope.
        /// </summary>
        protected override Autofac.ILifetimeScope Scope
        {
            get
            {
                return this.MetadataInstance.Scope;
            }
        }

        /// <summary>
        /// The table to which this expression belongs
        /// </summary>
        public ITableDetails Table
        {
            get {
                return TableEntry;
            }
            set
            {
                // Only a TableDescriptor is accepted, because the lazy loader and the save paths
                // work on that concrete type.
                TableEntry = Guard.ArgumentIsOfType<TableDescriptor>( value );
            }
        }

        /// <summary>
        /// The table to which this expression belongs
        /// </summary>
        internal TableDescriptor TableEntry
        {
            get
            {
                if( _tableEntry != null ) {
                    return _tableEntry;
                }

                using( var context = CreateDataContext<DataContext>() ) {
                    // The table is looked up by TableObjectId in a short-lived context and cached.
                    // A miss leaves the field null, so every later read queries again.
                    _tableEntry = context.TableDescriptors.FirstOrDefault( p => p.ObjectId == this.TableObjectId );
                }

                return _tableEntry;
            }
            set
            {
                _tableEntry = value;
                // A null table stores Guid.Empty rather than null, so TableObjectId is never null
                // after this setter runs.
                TableObjectId = value != null ? value.ObjectId : Guid.Empty;
            }
        }

        /// <summary>
        /// The table to which this expression belongs
        /// </summary>
        public Guid? TableObjectId
        {
            get
            {
                return _tableObjectId;
            }
            set
            {
                SetPropertyValue( ref _tableObjectId, value );
            }
        }

        #endregion Properties

        /// <summary>
        /// Converts to string.
        /// </summary>
        /// <returns>A <see cref="System.String"/> that represents this instance.</returns>
        public override string ToString()
        {
            // Object id and name are separated by a pipe, for example "SumExpression:
            // <id>|Totals".
            return $"SumExpression: {this.ObjectId}|{Name}";
        }

        /// <summary>
        /// Creates the db data context.
        /// </summary>
        /// <typeparam name="TContext">The type of the t context.</typeparam>
        /// <returns>A context of type TContext.</returns>
        protected override TContext CreateDataContext<TContext>()
        {
            // The connection string is passed as a typed String parameter, so the resolved context
            // uses this metadata instance's database.
            return Scope.Resolve<TContext>( new Autofac.TypedParameter( typeof( String ), this.MetadataInstance.ConnectionString ) );
        }

        /// <summary>
        /// Deletes this entity from the persistent store.
        /// </summary>
        /// <typeparam name="TContext">The type of the t context.</typeparam>
        /// <param name="context">The context.</param>
        public async Task RemoveAsync<TContext>( TContext context )
        {
            var dataContext = Guard.ArgumentIsOfType<DataContext>( context );
            // Only a call that finds the connection closed opens it and starts its own
            // transaction, so it alone commits and closes; otherwise the caller's connection and
            // transaction are left for the caller to finish.
            var closeOnExit = dataContext.Database.Connection.State != ConnectionState.Open;

            using( var command = dataContext.Database.Connection.CreateCommand() ) {
                command.CommandType = CommandType.Text;
                command.CommandText = "DELETE FROM [org].[SumExpressions] WHERE [ObjectId] = @p1";
                command.Parameters.Add( new SqlParameter( "@p1", this.ObjectId ) );

                try {
                    if( closeOnExit ) {
                        await dataContext.Database.Connection.OpenAsync();
                        dataContext.Database.BeginTransaction();
                    }

                    // Picks up whatever transaction is current, whether the caller's or the one
                    // just begun, so the delete joins it. With no transaction the command runs on
                    // its own and the commit and rollback below do nothing.
                    command.Transaction = dataContext.Database.CurrentTransaction?.UnderlyingTransaction;

                    await command.ExecuteNonQueryAsync();
                    // After a successful delete the entity no longer has a stored row, so its
                    // database id is reset to zero and it is no longer marked as changed.
                    UniqueId = 0;
                    IsModified = false;

                    if( closeOnExit )
                        command.Transaction?.Commit();
                }
                catch( Exception e ) {
                    Logger.Error( e, "FAILED saving entity collection" );
                    // This rolls back the caller's transaction too when the connection was already
                    // open, so any earlier work in that transaction is lost.
                    command.Transaction?.Rollback();
                    throw;
                }
                finally {
                    if( closeOnExit ) {
                        command.Connection.Close();
                    }
                }
            }
        }

        /// <summary>
        /// Removes the member from the current context.
        /// </summary>
        /// <param name="context"></param>
        protected void RemoveMember( DataContext context )
        {
            // The entity is attached only when the context is not already tracking it. Attaching
            // an instance that is already tracked fails, and Remove needs a tracked entity.
            if( context.SumExpressions.Local.FirstOrDefault( ( p ) => p.ObjectId == this.ObjectId ) == null ) {
                var tableMembers = context.TableDescriptors.Local.FirstOrDefault( p => p.ObjectId == this.TableObjectId );

                if( ( tableMembers ) != null ) {
                    // When the context already tracks the owning table, that instance is used, so
                    // Attach does not bring in a second copy with the same key.
                    _tableEntry = tableMembers;
                }

                context.SumExpressions.Attach( this );
            }

            context.SumExpressions.Remove( this );
        }

        /// <summary>
        /// Makes the current item persistent in underlying storage. This method blocks until the
        /// underlying storage returns control.
        /// </summary>
        /// <typeparam name="TContext">The type of the t context.</typeparam>
        /// <param name="context">The context.</param>
        public override void Save<TContext>( TContext context )
        {
            if( !CanUpdate ) {
                throw new System.UnauthorizedAccessException( Resources.Error_PermissionCantUpdate );
            }

            // TableEntry is read here, which may trigger the lazy database lookup. A save without
            // a resolvable owning table is refused.
            if( TableEntry == null ) {
                throw new System.InvalidOperationException( Resources.Error_NoOwningTable );
            }

            var tableMembers = context.Set<TableDescriptor>().Local
                                      .FirstOrDefault( p => p.ObjectId == TableObjectId );

            if( ( tableMembers ) == null ) {
                // When the context does not track the table yet, it is attached as Unchanged so
                // that saving this expression does not insert or update the table row.
                context.Entry( TableEntry ).State = EntityState.Unchanged;
            }
            else {
                // When the context already tracks the table, that instance replaces the cached one
                // so the context never holds two objects with the same key.
                _tableEntry = tableMembers;
            }

            base.Save( context );
        }

        /// <summary>
        /// Makes the current entity persistent in underlying storage.
        /// </summary>
        /// <typeparam name="TContext"></typeparam>
        /// <param name="context"></param>
        /// <returns></returns>
        public override async Task SaveAsync<TContext>( TContext context )
        {
            if( !CanUpdate ) {
                throw new System.UnauthorizedAccessException( Resources.Error_PermissionCantUpdate );
            }

            if( TableEntry == null ) {
                throw new System.InvalidOperationException( Resources.Error_NoOwningTable );
            }

            var dataContext = Guard.ArgumentIsOfType<DataContext>( context );
            var closeOnExit = dataContext.Database.Connection.State != ConnectionState.Open;

            using( var command = dataContext.Database.Connection.CreateCommand() ) {
                command.CommandType = CommandType.StoredProcedure;
                command.CommandText = "[org].[spInsertSumExpression]";
                // The transaction is read before any nested save opens one. With no current
                // transaction the stored procedure runs without one.
                command.Transaction = dataContext.Database.CurrentTransaction?.UnderlyingTransaction;

                command.Parameters.Add( new SqlParameter( "@currentUser", this.CurrentUser.ObjectId ) );
                command.Parameters.Add( new SqlParameter( "@objectId", ObjectId ) );
                command.Parameters.Add( new SqlParameter( "@tableObjectId", TableObjectId ) );

                command.Parameters.Add( new SqlParameter( "@name", Name ) );
                command.Parameters.Add( new SqlParameter( "@expression", Expression ) );
                command.Parameters.Add( new SqlParameter( "@groupByExpression", GroupByExpression ) );
                command.Parameters.Add( new SqlParameter( "@condition", ConditionExpression ) );
                command.Parameters.Add( new SqlParameter( "@options", OptionsValue ) );

                command.Parameters.Add( new SqlParameter( "@staticTitle", StaticTitle ) );
                command.Parameters.Add( new SqlParameter( "@titleExpression", TitleExpression ) );
                command.Parameters.Add( new SqlParameter( "@titleObjectId", TitleObjectId ) );

                command.Parameters.Add( new SqlParameter( "@comment", Comment ) );

                var newIdParameter = new SqlParameter {
                    ParameterName = "@uniqueId",
                    Direction = ParameterDirection.Output,
                    SqlDbType = SqlDbType.Int
                };

                // The procedure returns the new database id through this output parameter. It is
                // read into UniqueId only after the save succeeds.
                command.Parameters.Add( newIdParameter );

                try {
                    await SaveAsync( dataContext, command, SaveAssociatedAsync );

                    // The output value is converted to int, so a provider value boxed as another
                    // numeric type is still accepted.
                    UniqueId = command.Parameters["@uniqueId"].Value.To<int>();
                }
                catch {
                    // This rolls back whatever transaction is current, including one owned by the
                    // caller.
                    dataContext.Database.CurrentTransaction?.Rollback();
                    throw;
                }
                finally {
                    if( closeOnExit ) {
                        // The connection is closed only when this call found it closed, so a
                        // connection the caller opened stays open.
                        dataContext.Database.Connection.Close();
                    }
                }
            }
        }

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="SumExpression"/> class.
        /// </summary>
        public SumExpression()
        {
        }

        /// <summary>Initializes a new instance of the <see cref="SumExpression" /> class.</summary>
        /// <param name="objectId">The object identifier.</param>
        public SumExpression(Guid objectId)
            : base( objectId )
        {
        }

        /// <summary>
        /// Creates a new SumAggregate object.
        /// </summary>
        /// <param name="tableObjectId">The id of the table in which this aggregate should be defined.</param>
        /// <param name="name">The name of the aggregate.</param>
        public SumExpression(Guid tableObjectId, String name)
        {
            Name = name;
            // This constructor calls neither the objectId base constructor nor the table setter,
            // so only the id is set. The table loads lazily on first access.
            TableObjectId = tableObjectId;
        }

        #endregion Constructor
    }
}
