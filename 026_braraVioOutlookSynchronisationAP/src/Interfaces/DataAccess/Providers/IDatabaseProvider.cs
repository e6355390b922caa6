/*
 * Init sets the database, table, field and record OID. Save takes an e-mail path and mail body,
 * UpdateFields takes whether the mail was sent, and SaveInDatabase reports the storage choice.
 */
using braraVio.Interop.DbServer;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers
{
    public interface IDatabaseProvider
    {
        bool SaveInDatabase { get; }

        void Save(string emailPath, string mailBody);
        void UpdateFields(bool mailWasSend);
        void Init(Database db, string table, string field, string recOid);
    }
}
