using System;
using System.Net;
using System.Threading.Tasks;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Licensing.Contracts;
using braraVio.Security.Contracts;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// Disposable; it owns the contexts it creates, so dispose it once they are no longer used.
    /// </summary>
    public interface IMetadataFacade : IDisposable
    {
        /// <summary>
        /// Gets the LAST filepath used by the Initialize method; otherwise NULL.
        /// </summary>
        /// <value>
        /// The current filepath.
        /// </value>
        string CurrentFilepath
        {
            // Null until initialized from a file path; SaveConfiguration() with no arguments
            // writes here.
            get;
        }

        /// <summary>
        /// Settable separately from the encrypt argument of SaveConfiguration.
        /// </summary>
        bool FileIsEncrypted
        {
            get;
            set;
        }

        /// <summary>
        /// Gets a value indicating whether the context has been initialized.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance is initialized; otherwise, <c>false</c>.
        /// </value>
        bool IsInitialized
        {
            get;
        }

        /// <summary>
        /// Gets a value indicating whether this instance is logged in to the facade; otherwise false.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance is logged in to the facade; otherwise, <c>false</c>.
        /// </value>
        bool IsLoggedIn
        {
            get;
        }

        /// <summary>
        /// Gets an instance of the license manager context using this facade as the factory for context references.
        /// </summary>
        /// <value>
        /// The license manager context.
        /// </value>
        ILicensingContext LicensingContext
        {
            // The facade acts as the factory for these contexts; the Create methods return new
            // contexts for a given connection string.
            get;
        }

        /// <summary>
        /// Gets a metadata definition context using this facade as the factory base for other contexts.
        /// </summary>
        /// <value>
        /// The metadata instance.
        /// </value>
        IMetadataContext MetadataContext
        {
            get;
        }

        /// <summary>
        /// Gets an instance of the security context quering using this facade as the factory for context references.
        /// </summary>
        /// <value>
        /// The security context.
        /// </value>
        ISecurityContext SecurityContext
        {
            get;
        }

        /// <summary>
        /// Gets the tenant by object ID or null if the tenant id is not valid. This method is thread safe to update the object list if a new tenant is created
        /// using any of the metadata contexts.
        /// </summary>
        /// <param name="tenantObjectId">The tenant object id.</param>
        ITenant GetTenant(Guid tenantObjectId);

        /// <summary>
        /// Gets the tenant based on name and null if no tenant was found with the given name. This method is thread safe to update the object list if a new tenant is created using
        /// any of the metadata contexts.
        /// </summary>
        /// <param name="tenantName">Name of the tenant property.</param>
        ITenant GetTenantByName(string tenantName);

        /// <summary>
        /// Creates a new licensing manager context.
        /// </summary>
        /// <param name="connectionString">The connection string.</param>
        /// <returns></returns>
        ILicensingContext CreateLicensingContext(string connectionString);

        /// <summary>
        /// Creates a new metadata context.
        /// </summary>
        /// <param name="connectionString">The connection string.</param>
        /// <returns></returns>
        IMetadataContext CreateMetadataContext(string connectionString);

        /// <summary>
        /// Creates a new Security context.
        /// </summary>
        /// <param name="connectionString">The connection string.</param>
        /// <param name="authenticationConnectionString">The database connection for authentication.</param>
        /// <returns></returns>
        ISecurityContext CreateSecurityContext(string connectionString, string authenticationConnectionString = default);

        /// <summary>
        /// <para>Initializes this object from a JSON configuration string on the initalizeAction parameter.</para>
        /// <para>See the method <see cref="SaveConfiguration()"/> for how to persist the updated configuration.</para>
        /// </summary>
        /// <param name="configuration">JSON serialized version of the context (encrypted or otherwise).</param>
        /// <param name="registerWithComponentFactory">A value indicating whether to register with component factory.</param>
        void Initialize(string configuration, bool registerWithComponentFactory = true);

        /// <summary>
        /// <para>
        /// Initializes the context from an App.config style format provided the connectionString parameter. On successful return, the instance
        /// will be registered with the component factory as the default application handling for the configuration database metadata.
        /// </para>
        /// </summary>
        /// <param name="connectionString">
        /// <para>The connection string to use to load configuration information or null, if reading the default configuration.</para>
        /// </param>
        /// <param name="registerWithComponentFactory">if set to <c>true</c> the method registers this instance with the component factory for COM+ and .NET calls.</param>
        void InitializeFromAppConfig(string connectionString = null, bool registerWithComponentFactory = true);

        /// <summary>
        /// <para>Initializes the context on the provided filepath location and registers with the component factory when the registerWithComponentFactory is true (the default).</para>
        /// </summary>
        /// <param name="filepath">The filepath; either an fully qualified JSON file containing the configuration or a connection string pointing to a database.
        /// </param>
        /// <param name="registerWithComponentFactory">if set to <c>true</c> the method registers this instance with the component factory for COM+ and .NET calls.</param>
        void InitializeFromFile(string filepath, bool registerWithComponentFactory = true);

        /// <summary>
        /// <para>Login with a network credential. There is no need to call initialize or to login separately. If the metadata context determines it is not been initialized.</para>
        /// </summary>
        /// <param name="credential">The credential.</param>
        /// <param name="loginOptions">The optional login options.</param>
        /// <exception cref="WebException">Failed to connect to the selected host. The remote server is not responding</exception>
        /// <exception cref="UnauthorizedAccessException">Access denied because the username and password are incorrect.</exception>
        /// <exception cref="InvalidCredentialException">Invalid username or password</exception>
        /// <exception cref="Exception">Any other exception from server encoding or registry issue.</exception>
        /// <exception cref="!:OrgDataException">Check the inner exception.</exception>
        /// <exception cref="!:OrgDataException">
        ///  Either write or read access required to the binary object referenced.
        /// </exception>
        /// <exception cref="PermissionDeniedException">
        ///  One of the permission lists assigned to the binary object does not permit write access.
        /// </exception>
        /// <exception cref="!:OrgDataException">
        /// The Binary Object to be deleted has other reference(s) and is checked for a foreign key relationship; deletion is disallowed until all
        /// foreign key references are removed.
        /// </exception>
        void Login(NetworkCredential credential, ILoginOptions loginOptions = null);

        /// <summary>
        /// Logoff this instance from the work session current code after having called log in.
        /// </summary>
        void Logoff();

        /// <summary>
        /// <para>This method is used to save this instances' configuration to the current filepath stored in CurrentFilepath. This method is the inverse of the Initialize method if you called intialize using a filepath location.</para>
        /// </summary>
        /// <exception cref="System.IO.IOException"> If the filepath is not specified.  Specify the filepath when the configuration is loaded or saved.   </exception>
        /// <exception cref="!:OrgDataException">Check the inner exception.</exception>
        /// <exception cref="!:OrgDataException">
        ///  Either write or read access required to the binary object referenced.
        /// </exception>
        /// <exception cref="PermissionDeniedException">
        ///  One of the permission lists assigned to the binary object does not permit write access.
        /// </exception>
        /// <exception cref="!:OrgDataException">
        /// The Binary Object to be deleted has other reference(s) and is checked for a foreign key relationship; deletion is disallowed until all
        /// foreign key references are removed.
        /// </exception>
        void SaveConfiguration();

        /// <summary>
        /// <para>This method is used to save this instances' configuration to the filepath location specified and sets the CurrentFilepath,
        /// this instance is registered with the component factory. This method is the inverse of the Initialize method if you called intialize using a filepath location.</para>
        /// </summary>
        /// <param name="filepath">The filepath.</param>
        /// <param name="encrypt">if set to <c>true</c> the file is written encrypted.</param>
        /// <exception cref="!:OrgDataException">Check the inner exception.</exception>
        /// <exception cref="!:OrgDataException">
        ///  Either write or read access required to the binary object referenced.
        /// </exception>
        /// <exception cref="PermissionDeniedException">
        ///  One of the permission lists assigned to the binary object does not permit write access.
        /// </exception>
        /// <exception cref="!:OrgDataException">
        /// The Binary Object to be deleted has other reference(s) and is checked for a foreign key relationship; deletion is disallowed until all
        /// foreign key references are removed.
        /// </exception>
        void SaveConfiguration(string filepath, bool encrypt = true);

        /// <summary>
        /// Gets the ordinal position position of an existing field or position 1 if the field is a table type at position 0.
        /// </summary>
        /// <param name="tableObjectId">The object id for the parent table.</param>
        /// <param name="fieldName">Name of the field.</param>
        /// <returns>Returns the ordinal position position of an existing field or position 1 if the field is a table type at position 0, or -1 if the field is not found or the parent table does not exist.</returns>
        Task<int> GetFieldPositionAsync(Guid tableObjectId, string fieldName);
    }
}
