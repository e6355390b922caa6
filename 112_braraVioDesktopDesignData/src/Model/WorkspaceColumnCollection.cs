using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq.Expressions;
using log4net;
using Autofac;
using braraVio.Common.ComponentModel;
using braraVio.Common.Data;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts.Collections;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Contracts.ComponentModel;
using braraVio.Desktop.Design.Data.Collections;
using braraVio.Metadata.Entity;

namespace braraVio.Desktop.Design.Data.Model
{
    /// <summary>
    /// Implements a collection of <see cref="IWorkspaceColumn"/> elements.
    /// </summary>
    public class WorkspaceColumnCollection : ReferencingOrderedCollectionBase<WorkspaceColumn, IWorkspaceColumn, IWorkspace, DesignDataContext>, IWorkspaceColumnCollection
    {
        private static readonly ILog _logger = typeof(WorkspaceColumnCollection).Logger();

        private ILifetimeScope _scope;

        /// <summary>
        /// This is an int rather than a bool so that Interlocked.Exchange can update it atomically.
        /// </summary>
        private int _readonly;

        /// <summary>
        /// Gets the column at the specified display position.
        /// </summary>
        /// <value>Workspace column.</value>
        public IWorkspaceColumn this[int position]
        {
            // Positional access, item position, moving and reordering are all unsupported. Order
            // comes only from each column's Position value.
            get { throw new NotSupportedException(); }
        }

        /// <summary>Gets the parent design workspace.</summary>
        /// <value>Design workspace.</value>
        public IWorkspace Workspace
        {
            get;
        }

        /// <summary>
        /// Creates a new workspace columns and adds it to the end of the collection.
        /// </summary>
        /// <param name="name">Workspace column name.</param>
        /// <returns>A new workspace column.</returns>
        public IWorkspaceColumn Create(string name)
        {
            // Columns are resolved from a child lifetime scope that is created lazily and kept for
            // as long as the collection exists.
            var column = Scope.Resolve<WorkspaceColumn>();
            column.Workspace = Workspace;
            // The new column's position is the current count. With two columns at 0 and 1 it gets
            // 2, so it goes to the end, provided the positions are contiguous.
            column.Position = Count;
            // The name argument is not stored on the column.
            Elements.Add(column);
            return column;
        }

        /// <summary>
        /// Initializes a new instance.
        /// </summary>
        /// <param name="workspace">Design workspace.</param>
        /// <param name="columnElements">Column elements.</param>
        public WorkspaceColumnCollection(Workspace workspace, ICollection<WorkspaceColumn> columnElements)
            : base(workspace.ObjectId, columnElements)
        {
            Workspace = Guard.ArgumentNotNull(workspace, "workspace");
        }

        /// <inheritdoc cref="IEnumerable.GetEnumerator" />
        System.Collections.IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        /// <summary>
        /// Gets the lifetime scope used to create new workspace columns.
        /// </summary>
        private ILifetimeScope Scope => _scope ?? (_scope = ComponentFactory.CurrentScope.BeginLifetimeScope());

        private void SetReadonly(bool isReadonly)
        {
            System.Threading.Interlocked.Exchange(ref _readonly, isReadonly ? 1 : 0);
        }

        /// <inheritdoc />
        object IDataCollection.Find(Guid objectId)
        {
            return Find(objectId);
        }
        
        /// <inheritdoc cref="IOrderedDataCollection{T}.GetItemPosition"/>
        public int GetItemPosition(IWorkspaceColumn item)
        {
            throw new NotSupportedException();
        }

        /// <inheritdoc cref="IOrderedDataCollection{T}.MoveItem"/>
        public int MoveItem(IWorkspaceColumn item, int targetPosition, bool inserting = false)
        {
            throw new NotSupportedException();
        }

        /// <inheritdoc cref="IOrderedDataCollection{T}.SetOrder"/>
        public void SetOrder(IWorkspaceColumn[] items)
        {
            throw new NotSupportedException();
        }
    }
}
