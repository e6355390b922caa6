/*
 * Describes a master–detail relation between two table descriptors, with an index descriptor on
 * each side. Each side is held twice: as a concrete descriptor instance and as its ObjectId. The
 * interface-typed setters keep the two in step, while IsValid checks only the four ids. The
 * property group is fetched through a shared metadata facade found via ComponentFactory, and a new
 * group is built when none is stored.
 */
using System;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Contracts.ComponentModel;
using Newtonsoft.Json;
using braraVio.Common.ComponentModel;

namespace braraVio.Metadata.Shared
{
    public class RelationDescriptor : BaseWithTitle, IRelationDescriptor

    {
        private ISharedMetadataFacade _dataFacade;

        [JsonIgnore]
        public override string GroupName => $"{GetType().Name}.{ObjectId.ToStringWithoutBraces()}";

        public ITableDescriptor MasterTable
        {
            get => MasterTableInstance.ArgumentIsOfType<ITableDescriptor>();
            // A null value throws before either field changes. Otherwise the instance and the
            // ObjectId are written together, and the id is taken from the value passed in.
            set
            {
                if (value == null)
                    throw new InvalidOperationException(
                        "RelationDescriptor->MasterTable cannot be set to null");
                MasterTableInstance = value.ArgumentIsOfType<TableDescriptor>();
                MasterTableObjectId = value.ObjectId;
            }
        }

        /// <summary>
        /// Assigning this directly leaves MasterTableObjectId untouched, so the id can disagree
        /// with the instance. The same holds for the other three *Instance properties.
        /// </summary>
        public TableDescriptor MasterTableInstance { get; set; }


        private Guid _masterTableObjectId;
        public Guid MasterTableObjectId
        {
            get { return _masterTableObjectId; }
            set { SetPropertyValue(ref _masterTableObjectId, value, "MasterTableObjectId"); }
        }

        public IIndexDescriptor MasterIndex
        {
            // Unlike the table getters, the index getters return the stored instance as it is.
            get { return MasterIndexInstance; }
            set
            {
                if (value == null)
                    throw new InvalidOperationException(
                        "RelationDescriptor->MasterIndex cannot be set to null");
                MasterIndexInstance = value.ArgumentIsOfType<IndexDescriptor>();
                MasterIndexObjectId = value.ObjectId;
            }
        }

        public IndexDescriptor MasterIndexInstance { get; set; }


        private Guid _masterIndexObjectId;
        public Guid MasterIndexObjectId
        {
            get { return _masterIndexObjectId; }
            set { SetPropertyValue(ref _masterIndexObjectId, value, "MasterIndexObjectId"); }
        }

        /// <summary>
        /// The name is stored as the base class's StaticTitle, so reading or writing one reads or
        /// writes the other.
        /// </summary>
        public override string Name
        {
            get { return StaticTitle; }
            set { StaticTitle = value; }
        }

        public ITableDescriptor DetailTable
        {
            get => DetailTableInstance.ArgumentIsOfType<ITableDescriptor>();
            set
            {
                if (value == null)
                    throw new InvalidOperationException(
                        "RelationDescriptor->DetailTable cannot be set to null");
                DetailTableInstance = value.ArgumentIsOfType<TableDescriptor>();
                DetailTableObjectId = value.ObjectId;
            }
        }

        public TableDescriptor DetailTableInstance { get; set; }


        private Guid _detailTableObjectId;
        public Guid DetailTableObjectId
        {
            get { return _detailTableObjectId; }
            set { SetPropertyValue(ref _detailTableObjectId, value, "DetailTableObjectId"); }
        }

        public IIndexDescriptor DetailIndex
        {
            get { return DetailIndexInstance; }
            set
            {
                if (value == null)
                    throw new InvalidOperationException(
                        "RelationDescriptor->DetailIndex cannot be set to null");
                DetailIndexInstance = value.ArgumentIsOfType<IndexDescriptor>();
                DetailIndexObjectId = value.ObjectId;
            }
        }

        public IndexDescriptor DetailIndexInstance { get; set; }


        private Guid _detailIndexObjectId;
        public Guid DetailIndexObjectId
        {
            get { return _detailIndexObjectId; }
            set { SetPropertyValue(ref _detailIndexObjectId, value, "DetailIndexObjectId"); }
        }


        private bool _isPrimary;
        public bool IsPrimary
        {
            get { return _isPrimary; }
            set { SetPropertyValue(ref _isPrimary, value, "IsPrimary"); }
        }

        /// <summary>
        /// True only when all four ids are set. For example, a relation whose detail index was
        /// never assigned keeps DetailIndexObjectId at Guid.Empty and is invalid, whatever the
        /// instances hold.
        /// </summary>
        public override bool IsValid
        {
            get
            {
                return MasterTableObjectId != Guid.Empty && DetailTableObjectId != Guid.Empty &&
                       MasterIndexObjectId != Guid.Empty && DetailIndexObjectId != Guid.Empty;
            }
        }

        /// <summary>
        /// Prefers the group the facade has stored under ObjectId. When the facade returns null, a
        /// new group named by GroupName is built instead.
        /// </summary>
        protected override IPropertyGroup LoadPropertyGroup()
        {
            var pg = DataFacade.GetPropertyGroup(ObjectId, true);
            return pg ?? new PropertyGroup(ObjectId, GroupName, false);
        }

        public RelationDescriptor()
        {
        }

        public RelationDescriptor(Guid newObjectId)
        {
            ObjectId = newObjectId;
        }

        /// <summary>
        /// Resolved on first use from the registered ISharedMetadataContext. A null result is not
        /// kept, so each later access looks the service up again until one is registered. The
        /// setter lets a caller supply a facade directly.
        /// </summary>
        private ISharedMetadataFacade DataFacade
        {
            get
            {
                return _dataFacade ??
                       (_dataFacade = ComponentFactory.HasService<ISharedMetadataContext>()
                           ? ComponentFactory.GetService<ISharedMetadataContext>().SharedMetadataFacade
                           : null);
            }
            set { _dataFacade = value; }
        }

        bool IDataEntityBase.IsNew => IsNew;
    }
}
