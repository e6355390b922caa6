/*
 * Describes a target for new records, given as a master record and a table, with an enabling
 * callback, its change event, and a hook that receives the new record's oid.
 */
using braraVio.ePost.Filing.Models;
using System;

namespace braraVio.ePost.Filing
{
    public interface IRecordCreator
    {
        RecordInfo MasterRecord { get; }
        TableInfo Table { get; }
        Func<bool> CanCreateRecordCallback { get; }

        event EventHandler CanCreateRecordChanged;

        void OnRecordCreated(string recordOid);
    }
}
