using System;
using System.Collections.Generic;
using System.Data.Entity;
using System.Linq;
using Autofac;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Collections;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.Entity
{
    public class RelationDescriptors : EntityCollectionBase<RelationDescriptor, DataContext>, IRelationDescriptors
    {
        static readonly ILog _logger = LoggerExtensions.Logger(typeof(RelationDescriptors));

        /// <summary>
        ///     Die Gesamtzahl der in der Auflistung enthaltenen Elemente.
        /// </summary>
        /// <returns>
        ///     Anzahl der in der <see cref="T:System.Collections.Generic.ICollection`1" /> enthaltenen Elemente.
        /// </returns>
        public override int Count
        {
            get
            {
                // The total is the stored row count plus unsaved new items (UniqueId 0 marks an
                // entity that has no database row yet) minus items marked for deletion but not yet
                // saved. For example, 10 rows, 2 new items and 1 pending deletion give 11. Each
                // read opens a new data context and queries the database.
                using (DataContext context = CreateDataContext<DataContext>())
                    return context.RelationDescriptors.Count()
                           + CurrentElements.Count(p => p.UniqueId == 0)
                           - DeletedElements.Count;
            }
        }

        /// <summary>
        /// Instance of the application logging.
        /// </summary>
        protected override ILog Logger
        {
            get { return _logger; }
        }

        /// <summary>
        ///     Internal access to the scope.
        /// </summary>
        protected override ILifetimeScope Scope
        {
            get { return MetadataInstance.Scope; }
        }

        #region IRelationDescriptors Member

        /// <summary>
        ///     To keep the updated state of the data container, the <see cref="T:IRelationDescriptor" />
        ///     holds a property reference to the parent data container. Because this changes via property
        ///     injection during the run-time, it cannot be addressed by constructor injection.
        /// </summary>
        /// <param name="descriptor">The <see cref="T:IRelationDescriptor" /> that is to be added to the list.</param>
        /// <remarks>
        ///     The passed in relation  descriptor must not be initialized, because the data container property
        ///     is set during the call of the method to the correct data container.
        /// </remarks>
        public void Add(IRelationDescriptor descriptor)
        {
            RelationDescriptor item = Guard.ArgumentIsOfType<RelationDescriptor>(descriptor);
            // The type check runs before the permission check, so a descriptor of the wrong
            // concrete type fails as an argument error even for a user who lacks insert rights.
            if (!CanCreate)
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantInsert);

            // Check if there is an item in the delete-list with the same ID
            RelationDescriptor removed =
                DeletedElements.FirstOrDefault(p => p.ObjectId == item.ObjectId);
            if (removed != null)
                DeletedElements.Remove(removed);

            CurrentElements.Add(item);
        }

        /// <summary>
        ///     Liefert den Wahrheitswert dafür, ob das übergebene <paramref name="relationDescriptor" />
        ///     in der <see cref="RelationDescriptors" /> vorhanden ist.
        /// </summary>
        /// <param name="relationDescriptor">
        ///     Beziehungsbeschriebung, für die Prüfung
        /// </param>
        /// <returns>
        ///     True, falls die Beziehungsbeschreibung in der
        ///     <see cref="RelationDescriptors" /> vorhanden ist, sonst False.
        /// </returns>
        public bool Contains(IRelationDescriptor relationDescriptor)
        {
            relationDescriptor = Guard.ArgumentNotNull(relationDescriptor, "relationDescriptor");
            return Contains(relationDescriptor.ObjectId);
        }

        /// <summary>
        ///     Kopiert die gesamte Auflistung in ein kompatibles, und ausgehend von einem bestimmten Index im
        ///     Zielarray.
        /// </summary>
        /// <param name="array">
        ///     Das eindimensionale Array, das das Ziel der aus der <see cref="braraVio.Metadata.Contracts.IRelationDescriptors"/> kopierten 
        ///     Elemente sein soll. Für das <see cref="T:System.Array" /> muss eine
        ///     nullbasierte Indizierung verwendet werden.
        /// </param>
        /// <param name="arrayIndex">
        ///     Der nullbasierte Index im <paramref name="array" />, bei dem das Kopieren beginnt.
        /// </param>
        public void CopyTo(IRelationDescriptor[] array, int arrayIndex)
        {
            // Enumeration writes from arrayIndex onward without bounds checks of its own, so the
            // array must have room for every enumerated element after that index.
            foreach (IRelationDescriptor descriptor in this)
                array[arrayIndex++] = descriptor;
        }

        /// <summary>
        ///     Liefert die Beziehung für die übergebende GUID.
        /// </summary>
        /// <returns>
        ///     Beziehung, falls vorhanden sonst null-Referenz
        /// </returns>
        public new IRelationDescriptor this[Guid objectId]
        {
            get { return base[objectId]; }
        }

        /// <summary>
        ///     Determines whether the collection contains an element with the
        ///     specified <paramref name="objectId" />.
        /// </summary>
        /// <param name="objectId">The id to locate in current assigned sub-set.</param>
        /// <returns>
        ///     <c>True</c> if the id is within the collection. Otherwise <c>False</c>.
        /// </returns>
        public override bool Contains(Guid objectId)
        {
            if (CurrentElements.Any(p => p.ObjectId == objectId))
                return true;

            using (DataContext context = CreateDataContext<DataContext>())
            {
                RelationDescriptor found =
                    context
                        .RelationDescriptors.Where(p => p.ObjectId == objectId)
                        .Include(i => i.MasterTableEntity)
                        .Include(i => i.MasterIndexEntity)
                        .Include(i => i.DetailTableEntity)
                        .Include(i => i.DetailIndexEntity)
                        .FirstOrDefault();
                // An entity still present in the database but already placed in the delete list
                // counts as absent until the next save, so it is not loaded back into the current
                // elements.
                if (found == null ||
                    DeletedElements.Any(
                        p => p.ObjectId == found.ObjectId))
                {
                    return false;
                }

                // A found entity is cached in the current elements, so later lookups for the same
                // id are answered without opening another context.
                CurrentElements.Add(found);
                return true;
            }
        }

        /// <summary>
        ///     Liefert den Wahrheitswert dafür, ob die Beziehung mit der übergebenen Id vorhanden ist.
        /// </summary>
        /// <param name="name">Bezeichner für die Beziehung</param>
        /// <returns>
        ///     True, falls die Beziehung vorhanden ist, sonst
        ///     False.
        /// </returns>
        public override bool Contains(string name)
        {
            // Relation descriptors are looked up by ObjectId only; asking by name always throws.
            throw new NotSupportedException(String.Format(Resources.Error_TypeDoesNotProvideProperty,
                                                          GetType().FullName, "Name"));
        }

        /// <summary>
        ///     Erzeugt eine neue Instanz der <see cref="RelationDescriptor" />
        /// </summary>
        /// <param name="name">The name of the relation.</param>
        /// <returns>Relationsbeschreibung</returns>
        /// <remarks>
        ///     To keep the updated state of the data container, the <see cref="RelationDescriptor" />
        ///     holds a property reference to the parent data container. Because this changes via property
        ///     injection during the run-time, it cannot be addressed by constructor injection.
        /// </remarks>
        public IRelationDescriptor Create(string name)
        {
            // The descriptor is resolved from the container and then given the metadata instance
            // through a property, because that reference can change at run time and cannot come
            // through the constructor. The returned descriptor is not added to this collection;
            // Add must be called for that.
            var descriptor = Scope.Resolve<RelationDescriptor>();
            descriptor.MetadataInstance = MetadataInstance;
            descriptor.StaticTitle = name;
            return descriptor;
        }

        /// <summary>
        ///     Creates the data context.
        /// </summary>
        /// <typeparam name="TContext">The type of the t context.</typeparam>
        /// <returns>
        ///     Instance of the data context.
        /// </returns>
        protected override TContext CreateDataContext<TContext>()
        {
            // Every context is built with the connection string of the current metadata instance,
            // passed as a typed string parameter to the container.
            return Scope.Resolve<TContext>(new TypedParameter(typeof(string), MetadataInstance.ConnectionString));
        }

        /// <summary>
        ///     Die GUID für die Beziehung
        /// </summary>
        /// <param name="objectId">GUID an dem die Beziehung angelegt wird</param>
        /// <returns>
        ///     Beziehung, falls gefunden, sonst null-Referenz
        /// </returns>
        public IRelationDescriptor Find(Guid objectId)
        {
            var relation = CurrentElements.FirstOrDefault(p => p.ObjectId == objectId);
            if (relation != null)
                return relation;

            // Unlike Contains, this lookup uses CreateSafeDataContext, and it does not check the
            // delete list, so a descriptor pending deletion can still be returned here.
            using (DataContext context = CreateSafeDataContext<DataContext>())
            {
                relation =
                    context.RelationDescriptors
                        .Where(p => p.ObjectId == objectId)
                        .Include(i => i.MasterTableEntity)
                        .Include(i => i.MasterIndexEntity)
                        .Include(i => i.DetailTableEntity)
                        .Include(i => i.DetailIndexEntity)
                        .FirstOrDefault();

                // Only a non-null result is cached, so a missing id queries the database again on
                // every call.
                if (relation != null)
                    CurrentElements.Add(relation);
                return relation;
            }
        }

        public new IEnumerator<IRelationDescriptor> GetEnumerator()
        {
            return base.GetEnumerator();
        }

        /// <summary>
        ///     Updates recent data from the underlying data repository.
        /// </summary>
        /// <param name="enforceRefresh">
        ///     Indicates whether to perform an enforced refresh during which
        ///     outstanding changes are overwritten by the data repository content.
        /// </param>
        /// <remarks>
        ///     Depending on the current <see cref="EntityCollection" />.<see cref="EntityCollection.HasPendingChanges" />
        ///     property the current <see cref="EntityCollection" /> is synchronized with the underlying data repository.
        ///     A collection containing <see cref="EntityCollection.HasPendingChanges" /> denies an non-enforced refresh. Use
        ///     <paramref name="enforceRefresh" /> parameter to override this behavior.
        /// </remarks>
        public override void Refresh(bool enforceRefresh = false)
        {
            if (!CanRead)
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantRead);

            // Without the enforce flag a refresh would discard unsaved additions and removals, so
            // it is refused while changes are pending.
            if (!enforceRefresh && HasPendingChanges)
            {
                throw new PendingChangesException(GetType());
            }

            try
            {
                // The collection is switched to read-only while both lists are cleared and
                // reloaded; the finally block switches it back even when loading fails.
                SetReadOnly(true);
                CurrentElements.Clear();
                DeletedElements.Clear();

                using (DataContext context = CreateDataContext<DataContext>())
                {
                    // The four related table and index entities are included so that they are
                    // loaded together with each descriptor before the context is disposed.
                    CurrentElements.AddRange(context.RelationDescriptors
                        .Include(i => i.MasterTableEntity)
                        .Include(i => i.MasterIndexEntity)
                        .Include(i => i.DetailTableEntity)
                        .Include(i => i.DetailIndexEntity));
                }
            }
            catch (Exception ex)
            {
                // The failure is logged and rethrown unchanged, so callers still see the original
                // exception; after a failure the lists may be empty or only partly loaded.
                _logger.Error(ex, Resources.Error_FailedRefreshing);
                throw;
            }
            finally
            {
                SetReadOnly(false);
            }
        }

        /// <summary>
        ///     Clear a relation descriptor.
        /// </summary>
        /// <param name="relationDescriptor">Relation that is removed.</param>
        /// <returns><c>True</c> if the relation descriptor was removed. Otherwise <c>False</c></returns>
        /// <remarks>
        ///     The collection is updated only after the next call of <see cref="braraVio.Metadata.Contracts.DocumentSet.Save"/>.
        /// </remarks>
        public bool Remove(IRelationDescriptor relationDescriptor)
        {
            relationDescriptor = Guard.ArgumentNotNull(relationDescriptor, "relationDescriptor");
            return Remove(relationDescriptor.ObjectId);
        }

        /// <summary>
        ///     Returns a string that represents the current object.
        /// </summary>
        /// <returns>
        ///     A string that represents the current object.
        /// </returns>
        public override string ToString()
        {
            // This reads Count, so formatting the object opens a data context and runs a count
            // query.
            return String.Format("RelationDescriptors: count={0}", Count);
        }

        #endregion
    }
}
