/*
 * Holds the result of one table search and loads its records in batches. The constructor asks the
 * provider for the identifiers of all matching records and marks each one as not loaded.
 * LoadRecordsAsync then fetches the next batch of unloaded identifiers by primary key, marks them
 * as loaded, appends the records and raises change events. IsBusy and a ManualResetEvent, both
 * changed under a lock on the instance, keep two batches from running at once: a second caller
 * waits for the running batch and then tries again.
 */
using braraVio.Search.Model;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;

namespace braraVio.Search
{
    [DebuggerDisplay("{Name} r:{RecordCount}")]
    public class TableResult : INotifyPropertyChanged
    {
        private bool _isBusy;
        /// <summary>
        /// The event starts set so that waiters pass when no batch is running. A batch resets it on
        /// start and sets it again in the finally block.
        /// </summary>
        private ManualResetEvent _mre = new ManualResetEvent(true);
        private string _query;
        private int _recordCount = 0;
        private int _visibleRecordsCount;
        private bool _tableHasNotDefaultWorkspace = false;
        /// <summary>
        /// This holds a copy of the table passed in, so later changes to the caller's TableModel or
        /// its columns do not alter the columns used for the batch searches.
        /// </summary>
        private TableModel _tblModel;
        private SQlDataBaseProvider _provider;
        public string Query
        {
            get { return _query; }
        }


        #region Properties
        /// <summary>
        /// Hält die geladenen Sätze
        /// </summary>
        public SmartCollection<object> Records { get; private set; } = new SmartCollection<object>();

        /// <summary>
        /// Hält den aktuellen Status einer Recordid (key) sowie ob diese schon geprüft worden ist (value) 
        /// </summary>
        public Dictionary<string, bool> UniqueKey
        {
            get;
            private set;
        } = new Dictionary<string, bool>();
        /// <summary>
        /// The identifier lookup runs synchronously in the constructor. A duplicate identifier from
        /// the provider makes Dictionary.Add throw. RecordCount equals the number of identifiers,
        /// for example 250, before any record is loaded.
        /// </summary>
        public TableResult(string query, TableModel tbl, SQlDataBaseProvider provider, CancellationTokenSource cts)
        {
            Name = tbl.Name;
            _provider = provider;
            _tblModel = tbl.Copy();
            _query = query;
            provider.GetUniqueRecordIdentifiers(tbl, query, cts).ForEach(x =>
           {
               UniqueKey.Add(x, false);
           });
            RecordCount = UniqueKey.Count();
        }

        public string Name { get; private set; }

        /// <summary>
        /// This is true once every identifier is loaded, and it is also true from the start when
        /// the search found no identifiers, because All over an empty set is true.
        /// </summary>
        public bool AllRecordsLoaded
        {
            get { return UniqueKey.All(k => k.Value); }
        }

        public bool IsBusy
        {
            get { return _isBusy; }
            set
            {
                if (value == _isBusy)
                {
                    return;
                }
                _isBusy = value;
                OnPropertyChanged();
            }
        }

        public int VisibleRecordsCount
        {
            get { return _visibleRecordsCount; }
            internal set
            {
                if (value == _visibleRecordsCount)
                {
                    return;
                }
                _visibleRecordsCount = value;
                OnPropertyChanged();
            }
        }

        public int RecordCount
        {
            get { return _recordCount; }
            internal set
            {
                if (value == _recordCount)
                {
                    return;
                }

                _recordCount = value;
                OnPropertyChanged();
            }
        }

        public bool TableHasNotDefaultWorkspace
        {
            get { return _tableHasNotDefaultWorkspace; }
            internal set
            {
                if (value == _tableHasNotDefaultWorkspace)
                {
                    return;
                }
                _tableHasNotDefaultWorkspace = value;
                OnPropertyChanged();
            }
        }
        #endregion

        #region Events
        public event EventHandler RecordsLoaded;

        private void OnRecordsLoaded()
        {
            // This counts all records appended so far and is set before RecordsLoaded, so handlers
            // already see the new count.
            VisibleRecordsCount = Records.Count();
            RecordsLoaded?.Invoke(this, EventArgs.Empty);
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public void OnPropertyChanged([CallerMemberName] string prop = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(prop));
        }

        #endregion

        public void LoadRecords(int count)
        {
            // Wait blocks the calling thread, and any exception from the batch arrives wrapped in
            // an AggregateException.
            LoadRecordsAsync(count).Wait();
        }

        public async Task LoadRecordsAsync(int count)
        {
            bool blocked = false;
            // Checking IsBusy and claiming it happen under one lock, so two callers cannot both
            // start a batch.
            lock (this)
            {
                if (IsBusy)
                {
                    blocked = true;
                }

                else
                {

                    IsBusy = true;
                    _mre.Reset();
                }
            }
            if (blocked)
            {
                // The event stays set while no batch runs, so a waiter that reaches WaitOne after
                // the batch has ended goes on at once.
                _mre.WaitOne();
                // The retry goes through the lock check again, because another waiter released by
                // the same Set may have started the next batch first.
                await LoadRecordsAsync(count);
                return;
            }
            try
            {
                // This takes up to count unloaded identifiers in dictionary enumeration order.
                // Example: with 250 identifiers and a count of 100, three calls load 100, 100 and
                // 50, and the third one raises the AllRecordsLoaded change.
                var keys = UniqueKey.Where(x => !x.Value).Take(count).Select(x => x.Key).ToList();
                var dd = await _provider.SearchByPrimaryKey(_tblModel, keys, ResultTypeEnum.Extendet | ResultTypeEnum.Api);
                // Taken from the provider after this batch's search, so it reflects the most
                // recent batch.
                TableHasNotDefaultWorkspace = _provider.TableHasNotDefaultWorkspace;
                // The keys are marked only after the fetch has succeeded; if SearchByPrimaryKey
                // throws, they stay false and the next call asks for them again.
                keys.ForEach(x =>
                {
                    UniqueKey[x] = true;
                });
                Records.AddRange(dd);
                if (UniqueKey.All(k => k.Value))
                {
                    OnPropertyChanged("AllRecordsLoaded");
                }
                OnRecordsLoaded();
            }
            catch (Exception e)
            {
                throw e;
            }
            finally
            {
                // This runs on failure as well, so IsBusy is cleared and waiters are released; the
                // lock keeps it consistent with the check at the start.
                lock (this)
                {
                    IsBusy = false;
                    _mre.Set();
                }
            }
        }
    }
}
