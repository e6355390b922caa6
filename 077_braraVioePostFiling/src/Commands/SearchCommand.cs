/*
 * Runs one search category over every search table for the currently selected fileable elements.
 * Execute gathers the elements and tables, then calls Search for each pair whose table
 * configuration has a category with this command's name and the element's data type. It then
 * publishes the records found, the values searched for and any errors to the shared FilingContext.
 * The context's connection events and the selection sources' events re-raise CanExecuteChanged.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Input;
using log4net;
using Microsoft.Practices.ServiceLocation;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing.Contexts;
using braraVio.ePost.Filing.Models;
using braraVio.ePost.Filing.Models.Serialization;
using braraVio.Interop.DbServer;
using braraVio.Interop.Extensions;

namespace braraVio.ePost.Filing.Commands
{
    /// <summary>
    /// Sucht zu den gewählten Elementen die Datensätze der Suchtabellen, deren Suchkategorie
    /// dieses Kommandos zum Datentyp des Elements passt: jeder Suchausdruck vergleicht einen
    /// Ausdruck der Tabelle mit dem Wert, den das Element auf seine Abfrage liefert. Die Treffer
    /// zeigt der Ablagekontext als Einstiegspunkte der Ablage.
    /// </summary>
    public sealed class SearchCommand : ICommand
    {
        /// <summary>
        /// One logger for the type; only the catch block of Execute writes to it.
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private readonly SearchCategory _category;
        private readonly FilingContext _context;
        private readonly IEnumerable<IElementSelectionSource> _selectionSources;

        public SearchCommand(SearchCategory category, FilingContext context, IEnumerable<IElementSelectionSource> selectionSources)
        {
            _category = category;
            _context = context;
            _selectionSources = selectionSources;
            // The handlers raise CanExecuteChanged so the bound UI asks CanExecute again whenever
            // the connection or a selection changes.
            _context.ConnectionStateChanged += (sender, e) => OnCanExecuteChanged();
            _selectionSources.ForEach(x => x.SelectionChanged += (sender, e) => OnCanExecuteChanged());
        }

        public event EventHandler CanExecuteChanged;

        public bool CanExecute(object parameter)
        {
            // True only while connected and while at least one source has at least one IFileable
            // selected; other selected objects do not count.
            return _context.IsConnected && _selectionSources.Any(x => x.SelectedElements.OfType<IFileable>().Any());
        }

        public void Execute(object parameter)
        {
            try
            {
                // Execute must run on the dispatcher thread, because it changes context state and
                // collections. The assertion comes before any state is changed.
                _context.DispatcherService.AssertDispatcherThread();
                _context.MatchActiveTenant();
                _context.Mode = FilingMode.Search;
                _context.ActivityState = ActivityState.Searching;
                _context.SearchMemory.LastSearchCommand = this;

                var elements = _selectionSources.SelectMany(x => x.SelectedElements).OfType<IFileable>().ToArray();
                var tables = _context.StructuredTableProvider.SearchTables.ToArray();
                var errors = new List<Exception>();

                // Cleared before the loop, so it holds only the values searched for in this run.
                _context.CurrentSearchValues.Clear();
                var results = new List<RecordInfo>();
                foreach (var element in elements)
                {
                    // BeginQuery and EndQuery enclose all of one element's queries across every
                    // table.
                    element.BeginQuery();
                    foreach (var table in tables)
                    {
                        // Names and type names are compared without regard to case. A table with
                        // no SearchCategories, or with no matching entry, is skipped for this
                        // element.
                        var category = table.SearchConfig.SearchCategories?.FirstOrDefault(x => string.Equals(x.Name, _category.Name, StringComparison.OrdinalIgnoreCase)
                                                                                             && string.Equals(x.TypeName, element.DataType, StringComparison.OrdinalIgnoreCase));
                        if (category != null) results.AddRange(Search(table, category, element, errors));
                    }
                    element.EndQuery();
                }

                // The previous results are replaced, not merged, even when this run finds nothing.
                _context.CurrentSearchResults.Clear();
                results.ForEach(_context.CurrentSearchResults.Add);
                _context.VisualizeSearchResults(results, elements);
                // One failed expression or table marks the run Erroneous, even when other tables
                // returned records.
                _context.ActivityState = errors.Count == 0 ? ActivityState.Idle : ActivityState.Erroneous;

                // Only the first record found across all elements and tables gets the focus.
                if (_context.IsAutoPositionEnabled && results.Count > 0)
                    _context.FocusRecord(results[0]);

                _context.Errors.Clear();
                errors.ForEach(x => _context.Errors.Add(new ErrorContext(x)));
            }
            catch (Exception ex)
            {
                // An exception that escapes the search replaces the whole error list with that
                // single error.
                Log.Error(ex.Message, ex);
                _context.Errors.Clear();
                _context.Errors.Add(new ErrorContext(ex));
                _context.ActivityState = ActivityState.Erroneous;
            }
        }

        /// <summary>
        /// Die Ausdrücke einer Gruppe werden mit OR verknüpft und ergeben eine Abfrage: der Ausdruck
        /// der Tabelle enthält den Wert des Elements, ohne Beachtung der Groß-/Kleinschreibung.
        /// </summary>
        private IEnumerable<RecordInfo> Search(TableInfo tableInfo, SearchCategory category, IFileable element, List<Exception> errors)
        {
            var result = new List<RecordInfo>();
            // Each COM object handed to pool.Infuse is held by the pool, which is disposed when
            // the block ends.
            using (var pool = new ComReleasePool())
            {
                var session = _context.SessionProvider.BackgroundSession;
                var tables = pool.Infuse(session.Tables);
                var table = pool.Infuse(tables[tableInfo.Name]);
                var parser = pool.Infuse(session.Parser);

                // Expressions sharing a GroupName form one query. Each group's hits are tagged
                // with that group's GroupInfo.
                foreach (var group in category.SearchExpressions.GroupBy(x => x.GroupName))
                {
                    var terms = new List<string>();
                    foreach (var expression in group)
                    {
                        // Only expressions for which CheckExpression returns -1 are used. Any
                        // other result skips the expression without recording an error.
                        if (parser.CheckExpression(expression.Value, out int _) != -1) continue;
                        if (!element.RespondsTo(expression.CompareTo))
                        {
                            errors.Add(new InvalidQueryException(element.DataType, expression.CompareTo));
                            continue;
                        }

                        var value = element.Query(expression.CompareTo);
                        // An object[] answer contributes only its string items; any other
                        // non-string answer becomes null. For ["A", 5, ""], "A" is the only
                        // reference kept, because the Where filter also drops null and empty
                        // values.
                        var references = value is object[] array ? array.OfType<string>() : new[] { value as string };
                        foreach (var reference in references.Where(x => !string.IsNullOrEmpty(x)))
                        {
                            _context.CurrentSearchValues.Add(reference);
                            // Double quotes are doubled inside the literal. A reference Ab"c gives
                            // LCase(expr) Like LCase("%Ab""c%").
                            var term = $"LCase({expression.Value}) Like LCase(\"%{reference.Replace("\"", "\"\"")}%\")";
                            // The record filter is added to each term, so hidden records stay out
                            // unless the context shows them.
                            terms.Add(!_context.ShowHiddenRecords && tableInfo.HasRecordFilter ? $"{term} And {tableInfo.RecordFilterExpression}" : term);
                        }
                    }

                    if (terms.Count == 0) continue;

                    // Two requests, record type and record label; their answers come back in rows
                    // 0 and 1 of the result.
                    Array requests = new object[] { pool.Infuse(table.GetRecordTypePrq("Datensatz")), pool.Infuse(table.GetRecordLabelPrq()) };
                    object[,] values;
                    try
                    {
                        // The second argument -1 and the flags are passed as they stand. With
                        // orgDbGetValuesIncludeOID set, each column also carries the record OID,
                        // which is read from row -2.
                        values = table.GetValues(ref requests, -1, OrgDbGetValuesEnum.orgDbGetValuesIntoVar + (int)OrgDbGetValuesEnum.orgDbGetValuesIncludeOID, string.Join(" OR ", terms)) as object[,];
                    }
                    catch (System.Runtime.InteropServices.COMException ex)
                    {
                        // A COM failure loses only this group's query. The error is kept, and the
                        // remaining groups still run.
                        errors.Add(ex);
                        continue;
                    }

                    if (values == null) continue;
                    var groupInfo = category.Groups?.FirstOrDefault(x => x.Name == group.Key);
                    // This sets Kind on the GroupInfo instance that the category holds, not on a
                    // copy.
                    if (groupInfo != null) groupInfo.Kind = GroupKind.Search;
                    // Dimension 1 counts the records found, one column each.
                    for (var i = 0; i < values.GetLength(1); i++)
                    {
                        result.Add(new RecordInfo
                        {
                            RecordOid = values[-2, i] as string,
                            ItemName = values[0, i] as string,
                            ItemExpression = values[1, i] as string,
                            TableName = tableInfo.Name,
                            Fileable = element,
                            Group = groupInfo ?? GroupInfo.Default
                        });
                    }
                }
            }

            return result;
        }

        private void OnCanExecuteChanged()
        {
            CanExecuteChanged?.Invoke(this, EventArgs.Empty);
        }
    }
}
