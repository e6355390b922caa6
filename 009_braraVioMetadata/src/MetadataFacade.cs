using System;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading.Tasks;
using System.Xml.Linq;
using Autofac;
using braraVio.Common.ComponentModel;
using braraVio.Common.Crypto;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;
using braraVio.Data.Shared;
using braraVio.Data.Shared.IO;
using braraVio.Licensing.Contracts;
using braraVio.Metadata.Contracts;
using braraVio.Security.Contracts;

namespace braraVio.Metadata
{
    /// <summary>
    /// The entry point of the metadata clients: reads the connection configuration of a CRM database
    /// (an .odbx file, its text or a connection string of the app.config) and creates its metadata,
    /// security and licensing contexts from the container.
    /// </summary>
    public sealed class MetadataFacade : IMetadataFacade
    {
        /// <summary>
        /// The app.config connection string taken when none is handed to <see cref="InitializeFromAppConfig"/>.
        /// </summary>
        public const string DefaultConnectionStringName = "braraVioCRMContext";

        private readonly object _syncObject = new object();
        private XDocument _configuration;
        private ILicensingContext _licensingContext;
        private IMetadataContext _metadataContext;
        private ISecurityContext _securityContext;

        public string CurrentFilepath { get; private set; }

        public bool FileIsEncrypted { get; set; }

        public bool IsInitialized => _configuration != null;

        public bool IsLoggedIn => _securityContext?.CurrentUser != null;

        public ILicensingContext LicensingContext =>
            _licensingContext ?? (_licensingContext = CreateLicensingContext(ConnectionStringOf(OdbxFile.LicensingContextFullTag)));

        public IMetadataContext MetadataContext =>
            _metadataContext ?? (_metadataContext = CreateMetadataContext(ConnectionStringOf(OdbxFile.MetadataContextFullTag)));

        public ISecurityContext SecurityContext =>
            _securityContext ?? (_securityContext = CreateSecurityContext(
                ConnectionStringOf(OdbxFile.SecurityContextFullTag),
                _configuration.Root?.Element(OdbxFile.DataTag)?.Element(OdbxFile.SecurityContextTag)?.Attribute(OdbxFile.AuthConnectionStringTag)?.Value));

        /// <summary>
        /// The contexts come from the global scope: the component factory may hand them out after this facade is gone.
        /// </summary>
        private static ILifetimeScope Scope => ComponentFactory.CurrentScope;

        public ILicensingContext CreateLicensingContext(string connectionString) =>
            Scope.Resolve<ILicensingContext>(new TypedParameter(typeof(string), connectionString));

        public IMetadataContext CreateMetadataContext(string connectionString) =>
            Scope.Resolve<IMetadataContext>(new TypedParameter(typeof(string), connectionString));

        public ISecurityContext CreateSecurityContext(string connectionString, string authenticationConnectionString = default) =>
            string.IsNullOrEmpty(authenticationConnectionString)
                ? Scope.Resolve<ISecurityContext>(new TypedParameter(typeof(string), connectionString))
                : Scope.Resolve<ISecurityContext>(new NamedParameter("connectionString", connectionString),
                    new NamedParameter("authenticationConnectionString", authenticationConnectionString));

        /// <summary>
        /// Initializes this facade from the text of a configuration (the XML of an .odbx file, encrypted or plain).
        /// </summary>
        public void Initialize(string configuration, bool registerWithComponentFactory = true)
        {
            if (string.IsNullOrWhiteSpace(configuration))
                throw new ConfigurationErrorsException(Resources.Error_ConfigurationMissing);
            var text = configuration.TrimStart();
            // Text that is not XML is an encrypted configuration, read as ContextFactoryBase reads such files.
            FileIsEncrypted = !text.StartsWith("<");
            if (FileIsEncrypted)
                text = Enigma.Decrypt(text, (string)null);
            if (!text.StartsWith("<"))
                throw new ConfigurationErrorsException(Resources.Fatal_InvalidConfiguration);

            ResetContexts();
            _configuration = XDocument.Parse(text);
            if (registerWithComponentFactory)
                RegisterWithComponentFactory();
        }

        /// <summary>
        /// Initializes this facade with one connection string for all its contexts: the one handed in, else the
        /// app.config's <see cref="DefaultConnectionStringName"/>.
        /// </summary>
        public void InitializeFromAppConfig(string connectionString = null, bool registerWithComponentFactory = true)
        {
            connectionString = connectionString ?? ConfigurationManager.ConnectionStrings[DefaultConnectionStringName]?.ConnectionString;
            if (string.IsNullOrEmpty(connectionString))
                throw new ConfigurationErrorsException(Resources.Fatal_ConfigConnectionStringMissing);

            XElement Context(string tag) => new XElement(tag,
                new XAttribute(OdbxFile.MetadataProviderTag, "System.Data.SqlClient"),
                new XAttribute(OdbxFile.MetadataConnectionStringTag, connectionString));
            Initialize(new XDocument(new XElement(OdbxFile.BraravioTag,
                new XElement(OdbxFile.DataTag,
                    Context(OdbxFile.SecurityContextTag),
                    Context(OdbxFile.MetadataContextTag),
                    Context(OdbxFile.LicensingContextTag)))).ToString(), registerWithComponentFactory);
        }

        /// <summary>
        /// Initializes this facade from an .odbx file and keeps its path for <see cref="SaveConfiguration()"/>.
        /// </summary>
        public void InitializeFromFile(string filepath, bool registerWithComponentFactory = true)
        {
            if (!File.Exists(filepath))
                throw new FileNotFoundException(Resources.Error_FileNotFound + ": " + filepath, filepath);
            Initialize(File.ReadAllText(filepath), registerWithComponentFactory);
            CurrentFilepath = filepath;
        }

        public void Login(NetworkCredential credential, ILoginOptions loginOptions = null)
        {
            // The metadata context logs in through the security context that the component factory holds.
            AssignOnce(SecurityContext);
            MetadataContext.Login(credential, loginOptions);
        }

        public void Logoff() => _metadataContext?.Logoff();

        public void SaveConfiguration()
        {
            if (string.IsNullOrEmpty(CurrentFilepath))
                throw new IOException(Resources.Error_FileNotFound);
            SaveConfiguration(CurrentFilepath, FileIsEncrypted);
        }

        public void SaveConfiguration(string filepath, bool encrypt = true)
        {
            if (!IsInitialized)
                throw new ConfigurationErrorsException(Resources.Error_ConfigurationMissing);
            var text = new XDeclaration("1.0", "utf-8", null) + Environment.NewLine + _configuration.Root;
            File.WriteAllText(filepath, encrypt ? Enigma.Encrypt(text) : text, Encoding.UTF8);
            CurrentFilepath = filepath;
            FileIsEncrypted = encrypt;
            RegisterWithComponentFactory();
        }

        /// <summary>
        /// Gets the tenant with the given id, or null. Locked, so contexts on other threads may add tenants meanwhile.
        /// </summary>
        public ITenant GetTenant(Guid tenantObjectId)
        {
            lock (_syncObject)
            {
                var tenants = ((MetadataContext)MetadataContext).Tenants;
                return tenants.Contains(tenantObjectId) ? tenants[tenantObjectId] : null;
            }
        }

        public ITenant GetTenantByName(string tenantName)
        {
            lock (_syncObject)
            {
                var tenants = ((MetadataContext)MetadataContext).Tenants;
                return tenants.Contains(tenantName) ? tenants[tenantName] : null;
            }
        }

        /// <summary>
        /// Gets the position of the named field of a table, or -1 when the table has no such field.
        /// </summary>
        public async Task<int> GetFieldPositionAsync(Guid tableObjectId, string fieldName)
        {
            var fields = await MetadataContext.GetFieldDescriptorsForTableAsync(tableObjectId);
            return fields?.FirstOrDefault(p => p.Name == fieldName)?.Position ?? -1;
        }

        public void Dispose() => ResetContexts();

        private string ConnectionStringOf(string contextPath)
        {
            if (!IsInitialized)
                throw new ConfigurationErrorsException(Resources.Error_ConfigurationMissing);
            return ContextFactoryBase.GetConnectionStringFromConfiguration(_configuration.Root, contextPath);
        }

        /// <summary>
        /// Makes this facade and its metadata context the ones that the component factory hands out.
        /// </summary>
        private void RegisterWithComponentFactory()
        {
            AssignOnce<IMetadataFacade>(this);
            var metadataContext = MetadataContext;
            AssignOnce(metadataContext);
            if (metadataContext is ILegacyMetadataContext legacyContext)
                AssignOnce(legacyContext);
        }

        /// <summary>
        /// The component factory disposes the instance it replaces, so an instance already held is not assigned again.
        /// </summary>
        private static void AssignOnce<T>(T service) where T : class
        {
            if (!ComponentFactory.HasService<T>() || !ReferenceEquals(ComponentFactory.GetService<T>(), service))
                ComponentFactory.AssignService(service);
        }

        private void ResetContexts()
        {
            // Contexts handed to the component factory belong to it from then on.
            if (!ComponentFactory.HasService<IMetadataContext>() || !ReferenceEquals(ComponentFactory.GetService<IMetadataContext>(), _metadataContext))
                _metadataContext?.Dispose();
            if (!ComponentFactory.HasService<ISecurityContext>() || !ReferenceEquals(ComponentFactory.GetService<ISecurityContext>(), _securityContext))
                _securityContext?.Dispose();
            _licensingContext?.Dispose();
            _metadataContext = null;
            _securityContext = null;
            _licensingContext = null;
        }
    }
}
