/*
 * COM automation contract, bound at run time through IDispatch. It creates documents from a
 * template path or a template object against a table, field and record OID, and can also send
 * them. Init takes a database object, and the type is IDisposable.
 */
using System;
using System.Runtime.InteropServices;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Connector.Automation
{
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IApplication : IDisposable
    {
        void InhibitAutoSave();
        void Init(object odb);
        void CreateFromTemplatePath(string templatePath, string table, string field, string recordOid);
        void CreateFromTemplate(object document, string table, string field, string recordOid);
        void CreateFromTemplatePathAndSend(string templatePath, string table, string field, string recordOid);
    }
}
