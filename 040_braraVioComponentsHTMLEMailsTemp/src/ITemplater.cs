/*
 * Declares the dual COM interface through which a caller starts a new mail from a template, given
 * either as a file path or as a document object, plus the target table, field, record OID and
 * database.
 */
using System.Runtime.InteropServices;

// Anwendungen
using braraVio.Interop.DbServer;

// Schnittstelle für Templater als COM
namespace braraVio.Components.HTMLEMails.Templater
{
    [ComVisibleAttribute(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [Guid("04D5F97B-02BC-4565-8FC6-592C41CD3CB5")]
    public interface ITemplater
    {
        void CreateFromTemplatePath(string templatePath, string table, string field, string recordOid, Database odb);
        void CreateFromTemplate(object document, string table, string field, string recordOid, Database odb);
    }
}
