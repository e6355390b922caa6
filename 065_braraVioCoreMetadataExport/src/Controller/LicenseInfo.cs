/*
 * Holds one license descriptor read from an XML element, which the exporter later fills with
 * per-entry values such as customer id and expiry. FromXElement fills this instance from the
 * element's attributes and its Name child and returns the same instance, logging the node and
 * rethrowing when a required value is missing or invalid.
 */
using System;
using System.Xml.Linq;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Licensing.Contracts.ComponentModel;

namespace braraVio.Core.MetadataExport.Controller
{
    // ReSharper disable once InconsistentNaming
    internal class LicenseInfo : ICloneable
    {
        public string Comment { get; set; }

        public string CustomerId { get; set; }

        public DateTime Expires { get; set; }

        public Guid LicenseKey { get; set; }

        public string LicenseName { get; set; }

        public LicenseType LicenseType { get; set; }

        public string ShortName { get; set; }

        public string Version { get; set; }

        /// <summary>
        /// Copies the descriptor fields plus Comment; CustomerId and Expires, which the exporter
        /// sets per entry, keep their defaults on the clone.
        /// </summary>
        public object Clone()
        {
            // ReSharper disable once UseObjectOrCollectionInitializer
            var clone = new LicenseInfo();
            clone.Comment = Comment;
            clone.LicenseKey = LicenseKey;
            clone.LicenseName = LicenseName;
            clone.LicenseType = LicenseType;
            clone.ShortName = ShortName;
            clone.Version = Version;
            return clone;
        }

        /// <summary>
        /// Requires a key attribute in GUID text, which Guid.Parse rejects with FormatException
        /// otherwise, a non-empty shortName attribute and a non-empty Name child; properties set
        /// before a failure stay on the instance.
        /// </summary>
        public LicenseInfo FromXElement(XElement node)
        {
            try
            {
                var licenseKey = GetXNodeAttributeValue(node, "key");
                if (licenseKey == null)
                {
                    throw new ArgumentNullException();
                }

                LicenseKey = Guid.Parse(licenseKey);

                ShortName = GetXNodeAttributeValue(node, "shortName");
                if (string.IsNullOrEmpty(ShortName))
                {
                    throw new ArgumentNullException();
                }

                LicenseName = GetXNodeElementValue(node, "Name");
                if (string.IsNullOrEmpty(LicenseName))
                {
                    throw new ArgumentNullException();
                }

                Version = GetXNodeAttributeValue(node, "version");

                // Defaults to Feature when licenseType is absent, empty or no enum name; for
                // example "SiteLicense" gives SiteLicense while "Unknown" stays Feature, and the
                // match is case-sensitive.
                LicenseType = LicenseType.Feature;
                var typeString = GetXNodeAttributeValue(node, "licenseType");
                if (!string.IsNullOrEmpty(typeString) && Enum.TryParse(typeString, out LicenseType type))
                {
                    LicenseType = type;
                }
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED parsing node " + node.Value);
                throw;
            }

            return this;
        }

        private static string GetXNodeAttributeValue(XElement node, string name)
        {
            // Looks the name up with no namespace and returns null when the attribute is absent,
            // which callers treat as missing.
            return node.Attribute(XName.Get(name))?.Value;
        }

        private static string GetXNodeElementValue(XElement node, string name)
        {
            return node.Element(XName.Get(name))?.Value;
        }

        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(LicenseInfo));
    }
}
