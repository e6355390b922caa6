/*
 * Presents database tables that hold PDF OLE documents in a checkable tree, and runs an
 * asynchronous conversion over the checked tables with progress reporting and cancellation. The
 * constructor builds five commands and starts loading the table list when Server.ODB is set. The
 * state flags (_isLoadingTables, TreeViewLoaded, IsConvertRunning) decide which commands may run,
 * and their setters call InvalidateCanExecute so bound buttons re-query. A conversion first checks
 * licensing and the PDF Packager setting, then awaits DataAccess with two Progress reporters and a
 * token that Abort cancels, and ends with a summary message box.
 */
using braraVio.Common.Diagnostics;
using braraVio.Common.Diagnostics.Decorators;
using braraVio.Components.PDF_Optimizer.Commands;
using braraVio.Components.PDF_Optimizer.Models;
using braraVio.Components.PDF_Optimizer.Properties;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Security.Principal;
using System.Threading;
using System.Windows;

namespace braraVio.Components.PDF_Optimizer.ViewModels
{
    internal class PdfOptimizerViewModel : ViewModelBase
    {
        /// <summary>
        /// Holds the table tree shown in the view; set to null while a reload is in progress.
        /// </summary>
        private List<OrgTableViewModel> _tablesWithDocuments;
        private bool _treeViewLoaded;
        /// <summary>
        /// Plain field rather than a notifying property, so code that changes it must call
        /// GetDocTablesCommand.InvalidateCanExecute itself.
        /// </summary>
        private bool _isLoadingTables;
        private bool _allRecords;
        private string _currentlyProcessedTable;
        /// <summary>
        /// A new source is created for each conversion run and disposed once the awaited conversion
        /// returns.
        /// </summary>
        private CancellationTokenSource _convertCancellationTokenSource;
        private bool _isConvertRunning;
        private int _convertPercent;
        private string _assemlbyVersion;

        /// <summary>
        /// Static, so each new instance reassigns the logger shared by all instances.
        /// </summary>
        private static log4net.ILog _logger;

        public List<OrgTableViewModel> TablesWithDocuments
        {
            get { return _tablesWithDocuments; }
            // There is no equality guard, so every assignment, including null followed by the
            // loaded list, re-queries SelectAll and Convert and raises a change notification.
            set
            {
                _tablesWithDocuments = value;
                SelectAllCommand.InvalidateCanExecute();
                ConvertCommand.InvalidateCanExecute();
                OnPropertyChanged(() => TablesWithDocuments);
            }
        }

        public bool TreeViewLoaded
        {
            get { return _treeViewLoaded; }
            set
            {
                // The guard skips redundant command re-queries and notifications when the value is
                // unchanged.
                if (value == _treeViewLoaded)
                {
                    return;
                }
                _treeViewLoaded = value;
                GetDocTablesCommand.InvalidateCanExecute();
                SelectAllCommand.InvalidateCanExecute();
                ConvertCommand.InvalidateCanExecute();
                OnPropertyChanged(() => TreeViewLoaded);
            }
        }

        public bool AllRecords
        {
            get { return _allRecords; }
            set
            {
                if (value == _allRecords)
                {
                    return;
                }
                _allRecords = value;
                OnPropertyChanged(() => AllRecords);
            }
        }

        public string CurrentlyProcessedTable
        {
            get { return _currentlyProcessedTable; }
            set
            {
                if (value == _currentlyProcessedTable)
                {
                    return;
                }
                _currentlyProcessedTable = value;
                OnPropertyChanged(() => CurrentlyProcessedTable);
            }
        }

        public string AssemblyVersion
        {
            get { return _assemlbyVersion; }
            set 
            { 
                _assemlbyVersion = value;
                OnPropertyChanged(() => AssemblyVersion);
            }
        }

        public bool IsConvertRunning
        {
            get { return _isConvertRunning; }
            set
            {
                if (value == _isConvertRunning)
                {
                    return;
                }
                // Re-queries all five commands: while running, only Abort is enabled, and after
                // the run the others are evaluated again.
                _isConvertRunning = value;
                ConvertCommand.InvalidateCanExecute();
                AbortCommand.InvalidateCanExecute();
                SelectAllCommand.InvalidateCanExecute();
                CloseCommand.InvalidateCanExecute();
                GetDocTablesCommand.InvalidateCanExecute();
                OnPropertyChanged(() => IsConvertRunning);
            }
        }

        public int ConvertPercent
        {
            get { return _convertPercent; }
            set
            {
                if (value == _convertPercent)
                {
                    return;
                }
                _convertPercent = value;
                OnPropertyChanged(() => ConvertPercent);
            }
        }

        public DelegateCommand GetDocTablesCommand { get; set; }
        public DelegateCommand SelectAllCommand { get; set; }
        public DelegateCommand ConvertCommand { get; set; }
        public DelegateCommand AbortCommand { get; set; }
        public DelegateCommand CloseCommand { get; set; }

        public PdfOptimizerViewModel()
        {
            // The logger is assigned before the commands are built, because the load started below
            // logs through it on failure.
            _logger = GetType().Logger();
            InitCommands();
            AssemblyVersion = Helper.GetAssemblyVersion();
            AllRecords = true;

            // The load method is async void, so the constructor returns at its first await without
            // waiting for the tables.
            if (Server.ODB != null && GetDocTablesCommand != null)
                GetDocTablesCommand.Execute(null);
        }

        private void InitCommands()
        {
            GetDocTablesCommand = new DelegateCommand(GetDocTablesExecuted, CanGetDocTables);
            SelectAllCommand = new DelegateCommand(SelectAllExecuted, CanSelectAll);
            ConvertCommand = new DelegateCommand(ConvertExecuted, CanConvert);
            AbortCommand = new DelegateCommand(AbortExecuted, CanAbort);
            CloseCommand = new DelegateCommand(CloseExecuted, CanClose);
        }

        private async void GetDocTablesExecuted(object obj)
        {
            // The flag is set before the re-query so that CanGetDocTables sees it and disables a
            // second concurrent load.
            _isLoadingTables = true;
            TreeViewLoaded = false;
            GetDocTablesCommand.InvalidateCanExecute();
            try
            {
                var dataAccess = new DataAccess();
                // Clearing the list first raises a notification so the view empties while the new
                // list is awaited.
                TablesWithDocuments = null;
                TablesWithDocuments = await dataAccess.GetTablesWithPdfOleDocuments();
                // Reached only on success; after an exception TreeViewLoaded stays false, which
                // keeps SelectAll and Convert disabled.
                TreeViewLoaded = true;
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                MessageBox.Show(ex.AllMessages(), "braraVio PDF-Optimizer", MessageBoxButton.OK, MessageBoxImage.Warning);
            }
            finally
            {
                // Runs on both paths, so Reload becomes available again even after a failed load.
                _isLoadingTables = false;
                GetDocTablesCommand.InvalidateCanExecute();
            }
        }

        private bool CanGetDocTables(object obj)
        {
            if (_isLoadingTables)
            {
                return false;
            }
            if (IsConvertRunning)
            {
                return false;
            }

            return true;
        }

        private void SelectAllExecuted(object obj)
        {
            // The command parameter must be a boxed bool; the same value is applied to each table
            // and each of its fields.
            bool command = (bool)obj;
            foreach (var t in TablesWithDocuments)
            {
                t.IsChecked = command;
                foreach (var f in t.Fields)
                {
                    f.IsChecked = command;
                }
            }
        }

        private bool CanSelectAll(object obj)
        {
            if (IsConvertRunning)
            {
                return false;
            }

            if (!TreeViewLoaded)
            {
                return false;
            }

            // A loaded but empty list (Count 0) disables the command, as does a null list.
            if (TablesWithDocuments != null && TablesWithDocuments.Count > 0)
            {
                return true;
            }
            return false;
        }

        private async void ConvertExecuted(object obj)
        {
            // Licensed users go straight on. Unlicensed users with free quota left see an
            // information message and continue, with isLicensed passed to the conversion.
            // Unlicensed users whose quota is consumed see a message and the method returns.
            bool isLicensed = Helper.IsLicensed();
            bool isFreeQuotaConsumed = Helper.IsFreeQuotaConsumed();
            if (!isLicensed && !isFreeQuotaConsumed)
            {
                string message = Resources.String_FeatureCodeIsRequired + Environment.NewLine
                    + Resources.String_FreeQuotaAvailable + Environment.NewLine
                    + Resources.String_PurchaseLicense;
                MessageBox.Show(message, "braraVio PDF-Optimizer", MessageBoxButton.OK, MessageBoxImage.Information);
                _logger.Info(message);
            }
            else if (!isLicensed && isFreeQuotaConsumed)
            {
                string message = Resources.String_FeatureCodeIsRequired + Environment.NewLine
                    + Resources.String_FreeQuotaConsumed + Environment.NewLine
                    + Resources.String_PurchaseLicense;
                MessageBox.Show(message, "braraVio PDF-Optimizer", MessageBoxButton.OK, MessageBoxImage.Information);
                _logger.Info(message);
                return;
            }

            try
            {
                // When PDFs are not handled as Packager, admins are asked with Yes as the default;
                // Yes changes the setting and No aborts. Other users are asked with No as the
                // default; No aborts and Yes continues without changing the setting.
                if (!Helper.IsPdfHandledAsPackager())
                {
                    if (Helper.IsUserAnAdmin())
                    {
                        if (MessageBox.Show(Resources.String_FromOleToPackagerQuestion1 + " " + Resources.String_FromOleToPackagerQuestion2 + Environment.NewLine +  Resources.String_FromOleToPackagerQuestion3,
                            "braraVio PDF-Optimizer", MessageBoxButton.YesNo, MessageBoxImage.Warning, MessageBoxResult.Yes) == MessageBoxResult.Yes)
                        {
                            Helper.ChangeOleToPackagerSetting();
                        }
                        else
                        {
                            return;
                        }
                    }
                    else
                    {
                        if (MessageBox.Show(Resources.String_FromOleToPackagerQuestion1 + " " + Resources.String_FromOleToPackagerQuestion2 + Resources.String_FromOleToPackagerQuestion4 + " " + Environment.NewLine + Resources.String_FromOleToPackagerQuestion5,
                            "braraVio PDF-Optimizer", MessageBoxButton.YesNo, MessageBoxImage.Warning, MessageBoxResult.No) == MessageBoxResult.No)
                        {
                            return;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                MessageBox.Show(ex.AllMessages(), "braraVio PDF-Optimizer", MessageBoxButton.OK, MessageBoxImage.Warning);
            }

            var dataAccess = new DataAccess();
            // Progress<T> captures the current synchronization context here, the UI thread, so
            // each table name is posted back to it.
            var updateCurrentlyProcessed = new Progress<string>(table => CurrentlyProcessedTable = table);

            var totalRecordsToConvert = 0;
            // Counts only tables that are checked and have at least one checked field; the sum of
            // their RecordsCount is the percentage denominator.
            var tablesToProcess = TablesWithDocuments.Where(t => t.IsChecked && t.Fields.Where(f => f.IsChecked).ToList().Count > 0).ToList();
            totalRecordsToConvert = tablesToProcess.Select(t => t.RecordsCount).Sum();
            var updateStatistical = new Progress<int>((int counter) =>
            {
                // Progress<int> posts each report to the context captured at construction, here
                // the UI thread, so ConvertPercent may be set directly. Example: 250 of 1000
                // records gives 25; 50 of 1000 gives 5, which is raised to 10, so the bar never
                // shows below 10 while running. When the checked tables hold no records,
                // totalRecordsToConvert is 0 and the bar shows 100.
                int convertPercent = totalRecordsToConvert > 0 ? counter * 100 / totalRecordsToConvert : 100;
                // Clamps the value to 10..100 before it is assigned.
                if (convertPercent > 100)
                    convertPercent = 100;
                else if (convertPercent < 10)
                    convertPercent = 10;
                ConvertPercent = convertPercent;
            });

            // AbortExecuted cancels this source; the token lets the conversion stop between
            // records or tables.
            _convertCancellationTokenSource = new CancellationTokenSource();
            // Setting this before the await disables Convert, SelectAll, Close and Reload and
            // enables Abort for the whole run.
            IsConvertRunning = true;
            // The full table list is passed, and the checked flags on tables and fields travel
            // with it.
            ConvertResult convertResult = await dataAccess.ConvertPdfsUsingSqlAsync(TablesWithDocuments, updateCurrentlyProcessed, updateStatistical, _convertCancellationTokenSource.Token, isLicensed);
            _convertCancellationTokenSource.Dispose();
            IsConvertRunning = false;

            // Clears the status line and progress bar once the run has ended.
            CurrentlyProcessedTable = "";
            ConvertPercent = 0;

            // The result's Exception, which can be null, decides whether the summary reads as
            // finished or as failed.
            MessageShow(convertResult.Exception, convertResult);
        }

        /// <summary>
        /// TreeViewLoaded is false until a load succeeds, so the Count check runs only after a
        /// successful load has set the list.
        /// </summary>
        private bool CanConvert(object obj)
        {
            if (IsConvertRunning)
            {
                return false;
            }
            if (!TreeViewLoaded)
            {
                return false;
            }
            return TablesWithDocuments.Count > 0;
        }

        private static void MessageShow(Exception ex, ConvertResult convertResult)
        {
            string msgPart1;
            // A user abort is reported as a normal finish. The type comparison is exact, so a
            // subclass such as TaskCanceledException takes the error branch.
            if (ex == null || ex.GetType() == typeof(OperationCanceledException))
            {
                msgPart1 = Resources.String_ConversionFinished;
            }
            else
            {
                msgPart1 = Resources.String_ConversionWithError;
            }

            // With an exception, its message follows the heading after a blank line; either way
            // two line breaks separate the heading from the counts.
            string msgPart2 = ex == null ? $"{msgPart1}{Environment.NewLine}{Environment.NewLine}" : $"{msgPart1}{Environment.NewLine}{Environment.NewLine}{ex.Message}{Environment.NewLine}{Environment.NewLine}";
            msgPart2 += $"{Resources.String_ProcessedDocuments} {convertResult.RecordProcessedCount}.{Environment.NewLine}" +
                $"{Resources.String_ConvertedDocuments} {convertResult.DocumentsConvertedCount}.{Environment.NewLine}";
            // The error line appears only when at least one record failed.
            if (convertResult.ErrorsCount > 0)
            {
                msgPart2 += $"{Resources.String_Error} {convertResult.ErrorsCount}.{Environment.NewLine}";
            }
            // The log path is shown only when something was converted or failed, since a run that
            // changed nothing leaves no detail worth reading.
            if (convertResult.ErrorsCount > 0 || convertResult.DocumentsConvertedCount > 0)
            {
                msgPart2 += Environment.NewLine + Resources.String_MoreInfoInLogFile + " " + Helper.GetLogPath() + ".";
            }
            MessageBox.Show(msgPart2, "braraVio PDF-Optimizer", MessageBoxButton.OK, MessageBoxImage.Information);
        }

        private void AbortExecuted(object obj)
        {
            _convertCancellationTokenSource.Cancel();
        }

        /// <summary>
        /// Abort is available exactly while a conversion runs, which is also the only time the
        /// token source is fresh.
        /// </summary>
        private bool CanAbort(object obj)
        {
            return IsConvertRunning;
        }

        private void CloseExecuted(object obj)
        {
        }

        /// <summary>
        /// Closing is disabled during a conversion.
        /// </summary>
        private bool CanClose(object obj)
        {
            return !IsConvertRunning;
        }
    }
}
