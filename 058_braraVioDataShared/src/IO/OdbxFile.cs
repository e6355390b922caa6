/*
 * Reads, edits, signs, writes and checks an XML settings file whose braraVio root holds a data
 * element with licensing, metadata and security context elements, each carrying connection-string
 * and provider attributes. All properties work on one private in-memory XDocument: getters return
 * null when no document or context is present, and setters call CreateDocumentAndContext to build
 * any missing part of the path before writing the attribute. A document comes either from
 * ReadOdbxAsync, which replaces it with the file at Filepath, or from the first property set on an
 * empty instance, and SaveAsync needs one of these first. Saving and validating both blank the
 * signature, strip all whitespace from the document text and pass it to Enigma.Encrypt. Validation
 * therefore succeeds only when the stored signature equals that result for the file as it now
 * stands on disk.
 */
using System;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using System.Xml;
using System.Xml.Linq;
using System.Xml.XPath;
using log4net;
using braraVio.Common.Crypto;
using braraVio.Common.Diagnostics;

namespace braraVio.Data.Shared.IO
{
    /// <summary>
    /// Handles Database Connection Configuration Settings (odbx) Files
    /// </summary>
    public class OdbxFile
    {
        /// <summary>
        /// Creates a new <see cref="OdbxFile" /> instance
        /// </summary>
        public OdbxFile() { }

        /// <summary>
        /// Creates a new <see cref="OdbxFile" /> instance
        /// </summary>
        /// <param name="filepath">Full filepath</param>
        public OdbxFile(string filepath)
        {
            // Only the path is stored; nothing is read until ReadOdbxAsync is called, so every
            // getter returns null until then.
            Filepath = filepath;
        }

        /// <summary>
        /// Gets or sets the full File Path
        /// </summary>
        public String Filepath { get; set; }

        /// <summary>
        /// DataAuth ConnectionString Tag
        /// </summary>
        public const string AuthConnectionStringTag = "authConnectionString";

        /// <summary>
        /// Licensing ConnectionString Tag
        /// </summary>
        public const string LicensingConnectionStringTag = "connectionString";

        /// <summary>
        /// Metadata ConnectionString Tag
        /// </summary>
        public const string MetadataConnectionStringTag = "connectionString";

        /// <summary>
        /// Security ConnectionString Tag
        /// </summary>
        public const string SecurityConnectionStringTag = "connectionString";

        /// <summary>
        /// Data Tag
        /// </summary>
        public const string DataTag = "data";

        /// <summary>
        /// BraraVio Tag
        /// </summary>
        public const string BraravioTag = "braraVio";

        /// <summary>
        /// Licensing Context Tag
        /// </summary>
        public const string LicensingContextTag = "licensingContext";

        /// <summary>
        /// Full BraraVio.Data Licensing DataContext tag path
        /// </summary>
        public const string LicensingContextFullTag = "/braraVio/data/licensingContext";

        /// <summary>
        /// Licensing Provider Tag
        /// </summary>
        public const string LicensingProviderTag = "provider";

        /// <summary>
        /// Metadata Context Tag
        /// </summary>
        public const string MetadataContextTag = "metadataContext";

        /// <summary>
        /// Full BraraVio.Data Metadata DataContext tag path
        /// </summary>
        public const string MetadataContextFullTag = "/braraVio/data/metadataContext";

        /// <summary>
        /// Metadata Provider Tag
        /// </summary>
        public const string MetadataProviderTag = "provider";

        /// <summary>
        /// Security Context Tag
        /// </summary>
        public const string SecurityContextTag = "securityContext";

        /// <summary>
        /// Full BraraVio.Data Security DataContext tag path
        /// </summary>
        public const string SecurityContextFullTag = "/braraVio/data/securityContext";

        /// <summary>
        /// Security Provider Tag
        /// </summary>
        public const string SecurityProviderTag = "provider";
        
        /// <summary>
        /// Signature Tag
        /// </summary>
        public const string SignatureTag = "signature";

        /// <summary>
        /// One logger is shared by all instances. The setters write to it before throwing, and the
        /// path-taking ValidateAsync writes to it when a signature does not match.
        /// </summary>
        private static readonly ILog _logger = typeof(OdbxFile).Logger();

        /// <summary>
        /// Gets the AuthenticationConnectionString
        /// </summary>
        public String AuthenticationConnectionString
        {
            get
            {
                // A missing document and a missing securityContext element both give null. The
                // fallback to SecurityConnectionString applies only once the context element
                // exists.
                if (Document?.Root == null) return null;
                var element = Document.Root.XPathSelectElement(SecurityContextFullTag);
                // Both values sit on the same securityContext element. For example,
                // <securityContext connectionString="A"/> returns "A" until an
                // authConnectionString attribute is added, after which that attribute wins, even
                // when empty.
                return element == null
                    ? null
                    : (element.Attribute(AuthConnectionStringTag)?.Value ?? SecurityConnectionString);
            }

            // Only the authConnectionString attribute is written. The plain connectionString that
            // the getter falls back to is left as it is.
            set
            {
                var element = Document?.Root?.XPathSelectElement(SecurityContextFullTag);
                if (element != null)
                {
                    // The attribute is added on the first set and overwritten afterwards, so the
                    // element never holds it twice. A null value makes LINQ to XML throw
                    // ArgumentNullException in either branch.
                    if (element.Attribute(AuthConnectionStringTag) == null)
                    {
                        element.Add(new XAttribute(XName.Get(AuthConnectionStringTag), value));
                    }
                    else
                    {
                        element.Attribute(AuthConnectionStringTag).Value = value;
                    }
                }
                else
                {
                    // CreateDocumentAndContext normally makes the context reachable; the fallback
                    // below runs only when the root is not braraVio and the absolute path still
                    // finds nothing.
                    CreateDocumentAndContext(SecurityContextTag);
                    // The element is looked up again because CreateDocumentAndContext may have
                    // created a whole new document or only inserted the context element.
                    element = Document?.Root?.XPathSelectElement(SecurityContextFullTag);
                    if (element == null)
                    {
                        var securityContext = new XElement(XName.Get(BraravioTag),
                            new XElement(DataTag,
                                new XElement(XName.Get(SecurityContextTag))));
                        // Document is not null at this point, because CreateDocumentAndContext
                        // creates one when none exists.
                        Document?.Root.Add(securityContext);
                        element = Document?.Root?.XPathSelectElement(SecurityContextFullTag);
                    }

                    // A second lookup failure means the root cannot hold an absolute /braraVio
                    // path, so the setter logs and throws rather than drop the value.
                    if (element == null)
                    {
                        _logger.Error($"Could not create an {nameof(AuthenticationConnectionString)} element");
                        throw new InvalidOperationException();
                    }

                    // The attribute is written in the same add-or-overwrite way as the branch
                    // where the context already existed.
                    if (element.Attribute(AuthConnectionStringTag) == null)
                    {
                        element.Add(new XAttribute(XName.Get(AuthConnectionStringTag), value));
                    }
                    else
                    {
                        element.Attribute(AuthConnectionStringTag).Value = value;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or Sets the LicensingConnectionString
        /// </summary>
        public String LicensingConnectionString
        {
            get
            {
                // Returns the connectionString attribute of licensingContext. A document without
                // that context, or a context without the attribute, gives null.
                if (Document?.Root == null) return null;
                var element = Document.Root.XPathSelectElement(LicensingContextFullTag);
                return element?.Attribute(LicensingConnectionStringTag)?.Value;
            }

            set
            {
                // Follows the same sequence as the other setters: write directly when
                // /braraVio/data/licensingContext exists, otherwise build the path and then write.
                var element = Document?.Root?.XPathSelectElement(LicensingContextFullTag);
                if (element != null)
                {
                    if (element.Attribute(LicensingConnectionStringTag) == null)
                    {
                        element.Add(new XAttribute(XName.Get(LicensingConnectionStringTag), value));
                    }
                    else
                    {
                        element.Attribute(LicensingConnectionStringTag).Value = value;
                    }
                }
                else
                {
                    // After this call, a document that was empty, or that has a braraVio root,
                    // holds the licensingContext element at the absolute path.
                    CreateDocumentAndContext(LicensingContextTag);
                    element = Document?.Root?.XPathSelectElement(LicensingContextFullTag);
                    if (element == null)
                    {
                        // Despite the variable's name, this builds a
                        // braraVio/data/licensingContext branch under the current root.
                        var securityContext = new XElement(XName.Get(BraravioTag),
                            new XElement(DataTag,
                                new XElement(XName.Get(LicensingContextTag))));
                        Document?.Root.Add(securityContext);
                        element = Document?.Root?.XPathSelectElement(LicensingContextFullTag);
                    }

                    if (element == null)
                    {
                        // Each failure is logged before the exception, because the
                        // InvalidOperationException carries no message of its own.
                        _logger.Error($"Could not create an {nameof(LicensingConnectionString)} element");
                        throw new InvalidOperationException();
                    }

                    if (element.Attribute(LicensingConnectionStringTag) == null)
                    {
                        element.Add(new XAttribute(XName.Get(LicensingConnectionStringTag), value));
                    }
                    else
                    {
                        element.Attribute(LicensingConnectionStringTag).Value = value;
                    }
                }
            }
        }

        /// <summary>
        /// Licensing ConnectionString Data Provider
        /// </summary>
        public String LicensingContextDataProvider
        {
            get
            {
                // The provider is a separate attribute on the same licensingContext element as the
                // connection string. The two setters can therefore run in either order, and the
                // second one finds the element the first one created.
                if (Document?.Root == null) return null;
                var element = Document.Root.XPathSelectElement(LicensingContextFullTag);
                return element?.Attribute(LicensingProviderTag)?.Value;
            }

            set
            {
                var element = Document?.Root?.XPathSelectElement(LicensingContextFullTag);
                if (element != null)
                {
                    if (element.Attribute(LicensingProviderTag) == null)
                    {
                        element.Add(new XAttribute(XName.Get(LicensingProviderTag), value));
                    }
                    else
                    {
                        element.Attribute(LicensingProviderTag).Value = value;
                    }
                }
                else
                {
                    // If the connection-string setter has already built the context, this call
                    // returns without changing anything.
                    CreateDocumentAndContext(LicensingContextTag);
                    element = Document?.Root?.XPathSelectElement(LicensingContextFullTag);
                    if (element == null)
                    {
                        var securityContext = new XElement(XName.Get(BraravioTag),
                            new XElement(DataTag,
                                new XElement(XName.Get(LicensingContextTag))));
                        Document?.Root.Add(securityContext);
                        element = Document?.Root?.XPathSelectElement(LicensingContextFullTag);
                    }

                    if (element == null)
                    {
                        // The message names LicensingConnectionString, so a failure here reads the
                        // same in the log as one from that property's setter.
                        _logger.Error($"Could not create an {nameof(LicensingConnectionString)} element");
                        throw new InvalidOperationException();
                    }

                    if (element.Attribute(LicensingProviderTag) == null)
                    {
                        element.Add(new XAttribute(XName.Get(LicensingProviderTag), value));
                    }
                    else
                    {
                        element.Attribute(LicensingProviderTag).Value = value;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or Sets the MetadataConnectionString
        /// </summary>
        public String MetadataConnectionString
        {
            get
            {
                // Reads connectionString from metadataContext. The attribute name matches the
                // licensing and security ones, and only the enclosing element tells them apart.
                if (Document?.Root == null) return null;
                var element = Document.Root.XPathSelectElement(MetadataContextFullTag);
                return element?.Attribute(MetadataConnectionStringTag)?.Value;
            }

            set
            {
                // Metadata settings are created on demand just like the licensing and security
                // ones, each under its own context element.
                var element = Document?.Root?.XPathSelectElement(MetadataContextFullTag);
                if (element != null)
                {
                    if (element.Attribute(MetadataConnectionStringTag) == null)
                    {
                        element.Add(new XAttribute(XName.Get(MetadataConnectionStringTag), value));
                    }
                    else
                    {
                        element.Attribute(MetadataConnectionStringTag).Value = value;
                    }
                }
                else
                {
                    // On an empty instance, this creates the document with metadataContext as its
                    // only context, plus an empty signature child.
                    CreateDocumentAndContext(MetadataContextTag);
                    element = Document?.Root?.XPathSelectElement(MetadataContextFullTag);
                    if (element == null)
                    {
                        // The same fallback branch as in the other setters, here carrying
                        // metadataContext.
                        var securityContext = new XElement(XName.Get(BraravioTag),
                            new XElement(DataTag,
                                new XElement(XName.Get(MetadataContextTag))));
                        Document?.Root.Add(securityContext);
                        element = Document?.Root?.XPathSelectElement(MetadataContextFullTag);
                    }

                    if (element == null)
                    {
                        // Before throwing, the error is logged under the MetadataConnectionString
                        // name.
                        _logger.Error($"Could not create an {nameof(MetadataConnectionString)} element");
                        throw new InvalidOperationException();
                    }

                    if (element.Attribute(MetadataConnectionStringTag) == null)
                    {
                        element.Add(new XAttribute(XName.Get(MetadataConnectionStringTag), value));
                    }
                    else
                    {
                        element.Attribute(MetadataConnectionStringTag).Value = value;
                    }
                }
            }
        }

        /// <summary>
        /// Metadata ConnectionString Data Provider
        /// </summary>
        public String MetadataContextDataProvider
        {
            get
            {
                // Reads the provider attribute of metadataContext, or null when the document, the
                // element or the attribute is missing.
                if (Document?.Root == null) return null;
                var element = Document.Root.XPathSelectElement(MetadataContextFullTag);
                return element?.Attribute(MetadataProviderTag)?.Value;
            }

            set
            {
                var element = Document?.Root?.XPathSelectElement(MetadataContextFullTag);
                if (element != null)
                {
                    if (element.Attribute(MetadataProviderTag) == null)
                    {
                        element.Add(new XAttribute(XName.Get(MetadataProviderTag), value));
                    }
                    else
                    {
                        element.Attribute(MetadataProviderTag).Value = value;
                    }
                }
                else
                {
                    // When /braraVio/data already exists, this only adds the metadataContext
                    // element inside it.
                    CreateDocumentAndContext(MetadataContextTag);
                    element = Document?.Root?.XPathSelectElement(MetadataContextFullTag);
                    if (element == null)
                    {
                        var securityContext = new XElement(XName.Get(BraravioTag),
                            new XElement(DataTag,
                                new XElement(XName.Get(MetadataContextTag))));
                        Document?.Root.Add(securityContext);
                        element = Document?.Root?.XPathSelectElement(MetadataContextFullTag);
                    }

                    if (element == null)
                    {
                        // The message names MetadataConnectionString even though this setter
                        // writes the provider attribute.
                        _logger.Error($"Could not create an {nameof(MetadataConnectionString)} element");
                        throw new InvalidOperationException();
                    }

                    if (element.Attribute(MetadataProviderTag) == null)
                    {
                        element.Add(new XAttribute(XName.Get(MetadataProviderTag), value));
                    }
                    else
                    {
                        element.Attribute(MetadataProviderTag).Value = value;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or Sets the SecurityConnectionString
        /// </summary>
        public String SecurityConnectionString
        {
            get
            {
                // This value is also what AuthenticationConnectionString returns while
                // securityContext has no authConnectionString attribute.
                if (Document?.Root == null) return null;
                var element = Document.Root.XPathSelectElement(SecurityContextFullTag);
                return element?.Attribute(SecurityConnectionStringTag)?.Value;
            }

            set
            {
                // Changing it also changes the effective authentication connection string whenever
                // no separate authConnectionString attribute is present.
                var element = Document?.Root?.XPathSelectElement(SecurityContextFullTag);
                if (element != null)
                {
                    if (element.Attribute(SecurityConnectionStringTag) == null)
                    {
                        element.Add(new XAttribute(XName.Get(SecurityConnectionStringTag), value));
                    }
                    else
                    {
                        element.Attribute(SecurityConnectionStringTag).Value = value;
                    }
                }
                else
                {
                    // The security context is created by the same helper and sequence used for the
                    // licensing and metadata contexts.
                    CreateDocumentAndContext(SecurityContextTag);
                    element = Document?.Root?.XPathSelectElement(SecurityContextFullTag);
                    if (element == null)
                    {
                        var securityContext = new XElement(XName.Get(BraravioTag),
                            new XElement(DataTag,
                                new XElement(XName.Get(SecurityContextTag))));
                        Document?.Root.Add(securityContext);
                        element = Document?.Root?.XPathSelectElement(SecurityContextFullTag);
                    }

                    if (element == null)
                    {
                        // The error is logged under the SecurityConnectionString name before the
                        // exception is raised.
                        _logger.Error($"Could not create an {nameof(SecurityConnectionString)} element");
                        throw new InvalidOperationException();
                    }

                    if (element.Attribute(SecurityConnectionStringTag) == null)
                    {
                        element.Add(new XAttribute(XName.Get(SecurityConnectionStringTag), value));
                    }
                    else
                    {
                        element.Attribute(SecurityConnectionStringTag).Value = value;
                    }
                }
            }
        }

        /// <summary>
        /// Security ConnectionString Data Provider
        /// </summary>
        public String SecurityContextDataProvider
        {
            get
            {
                // Reads the provider attribute of securityContext, or null when any part of the
                // path or the attribute is missing.
                if (Document?.Root == null) return null;
                var element = Document.Root.XPathSelectElement(SecurityContextFullTag);
                return element?.Attribute(SecurityProviderTag)?.Value;
            }

            set
            {
                var element = Document?.Root?.XPathSelectElement(SecurityContextFullTag);
                if (element != null)
                {
                    if (element.Attribute(SecurityProviderTag) == null)
                    {
                        element.Add(new XAttribute(XName.Get(SecurityProviderTag), value));
                    }
                    else
                    {
                        element.Attribute(SecurityProviderTag).Value = value;
                    }
                }
                else
                {
                    // This call and the lookup that follows leave securityContext reachable at the
                    // absolute path, unless the root is an element other than braraVio.
                    CreateDocumentAndContext(SecurityContextTag);
                    element = Document?.Root?.XPathSelectElement(SecurityContextFullTag);
                    if (element == null)
                    {
                        var securityContext = new XElement(XName.Get(BraravioTag),
                            new XElement(DataTag,
                                new XElement(XName.Get(SecurityContextTag))));
                        Document?.Root.Add(securityContext);
                        element = Document?.Root?.XPathSelectElement(SecurityContextFullTag);
                    }

                    if (element == null)
                    {
                        // The message names SecurityConnectionString, so this setter's failures
                        // are logged under that property's name.
                        _logger.Error($"Could not create an {nameof(SecurityConnectionString)} element");
                        throw new InvalidOperationException();
                    }

                    if (element.Attribute(SecurityProviderTag) == null)
                    {
                        element.Add(new XAttribute(XName.Get(SecurityProviderTag), value));
                    }
                    else
                    {
                        element.Attribute(SecurityProviderTag).Value = value;
                    }
                }
            }
        }

        /// <summary>
        /// The single tree shared by every property. It is null until a read or the first property
        /// set, and each read replaces it completely.
        /// </summary>
        private XDocument Document { get; set; }

        /// <summary>
        /// The value is stored in a signature attribute on a signature child of the root, for
        /// example &lt;braraVio&gt;&lt;data/&gt;&lt;signature
        /// signature="..."/&gt;&lt;/braraVio&gt;.
        /// </summary>
        private string Signature
        {
            get
            {
                if (Document?.Root == null) return null;
                // This is a relative path, so only a direct child of the root is found, unlike the
                // absolute paths used for the contexts.
                var element = Document.Root.XPathSelectElement(SignatureTag);
                return element?.Attribute(SignatureTag)?.Value;
            }
            
            set
            {
                var element = Document?.Root?.XPathSelectElement(SignatureTag);
                // Without a signature child element the set is silently dropped. A loaded file
                // lacking that child cannot receive a signature, and the getter keeps returning
                // null.
                if (element == null) return;
                if (element.Attribute(SignatureTag) == null)
                {
                    element.Add(new XAttribute(XName.Get(SignatureTag), value));
                }
                else
                {
                    element.Attribute(SignatureTag).Value = value;
                }
            }
        }

        /// <summary>
        /// Reads an existing .odbx file from <see cref="Filepath" />
        /// </summary>
        public async Task<OdbxFile> ReadOdbxAsync()
        {
            // Both checks run before any I/O. An empty path throws ArgumentNullException with no
            // parameter name, and an absent file throws FileNotFoundException; no new file is
            // created.
            if (String.IsNullOrEmpty(Filepath)) throw new ArgumentNullException();
            if (!File.Exists(Filepath)) throw new FileNotFoundException();
            await ReadOdbxToDocumentAsync();
            // Returns the same instance so calls can be chained, for example await new
            // OdbxFile(path).ReadOdbxAsync().
            return this;
        }

        /// <summary>
        /// Read an existing .odbx fle from
        /// </summary>
        /// <param name="filepath">Full filepath for the file</param>
        public async Task<OdbxFile> ReadOdbxAsync(String filepath)
        {
            if (String.IsNullOrEmpty(filepath)) throw new ArgumentNullException(nameof(filepath));
            // The path is stored before the read, so it stays set even when the read then fails.
            Filepath = filepath;
            return await ReadOdbxAsync();
        }

        private async Task ReadOdbxToDocumentAsync()
        {
            // The blocking XDocument.Load runs on a thread-pool thread. Any unsaved in-memory
            // edits are lost when Document is replaced.
            await Task.Run(() =>
            {
                // FileShare.Read lets others open the file for reading at the same time but not
                // for writing while it loads.
                using (var fileStream = new FileStream(Filepath, FileMode.Open, FileAccess.Read, FileShare.Read))
                {
                    Document = XDocument.Load(fileStream);
                    fileStream.Close();
                }
            });
        }

        /// <summary>
        /// Saves a new or existing .odbx fle from the
        /// </summary>
        public async Task SaveAsync()
        {
            // A document exists only after a read or a property set, so saving a fresh instance
            // throws ArgumentNullException naming Document.
            if (Document == null)
            {
                throw new ArgumentNullException(nameof(Document), @"No data set for Document");
            }

            await Task.Run(() =>
            {
                // A bare file name gives an empty directory, which is skipped, and the file is
                // written relative to the current directory.
                var directory = Path.GetDirectoryName(Filepath);
                if (!String.IsNullOrEmpty(directory) && !Directory.Exists(directory))
                {
                    Directory.CreateDirectory(directory);
                }

                // The signature is blanked first so the old value is left out of the signed text.
                // ValidateAsync blanks it the same way before computing its own value.
                Signature = String.Empty;
                // Removes every run of carriage returns, line feeds, tabs and spaces, including
                // those inside attribute values. So "<braraVio>\r\n  <data>" and
                // "<braraVio><data>" give the same input, and the indentation added on write
                // cannot change the result.
                var rgx = new Regex(@"[\r\n\t ]+");
                Signature = Enigma.Encrypt(rgx.Replace(Document.ToString(), ""));
                // Overwrites any existing file at Filepath with indented UTF-8 output that already
                // contains the new signature.
                using (var xmlTextWriter = new XmlTextWriter(Filepath, Encoding.UTF8))
                {
                    xmlTextWriter.Formatting = Formatting.Indented;
                    Document.WriteTo(xmlTextWriter);
                    xmlTextWriter.Flush();
                    xmlTextWriter.Close();
                }
            });
        }

        /// <summary>
        /// Validates an existing .odbx file
        /// </summary>
        public async Task<bool> ValidateAsync()
        {
            // The document is reloaded from Filepath first, so the check covers the file on disk
            // rather than in-memory edits, which are discarded.
            await ReadOdbxToDocumentAsync();
            // A file without a signature child gives null here, and the blanking below does
            // nothing, so the comparison returns false.
            var signature = Signature;
            // From here on the in-memory document holds an empty signature instead of the stored
            // one, until it is read again.
            Signature = String.Empty;
            var rgx = new Regex(@"[\r\n\t ]+");
            var newHash = Enigma.Encrypt(rgx.Replace(Document.ToString(), ""));
            // An ordinal string comparison: any difference in the remaining non-whitespace text
            // produces a different computed value and returns false.
            return signature == newHash;
        }

        /// <summary>
        /// Validate an existing .odbx fle from
        /// </summary>
        /// <param name="filepath">Full filepath for the file</param>
        public async Task<OdbxFile> ValidateAsync(string filepath)
        {
            // Unlike the parameterless ReadOdbxAsync, an empty argument here throws
            // ArgumentNullException that names the parameter.
            if (String.IsNullOrEmpty(filepath)) throw new ArgumentNullException(nameof(filepath));
            Filepath = filepath;
            // This overload reads the file, compares signatures and returns the reloaded instance;
            // a file whose signature does not match throws.
            await ReadOdbxAsync();
            // ReadOdbxAsync above has already confirmed the file exists. The parameterless
            // ValidateAsync then loads it again for the comparison.
            if (!await ValidateAsync())
            {
                _logger.Error($"Signature of {filepath} does not match its contents");
                throw new InvalidDataException(@"File signature does not match its contents");
            }
            // Reading once more replaces the document whose signature ValidateAsync blanked, so
            // the returned instance holds the file's contents as stored.
            return await ReadOdbxAsync();
        }

        /// <summary>
        /// Builds whatever part of the braraVio/data/context path is missing, checking from the
        /// most complete match downward. Each branch makes one change and returns.
        /// </summary>
        private void CreateDocumentAndContext(string contextTag)
        {
            // A signature child is added only when the whole document is created here or in the
            // last branch. Documents that are extended in place keep whatever children they
            // already had.
            if (Document == null)
            {
                // A new document gets the braraVio root, the data element, the requested context
                // and an empty signature child, which the Signature setter needs in order to store
                // a value.
                Document = new XDocument(
                    new XElement(XName.Get(BraravioTag),
                        new XElement(XName.Get(DataTag),
                            new XElement(XName.Get(contextTag)))));
                Document.Root?.Add(new XElement(XName.Get(SignatureTag)));
                return;
            }

            // Nothing needs to change when the context already sits at the absolute path that the
            // properties query.
            if (Document?.Root?.XPathSelectElement("/braraVio/data/" + contextTag) != null) return;

            // When data is present, only the context element is added, and no signature child is
            // created in this case.
            if (Document?.Root?.XPathSelectElement("/braraVio/data") != null)
            {
                Document.Root?.XPathSelectElement("/braraVio/data")
                    ?.Add(new XElement(XName.Get(contextTag)));
                return;
            }

            // This relative lookup finds a braraVio element only as a child of the root, so it
            // matches only when the root is some other element wrapping braraVio.
            if (Document?.Root?.XPathSelectElement(BraravioTag) != null)
            {
                var data = new XElement(XName.Get(DataTag),
                    new XElement(XName.Get(contextTag)));
                Document.Root?.XPathSelectElement(BraravioTag)
                    ?.Add(data);
                return;
            }

            // Reached only when the root is neither braraVio nor wraps one; the new branch is
            // nested under that root, where the absolute paths used by the properties cannot reach
            // it.
            Document.Root?.Add(new XElement(XName.Get(BraravioTag),
                new XElement(XName.Get(DataTag),
                    new XElement(XName.Get(contextTag)))));
            // A signature child is added under the same root, next to the nested braraVio branch.
            Document.Root?.Add(new XElement(XName.Get(SignatureTag)));
        }
    }
}
