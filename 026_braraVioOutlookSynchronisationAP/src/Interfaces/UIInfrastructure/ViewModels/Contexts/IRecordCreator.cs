/*
 * Supplies what ICreateRecordCommand needs: the master record, the target table, a
 * CanCreateRecordCallback with its change event, and OnRecordCreated, which receives the new
 * record's oid as a string.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using System;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts
{
    public interface IRecordCreator<Tgi, Tsc, Tic>
        where Tgi : class
        where Tsc : class
        where Tic : class
    {
        // Fields:-------------

        IRecordInfo<Tgi> MasterRecord { get; }
        ITableInfo<Tsc,Tic> Table { get; }
        Func<bool> CanCreateRecordCallback { get; }

        // Events:-------------

        event EventHandler CanCreateRecordChanged;

        // Methods:------------

        void OnRecordCreated(string recordOid);
    }
}
