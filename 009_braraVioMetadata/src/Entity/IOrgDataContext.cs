using System;
using System.Collections.Generic;
using System.Data.Entity;
using System.Data.Entity.Validation;
using System.Threading.Tasks;
using braraVio.Metadata.Contracts;
using DataProperty = braraVio.Data.Common.Entity.DataProperty;

namespace braraVio.Metadata.Entity
{
    /// <summary>
    /// The metadata data context as the metadata context and the collections use it.
    /// </summary>
    public interface IOrgDataContext : IDisposable
    {
        DbSet<DataProperty> Properties { get; set; }

        Task<IEnumerable<IIndexDescriptor>> GetIndexDescriptorsForTableAsync(Guid tableObjectId, string name = null);

        IEnumerable<DbEntityValidationResult> GetValidationErrors();
    }
}
