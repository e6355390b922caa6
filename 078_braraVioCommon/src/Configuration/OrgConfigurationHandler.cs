/*
 * A section handler that keeps the whole raw XML of its section as an XElement beside the typed
 * OrgConfigSection mapping. DeserializeElement loads the XML first and then replays it into the
 * base parser from a fresh reader. Typed parse errors are caught, so XmlConfiguration stays set
 * even when the typed mapping fails. GetConfigurationAsXmlAsync fetches the section registered
 * under the braraVio name and returns that XML, or null.
 */
using System;
using System.Configuration;
using System.Threading.Tasks;
using System.Xml;
using System.Xml.Linq;

using log4net;

using braraVio.Common.Diagnostics;

namespace braraVio.Common.Configuration
{
    public class OrgConfigurationHandler : ConfigurationSection
    {
        #region Static fields and constants

        public const string OrgConfigSectionTag = "braraVio";
        public const string OrgPluginsCollectionTag = "plugInConfigurations";

        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(OrgConfigurationHandler));

        #endregion

        #region Properties

        // Propertymap for Loaders Configuration-Section.
        [ConfigurationProperty(OrgConfigSectionTag)]
        public OrgConfigSection ConfigSection { get => (OrgConfigSection)this[OrgConfigSectionTag]; set => this[OrgConfigSectionTag] = value; }


        public XElement XmlConfiguration { get; protected set; }

        #endregion

        #region Methods

        protected override void DeserializeSection(XmlReader reader)
        {
            // DeserializeElement below keeps the section's XML.
            try
            {
                base.DeserializeSection(reader);
            }
            catch (ConfigurationErrorsException)
            {
            }
        }

        protected override void DeserializeElement(XmlReader reader, bool serializeCollectionKey)
        {
            // XDocument.Load consumes the incoming reader, so the base parser must be fed from a
            // new reader over the loaded root.
            XmlConfiguration = XDocument.Load(reader).Root;

            try
            {
                var elementReader = XmlConfiguration.CreateReader();
                // MoveToContent places the new reader on the root element, where base
                // deserialization expects to start.
                elementReader.MoveToContent();
                base.DeserializeElement(elementReader, serializeCollectionKey);
            }
            catch(ConfigurationErrorsException)
            {

            }
        }


        public static async Task<XElement> GetConfigurationAsXmlAsync()
        {

            try
            {
                // The lookup runs on the thread pool. A missing section, or one handled by another
                // type, yields null through the as cast and the null-conditional access.
                return await Task.Run(() => (ConfigurationManager.GetSection(OrgConfigSectionTag) as OrgConfigurationHandler)?.XmlConfiguration);
            }
            catch (Exception e)
            {

                _logger.Error(e);
                return null;
            }
        }

        #endregion
    }
}
