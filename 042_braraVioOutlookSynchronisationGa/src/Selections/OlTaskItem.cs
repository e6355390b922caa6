/*
 * A task selection that keeps the inherited row lists and helpers but supports none of the
 * synchronisation steps: every override throws NotSupportedException. It is registered as the
 * transient IOlTaskItem. The ISyncable entry points inherited from BaseOlItem still hand this
 * object to the given service, so a service that calls any step here fails with that exception.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.Gateways.Selections
{
    internal class OlTaskItem : BaseOlItem, IOlTaskItem
    {
        /// <summary>
        /// Only passes the repository on; the base constructor sets up the empty Records and
        /// OlItems lists, which stay empty because no retrieve or reload step is available.
        /// </summary>
        public OlTaskItem(IBraraVioRepository braraVioRepository)
            : base(braraVioRepository)
        {
        }

        /// <summary>
        /// The public retrieve and reload steps throw before touching the token or the mappings, so
        /// cancellation is never observed here and nothing is read from the repository or Outlook.
        /// </summary>
        public override Task RetrieveRecords(KeyValuePair<string, string[,]> fieldMappingsPair, string userName, System.Threading.CancellationToken token)
        {
            throw new NotSupportedException();
        }

        public override Task RetrieveOlItems(KeyValuePair<string, string[,]> fieldMappingsPair, System.Threading.CancellationToken token)
        {
            throw new NotSupportedException();
        }

        public override Task ReloadRecords(KeyValuePair<string, string[,]> fieldMappingsPair, System.Threading.CancellationToken token)
        {
            throw new NotSupportedException();
        }

        public override Task ReloadOlItems(KeyValuePair<string, string[,]> fieldMappingsPair, System.Threading.CancellationToken token)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Comparison throws instead of returning a pair of empty sets, so a caller cannot mistake
        /// this task selection for one with nothing to synchronise.
        /// </summary>
        public override Task<(IEnumerable<object[]> Records, IEnumerable<object[]> OlItems)> CompareObjects(Dictionary<string, string[,]> fieldMappingsPairs, System.Threading.CancellationToken token)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// The three save paths throw before enumerating the given rows, so a lazily built sequence
        /// passed in is never evaluated.
        /// </summary>
        public override Task SaveRecords(IEnumerable<object[]> records, KeyValuePair<string, string[,]> fieldMappingsPair, string userName, System.Threading.CancellationToken token)
        {
            throw new NotSupportedException();
        }

        public override Task SaveOlItems(IEnumerable<object[]> olItems, KeyValuePair<string, string[,]> fieldMappingsPair, string userName, INotifyIconPresenter viewModel)
        {
            throw new NotSupportedException();
        }

        public override Task SaveSequentially(IEnumerable<object[]> records, IEnumerable<object[]> olItems, KeyValuePair<string, string[,]> fieldMappingsPair, string userName, INotifyIconPresenter viewModel)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// ResetCounter throws too, so a caller that resets counters across all selections has to
        /// leave this one out or handle the exception.
        /// </summary>
        public override void ResetCounter()
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// The protected steps throw as well; only the helpers from BaseOlItem that are not
        /// abstract, such as AddItem, AlignOlItem and GetFilteredObjects, keep working for this
        /// type.
        /// </summary>
        protected override Task AddRecordsAsync(KeyValuePair<string, string[,]> fieldMappingsPair, string userName, System.Threading.CancellationToken token)
        {
            throw new NotSupportedException();
        }

        protected override Task AddRecordAsync(KeyValuePair<string, string[,]> fieldMappingsKeyValuePair, System.Threading.CancellationToken token)
        {
            throw new NotSupportedException();
        }

        protected override Task AddOlItems(KeyValuePair<string, string[,]> fieldMappingsPair, System.Threading.CancellationToken token)
        {
            throw new NotSupportedException();
        }

        protected override Task PerformRecordsReload(KeyValuePair<string, string[,]> fieldMappingsPair, System.Threading.CancellationToken token)
        {
            throw new NotSupportedException();
        }

        protected override Task PerformRecordReload(KeyValuePair<string, string[,]> fieldMappingsPair, System.Threading.CancellationToken token)
        {
            throw new NotSupportedException();
        }

        protected override Task PerformOlItemsReload(KeyValuePair<string, string[,]> fieldMappingsPair, System.Threading.CancellationToken token)
        {
            throw new NotSupportedException();
        }

        protected override Task PerformOlItemReload(KeyValuePair<string, string[,]> fieldMappingsPair, System.Threading.CancellationToken token)
        {
            throw new NotSupportedException();
        }
    }
}
