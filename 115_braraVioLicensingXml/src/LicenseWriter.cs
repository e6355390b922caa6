/*
 * Turns a license descriptor into a Descriptor XML element. CreateDescriptorElement builds the
 * element from the descriptor's properties without needing a writer. WriteDescriptor builds the
 * same element and saves it through the XmlWriter given to the constructor.
 */
using System.Xml;
using System.Xml.Linq;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts.Entity;
using braraVio.Licensing.Contracts;
using braraVio.Licensing.Contracts.ComponentModel;

namespace braraVio.Licensing.Xml {
    public class LicenseWriter {
        /// <summary>
        /// These names set the element and attribute names in the produced XML, so changing one
        /// changes the output format.
        /// </summary>
        public const string CommentTag = "Comment";
        public const string DescriptorTag = "Descriptor";
        public const string HasExpirationDateTag = "HasExpirationDate";
        public const string HasMaxUsersTag = "HasMaxUsers";
        public const string HasMaxConcurrentUsersTag = "HasMaxConcurrentUsers";
        public const string LicenseNameTag = "Name";
        public const string LicenseKeyTag = "key";
        public const string LicenseTypeTag = "licenseType";
        public const string RetiryDateTag = "Retires";
        public const string ShortNameTag = "shortName";
        public const string VersionTag = "version";

        private readonly XmlWriter _writer;

        public static XElement CreateDescriptorElement(ILicenseDescriptor descriptor) {
            var element = new XElement(XName.Get(DescriptorTag),
                                       new XAttribute(LicenseKeyTag, descriptor.ObjectId.ToStringWithoutBraces().ToUpperInvariant()),
                                       new XAttribute(ShortNameTag, descriptor.ShortName),
                                       new XAttribute(LicenseTypeTag, descriptor.LicenseType),
                                       new XElement(LicenseNameTag, descriptor.Name));
            // Version and Comment are left out when null or empty, so neither case appears in the
            // XML.
            if(!string.IsNullOrEmpty(descriptor.Version)) {
                element.Add(new XAttribute(VersionTag, descriptor.Version));
            }
            if(!string.IsNullOrEmpty(descriptor.Comment)) {
                element.Add(new XElement(CommentTag, descriptor.Comment));
            }
            // Perpetual licenses get no limit flags; every other type writes all three, even when
            // false.
            if(descriptor.LicenseType != LicenseType.Perpetual) {
                element.Add(new XElement(HasExpirationDateTag, descriptor.HasExpirationDate));
                element.Add(new XElement(HasMaxUsersTag, descriptor.HasMaxUsers));
                element.Add(new XElement(HasMaxConcurrentUsersTag, descriptor.HasMaxUsersConcurrent));
            }
            // Retires is written only when the nullable date has a value.
            if(descriptor.RetiryDate.HasValue) {
                element.Add(new XElement(RetiryDateTag, descriptor.RetiryDate));
            }
            return element;
        }

        public void WriteDescriptor(ILicenseDescriptor descriptor) {
            var element = CreateDescriptorElement(descriptor);
            // Saves the element to the shared writer, which this method neither flushes nor
            // closes.
            element.Save(_writer);
        }

        public LicenseWriter(XmlWriter writer) {
            _writer = Guard.ArgumentNotNull(writer, nameof(writer));
        }
    }
}
