/*
 * Runs the comparison step: the syncable compares objects under the given field mappings and
 * returns records and OlItems, using the view model's cancellation token, while failures are
 * reflected in the view model before being rethrown.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Modules;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.Services.Modules
{
    internal class SyncDataComparison : AbstractModule, ISyncDataComparison<ISyncable>
    {
        async Task<(IEnumerable<object[]> Records, IEnumerable<object[]> OlItems)> ISyncDataComparison<ISyncable>.ExecuteComparisonAsync(ISyncable syncable, INotifyIconPresenter viewModel, Dictionary<string, string[,]> fieldMappingsPairs)
        {
            try
            {
                return await CompareAsync(syncable, fieldMappingsPairs, viewModel.CancellationTokenSource.Token);
            }
            catch (OperationCanceledException)
            {
                // On cancellation only the balloon text changes; the TaskCompletionSource is left
                // for whoever handles the rethrown exception.
                viewModel.BalloonTipText = ResourcesDecoder.ComparisonCancelled;
                throw;
            }
            catch (Exception ex)
            {
                // Any other failure completes the view model's task with a wrapped exception
                // through SetSyncResult and is then rethrown, so the awaiting caller sees it too;
                // the same cancelled text serves as the message prefix.
                SetSyncResult(viewModel, ResourcesDecoder.ComparisonCancelled, ex);
                throw;
            }
        }

        private static async Task<(IEnumerable<object[]> Records, IEnumerable<object[]> OlItems)> CompareAsync(ISyncable syncable, Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
        {
            // Only forwards to the syncable; no mapping, filtering or counting happens in this
            // class.
            var (Records, OlItems) = await syncable.CompareObjects(fieldMappingsPairs, token);
            return (Records, OlItems);
        }
    }
}
