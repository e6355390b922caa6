using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Mail;
using Limilabs.Mail.MIME;
using braraVio.Components.HTMLEMails;
using braraVio.Interop.DbServer;
using System.IO;
using System.Diagnostics.CodeAnalysis;
using System.Text.RegularExpressions;
using System.Windows;

namespace braraVio.Components.HTMLEMails
{
    /// <summary>
    /// Methods for controlling the building of a mail
    /// </summary>
    public class MailController
    {
        #region FIELDS
        private readonly MailParser _mailParser;
        private readonly DatabaseProvider _orgProvider;
        private Mail _mail;
        private static readonly log4net.ILog _logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
        #endregion

        #region CTOR
        public MailController(Database db)
        {
            _orgProvider = new DatabaseProvider(db);
            _mailParser = new(db);
        }
        #endregion

        /// <summary>
        /// Creates an email based on the input data
        /// </summary>
        /// <param name="template">A template defines how the body of a mail is build. It contains special marked strings that define values from the database</param>
        /// <param name="createdTempFiles"></param>
        /// <returns></returns>
        public Mail CreateMail(Template template, bool createdTempFiles = true)
        {
            _mail = new Mail
            {
                Recipients = template.Recipients,
                CCs = template.CCs,
                BCCs = template.BCCs,
                BodyType = template.Type,
                TemplatePath = template.Path
            };

            _mailParser.BuildMail(template, _mail, createdTempFiles);

            return _mail;
        }

        /// <summary>
        /// Adds images from a HTML mailbody to the mail
        /// </summary>
        /// <param name="mail"></param>
        /// <param name="templatePath">to determine the path of the images</param>
        /// <returns></returns>
        public Mail AttachImagesToMail(Mail mail, string templatePath)
        {
            _mailParser.AttachImagesToMail(mail, templatePath);
            return mail;
        }

        /// <summary>
        /// Saves a mail into a database. The mail will be saved as msg-file (MIME)
        /// </summary>
        /// <param name="mail">email object to save</param>
        /// <param name="table">Table in which the mail should be saved in</param>
        /// <param name="field">Document field in which the mail should be saved in</param>
        /// <param name="recordOid">Oid of the record in which the mail should be saved in</param>
        public void PutMailIntoDb(Mail mail, string table, string field, string recordOid)
        {
            // A mail that already carries a Limilabs message is saved as is; otherwise one is
            // converted from the fields so the stored MIME file matches what would be sent.
            var imail = mail.LimiMail ?? ((new Mailer()).ConvertToLimiMail(mail));
            var file = Common.GetTempFile();
            imail.Save(file);
            _orgProvider.Save(file, mail, table, field, recordOid);
        }

        /// <summary>
        /// Puts a file at the specified template path in a ODB document table&field
        /// </summary>
        /// <param name="templatePath">Path of the file to copy</param>
        /// <param name="tbl">Document table/document field in ODB</param>
        /// <param name="fld"></param>
        /// <param name="recOid">OID of the record the document should be put into</param>
        /// <param name="odb"></param>
        public void PutTemplateIntoDB(string templatePath, string tbl, string fld, string recOid = "", Database odb = null)
        {
            _orgProvider.SaveTemplate(templatePath, tbl, fld, recOid, odb);
        }

        #region STATIC METHODS
        private static readonly Regex mailExpression = new(@"^(.*?)\[?(\b\S+@\S+\b)\]?$");

        /// <summary>
        /// Converts an address as string to MailAddress object
        /// </summary>
        /// <param name="address"></param>
        /// <returns></returns>
        /// <exception cref="ArgumentNullException"></exception>
        /// <exception cref="ArgumentException"></exception>
        [SuppressMessage("Usage", "CA2208:Instanziieren Sie die Argumentausnahmen ordnungsgemäß")]
        private static MailAddress GetMailAddressObject(string address)
        {
            try
            {
                // Null and blank input are rejected before the regex so the caller sees an
                // argument exception instead of a parse error from MailAddress.
                if (address == null)
                {
                    throw new ArgumentNullException(nameof(address));
                }

                if (string.IsNullOrWhiteSpace(address))
                {
                    throw new ArgumentException("invalid address", nameof(address));
                }

                var addr = address.Trim();
                var groups = mailExpression.Match(addr).Groups;

                // A failed match still yields one group (the whole match), so Count == 1 means no
                // match and the trimmed text is handed to MailAddress alone, which throws if it is
                // not an address.
                return groups.Count == 1
                    ? new MailAddress(addr)
                    : new MailAddress(groups[2].Value.Trim(), groups[1].Value.Trim());

            }
            catch (Exception ex)
            {
                // Errors are logged and rethrown, so one bad entry aborts the whole list in
                // GetMailAddressObjects.
                _logger.Error($"{"Exiting " + System.Reflection.MethodBase.GetCurrentMethod().Name + "()..."}, {ex.Message}");
                throw;
            }
        }

        /// <summary>
        /// Converts a list of addresses as string into a list of MailAddress objects
        /// </summary>
        /// <param name="addresses"></param>
        /// <param name="separator"></param>
        /// <returns></returns>
        /// <exception cref="ArgumentException"></exception>
        /// <exception cref="ArgumentNullException"></exception>
        public static List<MailAddress> GetMailAddressObjects(string addresses, char separator = ';')
        {

            try
            {
                List<MailAddress> addressePlus = new List<MailAddress>(){};
                // Empty or blank segments, such as the one after a trailing separator, are
                // skipped so they do not reach GetMailAddressObject.
                var adresses = addresses.Split(separator);
                foreach (var item in adresses.Where(ad => !string.IsNullOrWhiteSpace(ad)))
                {
                    var add = GetMailAddressObject(item);
                    addressePlus.Add(add);
                }

                return addressePlus;
            }
            catch (Exception ex)
            {
                _logger.Error($"{"Exiting " + System.Reflection.MethodBase.GetCurrentMethod().Name + "()..."}, {ex.Message}");
                throw;
            }

        }

        /// <summary>
        /// Builds a string containing a mail address out of one part of an input string.
        /// </summary>
        /// <param name="address"></param>
        /// <param name="term">Translation if the mail address is invalid</param>
        /// <returns></returns>
        private static string GetMailAddress(string address, string term = "")
        {
            // Any parse failure is turned into an empty string here; callers treat "" as "skip
            // this entry".
            var parsedAddress = string.Empty;
            try
            {
                parsedAddress = GetMailAddressObject(address).Address;
            }
            catch (Exception ex)
            {
                // The term argument is not used in the message; the log always names the raw
                // input.
                _logger.Error($"{"Exiting " + System.Reflection.MethodBase.GetCurrentMethod().Name + "()..."}, {($"Ungültige EMail-Adresse:{Environment.NewLine}{address}")}");
                _logger.Error($"{"Exiting " + System.Reflection.MethodBase.GetCurrentMethod().Name + "()..."}, {ex.Message}");
                parsedAddress = "";
            }

            return parsedAddress;
        }

        /// <summary>
        /// Builds a string containing a list of mail address out of an input string containing a list of mail adresses
        /// </summary>
        /// <param name="addresses"></param>
        /// <param name="separator"></param>
        /// <param name="term"></param>
        /// <returns></returns>
        /// <exception cref="Exception"></exception>
        public static List<string> GetMailAddresses(string addresses, char separator = ';', string term = "")
        {

            try
            {
                return GetMailAddresses(addresses.Split(separator).ToList(), term);
            }
            catch (Exception ex)
            {
                _logger.Error($"{"Exiting " + System.Reflection.MethodBase.GetCurrentMethod().Name + "()..."}, {ex.Message}");
                throw;
            }

        }

        /// <summary>
        /// Builds a string containing a list of mail adresses out of an input string containing a list of mail adresses.
        /// </summary>
        /// <param name="addresses">List of mail adresses. Every entry has to contain only one mail adress</param>
        /// <param name="term"></param>
        /// <returns></returns>
        /// <exception cref="Exception"></exception>
        public static List<string> GetMailAddresses(List<string> addresses, string term = "")
        {
            var strList = new List<string>();

            try
            {
                // Each entry must hold a single address; text containing two addresses goes
                // through the regex as one and may be dropped.
                foreach (var address in addresses.Where(ad => ad != null))
                {
                    var add = GetMailAddress(address, term);
                    if (add != "")
                    {
                        strList.Add(add);
                    }
                }
            }
            catch (Exception ex)
            {
                _logger.Error($"{"Exiting " + System.Reflection.MethodBase.GetCurrentMethod().Name + "()..."}, {ex.Message}");
                throw;
            }

            return strList;

        }
        #endregion
    }

    /// <summary>
    /// Serializable so the exception can cross serialization boundaries like other framework
    /// exceptions.
    /// </summary>
    [System.Serializable]
    public class RecordOidMissingException : Exception
    {
        public RecordOidMissingException() { }
        public RecordOidMissingException(string message) : base(message) { }
        public RecordOidMissingException(string message, Exception inner) : base(message, inner) { }
    }
}
