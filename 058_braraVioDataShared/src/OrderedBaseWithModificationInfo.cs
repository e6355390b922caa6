/*
 * Serves as the base for entities ordered by an integer Position, which is included in JSON and
 * reports changes through the shared setters.
 */
using System;
using Newtonsoft.Json;
using braraVio.Common.Contracts;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Data.Shared
{
    public abstract class OrderedBaseWithModificationInfo : BaseWithModificationInfo, IOrderedElement
    {
        private int _position;

        [JsonProperty]
        public int Position
        {
            get { return _position; }
            set { SetPropertyValue(ref _position, value); }
        }

        #region Ctors

        /// <summary>
        /// Passes a new Guid to the Guid constructor, so every instance created this way gets a
        /// distinct ObjectId.
        /// </summary>
        protected OrderedBaseWithModificationInfo()
            : this(Guid.NewGuid())
        {

        }

        protected OrderedBaseWithModificationInfo(Guid objectId)
            : base(objectId)
        {
        }

        #endregion
    }
}
