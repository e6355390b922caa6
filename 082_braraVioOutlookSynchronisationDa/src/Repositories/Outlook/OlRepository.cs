using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

using Castle.Windsor;

using Microsoft.Office.Interop.Outlook;

using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;

namespace braraVio.Outlook.Synchronisation.DataAccess.Repositories.Outlook {
  /// <summary>
  /// Implements outlook folders items storage abstract repository.
  /// </summary>
  internal abstract class OlRepository {

    /// <summary>
    /// IoC container. 
    /// </summary>
    protected readonly IWindsorContainer _container;

    /// <summary>
    /// Outlook repository instance.
    /// </summary>
    protected readonly IOutlookRepository _outlookRepository;

    /// <summary>
    /// Gets outlook items.
    /// </summary>
    /// <param name="fieldMappingsPair">
    /// Pair of targetFolderPath and 2-dimentional field mappings' array where the first element is array of outlook table column names and the second element is MSSQL destination columns used to perform corresponding values extraction from DB for non-equal outlook table items filtering and insertion.
    /// </param>
    /// <param name="token">
    /// Cancellation token instance.
    /// </param>
    /// <param name="filter">
    /// Filter string for outlook table items filtering.
    /// </param>
    /// <returns>
    /// <see cref="IEnumerable{T}"/> of outlook items. Each item is an object array that contains predefined related to Outlook items' properties set while the last two elements represent a record key.
    /// </returns>
    protected abstract Task<IEnumerable<object[]>> GetOlItems(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token, string filter = null);

    /// <summary>
    /// Gets outlook item.
    /// </summary>
    /// <param name="fieldMappings">
    /// 2-dimentional field mappings' array where the first element is array of outlook table column names and the second element is MSSQL destination columns used to perform corresponding values extraction from DB for non-equal outlook table items filtering and insertion.
    /// </param>
    /// <param name="olItem">
    /// Outlook item.
    /// </param>
    /// <param name="token">
    /// Cancellation token instance.
    /// </param>
    /// <returns>
    /// Outlook item. It should be an object array extended with predefined synchronized properties.
    /// </returns>
    protected abstract Task<object[]> GetOlItem(string[,] fieldMappings, object[] olItem, CancellationToken token);

    /// <summary>
    /// Adds columns to the outlook table that used for predefined items' synchronized properties extraction during full sync operation.
    /// </summary>
    /// <param name="table">
    /// Outlook table that columns should be added to.
    /// </param>
    /// <param name="fieldMappings">
    /// 2-dimentional field mappings' array where the first element is array of outlook table column names and the second element is MSSQL destination columns used to perform corresponding values extraction from DB for non-equal outlook table items filtering and insertion.
    /// </param>
    protected abstract void AddColumns(Table table, string[,] fieldMappings);

    /// <summary>
    /// Gets <see cref="IOlRead"/> instance.
    /// </summary>
    /// <param name="targetFolder">
    /// Target outlook folder.
    /// </param>
    /// <param name="fieldMappingsPair">
    /// Pair of targetFolderPath and 2-dimentional field mappings' array where the first element is array of outlook table column names and the second element is MSSQL destination columns used to perform corresponding values extraction from DB for non-equal outlook table items filtering and insertion.
    /// </param>
    /// <param name="filter">
    /// Filter string for outlook table items filtering.
    /// </param>
    /// <param name="tableContents">
    /// Outlook table contents that are used for filtering purposes.
    /// </param>
    /// <returns>
    /// <see cref="IOlRead"/> instance.
    /// </returns>
    protected virtual IOlRead GetOlRead(Folder targetFolder, KeyValuePair<string, string[,]> fieldMappingsPair, string filter, object tableContents) {
      // Every call resolves its own reader from the container, so each read is configured
      // separately. If IOlRead is registered with a shared lifestyle, two reads would overwrite
      // each other's settings.
      IOlRead olRead = _container.Resolve<IOlRead>();

      // Every property set here is per call. Setting them on a shared instance would leak the
      // folder, mappings, filter and contents of one read into another.
      olRead.TargetFolder = targetFolder;
      olRead.FieldMappingsPair = fieldMappingsPair;
      olRead.Filter = filter;
      olRead.TableContents = tableContents;
      // Hands the reader this repository's column-adding override as a delegate. The reader can
      // then add the derived class's sync columns to the table without knowing which repository it
      // belongs to.
      olRead.AddColumns = AddColumns;

      return olRead;
    }

    /// <summary>
    /// Validates existence of an outlook item by key.
    /// </summary>
    /// <param name="result">
    /// Existing item.
    /// </param>
    /// <returns>
    /// True if item found, otherwise - false.
    /// </returns>
    protected virtual bool TryFind(IEnumerable<object[]> olItems, object[] olItem, out object[] result) {
      // Set first because an out parameter must be assigned on every path. This also makes a null
      // key or a null collection report not found.
      result = null;

      // The key is compared at index Length - 2, the first of the two trailing key elements the
      // items carry. For a five-element item that is index 3. Only this element is compared, not
      // the last one. A null key on the incoming item skips the search, so items without a key
      // never match each other. Equals is the static object.Equals, so a boxed int 5 matches
      // another boxed int 5 but not a long 5. An empty olItem array throws an index exception.
      if (olItem[olItem.Length - 2] != null) result = olItems?.FirstOrDefault(x => Equals(x[x.Length - 2], olItem[olItem.Length - 2]));

      // Returns true on the first matching item. If keys are duplicated, the later items are never
      // returned.
      return result != null;
    }

    /// <summary>
    /// Saves outlook items.
    /// </summary>
    /// <param name="items">
    /// Outlook items. Each item is an object array predefined related to Outlook items' properties.
    /// </param>
    /// <param name="filteredItems">
    /// Filtered outlook items. Each item is an object array predefined related to Outlook items' properties.
    /// </param>
    /// <param name="fieldMappings">
    /// 2-dimentional field mappings' array where the first element is array of outlook table column names and the second element is MSSQL destination columns used to perform corresponding values extraction from DB for non-equal outlook table items filtering and insertion.
    /// </param>
    /// <param name="viewModel">
    /// Notification area view model instance.
    /// </param>
    protected abstract Task SaveOlItems(IEnumerable<object[]> items, IEnumerable<object[]> filteredItems, string[,] fieldMappings, INotifyIconPresenter viewModel);

    /// <summary>
    /// Initializes a new instance of the <see cref="OlRepository"/> class.
    /// </summary>
    /// <param name="container">
    /// IoC container.
    /// </param>
    /// <param name="outlookRepository">
    /// Outlook repository instance.
    /// </param>
    protected OlRepository(IWindsorContainer container, IOutlookRepository outlookRepository) {
      // Neither argument is checked for null. A null container only fails later, when GetOlRead
      // resolves a reader.
      _container = container;
      _outlookRepository = outlookRepository;
    }
  }
}
