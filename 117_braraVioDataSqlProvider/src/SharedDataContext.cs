/*
 * Gives derived contexts generic lookups, saves, drops, access checks and raw SQL over the shared
 * org tables. Typed lookups resolve T to the first mapped entity type assignable to it, build that
 * type's set by reflection and filter on its ObjectId or Name columns by name. Saves and drops
 * pick a case by the element's interface and hand the context to the element's own SaveAsync or
 * DropAsync. Access checks read the element's vectors and match them against the user and the
 * permission ids that a SQL function returns. Every raw command runs through RunOnConnection,
 * which opens the connection only when needed and joins the current transaction.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using Microsoft.Data.SqlClient;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Contracts.Validation;
using braraVio.Data.Shared;
using braraVio.Data.Shared.Validation;
using braraVio.Data.SqlProvider.Extensions;

namespace braraVio.Data.SqlProvider
{
    /// <summary>
    /// EF Core base context of the SQL Server providers (security, metadata, licensing). It maps the
    /// tables every schema shares (org.Properties, org.PropertyGroups, org.Languages,
    /// org.Translations, org.AccessVectors) and holds the generic find/save/drop, script and access
    /// vector operations that the derived contexts extend.
    /// </summary>
    public abstract partial class SharedDataContext : DbContext
    {
        /// <summary>The smallest value a SQL Server datetime column takes.</summary>
        public static readonly DateTime MinimumSqlDateTime = new DateTime(1753, 1, 1);

        public string ConnectionString { get; }

        /// <summary>The acting user, written as creator/modifier by the stored procedures.</summary>
        public Guid CurrentUserObjectId { get; set; }

        public DbSet<DataProperty> Properties { get; set; }
        public DbSet<PropertyGroup> PropertyGroups { get; set; }
        public DbSet<Language> Languages { get; set; }
        public DbSet<Translation> Translations { get; set; }
        public DbSet<SharedAccessVector> AccessVectors { get; set; }

        protected SharedDataContext(string connectionString)
        {
            ConnectionString = connectionString;
        }

        protected SharedDataContext(string connectionString, Guid currentUserObjectId)
            : this(connectionString)
        {
            CurrentUserObjectId = currentUserObjectId;
        }

        protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
        {
            // When the options were already configured before this call, ConnectionString is not
            // applied to them.
            if (!optionsBuilder.IsConfigured)
                optionsBuilder.UseSqlServer(ConnectionString);
        }

        #region Find / Exists

        /// <summary>The mapped entity type that implements <typeparamref name="T"/>, if any.</summary>
        protected Type EntityTypeFor<T>() =>
            Model.GetEntityTypes().Select(e => e.ClrType).FirstOrDefault(t => typeof(T).IsAssignableFrom(t));

        public virtual T Find<T>(Guid objectId)
        {
            // An unmapped T yields null type and so a default result instead of an exception; when
            // several mapped types implement T, the first in the model's order wins.
            var type = EntityTypeFor<T>();
            // DbContext.Find looks at tracked entities first and queries the database only when
            // none matches the key.
            return type == null ? default : (T)Find(type, objectId);
        }

        public virtual async Task<T> FindAsync<T>(Guid objectId)
        {
            var type = EntityTypeFor<T>();
            return type == null ? default : (T)await FindAsync(type, objectId);
        }

        public virtual T FindByName<T>(string name)
        {
            var type = EntityTypeFor<T>();
            // Names are not filtered for uniqueness here, so with duplicate names the row returned
            // comes from a query without ordering.
            return type == null ? default : (T)ByName(type, name).FirstOrDefault();
        }

        public virtual async Task<T> FindByNameAsync<T>(string name)
        {
            var type = EntityTypeFor<T>();
            return type == null ? default : (T)await ByName(type, name).FirstOrDefaultAsync();
        }

        /// <summary>
        /// True when an element of type T has the id or the name (with checkBoth: the id and the name).
        /// </summary>
        public virtual bool Exists<T>(Guid? objectId, string name, bool checkBoth = false)
        {
            var type = EntityTypeFor<T>();
            // An unmapped T reports false rather than throwing.
            return type != null && ExistsQuery(type, objectId, name, checkBoth).Any();
        }

        public virtual async Task<bool> ExistsAsync<T>(Guid? objectId, string name, bool checkBoth = false, bool configureAwait = false)
        {
            var type = EntityTypeFor<T>();
            return type != null && await ExistsQuery(type, objectId, name, checkBoth).AnyAsync().ConfigureAwait(configureAwait);
        }

        /// <summary>
        /// The entity type is known only at run time, so DbContext.Set is made generic by
        /// reflection; the result casts to IQueryable&lt;object&gt; because queryables of reference
        /// types are covariant.
        /// </summary>
        private IQueryable<object> Query(Type type) =>
            (IQueryable<object>)typeof(DbContext).GetMethod(nameof(Set)).MakeGenericMethod(type).Invoke(this, null);

        /// <summary>
        /// EF.Property names the column as a string, so the filter translates to SQL for any mapped
        /// type with a Name property.
        /// </summary>
        private IQueryable<object> ByName(Type type, string name) =>
            Query(type).Where(e => EF.Property<string>(e, "Name") == name);

        /// <summary>
        /// Example: for id X and name "A", checkBoth needs one row holding both, while the default
        /// finds any row with id X or any row named "A".
        /// </summary>
        private IQueryable<object> ExistsQuery(Type type, Guid? objectId, string name, bool checkBoth) =>
            checkBoth
                ? Query(type).Where(e => EF.Property<Guid>(e, "ObjectId") == objectId && EF.Property<string>(e, "Name") == name)
                : Query(type).Where(e => EF.Property<Guid>(e, "ObjectId") == objectId || EF.Property<string>(e, "Name") == name);

        #endregion

        #region Save / Drop

        /// <summary>The shared element types this context stores itself.</summary>
        public virtual bool CanSave<T>(T element) =>
            element is IDataProperty || element is IPropertyGroup || element is ITranslationGroup ||
            element is IAccessVector || element is IDataValidator;

        /// <summary>
        /// Translation groups can be saved but have no drop case, so CanDrop leaves them out to
        /// match DropAsync.
        /// </summary>
        public virtual bool CanDrop<T>(T element) =>
            element is IDataProperty || element is IPropertyGroup || element is IAccessVector || element is IDataValidator;

        public virtual async Task SaveAsync<T>(T element, params object[] args)
        {
            // An element implementing several interfaces goes to the first matching case, so the
            // order of cases decides which save runs.
            switch (element)
            {
                case IDataProperty property: await property.SaveAsync(this); break;
                case IPropertyGroup group: await group.SaveAsync(this); break;
                case ITranslationGroup translations: await translations.SaveAsync(this); break;
                case IAccessVector vector: await vector.SaveAsync(this); break;
                case IDataValidator validator: await validator.SaveAsync(this); break;
                // A null element also lands here; its type name then interpolates as empty text.
                default: throw new NotSupportedException($"Type {element?.GetType().Name} cannot be saved by the context");
            }
        }

        public virtual async Task DropAsync<T>(T element, bool configureAwait = false)
        {
            switch (element)
            {
                case IDataProperty property: await property.DropAsync(this).ConfigureAwait(configureAwait); break;
                // The group's drop receives the table name, unlike the other drops.
                case IPropertyGroup group: await group.DropAsync("PropertyGroups", this).ConfigureAwait(configureAwait); break;
                case IAccessVector vector: await vector.DropAsync(this).ConfigureAwait(configureAwait); break;
                case IDataValidator validator: await validator.DropAsync(this).ConfigureAwait(configureAwait); break;
                default: throw new NotSupportedException($"Type {element?.GetType().Name} cannot be dropped by the context");
            }
        }

        #endregion

        #region Property groups

        /// <summary>
        /// The group is read untracked and so comes back detached; fullGraph adds its property
        /// instances, and a missing id gives null.
        /// </summary>
        public virtual IPropertyGroup GetPropertyGroup(Guid groupObjectId, bool fullGraph = true) =>
            (fullGraph ? PropertyGroups.AsNoTracking().Include(g => g.PropertyInstances) : PropertyGroups.AsNoTracking())
            .FirstOrDefault(g => g.ObjectId == groupObjectId);

        public virtual async Task<IPropertyGroup> GetPropertyGroupAsync(Guid groupObjectId, bool fullGraph = true) =>
            await (fullGraph ? PropertyGroups.AsNoTracking().Include(g => g.PropertyInstances) : PropertyGroups.AsNoTracking())
                .FirstOrDefaultAsync(g => g.ObjectId == groupObjectId);

        #endregion

        #region Access vectors

        /// <summary>
        /// An element without access vectors is open to everyone; otherwise the user needs a vector,
        /// held by himself or by one of his permissions, that grants every right of the mode.
        /// </summary>
        public virtual bool ValidateAccessPermission(Guid userObjectId, Guid referenceObjectId, AccessMode accessMode)
        {
            // All vectors of the element are loaded, and the owner filter runs in memory
            // afterwards.
            var vectors = AccessVectors.AsNoTracking().Where(v => v.ReferenceObjectId == referenceObjectId).ToList();
            // Example: an element with vectors only for other trustees denies the user, and an
            // element with no vectors grants him.
            return !vectors.Any() || IsGranted(vectors, OwnerIds(userObjectId), accessMode);
        }

        public virtual async Task<bool> ValidateAccessPermissionAsync(Guid userObjectId, Guid referenceObjectId, AccessMode accessMode)
        {
            var vectors = await AccessVectors.AsNoTracking().Where(v => v.ReferenceObjectId == referenceObjectId).ToListAsync();
            return !vectors.Any() || IsGranted(vectors, OwnerIds(userObjectId), accessMode);
        }

        /// <summary>
        /// Each vector must pass the mode on its own; rights from several vectors of the same
        /// owners are not pooled.
        /// </summary>
        private static bool IsGranted(IEnumerable<SharedAccessVector> vectors, ICollection<Guid> owners, AccessMode accessMode) =>
            vectors.Any(v => owners.Contains(v.OwnerObjectId) && v.CheckAccess(accessMode));

        /// <summary>The user and the permissions he holds (org.fnGetPermissionIdsForUser).</summary>
        private ICollection<Guid> OwnerIds(Guid userObjectId)
        {
            // The user's own id is included so vectors held directly by him count; the set absorbs
            // duplicate ids from the function.
            var owners = new HashSet<Guid> { userObjectId };
            RunOnConnection(command =>
            {
                // The user id goes in as a SqlParameter, not as concatenated text.
                command.CommandText = "SELECT * FROM [org].[fnGetPermissionIdsForUser] ( @userObjectId )";
                command.Parameters.Add(new SqlParameter("@userObjectId", userObjectId));
                using var reader = command.ExecuteReader();
                while (reader.Read())
                    owners.Add(reader.GetGuid(0));
                // RunOnConnection needs a result, and this value is discarded.
                return 0;
            });
            return owners;
        }

        #endregion

        #region Raw SQL

        /// <summary>Runs a SQL script; a multi-part script is split into its GO batches.</summary>
        public virtual void ExecuteScript(string script, bool isMultiPart = true)
        {
            // Batches run one after another, each in its own command; an exception stops the rest,
            // and batches already run stay applied unless a transaction surrounds the call.
            foreach (var batch in Batches(script, isMultiPart))
                RunOnConnection(command => { command.CommandText = batch; return command.ExecuteNonQuery(); });
        }

        public virtual async Task ExecuteScriptAsync(string script, bool isMultiPart = true)
        {
            foreach (var batch in Batches(script, isMultiPart))
                await RunOnConnectionAsync(async command => { command.CommandText = batch; return await command.ExecuteNonQueryAsync(); });
        }

        public virtual object ExecuteScalar(string commandText) =>
            RunOnConnection(command => { command.CommandText = commandText; return command.ExecuteScalar(); });

        public virtual Task<object> ExecuteScalarAsync(string commandText) =>
            RunOnConnectionAsync(command => { command.CommandText = commandText; return command.ExecuteScalarAsync(); });

        /// <summary>Every row of the query's result as its fields.</summary>
        public virtual Task<IEnumerable<IDataReaderField[]>> ExecuteQueryAsync(string query) =>
            RunOnConnectionAsync<IEnumerable<IDataReaderField[]>>(async command =>
            {
                command.CommandText = query;
                // Every row is buffered before returning, so the reader and any connection opened
                // for the call are closed before the caller sees the data.
                var rows = new List<IDataReaderField[]>();
                using var reader = await command.ExecuteReaderAsync();
                while (await reader.ReadAsync())
                    rows.Add(Enumerable.Range(0, reader.FieldCount)
                        .Select(i => (IDataReaderField)new DataReaderField(reader.GetName(i), i, reader.GetFieldType(i), reader.GetValue(i)))
                        .ToArray());
                return rows;
            });

        /// <summary>
        /// With Multiline, a line holding only GO, in any case and with an optional semicolon, is a
        /// separator. Example: "CREATE ...\ngo;\nSELECT 1" gives two batches, while "GOTO x" does
        /// not split. Blank pieces are dropped, so an empty script runs nothing.
        /// </summary>
        private static IEnumerable<string> Batches(string script, bool isMultiPart) =>
            (isMultiPart ? Regex.Split(script, @"^\s*GO\s*;?\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase) : new[] { script })
            .Where(b => !string.IsNullOrWhiteSpace(b));

        /// <summary>
        /// Runs a command on the context's connection inside its current transaction; a connection
        /// that was closed is opened for the call and closed again.
        /// </summary>
        protected TResult RunOnConnection<TResult>(Func<DbCommand, TResult> run)
        {
            // The state is read before anything opens the connection, so a connection that EF or a
            // caller already opened stays open afterwards.
            var closeOnExit = Database.GetDbConnection().State != ConnectionState.Open;
            try
            {
                // The using declaration ends with the try block, so the command is disposed before
                // the finally block closes the connection.
                using var command = Database.GetDbConnection().CreateCommand();
                if (closeOnExit)
                    Database.OpenConnection();
                // SqlClient rejects a command that lacks the pending local transaction of its
                // connection, so the command joins EF's current transaction when one exists.
                command.Transaction = Database.CurrentTransaction?.GetDbTransaction();
                return run(command);
            }
            finally
            {
                if (closeOnExit)
                    Database.CloseConnection();
            }
        }

        protected async Task<TResult> RunOnConnectionAsync<TResult>(Func<DbCommand, Task<TResult>> run)
        {
            var closeOnExit = Database.GetDbConnection().State != ConnectionState.Open;
            try
            {
                using var command = Database.GetDbConnection().CreateCommand();
                if (closeOnExit)
                    await Database.OpenConnectionAsync();
                command.Transaction = Database.CurrentTransaction?.GetDbTransaction();
                return await run(command);
            }
            finally
            {
                if (closeOnExit)
                    await Database.CloseConnectionAsync();
            }
        }

        #endregion

        #region Model

        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            base.OnModelCreating(modelBuilder);

            MapBase<DataProperty>(modelBuilder, "Properties");
            // The enum is stored as a short in the ValueType column; Value and SystemType are
            // ignored because their string forms are the mapped columns.
            modelBuilder.Entity<DataProperty>().Property(p => p.PropertyType).HasColumnName("ValueType").HasConversion<short>();
            modelBuilder.Entity<DataProperty>().Property(p => p.SystemTypeStringValue).HasColumnName("SystemType");
            modelBuilder.Entity<DataProperty>().Property(p => p.ValueAsString).HasColumnName("Value");
            modelBuilder.Entity<DataProperty>().Ignore(p => p.Value);
            modelBuilder.Entity<DataProperty>().Ignore(p => p.SystemType);
            modelBuilder.Entity<DataProperty>().Ignore(p => p.ReferencingEntity);

            MapBase<PropertyGroup>(modelBuilder, "PropertyGroups");
            // Property instances point to their group through ReferenceObjectId, which matches the
            // group's ObjectId rather than a separate key.
            modelBuilder.Entity<PropertyGroup>()
                .HasMany(g => g.PropertyInstances)
                .WithOne()
                .HasForeignKey(p => p.ReferenceObjectId)
                .HasPrincipalKey(g => g.ObjectId);

            MapBase<Language>(modelBuilder, "Languages");
            MapBase<SharedAccessVector>(modelBuilder, "AccessVectors");

            modelBuilder.Entity<Translation>().ToTable("Translations", "org");
            // The composite key allows one translation per element and culture.
            modelBuilder.Entity<Translation>().HasKey(t => new { t.ReferenceObjectId, t.Culture });
            modelBuilder.Entity<Translation>().Property(t => t.UniqueId).ValueGeneratedOnAdd();
            modelBuilder.Entity<Translation>().Ignore(t => t.IsModified);
        }

        /// <summary>Key, database-made values and the audit columns of a shared table.</summary>
        private static void MapBase<T>(ModelBuilder modelBuilder, string table) where T : BaseWithModificationInfo
        {
            modelBuilder.Entity<T>().ToTable(table, "org");
            modelBuilder.Entity<T>().HasKey(e => e.ObjectId);
            // The database produces UniqueId on insert and update, so EF never writes it and reads
            // it back after each save.
            modelBuilder.Entity<T>().Property(e => e.UniqueId).ValueGeneratedOnAddOrUpdate();
            // The audit ids map to CreatedBy and ModifiedBy columns; the Creator and Modifier
            // objects below are not stored, and neither are the in-memory tracking flags.
            modelBuilder.Entity<T>().Property(e => e.CreatedByObjectId).HasColumnName("CreatedBy");
            modelBuilder.Entity<T>().Property(e => e.ModifiedByObjectId).HasColumnName("ModifiedBy");
            modelBuilder.Entity<T>().Ignore(e => e.Creator);
            modelBuilder.Entity<T>().Ignore(e => e.Modifier);
            modelBuilder.Entity<T>().Ignore(e => e.IsEntryTracked);
            modelBuilder.Entity<T>().Ignore(e => e.IsModified);
        }

        #endregion
    }
}
