/*
 * Holds the shared dependencies and common steps for the item repositories. Subclasses supply
 * reading, single-item lookup, column selection and saving, while the base builds the IOlRead
 * request and matches rows by key.
 */
using System.Collections.Generic;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Office.Interop.Outlook;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;

namespace braraVio.Outlook.Synchronisation.DataAccess.Repositories.Outlook
{
    internal abstract class OlBaseRepository
    {
        protected readonly IInstanceFactory _factory;
        protected readonly IOutlookRepository _outlookRepository;
        protected abstract Task<IEnumerable<object[]>> GetOlItems(
            KeyValuePair<string, string[,]> fieldMappingsPair,
            CancellationToken token, string filter = null);
        protected abstract Task<object[]> GetOlItem(string[,] fieldMappings, object[] olItem, CancellationToken token);
        protected abstract void AddColumns(Table table, string[,] fieldMappings);
        protected abstract Task SaveOlItems(
            IEnumerable<object[]> items, IEnumerable<object[]> filteredItems, string[,] fieldMappings,
            INotifyIconPresenter viewModel);

        protected OlBaseRepository(IInstanceFactory factory, IOutlookRepository outlookRepository)
        {
            _factory = factory;
            _outlookRepository = outlookRepository;
        }

        protected virtual IOlRead GetOlRead(Folder targetFolder,
            KeyValuePair<string, string[,]> fieldMappingsPair, string filter, object tableContents)
        {
            // The request object comes from the factory. AddColumns is attached as a delegate
            // bound to the subclass override, so the reader calls back into the concrete
            // repository to set up the Outlook table's columns.
            var olData = _factory.Create<IOlRead>();
            olData.TargetFolder = targetFolder;
            olData.FieldMappingsPair = fieldMappingsPair;
            olData.Filter = filter;
            olData.TableContents = tableContents;
            olData.AddColumns = AddColumns;

            return olData;
        }

        /// <summary>
        /// Matches by the value in the second-to-last slot, using object.Equals so that boxed
        /// values compare by value and nulls do not throw. A null key or a null olItems gives
        /// false. With key 42, the first row whose second-to-last slot equals 42 is returned, and
        /// later duplicates are ignored.
        /// </summary>
        protected virtual bool TryFind(IEnumerable<object[]> olItems, object[] olItem, out object[] result)
        {
            result = null;

            if (olItem[olItem.Length - 2] != null)
            {
                result = olItems?.FirstOrDefault(x => 
                    Equals(x[x.Length - 2],
                           olItem[olItem.Length - 2]));
            }

            // The default of object[] is null, so this is true only when a row was found.
            return result != default;
        }
    }
}
