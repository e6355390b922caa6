/*
 * Entity Framework mapping of a property group to the PropertyGroups table, with a synchronous
 * path and a stored-procedure save path. Save() opens its own context from the Autofac scope, runs
 * Save(context) and commits, holding the read-only flag meanwhile. Save(context) inserts a new
 * group or copies changes onto the tracked stored one, writes properties through SaveProperties,
 * then clears the dirty flags. SaveAsync instead sends the group and its properties to one stored
 * procedure in a single command.
 */
using System;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data;
using System.Data.Common;
using System.Data.Entity;
using System.Data.SqlClient;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Autofac;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;

namespace braraVio.Metadata.Entity
{
    [Table("PropertyGroups")]
    public class OrgDataProperties : DataProperties<DataContext>, IOrgDataProperties
    {
        private static readonly ILog _logger = typeof(OrgDataProperties).Logger();
        protected override ILog Logger { get { return _logger; } }

        protected override Autofac.ILifetimeScope Scope => MetadataInstance.Scope;

        public override IDataProperty Create(string name) => new DataProperty(ObjectId, name);
        
        protected override TContext CreateDataContext<TContext>()
        {
            // The connection string goes in as the string-typed constructor parameter of the
            // resolved context.
            return Scope.Resolve<TContext>(new Autofac.TypedParameter(typeof(string), MetadataInstance.ConnectionString));
        }

        protected virtual void LoadFromDatastore(DbContext context) =>
             Refresh(context as DataContext);

        protected override async Task<T> LoadFromDatastoreAsync<T>(Guid objectId, DbContext context, bool recursive = false)
        {
            return await base.LoadFromDatastoreAsync<T>(objectId, context, recursive);
        }

        public override void Save()
        {
            if (!CanUpdate)
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantUpdate);

            try
            {
                // The read-only flag is set for the whole save and reset in finally, so it is
                // cleared even when saving or committing throws.
                Interlocked.Exchange(ref IsReadOnlyValue, 1);

                using (var context = CreateSafeDataContext<DataContext>())
                {
                    try
                    {
                        Save(context);
                        context.SaveChanges();
                    }
                    catch (Exception ex)
                    {
                        // Logged and rethrown unchanged, so the caller still sees the original
                        // exception.
                        Logger.Error(ex);
                        throw;
                    }
                }
            }
            finally
            {
                Interlocked.Exchange(ref IsReadOnlyValue, 0);
            }
        }

        public override void Save<TC>(TC context)
        {
            Guard.ArgumentNotNull(context, nameof(context));

            // Loads the stored group with its properties, so SaveProperties works against what is
            // already persisted.
            var entity = context.Set<OrgDataProperties>().Include(i => i.InternalProperties).FirstOrDefault(p => p.ObjectId == ObjectId);
            if (entity == null)
            {
                Logger.Debug($"Adding PropertyGroup {ObjectId} | {Name}");

                context.Entry(this).State = EntityState.Added;

                SaveProperties(context, this);

                UpdateOwner(context);
            }
            else if (IsModified || InternalProperties.Any(p => p.IsModified))
            {
                Logger.Debug($"Saving modified PropertyGroup {ObjectId} | {Name}");

                // The tracked row's key and built-in flag are copied onto this instance so it
                // mirrors the stored group.
                UniqueId = entity.UniqueId;
                IsBuiltIn = entity.IsBuiltIn;

                // Header fields are written only when the group itself changed; property-only
                // edits leave the group row untouched.
                if (IsModified)
                {
                    entity.Comment = Comment;
                    entity.Name = Name;
                    context.Entry(entity).State = EntityState.Modified;
                }

                // update values, new props, and remove deleted props
                SaveProperties(context, entity);
            }

            // Reached in every branch, including when nothing changed, so the group reads as clean
            // afterwards; the context still needs SaveChanges to persist.
            IsModified = false;
            IsCollectionDirty = false;
            DeletedProperties.Clear();
        }

        public override async Task SaveAsync<TContext>(TContext context)
        {
            using (var command = context.Database.Connection.CreateCommand())
            {
                command.CommandType = CommandType.StoredProcedure;
                command.CommandText = "[org].[spInsertProperties]";
                command.Parameters.Add(new SqlParameter("@currentUser", CurrentUser.ObjectId));
                command.Parameters.Add(new SqlParameter("@groupObjectId", ObjectId));
                command.Parameters.Add(new SqlParameter("@groupName", Name));
                command.Parameters.Add(new SqlParameter("@createGroup", true));
                command.Parameters.Add(new SqlParameter("@removeExisting", true));
                // Declared as an int output parameter, so its value is read back after the
                // procedure runs.
                command.Parameters.Add(new SqlParameter("@uniqueId", SqlDbType.Int) { Direction = ParameterDirection.Output });
                // The rows from AsDataTable travel as one table-valued (Structured) parameter
                // rather than one call per property.
                command.Parameters.Add(new SqlParameter("@dataProperties", AsDataTable()) { SqlDbType = SqlDbType.Structured });

                await SaveAsync(context, command, null, false);

                // Only the collection flag is reset here; IsModified and DeletedProperties keep
                // their values.
                IsCollectionDirty = false;
            }
        }

        /// <summary>
        /// Calls through an IDataCollection reference throw; the public SaveAsync above is the one
        /// that builds the command.
        /// </summary>
        Task IDataCollection.SaveAsync<TContext>(TContext context) => throw new NotSupportedException();

        public OrgDataProperties() { }

        public OrgDataProperties(Guid objectId) : base(objectId) { }

        public OrgDataProperties(Guid objectId, DbContext context) : base(objectId)
        {
            // The load is waited on, so the group is loaded when the constructor returns and any
            // load exception reaches the caller.
            Task.Run(() => base.LoadFromDatastoreAsync<OrgDataProperties>(objectId, context, false)).GetAwaiter().GetResult();
        }
    }
}
