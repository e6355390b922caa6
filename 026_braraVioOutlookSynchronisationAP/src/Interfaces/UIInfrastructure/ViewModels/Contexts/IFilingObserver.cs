/*
 * Per-item view-model that watches a filing run. Init ties it to one IFileable, Notify receives
 * IArchivingStateChangedArgs, and State, Errors, Text, Image and IsFiledSuccessfully expose the
 * outcome to the view.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
using braraVio.Outlook.Synchronisation.API.Enums.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Results;
using System;
using System.Collections.ObjectModel;
using System.Windows.Media;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts
{
    /// <summary>
    /// any class that wants to observe the <see cref="IFilingFinalizer{Tgi, Tsc, Tic}"/> should implement this interface
    /// </summary>
    public interface IFilingObserver : INotifierOld, IDisposable, IFocusable
    {
        // Fields:--------------

        IFileable Fileable { get; }
        IFocusRecordCommand FocusRecordCommand { get; }
        string DestinationTable { get; }
        string Text { get; }
        ImageSource Image { get; }
        ObservableCollection<IErrorContext> Errors { get; }

        /// <summary>
        /// State is the only settable property here, so the archiving state can also be assigned
        /// from outside.
        /// </summary>
        ArchivingState State { get; set; }
        bool IsFiledSuccessfully { get; }

        /// <summary>
        /// Because it is IFocusable, it exposes RecordOid and FocusTable, which FocusRecordCommand
        /// can target.
        /// </summary>
        void Init(IFileable archivable);
        void Notify(IArchivingStateChangedArgs args);
    }
}
