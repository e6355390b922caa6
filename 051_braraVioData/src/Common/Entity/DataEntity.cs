using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data;
using System.Data.Entity;
using System.Data.Entity.Infrastructure;
using System.Data.Common;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using Autofac;
using TB;
using TB.ComponentModel;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;
using braraVio.Data.Shared;
using braraVio.Common.Cache;
using braraVio.Common.Contracts.Json;
using Newtonsoft.Json;
using braraVio.Security.Contracts;
using braraVio.Metadata.Contracts;
using log4net;

namespace braraVio.Data.Common.Entity
{
    /// <summary>
    ///     Base class implementing IDataEntity
    /// </summary>
    public abstract class DataEntity : EntityBase, IDataEntityBase, INotifyPropertyChanged, IJsonSerializable, ICloneable,
        IEntityPermission
    {
        #region Constructors

        protected DataEntity()
            : this(Guid.NewGuid())
        {
        }

        protected DataEntity(Guid objectId)
        {
            ObjectId = objectId;
            IsModified = false;
        }

        #endregion Constructors

        #region Fields and Constants

        public static JsonSerializerSettings DefaultSerializerSettings = new JsonSerializerSettings()
        {
            NullValueHandling = NullValueHandling.Ignore,
            TypeNameHandling = TypeNameHandling.Objects,
            TypeNameAssemblyFormatHandling = TypeNameAssemblyFormatHandling.Simple
        };

        /// <summary>
        ///     Used to log any updates made to the PersistentObject instance
        /// </summary>
        /// <value>
        ///     A <see cref="ILog" /> instance.
        /// </value>
        [NotMapped]
        protected abstract ILog Logger { get; }

        /// <summary>
        ///     Implements a unique name for the entity
        /// </summary>
        private string _name;

        private Guid _objectId;

        #endregion

        #region Implementation of INotifyPropertyChanged

        private event PropertyChangedEventHandler _propertyChanged;

        public event PropertyChangedEventHandler PropertyChanged
        {
            add => _propertyChanged += value;
            remove => _propertyChanged -= value;
        }

        /// <summary>
        ///     Used to notify when a property value has changed
        /// </summary>
        /// <param name="propertyName"></param>
        protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            if (SuspendPropertyChanged)
                return;
            IsModified = true;
            _propertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        ///     Used to notify when a property value has changed
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="args"></param>
        protected virtual void OnPropertyChanged(object sender, PropertyChangedEventArgs args)
        {
            if (SuspendPropertyChanged)
                return;
            IsModified = true;
            _propertyChanged?.Invoke(sender, args);
        }

        #endregion

        #region Implementation of IDataEntity

        /// <summary>
        ///     Returns TRUE until the entity has been successfully saved the first time
        /// </summary>
        [NotMapped]
        [JsonIgnore]
        public virtual bool IsNew => UniqueId == 0;

        /// <summary>
        ///     Gets or sets the name.
        /// </summary>
        /// <value>
        ///     The name.
        /// </value>
        public virtual string Name
        {
            get => _name;
            set => SetPropertyValue(ref _name, value);
        }

        [NotMapped]
        public bool SuspendPropertyChanged { get; set; }

        [NotMapped] public virtual bool IsModified { get; set; }

        public abstract void Save<TContext>(TContext context) where TContext : DbContext;

        /// <summary>
        /// Stages this entity on the context; entities without a stored procedure of their own stage it as <see cref="Save{TContext}(TContext)"/> does.
        /// </summary>
        public virtual Task SaveAsync<TContext>(TContext context)
            where TContext : DbContext => Task.Run(() => Save(context));

        [NotMapped] public virtual bool IsValid => true;

        /// <summary>
        ///     The primary identifier of the object in persistent storage. This is a repository global ID
        /// </summary>
        /// <value>The object id.</value>
        /// <exception cref="InvalidOperationException">If the id of an already persisted instance is changed.</exception>
        [JsonProperty]
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("ObjectId")]
        public virtual Guid ObjectId
        {
            get => _objectId;
            protected internal set
            {
                if (_objectId != value && UniqueId != 0)
                    throw new InvalidOperationException("Cannot override an existing instance");
                SetPropertyValue(ref _objectId, value);
            }
        }

        /// <summary>
        ///     The identity assigned by the data store
        /// </summary>
        /// <value>The unique id.</value>
        [DatabaseGenerated(DatabaseGeneratedOption.Identity)]
        public virtual int UniqueId { get; protected set; }

        /// <summary>
        ///     Returns the access list for this entity
        /// </summary>
        /// <value>
        ///     An instance of <see cref="IEnumerable{IAccessVector}" />.
        /// </value>
        /// <remarks>
        ///     Use the AccessControListExtensions methods to get a specialized list from this list (e.g. for users and roles)
        /// </remarks>
        [NotMapped]
        public virtual IEnumerable<IAccessVector> ReferencingAccessors
        {
            get
            {
                if (!LocalCache.IsRegistered(typeof(IEnumerable<IAccessVector>)))
                    RegisterAccessorsWithCache(LocalCache);

                if (!LocalCache.IsRegistered(typeof(IEnumerable<IAccessVector>)))
                    return new IAccessVector[0];

                return LocalCache.Get<IEnumerable<IAccessVector>>(ObjectId);
            }
        }

        /// <summary>
        ///     Override if your class implements a feature to keep accessors in memory (e.g. UserBase)
        /// </summary>
        /// <param name="localCache"></param>
        protected virtual void RegisterAccessorsWithCache(IBraraVioCache localCache)
        {
        }

        #endregion

        #region CRUD

        /// <summary>
        ///     Returns TRUE if the caller has create permission
        /// </summary>
        [NotMapped]
        public virtual bool CanCreate => true;

        /// <summary>
        ///     Returns TRUE if the caller has delete permission
        /// </summary>
        [NotMapped]
        public virtual bool CanDelete => true;

        /// <summary>
        ///     Returns TRUE if the caller has read permission
        /// </summary>
        [NotMapped]
        public virtual bool CanRead => true;

        /// <summary>
        ///     Returns TRUE if the caller has update permission
        /// </summary>
        [NotMapped]
        public virtual bool CanUpdate => true;

        public void ClearAllAccess()
        {
            foreach (var accessor in ComponentFactory.GetService<IMetadataContext>().GetAllAccessVectors(ObjectId))
                RemoveAccessor(accessor);
        }

        public virtual void ClearAccess(IDataEntityBase actor,
            AccessMode accessMode = AccessMode.Create | AccessMode.Read | AccessMode.Update | AccessMode.Delete)
        {
            Guard.ArgumentNotNull(actor, nameof(actor));
            ClearAccess(actor.ObjectId, accessMode);
        }

        /// <summary>
        ///     Modifies the access rights for the entity relative to the actor
        /// </summary>
        /// <param name="actorObjectId"></param>
        /// <param name="accessMode"></param>
        public virtual void ClearAccess(Guid actorObjectId, AccessMode accessMode)
        {
            if (UniqueId == 0)
                throw new InvalidOperationException(Resources.Error_EntityMustBePersistent);

            var accessor = ReferencingAccessors.FirstOrDefault(p => p.OwnerObjectId == actorObjectId);
            if (accessor == null)
            {
                LocalCache.RemoveByKey<IEnumerable<IAccessVector>>(ObjectId);
                accessor = ReferencingAccessors.FirstOrDefault(p => p.OwnerObjectId == actorObjectId);
            }

            if (accessor == null)
                return;

            if ((accessMode & AccessMode.Create) == AccessMode.Create)
                accessor.IsCanCreate = null;

            if ((accessMode & AccessMode.Delete) == AccessMode.Delete)
                accessor.IsCanDelete = null;

            if ((accessMode & AccessMode.Execute) == AccessMode.Execute)
                accessor.IsCanExecute = null;

            if ((accessMode & AccessMode.Read) == AccessMode.Read)
                accessor.IsCanRead = null;

            if ((accessMode & AccessMode.Update) == AccessMode.Update)
                accessor.IsCanUpdate = null;

            if (accessor.IsCanCreate.HasValue || accessor.IsCanDelete.HasValue || accessor.IsCanExecute.HasValue ||
                accessor.IsCanRead.HasValue || accessor.IsCanUpdate.HasValue)
            {
                SaveAccessor(accessor);
                return;
            }

            RemoveAccessor(accessor);
        }

        public virtual object Clone() => MemberwiseClone();

        public virtual void DenyAccess(Guid actorObjectId,
            AccessMode accessMode = AccessMode.Create | AccessMode.Read | AccessMode.Update | AccessMode.Delete)
        {
            var actor = SecurityInstance.AllPermissions.FirstOrDefault(p => p.ObjectId == actorObjectId) ??
                        (IDataEntityBase) SecurityInstance.AllUsers.FirstOrDefault(p => p.ObjectId == actorObjectId);

            if (actor == null)
                throw new EntryNotFoundException();

            DenyAccess(actor, accessMode);
        }

        public virtual void DenyAccess(IDataEntityBase actor, AccessMode accessMode)
        {
            if (UniqueId == 0)
                throw new InvalidOperationException(Resources.Error_EntityMustBePersistent);

            var isNew = false;
            var accessor = ReferencingAccessors.FirstOrDefault(p => p.OwnerObjectId == actor.ObjectId);

            if (accessor == null)
            {
                LocalCache.RemoveByKey<IEnumerable<IAccessVector>>(ObjectId);
                accessor = ReferencingAccessors.FirstOrDefault(p => p.OwnerObjectId == actor.ObjectId);
            }

            if (accessor == null)
            {
                accessor = Scope.Resolve<IAccessVector>(new NamedParameter("ownerObjectId", actor.ObjectId),
                    new NamedParameter("entityObjectId", ObjectId));
                isNew = true;
            }

            if ((accessMode & AccessMode.Create) == AccessMode.Create)
                accessor.IsCanCreate = false;

            if ((accessMode & AccessMode.Delete) == AccessMode.Delete)
                accessor.IsCanDelete = false;

            if ((accessMode & AccessMode.Execute) == AccessMode.Execute)
                accessor.IsCanExecute = false;

            if ((accessMode & AccessMode.Read) == AccessMode.Read)
                accessor.IsCanRead = false;

            if ((accessMode & AccessMode.Update) == AccessMode.Update)
                accessor.IsCanUpdate = false;

            SaveAccessor(accessor, isNew);
        }

        public virtual void GrantAccess(Guid actorObjectId, AccessMode accessMode)
        {
            var actor = SecurityInstance.AllPermissions.FirstOrDefault(p => p.ObjectId == actorObjectId) ??
                        (IDataEntityBase) SecurityInstance.AllUsers.FirstOrDefault(p => p.ObjectId == actorObjectId);

            if (actor == null)
                throw new EntryNotFoundException();

            GrantAccess(actor, accessMode);
        }

        public virtual void GrantAccess(IDataEntityBase actor, AccessMode accessMode)
        {
            if (UniqueId == 0)
                throw new InvalidOperationException(Resources.Error_EntityMustBePersistent);

            var isNew = false;
            var accessor = ReferencingAccessors.FirstOrDefault(p => p.OwnerObjectId == actor.ObjectId);

            if (accessor == null)
            {
                LocalCache.RemoveByKey<ICollection<IAccessVector>>(ObjectId);
                accessor = ReferencingAccessors.FirstOrDefault(p => p.OwnerObjectId == actor.ObjectId);
            }

            if (accessor == null)
            {
                accessor =
                    ComponentFactory.GetService<IMetadataContext>().GetAllAccessVectors(ObjectId).FirstOrDefault(p =>
                        p.OwnerObjectId == actor.ObjectId) ?? Scope.Resolve<IAccessVector>(
                        new NamedParameter("ownerObjectId", actor.ObjectId),
                        new NamedParameter("entityObjectId", ObjectId));
                isNew = true;
            }

            if ((accessMode & AccessMode.Create) == AccessMode.Create)
                accessor.IsCanCreate = true;

            if ((accessMode & AccessMode.Delete) == AccessMode.Delete)
                accessor.IsCanDelete = true;

            if ((accessMode & AccessMode.Execute) == AccessMode.Execute)
                accessor.IsCanExecute = true;

            if ((accessMode & AccessMode.Read) == AccessMode.Read)
                accessor.IsCanRead = true;

            if ((accessMode & AccessMode.Update) == AccessMode.Update)
                accessor.IsCanUpdate = true;

            SaveAccessor(accessor, isNew);
        }

        /// <summary>
        ///     Helper method to load the entire entity from the DB using the given context
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="objectId">The id</param>
        /// <param name="context"></param>
        /// <param name="recursive">Eager load the sub graphs</param>
        /// <returns></returns>
        protected virtual T LoadFromDatastore<T>(Guid objectId, DbContext context, bool recursive = false)
        {
            ObjectId = objectId;
            context.Entry(this).State = EntityState.Unchanged;
            context.Entry(this).Reload();
            return (T) (object) this;
        }

        protected virtual async Task<T> LoadFromDatastoreAsync<T>(Guid objectId, DbContext context,
            bool recursive = false)
        {
            ObjectId = objectId;
            context.Entry(this).State = EntityState.Unchanged;
            await context.Entry(this).ReloadAsync();
            return (T) (object) this;
        }

        public virtual void RemoveAccess<TContext>(IDataEntityBase actor) where TContext : DbContext
        {
            Guard.ArgumentNotNull(actor, nameof(actor));
            RemoveAccess<TContext>(actor.ObjectId);
        }

        /// <summary>
        ///     Delete the access vector between this instance and the actor
        /// </summary>
        public virtual void RemoveAccess<TContext>(Guid actorObjectId) where TContext : DbContext
        {
            try
            {
                using (var ctx = this.CreateSafeDataContext<TContext>())
                {
                    var vector = ctx.Set<IAccessVector>().FirstOrDefault(
                        p => p.ReferenceObjectId == ObjectId &&
                             p.OwnerObjectId == actorObjectId);

                    if (vector == null)
                        throw new EntityNotFoundException(actorObjectId);
                    ctx.Set<IAccessVector>().Remove(vector);
                    ctx.SaveChanges();
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, $"FAILED removing access for {actorObjectId}");
                throw;
            }
        }

        public virtual void ResetToDefault()
        {
        }

        /// <summary>
        ///     Helper method to save the entity and associated objects to the DB using the given context
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="command">The command.</param>
        /// <param name="saveAssociatedAsync">Used to save the associated objects</param>
        /// <param name="mustCommit">Commit the base object first before saving the other objects</param>
        /// <returns></returns>
        protected virtual async Task SaveAsync<TContext>(TContext context, DbCommand command,
            Func<TContext, Task> saveAssociatedAsync = null, bool mustCommit = false)
        {
            // Always assume that a transaction already exists for the provided context. 
            var dataContext = Guard.ArgumentIsOfType<DbContext>(context);
            var closeOnExit = dataContext.Database.Connection.State != ConnectionState.Open;
            try
            {
                // If the context is not connected we need to open it; be sure to close the connection
                // after we are done
                if (closeOnExit)
                {
                    await dataContext.Database.Connection.OpenAsync();
                    dataContext.Database.BeginTransaction();
                }

                command.Transaction = dataContext.Database.CurrentTransaction?.UnderlyingTransaction;
                await command.ExecuteNonQueryAsync();

                var uniqueIdParameter = command.Parameters["@uniqueId"];
                if (uniqueIdParameter != null)
                    UniqueId = uniqueIdParameter.Value != DBNull.Value ? uniqueIdParameter.Value.To<int>() : 0;

                if (saveAssociatedAsync != null)
                {
                    if (mustCommit)
                        command.Transaction?.Commit();

                    await saveAssociatedAsync(context);
                }

                IsModified = false;

                if (closeOnExit)
                    command.Transaction?.Commit();

            }
            catch (Exception ex)
            {
                Logger.Error(ex, $"FAILED saving {GetType()} '{ObjectId}|{Name}'");
                command.Transaction?.Rollback();
                throw;
            }
            finally
            {
                if (closeOnExit)
                {
                    command.Connection.Close();
                    dataContext.Database.CurrentTransaction?.Dispose();
                }
            }
        }

        /// <summary>
        ///     Helper method to save the entity to the DB using the context of the given generic type
        /// </summary>
        /// <typeparam name="TContext">The context type.</typeparam>
        public virtual void Save<TContext>() where TContext : DbContext
        {
            if (!CanUpdate)
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantUpdate);

            try
            {
                using (var dataContext = this.CreateSafeDataContext<TContext>())
                {
                    try
                    {
                        Save(dataContext);
                        var versionCheckCount = 0;

                        while (true)
                        {
                            try
                            {
                                dataContext.SaveChanges();
                                break;
                            }
                            catch (DbUpdateConcurrencyException ex)
                            {
                                if (versionCheckCount > 2)
                                    throw new InvalidOperationException(Resources.Error_TooManyRetries, ex);
                                ++versionCheckCount;
                                ex.Entries.Single().Reload();
                            }
                        }
                    }
                    catch (Exception e)
                    {
                        Logger.Error(e, Resources.Error_FailedSavingEntity);
                        throw;
                    }
                }
            }
            catch (Exception e)
            {
                Logger.Error(e);
                throw;
            }
        }

        /// <summary>
        ///     Called every time a property value changes
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="field"></param>
        /// <param name="value"></param>
        /// <param name="propertyName"></param>
        protected void SetPropertyValue<T>(ref T field, T value, [CallerMemberName] string propertyName = null)
        {
            T oldValue = field;
            field = value;

            // Only raise property change if something changed
            if (field == null)
            {
                if (oldValue == null)
                    return;
            }
            else if (field.Equals(oldValue))
                return;

            OnPropertyChanged(propertyName);
        }

        /// <summary>
        ///     Utility method to take an expression and evaluate it
        /// </summary>
        /// <param name="expression"></param>
        /// <param name="fallback"></param>
        /// <returns>fallback if the expression cannot be safely evaluated</returns>
        protected virtual string TryEvaluateText(string expression, string fallback)
        {
            return string.IsNullOrEmpty(expression)
                ? fallback
                : TryParseExpression(expression, out var ret)
                    ? ret.ToString()
                    : fallback;
        }

        protected virtual bool TryParseExpression(string expression, out object value)
        {
            value = expression;
            return true;
        }

        #endregion

        private void RemoveAccessor(IAccessVector accessor)
        {
            LocalCache.RemoveByKey<IEnumerable<IAccessVector>>(ObjectId);
            ComponentFactory.GetService<IMetadataContext>().RemoveAccessor(accessor);
        }

        private void SaveAccessor(IAccessVector accessor, bool addToCache = false)
        {
            if (addToCache)
                LocalCache.RemoveByKey<IEnumerable<IAccessVector>>(ObjectId);

            ComponentFactory.GetService<IMetadataContext>().SaveAccessor(accessor);
        }

        public virtual void ParseJson(string jsonString, JsonSerializerSettings serializerSettings = null)
        {
            serializerSettings = serializerSettings ?? new JsonSerializerSettings { NullValueHandling = DefaultSerializerSettings.NullValueHandling, TypeNameHandling = TypeNameHandling.None };

            JsonConvert.PopulateObject(jsonString, this, serializerSettings);
            IsModified = false;
        }

        public virtual string ToJson(JsonSerializerSettings serializerSettings = null)
        {
            serializerSettings = serializerSettings ?? DefaultSerializerSettings;

            return JsonConvert.SerializeObject(this, serializerSettings);
        }
    }
}
