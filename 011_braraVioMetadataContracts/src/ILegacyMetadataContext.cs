using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Metadata.Contracts.ComponentModel;
using braraVio.Security.Contracts;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// Extends the metadata context interface with obsolete methods from the IMetadataContext type.
    /// </summary>
    /// <seealso cref="IMetadataContext" />
    public interface ILegacyMetadataContext : IMetadataContext
    {
        #region Factory methods

        /// <summary>
        /// Create an instance of a data context using the type parameter and set the security instance of that context to
        /// the current user's context and set the default mode to evaluate an not block on access errors.
        /// </summary>
        /// <typeparam name="TContext">The type of the t context.</typeparam>
        /// <returns></returns>
        TContext CreateDataContext<TContext>();

        /// <summary>
        /// Creates a safe data context from the current metadata context with elevated permissions that is guaranteed enough access to satisfy
        /// the factory policy for entities in the table it manages. The method relies on a permissions entity located in the TENANT.
        /// </summary>
        /// <typeparam name="TContext">The type of the t context.</typeparam>
        /// <param name="entity">The entity.</param>
        /// <returns></returns>
        TContext CreateSafeDataContext<TContext>(IDataEntityBase entity);

        /// <summary>
        /// Gets the master tenant of this configuration.
        /// </summary>
        /// <value>
        /// The master tenant.
        /// </value>
        ITenant MasterTenant
        {
            // The tenant holding metadata; its key is MetadataTags.MasterTenantTag.
            get;
        }

        /// <summary>
        /// Only metadata persists on this context and the associated properties.
        /// </summary>
        /// <value>
        /// The metadata.
        /// </value>
        IDataProperties Properties
        {
            // Same name as members in the base interfaces; callers through ILegacyMetadataContext
            // get this one.
            get;
        }

        /// <summary>
        /// Gets an instance of the security context implementation created at initialization of the metadata facade.
        /// </summary>
        /// <value>
        /// The security instance.
        /// </value>
        ISecurityContext SecurityInstance
        {
            // Returns the full ISecurityContext, where ISharedMetadataContext exposes only
            // ISharedSecurityContext under the same name.
            get;
        }

        #endregion
    }
}
