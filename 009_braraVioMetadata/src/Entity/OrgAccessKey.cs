/*
 * Holds nullable access flags plus the name, owner and trustee data of an access key. Each flag
 * raises PropertyChanged through SetValue only when its value changes, including to or from null.
 * The remaining properties are plain auto-properties and raise nothing.
 */
using braraVio.Metadata.Public;

namespace braraVio.Metadata.Entity
{
    public sealed class OrgAccessKey : NotifyingInstanceBase, IOrgAccessKey
    {
        /// <summary>
        /// Stored as object because SetValue takes a ref object; a null bool? boxes to null, and
        /// the getters cast back.
        /// </summary>
        private object _canCreate;
        private object _canDelete;
        private object _canExecute;
        private object _canRead;
        private object _canUpdate;

        #region Implementation of IOrgAccessKey

        public bool? CanCreate
        {
            get => (bool?)_canCreate;
            set => SetValue(ref _canCreate, value);
        }

        public bool? CanDelete
        {
            get => (bool?)_canDelete;
            set => SetValue(ref _canDelete, value);
        }

        public bool? CanExecute
        {
            get => (bool?)_canExecute;
            set => SetValue(ref _canExecute, value);
        }

        public bool? CanRead
        {
            get => (bool?)_canRead;
            set => SetValue(ref _canRead, value);
        }

        public bool? CanUpdate
        {
            get => (bool?)_canUpdate;
            set => SetValue(ref _canUpdate, value);
        }

        public string DisplayName { get; set; }

        public string Name { get; set; }

        public System.Guid OwnerObjectId { get; set; }

        public int TrusteeType { get; set; }

        #endregion

    }
}
