/*
 * Target of IFocusRecordCommand: a record oid and a focus table, plus CanFocusCallback and
 * CanFocusChanged, which report whether focusing is possible.
 */
using System;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts
{
    public interface IFocusable
    {
        // Events:-------------

        event EventHandler CanFocusChanged;

        // Fields:-------------

        Func<bool> CanFocusCallback { get; }
        string RecordOid { get; }
        string FocusTable { get; }
    }
}
