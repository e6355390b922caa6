/*
 * Runs the comparison step of a synchronization. The explicit interface method passes the field
 * mappings and the view model's cancellation token to ComparisonAsync, which forwards them to the
 * syncable's CompareObjects and returns its pair of record and Outlook item sequences. Failures
 * are reported on the view model and then rethrown to the caller.
 */
namespace braraVio.Outlook.Synchronisation.Services.Modules
{
    /// <summary>
    /// Class that inherits from the instance of the board implementations described in
    /// the <see cref="braraVio.Outlook.Synchronisation.Contracts.Services.Modules.ISyncDataComparison{T}"/>.
    /// </summary>
    /// <inheritdoc cref="AbstractModule"/>
    /// <inheritdoc cref="braraVio.Outlook.Synchronisation.Contracts.Services.Modules.ISyncDataComparison{T}"/>
    internal class SyncDataComparison : AbstractModule, Contracts.Services.Modules.ISyncDataComparison<Contracts.Gateways.Selections.ISyncable> 
    {
        /// <inheritdoc cref="AbstractModule"/>
        async System.Threading.Tasks.Task<(System.Collections.Generic.IEnumerable<object[]> Values,
                                            System.Collections.Generic.IEnumerable<object[]> OlItems)>
            Contracts.Services.Modules.ISyncDataComparison<Contracts.Gateways.Selections.ISyncable>.ExecuteComparisonAsync
            (
                Contracts.Gateways.Selections.ISyncable syncable,
                Contracts.UIInfrastructure.ViewModels.NotificationArea.INotifyIconPresenter viewModel,
                System.Collections.Generic.Dictionary<string, string[,]> fieldMappingsPairs
            )
        {
            try
            {
                return await ComparisonAsync(syncable, fieldMappingsPairs, viewModel.CancellationTokenSource.Token);
            }
            catch (System.OperationCanceledException oce)
            {
                // A cancellation only sets the balloon text. The cancellation source, IsBusy and
                // the completion source are left for the caller to handle.
                viewModel.BalloonTipText = Shared.Constants.TrayIcon.BalloonTipText.ComparisonCancelled;
                throw oce;
            }
            catch (System.Exception ex)
            {
                // Any other failure is closed out here. SetSyncResult appends the submitted,
                // synced and failed counts and the exception message, disposes the cancellation
                // source, clears IsBusy and faults the completion source.
                SetSyncResult(viewModel, Shared.Constants.TrayIcon.BalloonTipText.ComparisonCancelled, ex);
                throw ex;
            }
        }

        private static async System.Threading.Tasks.Task<(System.Collections.Generic.IEnumerable<object[]> Values, 
                                                          System.Collections.Generic.IEnumerable<object[]> OlItems)>
            ComparisonAsync
            (
                Contracts.Gateways.Selections.ISyncable syncable, 
                System.Collections.Generic.Dictionary<string, string[,]> fieldMappingsPairs,
                System.Threading.CancellationToken token
            )
        {
            // The token comes from the view model, so cancelling its source reaches CompareObjects
            // to whatever extent that method observes the token.
            return await syncable.CompareObjects(fieldMappingsPairs, token);
        }
    }
}
