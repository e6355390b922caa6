/*
 * Acts as the WPF view model for a full-text search over the tables of an open database: it builds
 * search commands, runs one background task per marked table, and collects the tables that return
 * hits into Tables. A SQlDataBaseProvider created in the constructor does all database work, and
 * the view model copies its table and column flags to and from the profiles held in Config.
 * Loading a profile writes its flags onto Provider.Tables, and saving reads them back, so those
 * model objects are the shared state between search, profile editing and the UI. IsBusy,
 * IsCanceled and the cancellation token source together track one running search at a time.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using braraVio.Common.Diagnostics;
using braraVio.Interop.Data;
using braraVio.Interop.DbServer;
using braraVio.Search.Application.Model;
using braraVio.Search.Application.Properties;
using braraVio.Search.Config;
using braraVio.Search.Model;
using log4net;

namespace braraVio.Search.Application
{
    public class MainViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// One logger is shared by every instance; errors caught in commands are logged here
        /// instead of being rethrown to WPF.
        /// </summary>
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(MainViewModel));


        private string _appTitle;
        private string _searchText;
        private string _lastSearchedText;
        private bool _isBusy;
        private bool _isCanceled;
        private bool _isLoaded;
        private bool _isTeddyMode;
        private bool _isConfigVisible;
        private bool _onlySearchCurrentTable;
        private bool _searchDocuments;
        private bool _searchPhoneNumbers;
        private bool _databaseHasDocumentTrigger;
        private bool _databaseHasDocumentRelations;
        private bool _databaseHasValidProfileTable;
        private bool _databaseHasAddonConfig;
        private bool _databaseLicenseHasFtFeatureCode;
        private int _searchTableCount;
        private int _searchedTableCount;
        /// <summary>
        /// Host application object for the open database; it supplies the active table, users,
        /// permissions, workspaces and record marking used by the commands.
        /// </summary>
        private readonly Interop.Data.Application _orgDataApplication;
        private Config.Config _config;
        /// <summary>
        /// Replaced after every cancel, so each search after a cancel gets a fresh, uncancelled
        /// source; _token always mirrors the current source's Token.
        /// </summary>
        private CancellationTokenSource _tokenSource;
        private CancellationToken _token;
        /// <summary>
        /// Backing delegate for the explicit PropertyChanged event, so OnPropertyChanged can raise
        /// it with the null-conditional call.
        /// </summary>
        private PropertyChangedEventHandler _propertyChanged;
        private HelpWindow _helpWindow;

        public event PropertyChangedEventHandler PropertyChanged
        {
            add => _propertyChanged += value;
            remove => _propertyChanged -= value;
        }

        /// <summary>
        /// CallerMemberName fills prop with the calling property's name; callers outside a setter
        /// pass the name explicitly, as with "RecordCount".
        /// </summary>
        private void OnPropertyChanged([CallerMemberName] string prop = "")
        {
            _propertyChanged?.Invoke(this, new PropertyChangedEventArgs(prop));
        }

        public string AppTitle
        {
            get => _appTitle;
            set => SetPropertyValue(ref _appTitle, value);
        }

        public string LastSearchedText
        {
            get => _lastSearchedText;
            set => SetPropertyValue(ref _lastSearchedText, value);
        }

        public bool IsTeddyMode
        {
            get => _isTeddyMode;
            set => SetPropertyValue(ref _isTeddyMode, value);
        }
        public SQlDataBaseProvider Provider { get; }

        /// <summary>
        /// Base page size for loading result rows; the load commands use 1, 2, 5 and 10 times this,
        /// giving 10, 20, 50 and 100 rows.
        /// </summary>
        public int LoadRecordCount => 10;
        public int LoadMuchRecordCount => 1000;

        /// <summary>
        /// Computed from the current results, so it raises no change by itself; every place that
        /// alters Tables or their counts raises "RecordCount" by hand.
        /// </summary>
        public int RecordCount => Tables.Sum(x => x.RecordCount);

        public SmartCollection<TableResultModel> Tables { get; private set; } = new SmartCollection<TableResultModel>();

        public Config.Config Config
        {
            get => _config;
            set
            {
                if (Equals(value, _config))
                    return;
                _config = value;
                OnPropertyChanged();
            }
        }
        public int SearchedTableCount
        {
            get => _searchedTableCount;
            set => SetPropertyValue(ref _searchedTableCount, value); }

        public int SearchTableCount
        {
            get => _searchTableCount;
            set
            {
                if (value == _searchTableCount)
                    return;
                _searchTableCount = value;
                OnPropertyChanged();
            }
        }


        /// <summary>
        /// Changing IsBusy refreshes CanExecute on both search commands, since SearchCommand is
        /// disabled while busy and CancelSearchCommand depends on IsBusy together with IsCanceled.
        /// </summary>
        public bool IsBusy
        {
            get => _isBusy;
            set
            {
                if (_isBusy == value)
                    return;
                _isBusy = value;

                (SearchCommand as RelayCommand)?.OnCanExecuteChanged();
                (CancelSearchCommand as RelayCommand)?.OnCanExecuteChanged();
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Set by CancelCurrentSearch and cleared at the start of the next search or by
        /// ResetSearch, so it stays true after the cancelled tasks finish.
        /// </summary>
        public bool IsCanceled
        {
            get => _isCanceled;
            set
            {
                if (_isCanceled == value)
                    return;
                _isCanceled = value;
                (CancelSearchCommand as RelayCommand)?.OnCanExecuteChanged();
                OnPropertyChanged();
            }
        }


        public ICommand LoadCurrentConfigCommand { get; private set; }
        public ICommand UpdateCurrentConfigCommand { get; private set; }

        public bool IsConfigVisible {
            get => _isConfigVisible;
            set
            {
                if (value == _isConfigVisible) return;
                _isConfigVisible = value;
                OnPropertyChanged();
            }
        }
        public ICommand SearchCommand { get; private set; }

        public ICommand CancelSearchCommand { get; private set; }

        public ICommand LoadRecordsCommand { get; private set; }
        public ICommand LoadMoreRecordsCommand { get; private set; }
        public ICommand Load2TimesMoreRecordsCommand { get; private set; }
        public ICommand Load5TimesMoreRecordsCommand { get; private set; }
        public ICommand Load10TimesMoreRecordsCommand { get; private set; }
        public ICommand LoadMuchMoreRecordsCommand { get; private set; }
        public ICommand ShowQueryDebugInformation { get; private set; }
        public ICommand EditProfilesCommand { get; private set; }
        public ICommand ShowTriggerMissingMessage { get; private set; }
        public ICommand ShowDocumentRelationsMissingMessage { get; private set; }
        public ICommand ToggleSearchCommand { get; private set; }
        public ICommand MarkTablesForSelectionCommand { get; private set; }
        public ICommand UnMarkTablesForSelectionCommand { get; private set; }
        public ICommand DeleteProfileCommand { get; private set; }
        public ICommand CopyProfileCommand { get; private set; }
        public ICommand NewProfileCommand { get; private set; }
        public ICommand LoadDefaultProfilesCommand { get; private set; }
        public ICommand EditShareCommand { get; private set; }
        public ICommand MarkRecords { get; set; }

        public ICommand HelpCommand { get; private set; }
        public ICommand SwitchPonyMode { get; private set; }

        /// <summary>
        /// Switching this on loads the default profile into Config and applies it to the tables;
        /// switching it off reloads nothing.
        /// </summary>
        public bool OnlySearchCurrentTable
        {
            get => _onlySearchCurrentTable;
            set
            {
                if (value == _onlySearchCurrentTable) return;
                _onlySearchCurrentTable = value;
                OnPropertyChanged();
                // LoadCurrentConfig can set this property back to false when the current profile
                // is not named "Alles*", which re-enters the setter with a changed value.
                if (_onlySearchCurrentTable)
                {
                    this.Config.LoadDefault();
                    LoadCurrentConfig();
                }
            }
        }

        public bool SearchDocuments
        {
            get => _searchDocuments;
            set
            {
                if (value == _searchDocuments) return;
                _searchDocuments = value;
                OnPropertyChanged();
                // The flag is handed to the provider, which reads it when it builds the search
                // queries.
                Provider.SearchDocuments = value;
            }
        }

        public bool SearchPhoneNumbers
        {
            get => _searchPhoneNumbers;
            set
            {
                if (value == _searchPhoneNumbers) return;
                _searchPhoneNumbers = value;
                OnPropertyChanged();
                // Only turning the option on loads the phone number profile; turning it off keeps
                // the flags that profile set.
                if (_searchPhoneNumbers)
                {
                    this.Config.LoadPhoneNumber();
                    LoadCurrentConfig();
                }
            }
        }
        public string SearchText
        {
            get => _searchText;
            set
            {
                if (value == _searchText)
                    return;
                _searchText = value;
                OnPropertyChanged();
                (SearchCommand as RelayCommand)?.OnCanExecuteChanged();
            }
        }
        public bool IsLoaded
        {
            get => _isLoaded;
            private set
            {
                if (value == _isLoaded)
                    return;
                _isLoaded = value;
                OnPropertyChanged();
            }
        }

        public bool DatabaseHasDocumentTrigger
        {
            get => _databaseHasDocumentTrigger;
            private set
            {
                if (value == _databaseHasDocumentTrigger) return;
                _databaseHasDocumentTrigger = value;
                OnPropertyChanged();
            }
        }

        public bool DatabaseHasDocumentRelations
        {
            get => _databaseHasDocumentRelations;
            private set
            {
                if (value == _databaseHasDocumentRelations) return;
                _databaseHasDocumentRelations = value;
                OnPropertyChanged();
            }
        }

        public bool DatabaseHasAddonConfig
        {
            get => _databaseHasAddonConfig;
            set
            {
                if (value == _databaseHasAddonConfig) return;
                _databaseHasAddonConfig = value;
                OnPropertyChanged();
            }
        }


        public bool DatabaseHasValidProfileTable
        {
            get => _databaseHasValidProfileTable;
            private set
            {
                if (value == _databaseHasValidProfileTable) return;
                _databaseHasValidProfileTable = value;
                OnPropertyChanged();
            }
        }

        public bool DatabaseLicenseHasFtFeature
        {
            get => _databaseLicenseHasFtFeatureCode;
            private set
            {
                if (value == _databaseLicenseHasFtFeatureCode) return;
                _databaseLicenseHasFtFeatureCode = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Stored in the application's user settings and saved right away, so the choice persists
        /// across sessions without extra steps.
        /// </summary>
        public bool MarkSearchResults
        {
            get => Settings.Default.MarkSearchResults;
            set
            {
                if (value == Settings.Default.MarkSearchResults) return;
                Settings.Default.MarkSearchResults = value;
                Settings.Default.Save();
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// The share methods pass only profile.Id and the names to the provider; the profile object
        /// itself is not changed here.
        /// </summary>
        internal void AddGroupShareToProfile(Profile profile, IEnumerable<string> addedGroups)
        {
            Provider.AddGroupShareToProfile(profile.Id, addedGroups);
        }

        internal void AddUserShareToProfile(Profile profile, IEnumerable<string> addedUsers)
        {
            Provider.AddUserShareToProfile(profile.Id, addedUsers);
        }

        internal List<string> LoadDatabaseGroups()
        {
            // Group names come from the database's Permissions collection, each item cast to
            // Permission.
            return _orgDataApplication.Database.Permissions.Cast<Permission>().Select(g => g.Name).ToList();
        }

        internal List<string> LoadDatabaseUser()
        {
            return _orgDataApplication.Database.Users.Cast<User>().Select(user => user.Name).ToList();
        }

        internal void RemoveGroupShareFromProfile(Profile profile, IEnumerable<string> removedGroups)
        {
            Provider.RemoveGroupShareFromProfile(profile.Id, removedGroups);
        }

        internal void RemoveUserShareFromProfile(Profile profile, IEnumerable<string> removedUsers)
        {
            Provider.RemoveUserShareFromProfile(profile.Id, removedUsers);
        }

        /// <summary>
        /// Cancels a running search first, then clears the text, which disables SearchCommand
        /// through its CanExecute, and drops all results.
        /// </summary>
        internal void ResetSearch()
        {
            if (IsBusy && !IsCanceled)
            {
                CancelCurrentSearch();
            }
            IsCanceled = false;
            SearchText = string.Empty;
            Tables.Clear();
            OnPropertyChanged("RecordCount");
        }

        /// <summary>
        /// Builds an instance through the private constructor with no provider, config or commands;
        /// only Tables is created, by its field initializer.
        /// </summary>
        public static MainViewModel Empty()
        {
            return new MainViewModel(0);
        }
        private MainViewModel(int n)
        {
        }

        /// <summary>
        /// Order matters here: the provider must exist before its flags are read, Config before
        /// profiles load, and profiles are loaded before the Config event handlers are attached, so
        /// the first load triggers no save prompt.
        /// </summary>
        public MainViewModel(Interop.Data.Application app)
        {
            _logger.Debug("start init data context with " + app.Database.FileName);
            this._orgDataApplication = app;
            try
            {
                Provider = new SQlDataBaseProvider(app);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message + "\n" + ex + "\n\n" + ex.StackTrace);
                System.Windows.Application.Current.Dispatcher?.Invoke(() =>
                {
                    System.Windows.Application.Current.Shutdown();
                });
                return;
            }


            DatabaseHasDocumentTrigger = Provider.DatabaseHasDocumentTrigger;
            DatabaseHasDocumentRelations = Provider.DatabaseHasDocumentRelations;
            DatabaseHasValidProfileTable = Provider.DatabaseHasProfileTable;
            DatabaseHasAddonConfig = Provider.DatabaseHasAddonConfig;
            DatabaseLicenseHasFtFeature = Provider.DatabaseLicenseHasFtFeature;
            // The title suffix depends only on whether the license has the full-text feature that
            // makes documents searchable.
            AppTitle = _orgDataApplication.Database.Title +
                (DatabaseLicenseHasFtFeature ? " - braraVio Volltextsuche Professional (Dokumente durchsuchbar)" : " - braraVio Volltextsuche Standard (Dokumente nicht durchsuchbar)");



            _logger.Debug($"check sql structure\ntrigger:{DatabaseHasDocumentTrigger} docrelations:{DatabaseHasDocumentRelations} profiles:{DatabaseHasValidProfileTable}");

            // _searchDocuments already starts as false, so the setter returns at its equality
            // check and Provider.SearchDocuments keeps whatever the provider set.
            SearchDocuments = false;

            Config = new Config.Config();

            _tokenSource = new CancellationTokenSource();
            _token = _tokenSource.Token;


            // Runs one background task per marked readable table; each table that returns at least
            // one record is added to Tables as it finishes. A shared counter switches IsBusy off
            // once every task has ended.
            SearchCommand = new RelayCommand(p =>
            {
                IsConfigVisible = false;
                lock (this)
                {
                    IsBusy = true;
                    IsCanceled = false;
                }
                SearchedTableCount = 0;
                //Get List of marked Table
                List<TableModel> tables = new List<TableModel>();
                // In current-table mode, only the provider table whose name matches the host's
                // active table is searched, and only when it is readable and marked; with no match
                // the list stays empty.
                if (OnlySearchCurrentTable)
                {
                    var currentTable = Provider.Tables.FirstOrDefault(t => t.CanRead && t.Search && t.Name == _orgDataApplication.ActiveTable?.Name);
                    if (currentTable != null)
                    {
                        tables.Add(currentTable);
                    }
                }
                else
                {
                    tables.AddRange(Provider.Tables.Where(t => t.CanRead && t.Search));
                }
                // Tables without any selectable column are dropped before counting, so
                // SearchTableCount equals the number of tasks that will report back.
                tables = tables.Where(x => x.Columns.GetSelectableColumns().Any()).ToList();
                SearchTableCount = tables.Count();
                IsBusy = true;

                // Previous results are cleared before the new tasks start; their record lists are
                // emptied too.
                Tables.ForEach(x => x.Records.Clear());
                Tables.Clear();
                OnPropertyChanged("RecordCount");

                // With nothing to search no task will ever decrement the busy state, so IsBusy is
                // cleared here directly.
                if (tables.Count == 0)
                {
                    lock (this)
                    {
                        IsBusy = false;
                    }
                    OnPropertyChanged("RecordCount");
                    return;
                }

                var searchText = SearchText;
                // The async lambda returns at its first await, so ForEach starts every table's
                // task without waiting; the code after each await runs on the synchronization
                // context that started the command.
                tables.ForEach(async tbl =>
                {
                    try
                    {
                        var tableResult = await Task.Run(() =>
                        {
                            // A cancel that happens after Task.Run has started is seen here, and
                            // the table yields null, which is skipped below.
                            if (_tokenSource.IsCancellationRequested) return null;
                            // The text captured when the command started is used, so every
                            // table searches the same text.
                            return GetTableResultModels(tbl, searchText);
                        }, _token);
                        if (tableResult != null && tableResult.RecordCount > 0)
                        {
                            Tables.Add(tableResult);
                        }
                    }
                    catch (AggregateException ag) when (ag.InnerException is OperationCanceledException)
                    {
                    }
                    catch (Exception ex)
                    {
                        Console.WriteLine(ex.Message);
                        {
                            _logger.Error(ex);
                        }
                    }
                    finally
                    {
                        // The finally block runs for found, empty, cancelled and failed tables
                        // alike. For example, with SearchTableCount 3 the third completion raises
                        // SearchedTableCount to 3 and clears IsBusy.
                        SearchedTableCount++;
                        OnPropertyChanged("RecordCount");
                        if (SearchedTableCount >= SearchTableCount)
                        {
                            lock (this)
                            {
                                IsBusy = false;
                            }
                        }



                    }
                });
                // Set right after the tasks are started, before any table has finished.
                LastSearchedText = searchText;
            }, p =>
            {
                // Apostrophes disable searching, as does an empty text or a search already
                // running.
                lock (this)
                {
                    return !string.IsNullOrEmpty(SearchText) && !SearchText.Contains('\'') && !IsBusy;
                }
            });

            // The same command cancels a running search or, when idle or already cancelled, clears
            // the search entirely.
            CancelSearchCommand = new RelayCommand(p =>
            {
                try
                {
                    if (IsBusy && !IsCanceled)
                    {
                        CancelCurrentSearch();
                    }
                    else
                    {
                        ResetSearch();
                    }
                }
                catch (Exception ex)
                {
                    {
                        _logger.Error(ex);
                    }
                }
            }, p => !IsBusy || !IsCanceled);

            LoadRecordsCommand = new RelayCommand(async p =>
            {
                try
                {
                    // Only TableResultModel parameters load rows; any other parameter is ignored,
                    // and load errors are logged.
                    if (!(p is TableResultModel context)) return;
                    await context
                       .LoadRecordsAsync(LoadRecordCount);

                }
                catch (Exception e)
                {
                    _logger.Error(e);
                }
            }, p => true);

            // The load-more commands differ only in the row count passed to LoadMoreRecords: 10,
            // 20, 50, 100 or 1000.
            LoadMoreRecordsCommand = new RelayCommand(async p =>
            {
                await LoadMoreRecords(p, LoadRecordCount);
            }, p => true);

            Load2TimesMoreRecordsCommand = new RelayCommand(async p =>
            {
                await LoadMoreRecords(p, 2 * LoadRecordCount);
            }, p => true);

            Load5TimesMoreRecordsCommand = new RelayCommand(async p =>
            {
                await LoadMoreRecords(p, 5 * LoadRecordCount);
            }, p => true);

            Load10TimesMoreRecordsCommand = new RelayCommand(async p =>
            {
                await LoadMoreRecords(p, 10 * LoadRecordCount);
            }, p => true);

            LoadMuchMoreRecordsCommand = new RelayCommand(async p =>
            {
                await LoadMoreRecords(p, LoadMuchRecordCount);
            }, p => true);

            // Fetches the execution plan of the identifier query for one result table, writes it
            // to a temp file ending in .sqlplan and opens it with the program the system
            // associates with that extension.
            ShowQueryDebugInformation = new RelayCommand(async p =>
            {
                // The parameter is matched as TableResult, and First requires a provider table
                // with the same name.
                var context = p as TableResult;
                if (context == null) return;

                var tbl = Provider.Tables.First(x => x.Name == context.Name);
                // The plan is built for the current SearchText, which may differ from the text of
                // the search that produced this result.
                var searchPlan = await Provider.GetUniqueRecordIdentifiersExecutionPlan(tbl, SearchText);


                var tempFile = Path.GetTempFileName();
                tempFile += ".sqlplan";
                File.WriteAllLines(tempFile, new[] { searchPlan });

                var process = new Process
                {
                    StartInfo = new ProcessStartInfo
                    {
                        FileName = tempFile
                    }
                };
                process.Start();
                // Blocks until the opened program exits, so the temp file is deleted only after it
                // is closed; a failed delete is logged and breaks into an attached debugger.
                process.WaitForExit();
                try
                {
                    File.Delete(tempFile);
                }
                catch (Exception ex)
                {
                    _logger.Error(ex);
                    if (Debugger.IsAttached)
                        Debugger.Break();
                }
            }, p => true);

            LoadCurrentConfigCommand = new RelayCommand(e =>
            {
                LoadCurrentConfig();
            }, e => DatabaseHasValidProfileTable);
            // Loads favourites and profiles, then lets Config choose its current profile and
            // applies that profile's flags to the tables; any failure is shown to the user instead
            // of stopping construction.
            try
            {
                LoadFavorites();
                LoadProfiles();
                this.Config.LoadCurrent();
                LoadCurrentConfig();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }


            // Saves the table and column flags into the current profile only when they differ from
            // what the profile holds.
            UpdateCurrentConfigCommand = new RelayCommand(e =>
            {
                if (CurrentConfigChanged())
                {
                    UpdateConfig();
                }
            }, e => true);



            HelpCommand = new RelayCommand(e =>
            {
                try
                {
                    // The help window is created once and reused; later calls restore it from
                    // minimized and bring it to the front.
                    if (_helpWindow == null)
                    {
                        _helpWindow = new HelpWindow();
                        _helpWindow.Show();
                    }
                    else
                    {
                        _helpWindow.WindowState = WindowState.Normal;
                        _helpWindow.Show();
                        _helpWindow.Activate();
                    }
                }
                catch (Exception ex)
                {
                    _logger.Error(ex);
                }
            }, e => true);


            // Before Config changes a property, unsaved flag changes prompt Yes, No or Cancel; Yes
            // saves, and Cancel marks the event handled for the raising Config to act on.
            Config.CancelablePropertyChanging += (sender, e) =>
            {
                if (CurrentConfigChanged())
                {
                    var result = MessageBox.Show(System.Windows.Application.Current.MainWindow, "Änderungen Speichern?", $"Suchprofil '{Config.Current?.Name}' - braraVio Volltextsuche", MessageBoxButton.YesNoCancel);
                    if (result == MessageBoxResult.Yes)
                    {
                        UpdateConfig();
                    }
                    if (result == MessageBoxResult.Cancel)
                    {
                        e.Handled = true;
                    }
                }
            };

            // Whenever the current profile changes, its flags are applied to the tables.
            Config.PropertyChanged += (sender, e) =>
            {
                if (e.PropertyName == nameof(braraVio.Search.Config.Config.Current))
                {
                    LoadCurrentConfig();
                }
            };

            EditProfilesCommand = new RelayCommand(e =>
            {
                var dlg = new ProfileWindow(this) { Owner = System.Windows.Application.Current.MainWindow };
                dlg.ShowDialog();
            }, e => true);

            // Both warning commands can run only while the matching database feature is missing.
            ShowTriggerMissingMessage = new RelayCommand(e =>
            {
                MessageBox.Show(System.Windows.Application.Current.MainWindow, "In Ihrer Datenbank fehlen Trigger für die Aktualisierung von Dokumenten.\nEs kann daher vorkommen das nicht alle Dokumente korrekt durchsucht werden.\nBitte Updaten Sie Ihre Datenbank.", "Warnung");
            }, e => !DatabaseHasDocumentTrigger);



            ShowDocumentRelationsMissingMessage = new RelayCommand(e =>
            {
                MessageBox.Show(System.Windows.Application.Current.MainWindow, "Es können keine Dokumente durchsucht werden.\nBitte Updaten Sie Ihre Datenbank.", "Warnung");
            }, e => !DatabaseHasDocumentRelations);




            // Flips the search flag only when exactly one item is selected; with several or none
            // it does nothing.
            ToggleSearchCommand = new RelayCommand(e =>
            {

                var lb = e as System.Collections.ObjectModel.ObservableCollection<object>;

                if (lb.Count != 1) return;

                var m = lb.First() as TableModel;
                m.Search = !m.Search;










            }, e => true);

            // Sets the flag on every selected TableModel and skips other item types; the unmark
            // command does the same with false.
            MarkTablesForSelectionCommand = new RelayCommand(e =>
            {
                var lb = e as System.Collections.ObjectModel.ObservableCollection<object>;
                if (!lb.Any()) return;
                lb.OfType<TableModel>().ForEach(x =>
                {
                    x.Search = true;
                });
            }, e => true);

            UnMarkTablesForSelectionCommand = new RelayCommand(e =>
            {
                var lb = e as System.Collections.ObjectModel.ObservableCollection<object>;
                if (!lb.Any()) return;
                lb.OfType<TableModel>().ForEach(x =>
                {
                    x.Search = false;
                });
            }, e => true);

            // Marks the hit records of one result table in the host application and shows only
            // marked records. Existing marks for the table's cookie are cleared first, so only
            // this search's hits stay marked.
            MarkRecords = new RelayCommand(e =>
            {
                var s = e as TableResult;
                if (s == null) return;
                var tbl = _orgDataApplication.Database.Tables[s.Name];
                var cookie = tbl.SqlUserMarksCookie;
                Provider.UnMarkRecords(cookie);

                // The keys go through Splitt(1000), and MarkRecords is called once for each group
                // it yields.
                s.UniqueKey.Select(x => x.Key).Splitt(1000).ForEach(x =>
                {
                    Provider.MarkRecords(cookie, x.ToList());
                });

                // When the result table is not the active one, the table's DefaultWorkspace
                // property, if present, names the workspace to activate.
                if (_orgDataApplication.ActiveTable?.Name != s.Name)
                {
                    if (tbl.Properties.IsItem("DefaultWorkspace"))
                    {
                        var ws = _orgDataApplication.Workspaces[tbl.Properties["DefaultWorkspace"].Value];
                        if (_orgDataApplication.Workspaces.IsItem(ws))
                        {
                            _orgDataApplication.Workspaces.ActiveWorkspace = ws;
                        }
                    }
                }

                tbl.ShowMarked = true;
                tbl.ShowNotMarked = false;
                // The ID index is made active only when the table has one; Refresh then redraws
                // the host with the new marks and filter.
                if (tbl.Indexes.IsItem("ID"))
                {

                    tbl.Indexes.SetActiveIndex("ID", OrgDbNavEnum.odNavOrdFirstIndexEntry);
                }
                _orgDataApplication.Refresh();

            }, e => true);

            SwitchPonyMode = new RelayCommand(e =>
            {
                IsTeddyMode = !IsTeddyMode;
            }, e => true);

            // The last remaining profile cannot be deleted; otherwise, after a confirmation, it is
            // deleted in the database first and then removed from the list. Shared profiles are
            // excluded by CanExecute.
            DeleteProfileCommand = new RelayCommand(e =>
            {
                var profile = e as Profile;
                if (profile == null) return;
                if (Config.Profiles.Count == 1)
                {
                    MessageBox.Show("Sie können das letzte Profil nicht löschen");
                    return;
                }

                if (MessageBox.Show("Profil Wirklich Löschen?", "Profil Wirklich Löschen?", MessageBoxButton.YesNo) != MessageBoxResult.Yes) return;
                Provider.DeleteProfile(profile);
                Config.Profiles.Remove(profile);
            }, e => e is Profile profile && !profile.IsShared);



            CopyProfileCommand = new RelayCommand(e =>
            {
                var profile = e as Profile;
                if (profile == null) return;
                var dlg = new InputWindow { Owner = System.Windows.Application.Current.MainWindow };
                dlg.ShowDialog();

                var name = dlg.GetInput();
                // Empty or blank names cancel the copy; IsNullOrWhiteSpace also covers the empty
                // case.
                if (string.IsNullOrEmpty(name) || string.IsNullOrWhiteSpace(name)) return;

                var newProfile = CopyProfile(profile, name);

                Config.Profiles.Add(newProfile);
            }, e => e is Profile profile);

            // A new profile starts from the provider's empty profile, is saved to the database
            // under the entered name and then added to Config.
            NewProfileCommand = new RelayCommand(e =>
            {
                var dlg = new InputWindow { Owner = System.Windows.Application.Current.MainWindow };
                dlg.ShowDialog();

                var name = dlg.GetInput();
                if (string.IsNullOrEmpty(name) || string.IsNullOrWhiteSpace(name)) return;
                var profile = Provider.GetEmptyProfile();
                profile.Name = name;
                Provider.SaveProfile(profile);
                Config.Profiles.Add(profile);

            }, e => true);

            // Default profiles are appended to the existing list without removing any profiles
            // already loaded.
            LoadDefaultProfilesCommand = new RelayCommand(e =>
            {
                var profiles = Provider.LoadDefaultProfiles();
                Config.Profiles.AddRange(profiles);
            }, e => true);


            EditShareCommand = new RelayCommand(e =>
            {
                var profile = e as Profile;
                if (profile == null) return;

                // The share dialog is owned by the first open ProfileWindow, so it expects that
                // window to be open when the command runs.
                var dlg = new ProfileShareWindow(this, profile) { Owner = System.Windows.Application.Current.Windows.OfType<ProfileWindow>().First() };
                dlg.ShowDialog();
            }, e => e is Profile p && !p.IsShared);
            Console.WriteLine("datacontext created");
            // Set last, so IsLoaded is true only when the constructor got past provider creation
            // and built every command.
            IsLoaded = true;  
        }
        /// <summary>
        /// Cancels the tasks of the running search and installs a fresh token source for the next
        /// one; without a running search it does nothing.
        /// </summary>
        private void CancelCurrentSearch()
        {
            if (!IsBusy) return;
            lock (this)
            {
                IsCanceled = true;
            }
            // Running tasks received the old source and token, so they see the cancel; the new
            // source replaces it only for later searches.
            _tokenSource.Cancel();
            _tokenSource.Dispose();
            _tokenSource = new CancellationTokenSource();
            _token = _tokenSource.Token;
        }

        private Profile CopyProfile(Profile profile, string name)
        {
            return Provider.CopyProfile(profile, name);
        }

        /// <summary>
        /// Compares the table and column flags against the current profile; tables or columns
        /// absent from the provider are skipped. With no current profile it reports a change.
        /// </summary>
        private bool CurrentConfigChanged()
        {
            var p = Config.Current;
            if (p == null) return true;
            var isChanged = false;
            p.TableProfiles.ForEach(tc =>
            {
                var tbl = Provider.Tables.FirstOrDefault(t => t.Name == tc.Name);
                if (tbl == null) return;
                if (tbl.Search != tc.Search)
                {
                    isChanged = true;
                    // This return only skips to the next table profile; it does not stop the outer
                    // loop.
                    return;
                }

                tc.ColumnProfiles.ForEach(cc =>
                {
                    var col = tbl.Columns.FirstOrDefault(c => c.Name == cc.Name);
                    if (col != null)
                    {
                        if (col.Search != cc.Search || col.Select != cc.Select || col.UsePhonetic != cc.UsePhonetic)
                        {
                            isChanged = true;
                        }
                    }
                });
            });
            return isChanged;
        }



        /// <summary>
        /// In phone mode the query keeps only its digits and places a percent sign before and after
        /// each one. For example, "030-12" becomes "03012" and then "%0%3%0%1%2%".
        /// </summary>
        private TableResultModel GetTableResultModels(TableModel tbl, string query)
        {
            if (!SearchPhoneNumbers)
            {
                // The current token source is handed to the result model.
                return new TableResultModel(query, tbl, Provider, _tokenSource);
            }

            var numberQuery = $"%{Regex.Replace(Regex.Replace(query, "[^0-9]", ""), ".{1}", "$0%")}";
            return new TableResultModel(numberQuery, tbl, Provider, _tokenSource);
        }

        /// <summary>
        /// Clears every table and column flag first, so tables and columns the profile does not
        /// name end up unsearched. Then the profile's values are copied onto the matching provider
        /// models.
        /// </summary>
        private void LoadCurrentConfig()
        {
            try
            {
                var p = Config.Current;
                if (p == null) return;
                ResetProfileSettings();
                p.TableProfiles.ForEach(tc =>
                {
                    var tbl = Provider.Tables.FirstOrDefault(t => t.Name == tc.Name);
                    if (tbl == null) return;
                    tbl.Search = tc.Search;
                    tc.ColumnProfiles.ForEach(cc =>
                    {
                        var col = tbl.Columns.FirstOrDefault(c => c.Name == cc.Name);
                        if (col == null) return;
                        col.Search = cc.Search;
                        col.Select = cc.Select;
                        col.UsePhonetic = cc.UsePhonetic;

                    });
                });
                // Applying any profile other than "Alles*" leaves current-table mode.
                if (OnlySearchCurrentTable)
                {
                    if (p.Name != "Alles*")
                        OnlySearchCurrentTable = false;
                }
            }
            catch (Exception e)
            {
                _logger.Error(e);
                MessageBox.Show(e.Message);
            }
        }

        private void LoadFavorites()
        {
            Provider.LoadFavorites();
        }
        /// <summary>
        /// Accepts only TableResultModel; other parameters are ignored, and load errors are logged
        /// rather than passed to WPF.
        /// </summary>
        private async Task LoadMoreRecords(object p, int recordCount)
        {
            try
            {
                if (!(p is TableResultModel context)) return;
                await context
                   .LoadRecordsAsync(recordCount);

            }
            catch (Exception e)
            {
                _logger.Error(e);
            }
        }

        private void LoadProfiles()
        {
            Provider.LoadProfiles().ForEach(Config.Profiles.Add);
        }

        /// <summary>
        /// Turns off search, select and phonetic flags on every table and column, so that a profile
        /// can be applied onto a clean state.
        /// </summary>
        private void ResetProfileSettings()
        {
            try
            {
                Provider.Tables.ForEach(tbl =>
                {
                    tbl.Search = false;
                    tbl.Columns.ForEach(col =>
                    {
                        col.Search = false;
                        col.Select = false;
                        col.UsePhonetic = false;
                    });
                });
            }
            catch (Exception e)
            {
                _logger.Error(e);
                MessageBox.Show(e.Message);
            }
        }

        /// <summary>
        /// Handles null without calling Equals on it: null to null is no change, null to a value is
        /// stored, and otherwise Equals decides. Each stored change raises PropertyChanged with the
        /// caller's name.
        /// </summary>
        private void SetPropertyValue<T>(ref T target, T value, [CallerMemberName] string name = null)
        {
            if (target == null)
            {
                if (value == null)
                {
                    return;
                }
            }
            else if (target.Equals(value))
                return;

            target = value;

            OnPropertyChanged(name);
        }

        /// <summary>
        /// Rebuilds the current profile from every provider table and column, not just those the
        /// profile named before, then saves it through the provider.
        /// </summary>
        private void UpdateConfig()
        {
            try
            {
                var p = Config.Current;
                if (p == null) return;
                var tmp = new List<TableProfile>();
                Provider.Tables.ForEach(x =>
                {
                    var tmpTbl = new TableProfile
                    {
                        Name = x.Name,
                        Search = x.Search,
                    };
                    var cols = new List<ColumnProfile>();
                    x.Columns.ForEach(c =>
                    {
                        var tmpCol = new ColumnProfile();
                        tmpCol.Name = c.Name;
                        tmpCol.Search = c.Search;
                        tmpCol.Select = c.Select;
                        tmpCol.UsePhonetic = c.UsePhonetic;
                        cols.Add(tmpCol);
                    });
                    tmpTbl.ColumnProfiles = cols;
                    tmp.Add(tmpTbl);
                });
                // The new list replaces the profile's table profiles, so entries for tables the
                // provider no longer has are dropped.
                p.TableProfiles = tmp;
                Provider.SaveProfile(p);
            }
            catch (Exception e)
            {
                _logger.Error(e);
                MessageBox.Show(e.Message);
            }

        }
    }
}
