/*
 * One selectable record row. It wraps an IRecordInfo<T> and adds display text, tenant-match and
 * hidden flags, a flag for tree-view children and a focus command; Source exposes the associated
 * ISelectionStep.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components.DragDrop;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using System.Collections.Generic;
using System.Runtime.InteropServices.ComTypes;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts
{
    // GOOD TO KNOW:
    // ISelectionObject: bool IsSelected { get; set; }
    // ISelectionSource: ISelectionStep Source { get; }

    public interface IRecordSelection<T> : ISelectionObject, INotifierOld, IFocusable, ISelectionSource
        where T : class
    {
        // Fields:------------

        IFocusRecordCommand FocusRecordCommand { get; }

        string ItemExpression { get; }
        IRecordInfo<T> RecordInfo { get; }

        string ToolTipText { get; }
        bool IsTenantMatching { get; }
        bool IsHidden { get; }

        bool HasTreeViewChildren { get; }

        // Methods:-----------

        void Detach();

        /// <summary>
        /// recordSelectionStep is typed object, so any step can be passed without a compile-time
        /// check. childRecords has the same list type that IRecordSelectionStep.Init and
        /// CreateRecordSelector accept.
        /// </summary>
        void Init(object recordSelectionStep, IRecordInfo<T> recordInfo, IList<IRecordInfo<T>> childRecords);
    }
}
