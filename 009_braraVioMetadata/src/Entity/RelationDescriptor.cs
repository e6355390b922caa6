/*
 * Maps a relation between a master table and a detail table, each paired with an index descriptor,
 * to the RelationDescriptors table through Entity Framework. Each link is held twice, as a
 * navigation entity and as a Guid foreign key. The interface-typed setters fill both, and the Guid
 * setters go through SetPropertyValue. Both save paths first require update permission and then
 * pass ValidateDescriptor, which insists that all four Guids are set. Save writes through the EF
 * context while leaving the referenced descriptors untouched, whereas SaveAsync calls a stored
 * procedure and reads back the database-assigned UniqueId.
 */
using Autofac;
using log4net;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data;
using System.Data.Common;
using System.Data.Entity;
using System.Data.Entity.Validation;
using System.Data.SqlClient;
using System.Threading.Tasks;
using braraVio.Common.Contracts.Json;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;
using braraVio.Metadata.Contracts;
using TB.ComponentModel;

namespace braraVio.Metadata.Entity
{
    /// <summary>
    /// Describes a relation between <see cref="ITableDescriptor"/>s using assigned
    /// <see cref="IIndexDescriptor"/>s on both (master/detail) tables.
    /// </summary>
    [Table("RelationDescriptors")]
    public sealed class RelationDescriptor : EntityWithProperties, IRelationDescriptor
    {
        #region Constants & static fields

        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(RelationDescriptor));

        #endregion

        #region Fields

        /// <summary>
        /// Backing fields for the four foreign keys and the primary flag; each is changed only
        /// through SetPropertyValue in its matching setter.
        /// </summary>
        private Guid _masterTableObjectId;
        private Guid _masterIndexObjectId;
        private Guid _detailTableObjectId;
        private Guid _detailIndexObjectId;
        private bool _isPrimary;

        #endregion

        #region Properties

        /// <inheritdoc />
        protected override ILog Logger => _logger;

        /// <inheritdoc />
        public string Comment { get; set; }

        /// <inheritdoc />
        public ITableDescriptor MasterTable
        {
            get => MasterTableEntity;
            set
            {
                // The as cast leaves MasterTableEntity null when value is an ITableDescriptor
                // other than TableDescriptor, but the id is still copied. A null value throws when
                // its ObjectId is read.
                MasterTableEntity = value as TableDescriptor;
                MasterTableObjectId = value.ObjectId;
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="TableDescriptor"/> of the master table instance.
        /// </summary>
        [ForeignKey(nameof(MasterTableObjectId))]
        public TableDescriptor MasterTableEntity { get; set; }

        /// <inheritdoc />
        public Guid MasterTableObjectId
        {
            get => _masterTableObjectId;
            set => SetPropertyValue(ref _masterTableObjectId, value, nameof(MasterTableObjectId));
        }

        /// <inheritdoc />
        public IIndexDescriptor MasterIndex
        {
            get => MasterIndexEntity;
            set
            {
                // Same pattern as MasterTable: a value that is not an IndexDescriptor keeps only
                // its id.
                MasterIndexEntity = value as IndexDescriptor;
                MasterIndexObjectId = value.ObjectId;
            }
        }

        /// <summary>
        /// Gets or sets the master <see cref="IndexDescriptor"/> instance.
        /// </summary>
        [ForeignKey(nameof(MasterIndexObjectId))]
        public IndexDescriptor MasterIndexEntity { get; set; }

        /// <inheritdoc />
        public Guid MasterIndexObjectId
        {
            get => _masterIndexObjectId;
            set => SetPropertyValue(ref _masterIndexObjectId, value, nameof(MasterIndexObjectId));
        }

        /// <inheritdoc />
        public override string Name { get; set; }

        /// <inheritdoc />
        public ITableDescriptor DetailTable
        {
            get => DetailTableEntity;
            set
            {
                // Same pattern for the detail side, so DetailTableObjectId can be set while
                // DetailTableEntity stays null.
                DetailTableEntity = value as TableDescriptor;
                DetailTableObjectId = value.ObjectId;
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="TableDescriptor"/> for the detail table.
        /// </summary>
        [ForeignKey(nameof(DetailTableObjectId))]
        public TableDescriptor DetailTableEntity { get; set; }

        /// <inheritdoc />
        public Guid DetailTableObjectId
        {
            get => _detailTableObjectId;
            set => SetPropertyValue(ref _detailTableObjectId, value, nameof(DetailTableObjectId));
        }

        /// <inheritdoc />
        public IIndexDescriptor DetailIndex
        {
            get => DetailIndexEntity;
            set
            {
                DetailIndexEntity = value as IndexDescriptor;
                DetailIndexObjectId = value.ObjectId;
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="IndexDescriptor"/> of the detail table.
        /// </summary>
        [ForeignKey(nameof(DetailIndexObjectId))]
        public IndexDescriptor DetailIndexEntity { get; set; }

        /// <inheritdoc />
        public Guid DetailIndexObjectId
        {
            get => _detailIndexObjectId;
            set => SetPropertyValue(ref _detailIndexObjectId, value, nameof(DetailIndexObjectId));
        }

        /// <inheritdoc />
        public bool IsPrimary
        {
            get => _isPrimary;
            set => SetPropertyValue(ref _isPrimary, value, nameof(IsPrimary));
        }

        /// <inheritdoc />
        public string StaticTitle { get; set; }

        /// <inheritdoc />
        public string Title { get; }

        /// <inheritdoc />
        public string TitleExpression { get; set; }

        #endregion

        #region DataEntity<TA,TC>

        /// <inheritdoc />
        protected override ILifetimeScope Scope => MetadataInstance.Scope;

        /// <inheritdoc />
        protected override TContext CreateDataContext<TContext>()
            => Scope.Resolve<TContext>(new TypedParameter(typeof(string), MetadataInstance.ConnectionString));

        /// <inheritdoc />
        public override void Save<TContext>(TContext context)
        {
            _logger.Debug($"Saving entity {ObjectId} to context");
            if (!CanUpdate)
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantUpdate);

            // Validation runs before the context is touched, so an incomplete relation throws
            // DbEntityValidationException without attaching anything.
            ValidateDescriptor();
            // The referenced descriptors are attached as Unchanged so Entity Framework does not
            // insert or update them along with the relation. Only non-null navigation entities are
            // attached; the others are referenced solely by their Guid keys.
            if (DetailIndexEntity != null)
                context.Entry(DetailIndexEntity).State = EntityState.Unchanged;
            if (DetailTableEntity != null)
                context.Entry(DetailTableEntity).State = EntityState.Unchanged;
            if (MasterIndexEntity != null)
                context.Entry(MasterIndexEntity).State = EntityState.Unchanged;
            if (MasterTableEntity != null)
                context.Entry(MasterTableEntity).State = EntityState.Unchanged;
            base.Save(context);
            // The entity is reported as unmodified only after base.Save returns; if it throws, the
            // flag keeps its previous value.
            IsModified = false;
        }

        /// <inheritdoc />
        public override async Task SaveAsync<TC>(TC context)
        {
            // The context must be a DataContext because its database connection is used to build
            // the command.
            var c = context.ArgumentIsOfType<DataContext>();
            if (!CanUpdate)
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantUpdate);

            ValidateDescriptor();
            // The command uses the context's connection directly rather than change tracking, and
            // it is disposed at the end of the method, after the output value has been read.
            using var command = c.Database.Connection.CreateCommand();
            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = "[org].[spInsertRelationDescriptor]";
            // Parameters carry the current user, the relation's own id, the four foreign keys, the
            // primary flag and the three text fields.
            command.Parameters.Add(new SqlParameter("@currentUser", CurrentUser.ObjectId));
            command.Parameters.Add(new SqlParameter("@objectId", ObjectId));
            command.Parameters.Add(new SqlParameter("@masterTableObjectId", MasterTableObjectId));
            command.Parameters.Add(new SqlParameter("@masterIndexObjectId", MasterIndexObjectId));
            command.Parameters.Add(new SqlParameter("@detailTableObjectId", DetailTableObjectId));
            command.Parameters.Add(new SqlParameter("@detailIndexObjectId", DetailIndexObjectId));
            command.Parameters.Add(new SqlParameter("@isPrimary", IsPrimary));
            command.Parameters.Add(new SqlParameter("@comment", Comment));
            command.Parameters.Add(new SqlParameter("@staticTitle", StaticTitle));
            command.Parameters.Add(new SqlParameter("@titleExpression", TitleExpression));
            // Output parameter that receives the int key the procedure assigns.
            command.Parameters.Add(new SqlParameter("@uniqueId", SqlDbType.Int)
            {
                Direction = ParameterDirection.Output
            });

            // base.SaveAsync receives the prepared command and SaveAssociatedAsync as a callback;
            // its last argument is passed as false.
            await base.SaveAsync(context, command, SaveAssociatedAsync, false);

            // The output value is read only after the awaited save, and To<int> converts it to int
            // for UniqueId.
            UniqueId = command.Parameters["@uniqueId"].Value.To<int>();
        }

        #endregion

        #region Metadata

        /// <summary>
        /// Checks the four foreign keys in order: detail index, detail table, master index, master
        /// table. It throws for the first one still equal to Guid.Empty and names it in the
        /// formatted message. For example, a relation with only DetailIndexObjectId set fails on
        /// the detail table.
        /// </summary>
        private void ValidateDescriptor()
        {
            if (DetailIndexObjectId == Guid.Empty)
                throw new DbEntityValidationException(
                    string.Format(Resources.ValidationError_RelationNotSet,
                        Resources.ValidationError_DetailIndex));
            if (DetailTableObjectId == Guid.Empty)
                throw new DbEntityValidationException(
                    string.Format(Resources.ValidationError_RelationNotSet,
                        Resources.ValidationError_DetailTable));
            if (MasterIndexObjectId == Guid.Empty)
                throw new DbEntityValidationException(
                    string.Format(Resources.ValidationError_RelationNotSet,
                        Resources.ValidationError_MasterIndex));
            if (MasterTableObjectId == Guid.Empty)
                throw new DbEntityValidationException(
                    string.Format(Resources.ValidationError_RelationNotSet,
                        Resources.ValidationError_MasterTable));
        }

        /// <summary>
        /// Returns a string representation of this instance.
        /// </summary>
        /// <returns>A <see cref="string"/> value.</returns>
        public override string ToString()
            => $"RelationDescriptor: master={MasterTable?.Name ?? "unknown"} | detail={DetailTable?.Name ?? "unknown"}";

        /// <summary>
        /// Initializes a new instance of <see cref="RelationDescriptor"/>.
        /// </summary>
        public RelationDescriptor() => ObjectId = Guid.NewGuid();

        /// <summary>
        /// Initializes a new instance of <see cref="RelationDescriptor"/> using
        /// the given <see cref="Guid"/> as identifier for the instance.
        /// </summary>
        /// <param name="objectId">A <see cref="Guid"/> value.</param>
        public RelationDescriptor(Guid objectId) => ObjectId = objectId;

        #endregion
    }
}
