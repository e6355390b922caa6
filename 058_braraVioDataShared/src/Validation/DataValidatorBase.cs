/*
 * Abstract base that links a validator to its owning data entity through Parent, whose setter uses
 * the inherited SetPropertyValue.
 */
using braraVio.Data.Contracts.Entity;

namespace braraVio.Data.Shared.Validation
{
    public abstract class DataValidatorBase : BaseWithModificationInfo
    {
        #region Fields

        IDataEntityBase _parent;

        #endregion

        /// <summary>
        /// Verweis auf den Besitzer des DataValidators.
        /// </summary>
        public IDataEntityBase Parent
        {
            get => _parent;

            set
            {
                SetPropertyValue(ref _parent, value);
            }
        }

        protected DataValidatorBase()
        {
        }
    }
}
