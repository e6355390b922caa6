/*
 * Exports license entries from an organization database into the licensing store. ExecuteAsync
 * first loads license descriptors into two dictionaries keyed by short name: one for licenses and
 * site licenses, one for features. The descriptors come from an XML file beside the executing
 * assembly, or from an embedded resource when that file is absent. It then reads the database's
 * license string and requires its product part to be a known license. Each database license gets a
 * descriptor chosen by its type flags, has customer id, expiry and version filled in, and goes to
 * SaveLicenseAsync. Each save builds a checksummed record, writes it through a lazily resolved
 * data facade and reports progress, while _currentPosition counts the saves and becomes the return
 * value.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Threading.Tasks;
using System.Xml;
using System.Xml.Linq;
using System.Xml.XPath;
using Autofac;
using Autofac.Core;
using log4net;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Core.Interop.Contracts.ComponentModel;
using braraVio.Core.MetadataExport.Diagnostics;
using braraVio.Core.MetadataExport.Properties;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Interop.DbServer;
using braraVio.Licensing.Contracts;
using braraVio.Licensing.Contracts.ComponentModel;
using braraVio.Licensing.Contracts.Diagnostics;
using braraVio.Licensing.Shared;
using braraVio.Licensing.Xml;
using braraVio.Metadata.Contracts;

namespace braraVio.Core.MetadataExport.Controller
{
    public class LicenseExporter : ExporterBase2
    {
        [Obsolete("Removed - use ExecuteAsync() instead")]
        public override int Execute()
        {
            throw new NotSupportedException("Removed - use ExecuteAsync() instead");
        }

        public async Task<int> ExecuteAsync()
        {
            var result = 0;
            try
            {
                // Reset so that the count, and with it the returned result, starts from zero on
                // each call.
                _currentPosition = 0;
                var licenses = OrgDatabase.Licenses;
                // total only announces the expected work; the final count can differ, since
                // skipped entries add nothing and a site license adds one save per resolved
                // feature code.
                var total = licenses.Count;

                OnNotifyEntityExecuting(typeof(ILicenses), null, total);

                // Descriptors must be loaded before any lookup below; a parse failure propagates
                // and is wrapped as ExporterException by the catch at the end.
                ParseDescriptors();

                // Get license from database
                var licenseString = OrgDatabase.License;
                // The string is read as dash-separated parts: part 0 is the product name, part 1
                // the version and part 5 the customer id, so fewer than six parts fails once a
                // license or site-license entry reads part 5.
                var licenseParts = licenseString.Split('-');

                var licenseProductName = licenseParts[0];
                var licenseVersion = licenseParts[1];

                // Check if it is a known license
                if (!_licenseInfo.ContainsKey(licenseProductName))
                {
                    OnUserMessage($"'{licenseProductName}' is not a known License",
                        UserMessageSeverity.Error);
                    throw new LicensingException();
                }

                // Assume this is the master license ..
                var masterLicense = _licenseInfo[licenseProductName];
                // Passed to every save as the master key; if the product descriptor's key is
                // Guid.Empty, the key of the first license-type entry below replaces it and then
                // stays for all later entries.
                var masterLicenseKey = masterLicense.LicenseKey;

                // Only entries that are License objects are exported; others in the collection are
                // ignored.
                var tlicenses = from l in licenses.OfType<License>() select l;
                foreach (var ksLicense in tlicenses)
                {
                    OnNotifyEntryExecuting(typeof(ILicense), ksLicense.Name, 0);

                    // Get appropriate license descriptor
                    var ksLicensesName = ksLicense.Name;
                    var ksLicenseType = ksLicense.Type; // OrgDbLicenseType
                    var ksLicenseValidUntil = ksLicense.ValidUntil;

                    // Expiry dates before the fixed cutoff, including DateTime.MinValue defaults,
                    // are treated as unlimited and stored as DateTime.MaxValue.
                    if (ksLicenseValidUntil < DateTime.Parse("1900-01-01"))
                    {
                        ksLicenseValidUntil = DateTime.MaxValue;
                    }

                    // Branches are tested in this order, so an undefined type or one carrying
                    // server, client or temp bits is handled as a plain license even if function
                    // or site bits are also set; a type matching no branch throws and aborts the
                    // whole export.
                    if (ksLicenseType == OrgDbLicenseType.orgDbLtNotDefined ||
                        (ksLicenseType & OrgDbLicenseType.orgDbLtServer) == OrgDbLicenseType.orgDbLtServer ||
                        (ksLicenseType & OrgDbLicenseType.orgDbLtClient) == OrgDbLicenseType.orgDbLtClient ||
                        (ksLicenseType & OrgDbLicenseType.orgDbLtTemp) == OrgDbLicenseType.orgDbLtTemp)
                    {
                        if (!_licenseInfo.ContainsKey(ksLicensesName))
                        {
                            _logger.Warn($"No license descriptor found for name: {ksLicensesName} - entity is skipped");
                            continue;
                        }

                        var licenseInfo = _licenseInfo[ksLicensesName];
                        if (masterLicenseKey == Guid.Empty)
                        {
                            masterLicenseKey = licenseInfo.LicenseKey;
                        }

                        // The descriptor in the dictionary is changed in place, so type, customer
                        // id, expiry and version set here stay on that shared object for any later
                        // entry with the same name.
                        licenseInfo.LicenseType = LicenseType.License;
                        licenseInfo.CustomerId = licenseParts[5];
                        licenseInfo.Expires = ksLicenseValidUntil;
                        licenseInfo.Version = licenseVersion;

                        // Save license
                        await SaveLicenseAsync(ksLicense, licenseInfo, masterLicenseKey);
                        _currentPosition++;
                    }
                    else if ((ksLicenseType & OrgDbLicenseType.orgDbLtFunction) ==
                             OrgDbLicenseType.orgDbLtFunction)
                    {
                        LicenseInfo featureInfo;
                        LicenseInfo licenseInfo;
                        // Feature descriptors are tried first; a name found only among licenses is
                        // accepted only while its descriptor is typed SiteLicense, and is then
                        // saved as a user extension.
                        if (_featureInfo.TryGetValue(ksLicensesName,out featureInfo))
                        {
                            licenseInfo = featureInfo;
                            licenseInfo.LicenseType = LicenseType.Feature;
                            licenseInfo.Expires = ksLicenseValidUntil;
                        }
                        else if (_licenseInfo.ContainsKey(ksLicensesName) &&
                                 _licenseInfo[ksLicensesName].LicenseType == LicenseType.SiteLicense)
                        {
                            licenseInfo = _licenseInfo[ksLicensesName];
                            // This retypes the shared descriptor, so the SiteLicense test above no
                            // longer matches it for later entries or feature codes.
                            licenseInfo.LicenseType = LicenseType.UserExtension;
                            licenseInfo.Expires = ksLicenseValidUntil;
                        }
                        else
                        {
                            _logger.Warn($"No feature descriptor found for name: {ksLicensesName} - entity is skipped");
                            continue;
                        }

                        // Save license
                        await SaveLicenseAsync(ksLicense, licenseInfo, masterLicenseKey);
                        _currentPosition++;
                    }
                    else if ((ksLicenseType & OrgDbLicenseType.orgDbLtSite) == OrgDbLicenseType.orgDbLtSite)
                    {
                        if (!_licenseInfo.ContainsKey(ksLicensesName))
                        {
                            _logger.Warn($"No license descriptor found for name: {ksLicensesName} - entity is skipped");
                            continue;
                        }

                        var licenseInfo = _licenseInfo[ksLicensesName];
                        licenseInfo.LicenseType = LicenseType.SiteLicense;
                        licenseInfo.CustomerId = licenseParts[5];
                        licenseInfo.Expires = ksLicenseValidUntil;
                        licenseInfo.Version = licenseVersion;

                        // Save license
                        await SaveLicenseAsync(ksLicense, licenseInfo, masterLicenseKey);
                        // The site license itself is saved before any of its feature codes, so its
                        // record exists first.
                        _currentPosition++;

                        // ReSharper disable once StringLiteralTypo
                        // Features per Site-License must be in the FeatureCodes-Property
                        var featureCodes = ksLicense.FeatureCodes;
                        if (string.IsNullOrEmpty(featureCodes))
                        {
                            continue;
                        }

                        // For example "A*B" yields "A" and "B", each resolved like a function
                        // entry and saved with this site license's user counts; Expires is not set
                        // here, so each keeps whatever its descriptor last held.
                        var features = featureCodes.Split('*');

                        foreach (var feature in features)
                        {
                            LicenseInfo license;
                            if (_featureInfo.TryGetValue(feature, out LicenseInfo featureInfo))
                            {
                                license = featureInfo;
                                license.LicenseType = LicenseType.Feature;
                            }
                            else if (_licenseInfo.ContainsKey(feature) &&
                                     _licenseInfo[feature].LicenseType == LicenseType.SiteLicense)
                            {
                                license = _licenseInfo[feature];
                                license.LicenseType = LicenseType.UserExtension;
                            }
                            else
                            {
                                _logger.Warn($"No feature descriptor found for name: {feature} - entity is skipped");
                                continue;
                            }

                            // Save license
                            await SaveLicenseAsync(ksLicense, license, masterLicenseKey);
                            _currentPosition++;
                        }
                    }
                    else
                    {
                        throw new ArgumentException("Unknown license type");
                    }
                }

                // Reports the number of saved records, not the number of database entries.
                OnNotifyEntityExecuted(typeof(ILicenses), null, _currentPosition);
                result = _currentPosition;
            }
            catch (Exception e)
            {
                // Every failure, including the unknown-product LicensingException, is logged and
                // rethrown wrapped in ExporterException, so callers see only that type.
                _logger.Error(e);
                throw new ExporterException(e);
            }

            return result;
        }

        public LicenseExporter(string targetConnectionString, Guid userObjectId, Database database) :
            base(targetConnectionString, userObjectId, database)
        {
        }

        /// <summary>
        /// Every child element of the descriptors node becomes a LicenseInfo; features go to
        /// _featureInfo, licenses and site licenses to _licenseInfo, and any other parsed type is
        /// dropped without a message.
        /// </summary>
        private void ParseDescriptors()
        {
            LicenseInfo licenseInfo = null;
            try
            {
                var licensesDocument = XDocument.Parse(GetLicensesScript());

                var nsManager = new XmlNamespaceManager(new NameTable());
                nsManager.AddNamespace("lic", "http://schemas.braraVio.de/NextGen/Licensing");

                var root = licensesDocument.XPathSelectElement("braraVio/Licensing/Descriptors", nsManager);
                if (root == null)
                {
                    // Die Lizenzvorlagen konnten nicht geladen worden.
                    throw new ExporterException(Resources.FailedLoadingLicenseTemplates);
                }

                foreach (var node in from n in root.Nodes().OfType<XElement>()
                                     select n)
                {
                    licenseInfo = new LicenseInfo().FromXElement(node);
                    switch (licenseInfo.LicenseType)
                    {
                        case LicenseType.Feature:
                            AddFeatureInfo(licenseInfo);
                            break;
                        case LicenseType.SiteLicense:
                            AddLicenseInfo(licenseInfo);
                            break;
                        case LicenseType.License:
                            AddLicenseInfo(licenseInfo);
                            break;
                    }
                }
            }
            catch (ArgumentException aex)
            {
                // licenseInfo is assigned only after FromXElement returns, so the name logged here
                // is that of the last descriptor parsed before the failing one, or empty when the
                // first fails.
                _logger.Error(aex, $"FAILED parsing the license descriptors '{licenseInfo?.ShortName}'");
                throw;
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED parsing the license descriptors");
                throw;
            }
        }

        /// <summary>
        /// On a duplicate short name the first descriptor is kept and a warning goes to both the
        /// log and the user; keys use the dictionary's default case-sensitive comparison.
        /// </summary>
        private void AddFeatureInfo(LicenseInfo descriptor)
        {
            if (_featureInfo.ContainsKey(descriptor.ShortName))
            {
                var message = $"'{descriptor.ShortName}' already exists in the collection - entry was skipped";
                _logger.Warn(message);
                OnUserMessage(message, UserMessageSeverity.Warning);
                return;
            }

            _featureInfo.Add(descriptor.ShortName, descriptor);
        }

        private void AddLicenseInfo(LicenseInfo descriptor)
        {
            if (_licenseInfo.ContainsKey(descriptor.ShortName))
            {
                var message = $"'{descriptor.ShortName}' already exists in the collection - entry was skipped";
                _logger.Warn(message);
                OnUserMessage(message, UserMessageSeverity.Warning);
                return;
            }

            _licenseInfo.Add(descriptor.ShortName, descriptor);
        }

        /// <summary>
        /// A file named LicensesFile in the executing assembly's directory takes precedence over
        /// the embedded resource, which is read from the assembly defining LicenseWriter; both
        /// names are settable statics, so changing them redirects later calls.
        /// </summary>
        private string GetLicensesScript()
        {
            string result;
            var fileName = LicensesFile;
            var dir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            var filePath = Path.Combine(dir, fileName);

            // Load Xml-Metadata
            if (File.Exists(filePath))
            {
                using (var fileReader = File.OpenText(filePath))
                {
                    result = fileReader.ReadToEnd();
                }
            }
            else
            {
                using (var stream = Assembly.GetAssembly(typeof(LicenseWriter)).GetManifestResourceStream(LicensesManifest))
                {
                    if (stream == null)
                    {
                        // Neither source exists, so parsing cannot proceed; ParseDescriptors logs
                        // and rethrows this.
                        throw new MissingManifestResourceException("File " + LicensesManifest + " not found in resources");
                    }

                    result = new StreamReader(stream).ReadToEnd();
                }
            }

            return result;
        }

        /// <summary>
        /// Resolved from Scope on first use with the connection string and user id as typed
        /// constructor parameters, then cached for every later save.
        /// </summary>
        private ILicensingDataFacade LicensingDataFacade => _licensingDataFacade ?? (_licensingDataFacade =
                                                                Scope.Resolve<ILicensingDataFacade>(new TypedParameter(
                                                                    typeof(string), ConnectionString),
                                                                    new TypedParameter(typeof(Guid), UserObjectId)));

        private async Task SaveLicenseAsync(License ksLicense, LicenseInfo licenseInfo, Guid masterLicenseKey)
        {
            // User limits come from the database entry's desktop and concurrent counts, the serial
            // number from the customer id, and LastDownload is stamped in UTC.
            var license = new LicenseBase(ksLicense.Name, licenseInfo.LicenseKey, masterLicenseKey)
            {
                MasterLicenseKey = masterLicenseKey,
                LicenseKey = licenseInfo.LicenseKey,
                LicenseName = licenseInfo.LicenseName,
                LicenseType = licenseInfo.LicenseType,
                ShortName = licenseInfo.ShortName,
                Version = licenseInfo.Version,
                MaxUsers = ksLicense.get_UsersCount(OrgDbUserActivityEnum.orgDbUserActivityDeskTop),
                MaxUsersConcurrent = ksLicense.get_UsersCount(OrgDbUserActivityEnum.orgDbUserActivityConcurrent),
                SerialNumber = licenseInfo.CustomerId,
                Expires = licenseInfo.Expires,
                LastDownload = DateTime.UtcNow
            };
            // The checksum is computed only after every other property is set, so it is taken from
            // the finished record.
            license.Checksum = LicenseBase.Encode(license);

            await LicensingDataFacade.SaveAsync(license);

            // Save masterlicensekey in property settings
            if (masterLicenseKey == licenseInfo.LicenseKey && ComponentFactory.HasService<IMetadataContext>())
            {
                var context = ComponentFactory.GetService<IMetadataContext>();
                context.SaveProperty(new DataProperty(context.InstanceId, "Database.Settings.LicenseId", masterLicenseKey.ToStringWithoutBraces()));
            }

            OnNotifyEntryExecuted(typeof(ILicense), license.Name, 0);
        }

        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(LicenseExporter));

        public static string LicensesManifest { get; set; } = "braraVio.Licensing.Xml.Data.LicenseDescriptors.xml";

        // ReSharper disable once StringLiteralTypo
        public static string LicensesFile { get; set; } = "LicenseDescriptors.xml";
        /// <summary>
        /// Holds license and site-license descriptors by short name; features live in _featureInfo,
        /// and ExecuteAsync looks up product names and entry names in both.
        /// </summary>
        private readonly IDictionary<string, LicenseInfo> _licenseInfo = new Dictionary<string, LicenseInfo>();
        private readonly IDictionary<string, LicenseInfo> _featureInfo = new Dictionary<string, LicenseInfo>();
        private int _currentPosition;

        private ILicensingDataFacade _licensingDataFacade;
    }
}
