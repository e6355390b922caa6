/*
 * Base class for the item-specific Outlook repositories. Derived types supply the column
 * selection, the bulk read, the single-item lookup and the batch save. This class builds the read
 * request for the shared IOutlookRepository and matches records by EntryID. GetOlRead puts the
 * subclass's AddColumns into the request, so the table read calls back into the derived class.
 */
using Castle.Windsor;
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.Contracts.BusinessObjects.Models.Cruds;
using braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.Contracts.UIInfrastructure.ViewModels.NotificationArea;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.DataAccess.Repositories.Outlook
{
    internal abstract class OlRepository : OutlookBaseRepository
    {
        protected readonly IWindsorContainer _container;
        protected readonly IOutlookRepository _outlookRepository;

        protected OlRepository(IWindsorContainer container, IOutlookRepository outlookRepository)
        {
            _container = container;
            _outlookRepository = outlookRepository;
        }

        protected abstract Task<IEnumerable<object[]>> GetOlItems(
            KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token, string filter = null);
        protected abstract Task<object[]> GetOlItem(
            string[,] fieldMappings, Folder targetFolder, string filter, object orgId, object orgTable, bool isStartedSyncOnOutlook, CancellationToken token);
        protected abstract void AddColumns(Table table, string[,] fieldMappings);
        protected abstract Task SaveOlItems(IEnumerable<object[]> items, IEnumerable<object[]> filteredItems,
            string[,] fieldMappings, INotifyIconPresenter viewModel, bool isStartedSyncOnOutlook);

        protected virtual IOlRead GetOlRead(Folder targetFolder,
            KeyValuePair<string, string[,]> fieldMappingsPair, string filter, object tableContents)
        {
            // A new request is resolved from the container on each call. It is filled with the
            // folder, mappings, filter, table contents and the AddColumns callback, which Read
            // calls after clearing the table's default columns.
            IOlRead olReadData = _container.Resolve<IOlRead>();
            olReadData.TargetFolder = targetFolder;
            olReadData.FieldMappingsPair = fieldMappingsPair;
            olReadData.Filter = filter;
            olReadData.TableContents = tableContents;
            olReadData.AddColumns = AddColumns;
            return olReadData;
        }

        /// <summary>
        /// Looks for the Outlook row whose second-to-last element, the EntryID slot, equals that of
        /// olItem. Every row must have at least two elements.
        /// </summary>
        protected virtual bool TryFind(IEnumerable<object[]> olItems, object[] olItem, out object[] result)
        {
            result = null;
            // A record without an EntryID has no Outlook item yet, so the caller creates a new
            // one.
            if (olItem[olItem.Length - 2] == null) return false;
            // object.Equals compares by value, so two EntryID strings with the same text match,
            // and the first matching row wins. A null olItems gives no match.
            result = olItems?.FirstOrDefault(x => Equals(x[x.Length - 2], olItem[olItem.Length - 2]));
            return result != null;
        }
    }
}
