/*
 * Changes the stored rights that one trustee holds on one element. Grant and deny load the
 * trustee's vector for the element, or start a new one when none exists, set the requested flags
 * through SetAccess and write the vector back through its own SaveAsync. Clearing fetches every
 * matching vector and drops each in turn. Each right is a nullable flag, so a vector tells an
 * explicit grant or denial apart from a right it leaves unset, and the synchronous methods block
 * on their async forms.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.EntityFrameworkCore;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Shared;
using braraVio.Data.SqlProvider.Extensions;

namespace braraVio.Data.SqlProvider
{
    /// <summary>
    /// Grants, denies and clears the rights of a trustee on an element through its access vector
    /// (org.AccessVectors), as the metadata facade (083) calls them.
    /// </summary>
    public abstract partial class SharedDataContext
    {
        public virtual void GrantAccess(Guid trustee, Guid referenceObjectId, AccessMode accessMode)
            => GrantAccessAsync(trustee, referenceObjectId, accessMode).GetAwaiter().GetResult();

        public virtual async Task GrantAccessAsync(Guid trustee, Guid referenceObjectId, AccessMode accessMode)
        {
            // The vector is read untracked, so the change reaches the database through
            // vector.SaveAsync rather than through the context's change tracking.
            SharedAccessVector vector = await FindAccessVectorAsync(trustee, referenceObjectId);
            SetAccess(vector, accessMode, true);
            await vector.SaveAsync(this);
        }

        public virtual void DenyAccess(Guid trustee, Guid referenceObjectId, AccessMode accessMode, bool setDefault = true)
            => DenyAccessAsync(trustee, referenceObjectId, accessMode, setDefault).GetAwaiter().GetResult();

        /// <summary>
        /// Denies the given rights; with setDefault the rights the vector leaves unset are granted.
        /// </summary>
        public virtual async Task DenyAccessAsync(Guid trustee, Guid referenceObjectId, AccessMode accessMode, bool setDefault = true)
        {
            SharedAccessVector vector = await FindAccessVectorAsync(trustee, referenceObjectId);
            SetAccess(vector, accessMode, false);
            if (setDefault)
                SetAccess(vector, AccessMode.AllExecute & ~accessMode, true, onlyUnset: true);
            await vector.SaveAsync(this);
        }

        public virtual void ClearAccess(Guid? trustee, Guid? referenceObjectId, bool setDefault = true)
            => ClearAccessAsync(trustee, referenceObjectId, setDefault).GetAwaiter().GetResult();

        /// <summary>
        /// Drops the access vectors of a trustee, of an element, or of both (null matches any).
        /// </summary>
        public virtual async Task ClearAccessAsync(Guid? trustee, Guid? referenceObjectId, bool setDefault = true)
        {
            // When both arguments are null the filter matches every vector, so every access vector
            // is dropped; one null argument widens the match to all trustees or to all elements.
            var vectors = await AccessVectors.AsNoTracking()
                .Where(v => (trustee == null || v.OwnerObjectId == trustee) && (referenceObjectId == null || v.ReferenceObjectId == referenceObjectId))
                .ToListAsync();
            foreach (SharedAccessVector vector in vectors)
                await vector.DropAsync(this);
        }

        /// <summary>
        /// Yields a new, unsaved vector for the pair when the table holds none, so granting or
        /// denying on a fresh pair creates the row on save.
        /// </summary>
        private async Task<SharedAccessVector> FindAccessVectorAsync(Guid trustee, Guid referenceObjectId)
            => await AccessVectors.AsNoTracking().FirstOrDefaultAsync(v => v.OwnerObjectId == trustee && v.ReferenceObjectId == referenceObjectId)
               ?? new SharedAccessVector(trustee, referenceObjectId);

        /// <summary>
        /// A flag changes only when its bit is set in accessMode. With onlyUnset, a flag that
        /// already holds true or false is kept, so a default never overrides an explicit choice.
        /// </summary>
        private static void SetAccess(SharedAccessVector vector, AccessMode accessMode, bool value, bool onlyUnset = false)
        {
            if ((accessMode & AccessMode.Create) != 0 && !(onlyUnset && vector.IsCanCreate.HasValue)) vector.IsCanCreate = value;
            if ((accessMode & AccessMode.Delete) != 0 && !(onlyUnset && vector.IsCanDelete.HasValue)) vector.IsCanDelete = value;
            if ((accessMode & AccessMode.Execute) != 0 && !(onlyUnset && vector.IsCanExecute.HasValue)) vector.IsCanExecute = value;
            if ((accessMode & AccessMode.Read) != 0 && !(onlyUnset && vector.IsCanRead.HasValue)) vector.IsCanRead = value;
            if ((accessMode & AccessMode.Update) != 0 && !(onlyUnset && vector.IsCanUpdate.HasValue)) vector.IsCanUpdate = value;
        }
    }
}
