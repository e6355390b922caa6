/*
 * Gives the Outlook task kind its own type on the shared synchronisation base: the constructor
 * only passes the repository to BaseOlItem, which starts Records and OlItems as empty lists and
 * holds the GetSets, AddItem, AlignOlItem and GetFilteredObjects helpers that the retrieval,
 * comparison and save members can build on.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.Contracts.Gateways.Selections;
using braraVio.Outlook.Synchronisation.Contracts.UIInfrastructure.ViewModels.NotificationArea;

namespace braraVio.Outlook.Synchronisation.Gateways.Selections
{
    /// <summary>
    /// Die Klasse, die sowohl ein Aufgabe in Outlook bzw. ein Datensatz auf DatenForm vorstellt.
    /// </summary>
    internal class OlTaskItem : BaseOlItem, IOlTaskItem
    {
        /// <summary>
        /// Das Konstruktor der Klasse <see cref="OlTaskItem"/>.
        /// </summary>
        public OlTaskItem (IBraraVioRepository braraVioRepository)
            : base(braraVioRepository)
        { }

        public override Task RetrieveRecords(KeyValuePair<string, string[,]> fieldMappingsPair, string userName, CancellationToken token)
        {
            throw new NotImplementedException();
        }

        public override Task RetrieveOlItems(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
        {
            throw new NotImplementedException();
        }

        public override Task<(IEnumerable<object[]> records, IEnumerable<object[]> olItems)> CompareObjects(Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
        {
            throw new NotImplementedException();
        }

        public override Task SaveRecords(IEnumerable<object[]> records, KeyValuePair<string, string[,]> fieldMappingsPair, string userName, CancellationToken token)
        {
            throw new NotImplementedException();
        }

        public override Task SaveOlItems(IEnumerable<object[]> olItems, KeyValuePair<string, string[,]> fieldMappingsPair, string userName, INotifyIconPresenter viewModel)
        {
            throw new NotImplementedException();
        }

        public override Task SaveSequentially(IEnumerable<object[]> records, IEnumerable<object[]> olItems, KeyValuePair<string, string[,]> fieldMappingsPair, string userName, INotifyIconPresenter viewModel)
        {
            throw new NotImplementedException();
        }

        public override void ResetCounter()
        {
            throw new NotImplementedException();
        }

        #region

        protected override Task AddRecordsAsync(KeyValuePair<string, string[,]> fieldMappingsPair, string userName, CancellationToken token)
        {
            throw new NotImplementedException();
        }
        protected override Task AddRecordAsync(KeyValuePair<string, string[,]> fieldMappingsKeyValuePair, CancellationToken token)
        {
            throw new NotImplementedException();
        }

        protected override Task AddOlItems(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
        {
            throw new NotImplementedException();
        }

        protected override Task AddOlItem(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
        {
            throw new NotImplementedException();
        }
        #endregion
    }
}
