/*
 * Holds per-object access rights as nullable flags for create, delete, execute, read and update,
 * tied to an owner and a referenced object by Guid. CheckAccess tests a combination of AccessMode
 * flags against these rights, treating a null right the same as false.
 */
using System;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;

namespace braraVio.Data.Shared
{
    public class SharedAccessVector : BaseWithModificationInfo, IAccessVector
    {
        /// <summary>
        /// Null means the right is unset, and only true grants it in CheckAccess.
        /// </summary>
        private bool? _isCanCreate;
        private bool? _isCanDelete;
        private bool? _isCanExecute;
        private bool? _isCanRead;
        private bool? _isCanUpdate;
        private Guid _referenceObjectId;
        private Guid _ownerObjectId;

        #region IAccessVector Members

        public bool? IsCanCreate
        {
            get { return _isCanCreate; }
            set { SetPropertyValue(ref _isCanCreate, value); }
        }

        public bool? IsCanDelete
        {
            get { return _isCanDelete; }
            set { SetPropertyValue(ref _isCanDelete, value); }
        }

        public bool? IsCanExecute
        {
            get { return _isCanExecute; }
            set { SetPropertyValue(ref _isCanExecute, value); }
        }

        public bool? IsCanRead
        {
            get { return _isCanRead; }
            set { SetPropertyValue(ref _isCanRead, value); }
        }

        public bool? IsCanUpdate
        {
            get { return _isCanUpdate; }
            set { SetPropertyValue(ref _isCanUpdate, value); }
        }

        public Guid ReferenceObjectId
        {
            get { return _referenceObjectId; }
            set { SetPropertyValue(ref _referenceObjectId, value); }
        }

        public Guid OwnerObjectId
        {
            get { return _ownerObjectId; }
            set { SetPropertyValue(ref _ownerObjectId, value); }
        }

        /// <summary>
        /// True when every right named in <paramref name="access"/> is set to true here.
        /// </summary>
        public bool CheckAccess(AccessMode access)
        {
            // Each clause passes when its flag is not requested or when the right is true.
            // Read|Update with IsCanRead true and IsCanUpdate null gives false, while Read alone
            // gives true, and a value naming none of the five flags gives true.
            return ((access & AccessMode.Create) != AccessMode.Create || IsCanCreate == true) &&
                   ((access & AccessMode.Delete) != AccessMode.Delete || IsCanDelete == true) &&
                   ((access & AccessMode.Execute) != AccessMode.Execute || IsCanExecute == true) &&
                   ((access & AccessMode.Read) != AccessMode.Read || IsCanRead == true) &&
                   ((access & AccessMode.Update) != AccessMode.Update || IsCanUpdate == true);
        }

        #endregion

        #region Ctors

        public SharedAccessVector()
        {
        }

        public SharedAccessVector(Guid ownerObjectId, Guid referenceObjectId)
        {
            // Assigning through the setters raises PropertyChanged for both ids.
            OwnerObjectId = ownerObjectId;
            ReferenceObjectId = referenceObjectId;
        }

        #endregion
    }
}
