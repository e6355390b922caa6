using System.Collections.Generic;
using braraVio.Data.Contracts;
using braraVio.Metadata.Contracts.ComponentModel;
using braraVio.Security.Contracts;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// A context for sharing metadata interface information without the ability to manage tenants or call factory methods.
    /// </summary>
    public interface ISharedMetadataContext : IContextBase
    {
        /// <summary>
        /// Gets or sets the cache expiration.
        /// </summary>
        /// <value>The cache expiration.</value>
        int CacheExpiration
        {
            // Stored under MetadataTags.CacheExpirationTag; the unit is not given here.
            get; set;
        }

        /// <summary>
        /// Gets or sets the concurrency retries.
        /// </summary>
        /// <value>The concurrency retries.</value>
        int ConcurrencyRetries
        {
            // Stored under MetadataTags.ConcurrentcyRetriesTag.
            get; set;
        }

        /// <summary>
        /// Gets the shared default policy restriction.
        /// </summary>
        /// <value>
        /// The default policy restriction.
        /// </value>
        PolicyRestrictionLevel DefaultPolicyRestriction
        {
            get;
        }

        /// <summary>
        /// Gets the fallback culture, or null initially. 
        /// </summary>
        /// <value>
        /// The fallback culture.
        /// </value>
        System.Globalization.CultureInfo FallbackCulture
        {
            // Null until set, so callers must fall back themselves.
            get;
        }

        /// <summary>
        /// Gets an instance of the security context implementation created at initialization of the metadata facade.
        /// </summary>
        /// <value>
        /// The security instance.
        /// </value>
        ISharedSecurityContext SecurityInstance
        {
            get;
        }

        /// <summary>
        /// Gets the shared metadata facade managing all tenant instances that created this instance.
        /// </summary>
        /// <value>
        /// The shared metadata facade.
        /// </value>
        ISharedMetadataFacade SharedMetadataFacade
        {
            get;
        }

        /// <summary>
        /// Read-only sequence of access vectors referring to this context.
        /// </summary>
        IEnumerable<IAccessVector> ReferencingAccessors
        {
            get;
        }
        
        /// <summary>
        /// Login with a network credential. There is no need to call initialize or to login separately. If the metadata context determines it is not been initialized.
        /// </summary>
        /// <param name="credential">The credential.</param>
        /// <param name="loginOptions">The login options.</param>
        /// <returns>The same instance of the context after a successful login (for efficiency).</returns>
        /// <exception cref="DuplicateLoginException">User is already logged in.</exception>
        /// <exception cref="InvalidSecurityContextException">If login previously failed the exception is dispalced with the previous exception recalled from log.</exception>
        /// <exception cref="System.Exception">Any other exception from caller or server.</exception>
        new ISharedMetadataContext Login(System.Net.NetworkCredential credential, ILoginOptions loginOptions = default);

        /// <summary>
        /// Logoff this instance without performing any updates. Clear any cache for this instance using the metadata TTL cache policy.
        /// </summary>
        void Logoff();
    }
}
