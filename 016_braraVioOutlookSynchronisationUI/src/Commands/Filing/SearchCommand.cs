/*
 * Runs a search for the currently selected elements against the configured search tables and
 * publishes the matching records, search values and errors to a shared filing context. Init wires
 * the command to that context and its selection sources, so CanExecuteChanged is raised whenever
 * the connection or a selection changes. Execute runs on the dispatcher thread and takes two
 * passes in sequence: first it gathers the string values the elements return, then it queries each
 * table for each element. Each pass allows at most four concurrent tasks. Both passes use the
 * first search category whose name matches Category and whose data types are supported, and they
 * collect errors in a concurrent bag that replaces the context's error list at the end.
 */
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Enums.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Exceptions;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.UI;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.UIInfrastructure.Components;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Input;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Commands.Filing
{
    /// <summary>
    /// Query and processes a single search command.
    /// </summary>
    internal sealed class SearchCommand :
        NotifierOld, ISearchCommand<
        Models.DTO.Serialization.SearchCategory,
        Models.DTO.Serialization.SearchConfiguration,
        Models.DTO.Serialization.ImportConfiguration,
        Models.DTO.Serialization.GroupInfo,
        Models.DTO.Results.ItemCollectionChangedEventArgs>
    {
        /// <summary>
        /// Resolves every collaborator on demand (dispatcher, search memory, table provider,
        /// release pool, error and record objects) instead of holding each one in a field.
        /// </summary>
        private readonly IInstanceFactory _factory;

        /// <summary>
        /// Gets the BraraVio data types current supported by this search processor.
        /// </summary>
        /// <remarks>
        /// In-effect, the target search tables for this command must be configured
        /// accordingly, but nevertheless, an additional safety check is conducted
        /// to ensure that the knowledge is accurate.
        /// </remarks>
        /// <returns>The supported types at runtime.</returns>
        private readonly string[] SupportedDataTypes = {
            "braraVio.Appointment",
            "braraVio.Message",
            "braraVio.AppointmentConfirmation",
        };

        /// <summary>
        /// Occurs when changes occur that affect whether the command should execute.
        /// </summary>
        /// <remarks>
        /// This event is defined for asynchronous operations and may not actively
        /// utilized in this context.
        /// </remarks>
        public event EventHandler CanExecuteChanged;

        /// <summary>
        /// Instantiates a new instance of the <see cref="SearchCommand"/> class.
        /// </summary>
        /// <param name="sessionProvider">
        /// The session provider to query the active connection session.
        /// </param>
        /// <param name="factory">
        /// The instance factory to resolve the context element.
        /// </param>
        public SearchCommand(ISessionProvider sessionProvider, IInstanceFactory factory)
        {
            // Kept only so it can be exposed through the property; the per-table search resolves
            // its background session from the factory again.
            SessionProvider = sessionProvider;
            _factory = factory;
        }

        /// <summary>
        /// Gets or sets the name of the search catagory.
        /// </summary>
        public Models.DTO.Serialization.SearchCategory Category { get; set; }

        /// <summary>
        /// Gets or sets the filing context.
        /// </summary>
        public IFilingContext<
            Models.DTO.Serialization.SearchCategory,
            Models.DTO.Serialization.SearchConfiguration,
            Models.DTO.Serialization.ImportConfiguration,
            Models.DTO.Serialization.GroupInfo,
            Models.DTO.Results.ItemCollectionChangedEventArgs> FilingContext { get; set; }

        /// <summary>
        /// Gets or sets the element selection source.
        /// </summary>
        public IEnumerable<IElementSelectionSource> SelectionSources { get; set; }

        /// <summary>
        /// Gets the session provider.
        /// </summary>
        public ISessionProvider SessionProvider { get; }

        /// <summary>
        /// Initialize the command.
        /// </summary>
        /// <param name="filingContext">
        /// The filing context.
        /// </param>
        /// <param name="selectionSources">
        /// The element selection sources.
        /// </param>
        /// <param name="category">
        /// The name of the search category.
        /// </param>
        public void Init(
            IFilingContext<
                Models.DTO.Serialization.SearchCategory,
                Models.DTO.Serialization.SearchConfiguration,
                Models.DTO.Serialization.ImportConfiguration,
                Models.DTO.Serialization.GroupInfo,
                Models.DTO.Results.ItemCollectionChangedEventArgs> filingContext,
            IEnumerable<IElementSelectionSource> selectionSources,
            Models.DTO.Serialization.SearchCategory category)
        {
            // Init must run before CanExecute or Execute, because both dereference FilingContext
            // and SelectionSources without null checks.
            Category = category;
            FilingContext = filingContext;
            // The handlers are anonymous lambdas that are never detached, so each further Init
            // call adds another subscription and raises the event once more per change.
            FilingContext.ConnectionStateChanged += (sender, e) => OnCanExecuteChanged();

            SelectionSources = selectionSources;
            // A selection change in any source raises CanExecuteChanged, so bound UI asks
            // CanExecute again.
            SelectionSources.ForEach(x => x.SelectionChanged += (sender, e) => OnCanExecuteChanged());
        }

        /// <summary>
        /// Determines whether the command can execute.
        /// </summary>
        /// <param name="parameter">
        /// The parameter to use if command requires it.
        /// </param>
        /// <returns>
        /// true if the command can execute; otherwise, false.
        /// </returns>
        public bool CanExecute(object parameter)
        {
            // The command is executable only while connected and while at least one source has at
            // least one selected element; an empty source list gives false.
            if (FilingContext.IsConnected)
            {
                return SelectionSources.Any(x => x.SelectedElements.Any());
            }

            return false;
        }

        /// <summary>
        /// Executes the command.
        /// </summary>
        /// <param name="parameter">
        /// The parameter to use if command requires it.
        /// </param>
        public async void Execute(object parameter)
        {
            // Execute must run on the dispatcher thread because it sets FilingContext state and
            // refills its collections directly.
            _factory.Create<IDispatcherService>().AssertDispatcherThread();
            // The elements to search are taken from selection sources resolved here from the
            // factory, which need not be the SelectionSources assigned in Init that drive
            // CanExecute.
            var selections = _factory.Create<IEnumerable<IElementSelectionSource>>();

            try
            {
                FilingContext.MatchActiveTenant(null, false);

                // Mode and ActivityState are set before any query and move to SearchCompleted only
                // after the results are published; if an exception occurs, the state stays at
                // whatever was last set.
                FilingContext.Mode = FilingMode.Search;
                FilingContext.ActivityState = ActivityState.PreSearch;

                // The command is recorded as the last search before any query runs, so it stays
                // remembered even if the search then fails.
                RememberCurrentSearch();

                var tables = QuerySearchTables();

                // Flattens the selections of all sources and keeps only IFileable elements; an
                // element selected in two sources appears twice and is queried twice.
                var elements = selections
                    .SelectMany(x => x.SelectedElements)
                    .OfType<IFileable>()
                    .ToArray();

                // Materialises the tables once, reusing the array when the provider already
                // returned one, so that both passes enumerate the same sequence.
                var tableInfos = tables as ITableInfo<
                    Models.DTO.Serialization.SearchConfiguration,
                    Models.DTO.Serialization.ImportConfiguration>[] ?? tables.ToArray();

                // Shared by the concurrently running per-table searches, which is why it is a
                // thread-safe bag.
                var errors = new ConcurrentBag<IOrgErrorsAndWarnings>();

                // The search values are computed and stored in the context before the record
                // search starts; the two passes never overlap.
                await PrepareSearchAsync(tableInfos, elements);

                var results = await SearchAsync(tableInfos, elements, errors);

                // Overwrite the search results since searches in the ostore are unique with respect to the group rendering.
                FilingContext.CurrentSearchResults.Clear();
                FilingContext.CurrentSearchResults.AddRange(results);
                FilingContext.VisualizeSearchResults(results, elements);

                FilingContext.ActivityState = ActivityState.SearchCompleted;

                // Optionally focus on the first search match.
                if (FilingContext.IsAutoPositionEnabled)
                {
                    // Results come from a ConcurrentBag, so the "first" result follows no ranking
                    // or table order.
                    var selection = FilingContext.CurrentSearchResults.FirstOrDefault();
                    if (selection != null)
                    {
                        FilingContext.FocusRecord(selection);
                    }
                }

                // Replaces the error list even when the bag is empty, which clears the errors left
                // by a previous search.
                DisplayErrorsIfAny(errors);
            }
            catch(Exception ex)
            {
                // The failure is reported in the error list so the search does not end silently.
                var orgException = _factory.Create<IOrgException>();
                orgException.Init(ex.Message);
                // An exception in any step above replaces the error list with this single message;
                // anything already published to the context stays there.
                DisplayErrorsIfAny(new IOrgErrorsAndWarnings[] { orgException });
            }
        }

        private void OnCanExecuteChanged()
        {
            CanExecuteChanged?.Invoke(this, EventArgs.Empty);
        }

        private void RememberCurrentSearch()
        {
            _factory.Create<ISearchMemory>().LastSearchCommand = this;
        }

        private IEnumerable<ITableInfo<
            Models.DTO.Serialization.SearchConfiguration,
            Models.DTO.Serialization.ImportConfiguration>> QuerySearchTables()
        {
            // Returns whatever search tables the provider exposes; whether each category is
            // supported is still checked per element through FilterByCategory.
            return _factory.Create<IStructuredTableProvider<
                Models.DTO.Serialization.SearchConfiguration,
                Models.DTO.Serialization.ImportConfiguration>>().SearchTables;
        }

        private async Task PrepareSearchAsync(IEnumerable<ITableInfo<
            Models.DTO.Serialization.SearchConfiguration,
            Models.DTO.Serialization.ImportConfiguration>> tables, IEnumerable<IFileable> elements)
        {
            // Asserted again because CurrentSearchValues is cleared and refilled after the await.
            _factory.Create<IDispatcherService>().AssertDispatcherThread();

            var searchValues = await QuerySearchValuesAsync(tables, elements);

            // The old values are cleared only after the new ones have been gathered.
            FilingContext.CurrentSearchValues.Clear();
            FilingContext.CurrentSearchValues.AddRange(searchValues);
        }

        private async Task<List<string>> QuerySearchValuesAsync(IEnumerable<ITableInfo<
            Models.DTO.Serialization.SearchConfiguration,
            Models.DTO.Serialization.ImportConfiguration>> tables, IEnumerable<IFileable> fileables)
        {
            // Collects strings from every table/element pair, duplicates included; the order is
            // unspecified.
            var results = new ConcurrentBag<string>();
            // Limits concurrent ProcessQueryAsync calls to four. The loop awaits a free slot
            // before starting each pair, and ProcessQueryAsync gives the slot back in its finally
            // block.
            var semaphore = new SemaphoreSlim(initialCount: 4);
            var tasks = new List<Task>();

            // Builds the table-major cross product; for example, two tables and three elements
            // give six pairs, each started as soon as a slot is free.
            foreach (var (table, fileable) in tables.SelectMany(t => fileables,
                (t, f) => (Table: t, Fileable: f)))
            {
                await semaphore.WaitAsync();

                tasks.Add(ProcessQueryAsync(table, fileable, results, semaphore));
            }

            await Task.WhenAll(tasks);
            return results.ToList();
        }

        private async Task ProcessQueryAsync(
            ITableInfo<Models.DTO.Serialization.SearchConfiguration, Models.DTO.Serialization.ImportConfiguration> table,
            IFileable fileable,
            ConcurrentBag<string> results,
            SemaphoreSlim semaphore) 
        {
            try
            {
                // Uses only the first category of this table that matches by name and supported
                // types; if none matches, this pair contributes nothing.
                var category = table.SearchConfig.SearchCategories.FirstOrDefault(x => FilterByCategory(x, fileable));
                if (category is null)
                {
                    return;
                }

                // Each expression's errors are swallowed by the inner catch, so one failing
                // expression does not stop the rest and EndQuery is still reached. Only a failing
                // BeginQuery skips EndQuery.
                await fileable.BeginQuery();

                foreach (var expression in category.SearchExpressions)
                {
                    try
                    {
                        if (!fileable.RespondsTo(expression.CompareTo))
                        {
                            continue; // Not applicable to this element type
                        }

                        var values = await fileable.Query(expression.CompareTo);

                        // A single string is added as is, the string elements of an object array
                        // are added, and anything else, including null, is ignored.
                        switch (values)
                        {
                            case string sv:
                                results.Add(sv);
                                break;
                            case object[] oa:
                                {
                                    foreach (var element in oa)
                                    {
                                        if (element is string s)
                                            results.Add(s);
                                    }

                                    break;
                                }
                        }
                    }
                    catch (Exception)
                    {
                        // Omitted
                    }
                }
                
                fileable.EndQuery();
            }
            catch(Exception)
            {
                // Omitted.
            }
            finally
            {
                // Releasing in finally keeps the slot count right on the early return and on
                // errors; otherwise the loop above would wait forever once four slots had leaked.
                semaphore.Release();
            }
        }

        private async Task<IEnumerable<IRecordInfo<Models.DTO.Serialization.GroupInfo>>> SearchAsync(
            IEnumerable<ITableInfo<
                Models.DTO.Serialization.SearchConfiguration,
                Models.DTO.Serialization.ImportConfiguration>> tables,
            IEnumerable<IFileable> fileables,
            ConcurrentBag<IOrgErrorsAndWarnings> errors)
        {
            var results = new ConcurrentBag<IRecordInfo<Models.DTO.Serialization.GroupInfo>>();
            var tasks = new List<Task>();
            var semaphore = new SemaphoreSlim(initialCount: 4);

            // Every element gets BeginQuery before any table search starts. A BeginQuery failure
            // propagates to the catch in Execute.
            foreach (var x in fileables)
            {
                await x.BeginQuery();
            }

            foreach (var table in tables)
            {
                foreach (var fileable in fileables)
                {
                    await semaphore.WaitAsync();

                    // Task.Run moves each pair's search off the calling context, and the finally
                    // block frees the slot even if the search throws.
                    tasks.Add(Task.Run(async () =>
                    {
                        try
                        {
                            var result = await SearchAsync(table, fileable, errors);

                            foreach (var item in result)
                                results.Add(item);
                        }
                        finally
                        {
                            semaphore.Release();
                        }
                    }));
                }
            }

            // Wait for all tasks to complete.
            await Task.WhenAll(tasks);
            // EndQuery is called for each element only after all searches have finished; if
            // WhenAll throws, this line is not reached.
            fileables.ForEach(x => x.EndQuery());

            return results.ToList();
        }

        private async Task<IEnumerable<IRecordInfo<Models.DTO.Serialization.GroupInfo>>> SearchAsync(
            ITableInfo<Models.DTO.Serialization.SearchConfiguration, Models.DTO.Serialization.ImportConfiguration> tableInfo,
                IFileable fileable, ConcurrentBag<IOrgErrorsAndWarnings> errors)
        {
            // Builds one database filter per expression group of the matching category by OR-ing a
            // case-insensitive Like clause for each string value the element returns. Each record
            // the filter returns becomes a record info tagged with its table, element and group.
            var resultList = new List<IRecordInfo<Models.DTO.Serialization.GroupInfo>>();

            // Objects passed to pool.Infuse belong to the pool, which is disposed when this block
            // ends, including on the early return and after caught exceptions.
            using (var pool = _factory.Create<IComReleasePool>())
            {
                try
                {
                    var category = tableInfo.SearchConfig.SearchCategories.FirstOrDefault(x => FilterByCategory(x, fileable));
                    if (category is null)
                    {
                        return resultList;
                    }

                    var baseDb = _factory.Create<ISessionProvider>().BackgroundSession;
                    var dbTables = pool.Infuse(baseDb.Tables);
                    var table = pool.Infuse(dbTables[tableInfo.Name]);
                    var parser = table.Parent.Parent.Parser;
                    // The query list names two fields, the record type for "Datensatz" and the
                    // record label; they come back as fields 0 and 1 of each result row.
                    var recordType = pool.Infuse(table.GetRecordTypePrq("Datensatz"));
                    var recordLabel = pool.Infuse(table.GetRecordLabelPrq());
                    var query = new List<object>
                    {
                        recordType, recordLabel
                    };

                    // Expression grouping is in-effect to construct a more compact result query.
                    var expressionGroup = category.SearchExpressions.GroupBy(x => x.GroupName);
                    // For example, group A with two expressions and group B with one give two
                    // GetValues calls, and each record is tagged with its own group.
                    foreach (var group in expressionGroup)
                    {
                        // One error object per group; any failure reported in this group goes
                        // through it.
                        var orgEx = _factory.Create<IOrgException>();
                        var compositeExpression = string.Empty;
                        foreach (var expression in group)
                        {
                            // NOTICE: Hence, these expressions are already verified. -1 means the expression is valid.
                            if (parser.CheckExpression(expression.Value, out int _) == -1)
                            {
                                // If we are here, then we are operating on a metadata item, where the query expression is valid
                                // in the context of the current search object. So we can proceed...
                                try
                                {
                                    // The request is created and evaluated only as a trial; if
                                    // that throws, the expression is skipped without any error
                                    // entry.
                                    parser.CreateRequest(expression.Value, default(OrgDbCreateRequestEnum))
                                        .Evaluate(default(OrgDbFieldEvalModesEnum));
                                }
                                catch
                                {
                                    continue;
                                }

                                List<object> references = new();

                                // The item expression is *evaluable* - we can proced to obtain the query value
                                if (fileable.RespondsTo(expression.CompareTo))
                                {
                                    // An array result adds all its elements and any other non-null
                                    // value adds one entry; only the string entries become clauses
                                    // later.
                                    var value = await fileable.Query(expression.CompareTo);
                                    if (value is object[] vr)
                                    {
                                        references.AddRange(vr);
                                    }
                                    else
                                    {
                                        if (value is not null)
                                            references.Add(value);
                                    }
                                }
                                else
                                {
                                    // An element that cannot answer the expression's key is
                                    // reported, and the expression is skipped.
                                    var msg = $"Export of type '{fileable.DataType}' does not respond to key '{expression.CompareTo}'.";
                                    orgEx.Init(msg);
                                    errors.Add(orgEx);
                                    continue;
                                }

                                foreach (var reference in references.OfType<string>())
                                {
                                    // Double quotes are doubled so that the value stays inside its
                                    // quoted Like literal; for example, ab"c becomes ab""c.
                                    var escaped = reference.Replace("\"", "\"\"");
                                    // When hidden records are not shown and the table has a record
                                    // filter, that filter is ANDed into every clause; for example,
                                    // value abc on expression X gives LCase(X) Like LCase("%abc%")
                                    // And the filter.
                                    var lowCaseExp = !FilingContext.ShowHiddenRecords && tableInfo.HasRecordFilter
                                        ? $"LCase({expression.Value}) Like LCase(\"%{escaped}%\") And {tableInfo.RecordFilterExpression}"
                                        : $"LCase({expression.Value}) Like LCase(\"%{escaped}%\")";

                                    // Each clause ends with " OR "; the four trailing characters
                                    // are cut off below.
                                    compositeExpression += $"{lowCaseExp} OR ";
                                }
                            }
                        }
                        // A length of at least four means at least one clause was added; an empty
                        // string means this group sends no query.
                        if (compositeExpression.Length >= 4)
                        {
                            compositeExpression = compositeExpression.Substring(0, compositeExpression.Length - 4);

                            // GetValues takes the field list by reference as an Array, so a fresh
                            // array is built for every call.
                            Array @params = query.ToArray();
                            object values = null;
                            try
                            {
                                values = table.GetValues(ref @params, -1,
                                        OrgDbGetValuesEnum.ORGDB_GETVALUES_RECORD_OID | OrgDbGetValuesEnum.ORGDB_GETVALUES_ENCODE_OUTPUT,
                                        compositeExpression);
                            }
                            catch (System.Runtime.InteropServices.COMException ex)
                            {
                                // A COM failure affects only this group: it is reported and the
                                // next group is tried.
                                orgEx.Init(ex.Message);
                                errors.Add(orgEx);
                                continue;
                            }

                            // Any result other than a two-dimensional object array yields no
                            // records. The second dimension counts the records, and the OID is
                            // read at first-dimension index -2, while indexes 0 and 1 hold the two
                            // requested fields.
                            if (values is object[,] vc)
                            {
                                var nRecords = vc.GetLength(1);

                                for (int i = 0; i < nRecords; i++)
                                {
                                    var re = _factory.Create<IRecordInfo<Models.DTO.Serialization.GroupInfo>>();
                                    re.RecordOid = vc[-2, i] as string;
                                    re.ItemName = vc[0, i] as string;
                                    re.ItemExpression = vc[1, i] as string;
                                    re.TableName = tableInfo.Name;
                                    re.Fileable = fileable;
                                    // The group is found by the expression group's key, and the
                                    // matched configuration object itself is marked as a search
                                    // group.
                                    re.Group = category.Groups.FirstOrDefault(x => x.Name == group.Key);
                                    if (re.Group != null)
                                    {
                                        re.Group.Kind = API.Enums.BraraVio.GroupKind.Search;
                                    }
                                    resultList.Add(re);
                                }
                            }
                        }
                    }
                }
                catch (Exception ex) // Unable to query the data base.
                {
                    // Any other failure ends this pair's search and is reported; records collected
                    // before it are still returned.
                    var orgException = _factory.Create<IOrgException>();
                    orgException.Init(ex.Message);
                    errors.Add(orgException);
                }
            }

            return resultList;
        }

        private bool FilterByCategory(Models.DTO.Serialization.SearchCategory x, IFileable element)
        {
            // A category matches when its name equals Category's name ignoring case and both its
            // TypeName and the element's DataType are listed in SupportedDataTypes.
            return string.Compare(x.Name, Category.Name, StringComparison.OrdinalIgnoreCase) == 0 &&
                ContainsSupportedDataType(x.TypeName, element.DataType);
        }

        private bool ContainsSupportedDataType(params string[] types)
        {
            foreach (var x in types)
            {
                // Matching is exact and case-sensitive; an empty type list yields true.
                if (!SupportedDataTypes.Contains(x))
                {
                    return false;
                }
            }

            return true;
        }

        private void DisplayErrorsIfAny(IEnumerable<IOrgErrorsAndWarnings> errors)
        {
            _factory.Create<IDispatcherService>().AssertDispatcherThread();

            // Replaces rather than appends; an empty input leaves the list empty, and each entry
            // is wrapped in its own error context.
            FilingContext.Errors.Clear();
            FilingContext.Errors.AddRange(errors.Select(x =>
                {
                    var ec = _factory.Create<IErrorContext>();
                    ec.Exception = x;
                    return ec;
                }));
        }

        /// <summary>
        /// Treats two records as equal when both RecordOid and TableName are equal as strings;
        /// GetHashCode XORs both string hashes with a constant and throws when either value is
        /// null.
        /// </summary>
        private class RecordInfoEqualityComparer : IEqualityComparer<IRecordInfo<Models.DTO.Serialization.GroupInfo>>
        {
            public bool Equals(IRecordInfo<Models.DTO.Serialization.GroupInfo> x, IRecordInfo<Models.DTO.Serialization.GroupInfo> y)
            {
                return x.RecordOid == y.RecordOid &&
                       x.TableName == y.TableName;
            }

            public int GetHashCode(IRecordInfo<Models.DTO.Serialization.GroupInfo> obj)
            {
                return obj.RecordOid.GetHashCode() ^
                       obj.TableName.GetHashCode() ^
                       12;
            }
        }
    }
}
