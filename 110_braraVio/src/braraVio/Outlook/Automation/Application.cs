/*
 * Exposes a COM-creatable connector that builds Outlook mails from an XML template and a database
 * record. A COM client calls Init with its database object first. The Create methods then run
 * through GenerateMail, which deserialises the template and gets a mail builder, a database
 * provider and a mail controller from the shared instance factory. It wires them together and asks
 * the controller to create the mail, optionally sending it. CreateFromTemplate first saves a
 * database document to a temporary file so that the path-based flow can read it. Dispose forces
 * garbage collection and resets the shared container.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using Microsoft.Extensions.DependencyInjection;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Managers;
using braraVio.Outlook.Synchronisation.Common.Utilities.IO.Serializers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Connector.Automation;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Builders;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Controllers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.Models.DTO.Outlook;
using File = System.IO.File;

namespace braraVio.Outlook.Automation
{
    [ComVisible(true), ProgId("braraVio.Outlook.Connector")]
    public class Application : IApplication, IDisposable
    {
        /// <summary>
        /// Resolved once per Application; GenerateMail creates a fresh builder, provider and
        /// controller from it on every call.
        /// </summary>
        private readonly IInstanceFactory _factory;
        /// <summary>
        /// Set by Init and handed to both the mail builder and the database provider; it stays null
        /// until Init receives a Database.
        /// </summary>
        private Database _odb;

        /// <summary>
        /// COM activation by ProgId uses this parameterless constructor; resolving the factory here
        /// builds the shared container on first use.
        /// </summary>
        public Application() => _factory = IoC.Provider.GetRequiredService<IInstanceFactory>();

        public void InhibitAutoSave()
        {
        }

        public void Init(object odb)
        {
            var sb = new StringBuilder();
            sb.AppendLine("Entering...");
            if (odb == null) throw new ArgumentNullException(nameof(odb));
            // A non-null argument that is not a Database leaves _odb null without raising an
            // error.
            _odb = odb as Database;
            if (_odb != null)
            {
                var _ = _odb.Users.CurrentUser.PrivateProperties;
            }
            sb.AppendLine("Leaving...");
        }

        public void CreateFromTemplatePath(string templatePath, string table, string field, string recordOid)
        {
            GenerateMail(templatePath, table, field, recordOid);
        }

        public void CreateFromTemplate(object document, string table, string field, string recordOid)
        {
            var ddoc = document as Interop.DbServer.Document;
            if (ddoc == null) throw new ArgumentNullException("Parameter: \"document\" is null - aborting request");
            FileInfo fileInfo = null;
            try
            {
                // The relative "./" puts the temporary copy in the process's current working
                // directory; the GUID keeps the names of separate calls distinct.
                var ramdomName = "./" + Guid.NewGuid() + ".osm";
                ddoc?.SaveAs(ramdomName, OrgDbDocSaveAsEnum.orgDbDocSaveAsVersion);

                fileInfo = new FileInfo(ramdomName);

                // The full path matters because GenerateMail uses the template's directory as its
                // TemplatePath.
                CreateFromTemplatePath(fileInfo.FullName, table, field, recordOid);
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                // The temporary copy is removed whether or not mail creation succeeds.
                if (fileInfo != null && File.Exists(fileInfo.FullName))
                    File.Delete(fileInfo.FullName);
            }
        }

        public void CreateFromTemplatePathAndSend(string templatePath, string table, string field, string recordOid)
        {
            GenerateMail(templatePath, table, field, recordOid, true);
        }

        #region Privates

        [ComVisible(false)]
        void IDisposable.Dispose()
        {
            // Two collect-and-wait rounds: finalizers run in the first round can release further
            // objects, which the second round reclaims; the container is then reset so the next
            // access rebuilds it.
            GC.Collect();
            GC.WaitForPendingFinalizers();
            GC.Collect();
            GC.WaitForPendingFinalizers();
            IoC.Reset();
        }

        private void GenerateMail(string templatePath, string table, string field, string recordOid, bool sendAsap = false)
        {
            try
            {
                var d1 = DateTime.Now;
                // A missing file or a deserialisation failure surfaces as an ApplicationException
                // through the catch below.
                var template = GetTemplate<Synchronisation.Models.DTO.Outlook.Template>(templatePath);
                // TemplatePath holds the template's folder, not the file path; for example,
                // C:\t\mail.xml yields C:\t.
                template.TemplatePath = Path.GetDirectoryName(templatePath);
                var mailBuilder = _factory.Create<IMailBuilder>();
                mailBuilder.Init(_odb);
                var databaseProvider = _factory.Create<IDatabaseProvider>();
                databaseProvider.Init(_odb, table, field, recordOid);
                var mailController = _factory.Create<IMailController>();
                // The builder and provider are initialised before the controller receives them in
                // its Init.
                mailController.Init(mailBuilder, databaseProvider);

                mailController.CreateMail(template, sendAsap);

                var d2 = DateTime.Now;
            }
            catch (COMException comex)
            {
                // This COM error code gets a message about the two programs running at different
                // integrity levels; any other COM error gets a generic retry message, and both
                // keep the original as the inner exception.
                if (comex.ErrorCode == -2147221021)
                    throw new COMException("braraVio kann nicht auf Outlook zugreifen, da es mit einer unterschiedlichen Integritätsstufe (IL) ausgeführt wird. Bitte starten Sie beide Programme mit der gleichen Integritätsstufe und wiederholen Sie den Vorgang.", comex);
                throw new COMException("braraVio kann derzeit nicht auf Outlook zugreifen. Bitte wiederholen Sie den Vorgang.", comex);
            }
            catch (Exception ex)
            {
                // The original message is kept and the caught exception becomes the inner
                // exception.
                throw new ApplicationException(ex.Message, ex);
            }
        }

        /// <summary>
        /// T selects the concrete type the XML is deserialised into; callers only see the
        /// interface.
        /// </summary>
        private IEmailTemplate GetTemplate<T>(string templatePath) where T : class, IEmailTemplate
        {
            if (!File.Exists(templatePath))
                throw new FileNotFoundException(string.Format("Template: \"{0}\" wasn`t found - aborting request", templatePath));
            return XMLFile.Deserialize<T>(templatePath);
        }

        #endregion
    }
}
