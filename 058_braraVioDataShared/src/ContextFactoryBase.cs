/*
 * Static helpers that read a configuration file and resolve a connection string from it.
 * GetConfigurationFromFile turns a plain or encrypted XML file into an XDocument.
 * GetConnectionStringFromConfiguration reads the connection string at a given XPath and either
 * uses it directly or looks it up by name in the document's connection string list.
 */
namespace braraVio.Data.Shared {
    using System;
    using System.Configuration;
    using System.IO;
    using System.Linq;
    using System.Text.RegularExpressions;
    using System.Xml.Linq;
    using System.Xml.XPath;

    using braraVio.Common.Crypto;

    using braraVio.Data.Messages;

    #region Type: ContextFactoryBase

    public class ContextFactoryBase {
        #region Properties

        #region Members

        /// <summary>
        /// ADO.NET provider invariant name for SQL Server.
        /// </summary>
        public const String ProviderFallback = "System.Data.SqlClient";

        #endregion
        #endregion

        #region Methods

        #region Public Members

        /// <summary>
        /// Gets the configuration from file.
        /// </summary>
        /// <param name="odbxFilepath">The odbx filepath.</param>
        /// <returns>XDocument.</returns>
        /// <exception cref="System.IO.FileNotFoundException"></exception>
        public static XDocument GetConfigurationFromFile(String odbxFilepath) {
            if (!File.Exists(odbxFilepath)) { throw new FileNotFoundException(Resources.Error_FileNotFound + ": " + odbxFilepath); }
            String configString;
            using (var configReader = new StreamReader(new FileStream(odbxFilepath, FileMode.Open, FileAccess.Read, FileShare.Read))) { configString = configReader.ReadToEnd(); }
            // Text that does not begin with an XML declaration is taken as encrypted and passed
            // through Enigma.Decrypt. The check is exact and case-sensitive, so leading whitespace
            // also sends plain XML down this path.
            if (!configString.StartsWith("<?xml")) { configString = Enigma.Decrypt(configString, (string)null); }
            // If the text still lacks the declaration after decryption, the file counts as
            // invalid.
            if (!configString.StartsWith("<?xml")) { throw new ConfigurationErrorsException(Resources.Fatal_InvalidConfiguration); }
            return XDocument.Parse(configString);
        }

        /// <summary>
        /// Gets the connectionstring from configuration.
        /// </summary>
        /// <param name="configuration">The configuration.</param>
        /// <param name="key">The key.</param>
        /// <returns>System.String.</returns>
        /// <exception cref="System.Configuration.ConfigurationErrorsException"></exception>
        public static String GetConnectionStringFromConfiguration(XElement configuration, string key) {
            // key is an XPath evaluated against the given element. A missing element or a missing
            // connectionString attribute both throw the same exception.
            var connectionsection = configuration.XPathSelectElement(key);
            if (connectionsection == null) { throw new ConfigurationErrorsException(Resources.Fatal_FailedInitializingSecurity); }
            var connectionString = connectionsection.Attribute("connectionString")?.Value;
            if (connectionString == null) { throw new ConfigurationErrorsException(Resources.Fatal_FailedInitializingSecurity); }
            // The value counts as a literal connection string when it contains "Data Source" with
            // exactly that casing; anything else is taken as the name of an entry. For example,
            // connectionString="Main" resolves to the connectionString of <add name="Main" .../>
            // under /braraVio/data/connectionStrings.
            var regex = new Regex(".*Data Source.*");
            if (!regex.IsMatch(connectionString)) {
                var connectionName = connectionString;
                // The absolute path is searched from the root of the element's document, and the
                // first entry with the matching name wins.
                var connection = configuration.XPathSelectElements("/braraVio/data/connectionStrings/add").FirstOrDefault(p => (String)p.Attribute("name") == connectionName);
                if (connection == null) { throw new ConfigurationErrorsException(Resources.Fatal_ConfigConnectionStringMissing); }
                connectionString = connection.Attribute("connectionString")?.Value;
                // The resolved value must be non-empty, but it is not checked again for Data
                // Source.
                if (String.IsNullOrEmpty(connectionString)) { throw new ConfigurationErrorsException(Resources.Fatal_ConfigConnectionStringMissing); }
            }
            return connectionString;
        }
        #endregion
        #endregion
    }

    #endregion
}
