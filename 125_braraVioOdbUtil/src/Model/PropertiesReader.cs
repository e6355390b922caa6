/*
 * Loads a definitions XML file or stream and turns every 'target' element, at any depth, into a
 * Target. Each Target is appended to an internal list that is exposed read-only as Targets. DTDs
 * are prohibited and no external resources are resolved while the XML is read. The list is never
 * cleared, so several parse calls add up their targets.
 */
using System.IO;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Linq;
using braraVio.Common.Diagnostics;

namespace braraVio.OdbUtil.Model
{
    public class PropertiesReader
    {
        #region Fields
        private readonly IList<Target> _targets = new List<Target>();
        private static readonly log4net.ILog _logger = LoggerExtensions.Logger(typeof(PropertiesReader));
        private ICollection<string> _errorMessages;
        #endregion

        #region Properties
        /// <summary>
        /// The list is created on first read. No method here adds messages to it.
        /// </summary>
        public ICollection<string> ErrorMessages {
            get
            {
                return _errorMessages ?? (_errorMessages = new List<string>());
            }
        }

        public IEnumerable<Target> Targets {
            get
            {
                return _targets;
            }
        }
        #endregion

        #region Methods
        public void ParseFromFile(string path)
        {
            try
            {
                using (var stream = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read))
                {
                    ParseFromStream(stream);
                }
            }
            catch (FileNotFoundException)
            {
                throw;
            }
            catch (System.Exception e)
            {
                _logger.Error(e, "Failed parsing from file '{0}'", path);
                throw;
            }
        }

        public void ParseFromStream(Stream stream)
        {
            var settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null };
            XDocument document;
            using (var reader = XmlReader.Create(stream, settings))
            {
                document = XDocument.Load(reader);
            }
            // XName.Get with no namespace matches only 'target' elements that are outside any XML
            // namespace.
            var targets = document.Descendants(XName.Get("target"));

            foreach (var target in targets)
            {
                // CreateFromXNode throws when the table or field attribute is missing. That aborts
                // the parse, but the targets added before it stay in the list.
                _targets.Add(Target.CreateFromXNode(target));
            }
        }
        #endregion
    }
}
