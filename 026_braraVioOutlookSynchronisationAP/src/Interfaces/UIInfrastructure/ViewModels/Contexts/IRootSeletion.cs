/*
 * One entry in the root step's match list. It wraps an IRecordInfo<T> and adds display strings
 * (tooltip, root and item expressions, item and table names), a tenant-match flag, a focus command
 * and a session provider. Init takes the record first and then a step typed as object.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts
{
    public interface IRootSeletion<T> : ISelectionObject, INotifierOld, IFocusable, ISelectionSource
        where T : class
    {
        // Fields:----------
        IFocusRecordCommand FocusRecordCommand { get; }
        ISessionProvider SessionProvider { get; }

        string ToolTipText { get; }
        bool IsTenantMatching { get; }

        string RootItemExpression { get; }
        string ItemName { get; }
        string ItemExpression { get; }
        IRecordInfo<T> RecordInfo { get; }
        string TableName { get; }

        // Methods:----------
        void Init(IRecordInfo<T> record, object rootSelectionStep);
        void Detach();
    }
}
