/*
 * Holds a titled list of marked record ids for one table. The list is created on the first
 * AddEntry and is changed in place by AddEntry, RemoveEntry and Clear. Replacing the whole
 * collection goes through SetPropertyValue instead. The property group is always built fresh
 * rather than loaded.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.Shared
{
    public class UserMark : BaseWithTitle, IUserMark
    {
        #region Fields

        private ITableDescriptor _table;
        private Guid _tableObjectId;
        private ICollection<Guid> _markedRecords;

        #endregion

        #region Constructors

        public UserMark() : this(Guid.NewGuid())
        {
        }

        public UserMark(Guid objectId) : base(objectId)
        {
        }

        #endregion

        #region Properties

        public override string GroupName => "UserMark." + ObjectId.ToStringWithoutBraces();

        protected override IPropertyGroup LoadPropertyGroup()
        {
            return new PropertyGroup(ObjectId, GroupName, false);
        }

        public bool HasMarkedRecords => _markedRecords != null && _markedRecords.Any();

        public ICollection<Guid> MarkedRecords
        {
            get { return _markedRecords; }
            set { SetPropertyValue(ref _markedRecords, value, nameof(MarkedRecords)); }
        }

        /// <summary>
        /// Setting Table does not update TableObjectId; the two values are kept separately.
        /// </summary>
        public ITableDescriptor Table
        {
            get { return _table; }
            set { SetPropertyValue(ref _table, value, nameof(Table)); }
        }

        public Guid TableObjectId
        {
            get { return _tableObjectId; }
            set { SetPropertyValue(ref _tableObjectId, value, nameof(TableObjectId)); }
        }

        bool IDataEntityBase.IsNew => IsNew;

        #endregion

        #region Methods

        /// <summary>
        /// Duplicates are kept: adding the same id twice to an empty mark returns 1, then 2.
        /// </summary>
        public int AddEntry(Guid objectId)
        {
            if(_markedRecords == null)
            {
                _markedRecords = new List<Guid>();
            }
            _markedRecords.Add(objectId);
            return _markedRecords.Count;
        }

        public void Clear()
        {
            // Empties the existing list but keeps the instance, so HasMarkedRecords becomes false.
            _markedRecords?.Clear();
        }

        /// <summary>
        /// Returns 0 when no list exists yet. Only the first occurrence is removed, so an absent id
        /// leaves the count unchanged.
        /// </summary>
        public int RemoveEntry(Guid objectId)
        {
            if(_markedRecords == null)
            {
                return 0;
            }
            _markedRecords.Remove(objectId);
            return _markedRecords.Count;
        }

        #endregion
    }
}
