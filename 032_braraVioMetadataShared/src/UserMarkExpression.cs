/*
 * Stores an expression string and an integer Position for a marking table, which is identified by
 * id. Every property change goes through SetPropertyValue, and the property group is always built
 * fresh rather than loaded.
 */
using System;
using braraVio.Common.Contracts;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.Shared
{
    public class UserMarkExpression : BaseWithTitle, IUserMarkExpression
    {
        #region Fields

        private string _expression;
        private int _position;
        private ITableDetails _markingTable;
        private Guid _tableObjectId;

        #endregion

        #region Constructors

        /// <summary>
        /// Parameterless construction assigns a new random Guid as the ObjectId.
        /// </summary>
        public UserMarkExpression() : this(Guid.NewGuid())
        {
        }

        public UserMarkExpression(Guid objectId) : base(objectId)
        {
        }

        #endregion

        #region Properties

        public override string GroupName => "UserMarkExpression." + ObjectId.ToStringWithoutBraces();

        protected override IPropertyGroup LoadPropertyGroup()
        {
            return new PropertyGroup(ObjectId, GroupName, false);
        }

        public string Expression
        {
            get { return _expression; }
            set { SetPropertyValue(ref _expression, value, nameof(Expression)); }
        }

        public int Position
        {
            get { return _position; }
            set { SetPropertyValue(ref _position, value, nameof(Position)); }
        }

        public ITableDetails MarkingTable
        {
            get { return _markingTable; }
            set
            {
                // value must be non-null, because its ObjectId is copied into TableObjectId. That
                // id change is reported under the MarkingTable name, not TableObjectId.
                SetPropertyValue(ref _markingTable, value, nameof(MarkingTable));
                SetPropertyValue(ref _tableObjectId, value.ObjectId, nameof(MarkingTable));
            }
        }

        public Guid TableObjectId
        {
            get { return _tableObjectId; }
            // Setting the id directly leaves MarkingTable unchanged, so the two can disagree.
            set { SetPropertyValue(ref _tableObjectId, value, nameof(TableObjectId)); }
        }

        /// <summary>
        /// Explicit interface member that exposes the base IsNew.
        /// </summary>
        bool IDataEntityBase.IsNew => IsNew;

        #endregion
    }
}
