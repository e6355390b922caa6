/*
 * Drives a WPF window in which the user picks attribute values from a tree of groups, attributes
 * and values, and adds, changes or removes them on a record, or builds named attribute sets,
 * depending on the mode passed in. The constructor binds the controls to the window, reads one
 * permission flag, then builds the repository on a background task and fills the tree, the grid
 * and the set list in a Dispatcher callback. Edits only change the in-memory list and the flags on
 * each AttributeValue (IsNew, IsDirty, RemoveRequired, IsNewInSet). Apply then runs the shared
 * BackgroundWorker, whose DoWork sends each flagged value to the repository and whose completion
 * handler drops removed rows, reports counts and refreshes the host. The three combo boxes mirror
 * the selected grid row, and a user choice in them rebuilds that row through
 * UpdateSelectedAttributeValue.
 */
namespace braraVio.CRM.Attributes.Gui
{
    using global::braraVio.CRM.Attributes.DataAccess;
    using global::braraVio.CRM.Attributes.DataModel;
    using global::braraVio.CRM.Attributes.Gui.Properties;
    using global::braraVio.CRM.Attributes.Gui.ViewModel;
    using global::braraVio.CRM.Model;
    using global::braraVio.Interop.Data;
    using global::braraVio.Interop.DbServer;
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Linq;
    using System.Text;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Input;
    using System.Windows.Media;

    /// <summary>
    /// Interaction logic for AttributesWindow.xaml
    /// </summary>
    public partial class AttributesWindow : Window, INotifyPropertyChanged
    {
        /// <summary>
        /// Stays null until the background task in the constructor has built the repository; Apply,
        /// SaveSet, DeleteSet, Reset and ShowLinkedRecord all call through it and depend on that
        /// load having succeeded.
        /// </summary>
        private DbRepository _repository = null;
        /// <summary>
        /// One worker is reused for every save; the CanExecute handlers and Apply check IsBusy so
        /// that RunWorkerAsync is never called while a save is still running, which would throw.
        /// </summary>
        private BackgroundWorker _backgroundWorker = new BackgroundWorker();

        // Possible values for application mode parameter
        public enum ApplicationModeEnum
        {
            /// <summary>
            /// AddAttributes starts from an empty value list, EditAttributes loads the record's
            /// current values, and AttributeSets edits stored sets rather than the record; many
            /// handlers and CanExecute checks branch on these three cases.
            /// </summary>
            AddAttributes,
            EditAttributes,
            AttributeSets
        }

        /// <summary>
        /// Names which combo box the user changed, so that UpdateSelectedAttributeValue knows how
        /// deep to rebuild the row: the group only, the group plus an attribute, or a full value.
        /// </summary>
        private enum ComboBoxEnum
        {
            Group,
            Attribute,
            AttributeValue
        }

        /// <summary>
        /// Item source of cmbAttributeSets. In Add and Edit modes index 0 holds the
        /// "&lt;AllAttributes&gt;" pseudo-set, and NewSet_Executed inserts a "&lt;NewSet&gt;"
        /// placeholder at index 0; LoadSet, SaveSet and DeleteSet_CanExecute recognise both by
        /// name.
        /// </summary>
        private BindingList<AttributeSet> _attributeSetList = new BindingList<AttributeSet>();

        /// <summary>
        /// Number of values in the list being saved; DoWork sets it and UpdateProgress divides by
        /// it.
        /// </summary>
        private int _attributeCount = 0;
        /// <summary>
        /// Count of values DoWork has finished; together with _recordProgress it forms the overall
        /// progress fraction.
        /// </summary>
        private int _attributeProgress = 0;
        /// <summary>
        /// Progress inside the value now being saved, taken from the repository's UpdateProgress
        /// event.
        /// </summary>
        private double _recordProgress = 0;
        /// <summary>
        /// Working list bound to dgCurrentValues. Its items carry the pending-change flags that
        /// DoWork acts on. The load callback and Reset_Executed replace the whole collection, so
        /// they must reassign the grid's ItemsSource as well.
        /// </summary>
        private ObservableCollection<AttributeValue> _currentAttValues = new ObservableCollection<AttributeValue>();
        /// <summary>
        /// Set chosen in cmbAttributeSets, assigned by LoadSet; in AttributeSets mode its
        /// AttributeValues is the list being edited, saved and checked for unsaved changes.
        /// </summary>
        private AttributeSet _selectedSet = null;
        /// <summary>
        /// Set by Apply(bool) and read by the completion handler, which closes the window once the
        /// save has finished.
        /// </summary>
        private bool _closeAtCompletion = false;
        /// <summary>
        /// Full tree view model built at load; LoadSet restores it when "&lt;AllAttributes&gt;" is
        /// chosen instead of building it again.
        /// </summary>
        private MainViewModel _allAttributesViewModel = null;
        /// <summary>
        /// Host application object, passed to the repository and refreshed after each save.
        /// </summary>
        private global::braraVio.Interop.Data.Application _orgData = null;
        /// <summary>
        /// Becomes true only at the end of a successful load and gates NewSet_CanExecute, so a
        /// placeholder set cannot be added before the set list exists.
        /// </summary>
        private bool _appLoaded = false;
        /// <summary>
        /// When true, ApplyToAllMarked_CanExecute returns false whatever else holds.
        /// </summary>
        private bool _bDeactivateAddMarkedAttributes = false;

        /// <summary>
        /// Returns before any data is loaded: the repository is built on a background task and the
        /// window is filled in a Dispatcher callback. Any failure, synchronous or in the callback,
        /// sets the loading-error status, shows an error window and closes this window.
        /// </summary>
        public AttributesWindow(
            global::braraVio.Interop.Data.Application application,
            Database dbNewSession,
            ApplicationModeEnum applicationMode,
            InitialState initialState
            )
        {
            try
            {
                InitializeComponent();
                // The wait cursor stays on until the load callback succeeds and sets it back to
                // the arrow.
                Cursor = Cursors.Wait;
                this.ApplicationMode = applicationMode;
                _orgData = application;

                // Each of these controls binds to window properties such as StatusInfo and
                // SelectedAttribute, so its DataContext must be the window itself and not a view
                // model.
                ProcessWorkflowGrid.DataContext = this;
                AttributeGrid.DataContext = this; 
                AttributeSetGrid.DataContext = this;
                AttributeSetsTabItem.DataContext = this;
                cmbGroups.DataContext = this;
                MemoField.DataContext = this;
                gridComboBoxes.DataContext = this;
                dpValidFrom.DataContext = this;
                dpValidTo.DataContext = this;
                chkCreateLinkedProcess.DataContext = this;
                cmbWorkflowResponsible.DataContext = this;
                statusInfo.DataContext = this;
                additionalStatusInfo.DataContext = this;

                // The Loaded handler only restores the saved tree width; data loading is started
                // separately below.
                this.Loaded += AttributesWindow_Loaded;
                this.StatusInfo = Gui.Resources.Localization.Strings.StatusInfo_Loading;

                //// Background worker
                _backgroundWorker.DoWork += _backgroundWorker_DoWork;
                // The handlers are attached once here and serve every later save.
                // WorkerReportsProgress must be true, because ReportProgress throws otherwise;
                // UpdateProgress checks this flag before calling it.
                _backgroundWorker.RunWorkerCompleted += _backgroundWorker_RunWorkerCompleted;
                _backgroundWorker.ProgressChanged += _backgroundWorker_ProgressChanged;
                _backgroundWorker.WorkerReportsProgress = true;

                // The title is chosen by mode here, and after a successful load the record info is
                // put in front of it.
                if (ApplicationMode == ApplicationModeEnum.EditAttributes)
                {
                    Title = Gui.Resources.Localization.Strings.AppTitle_edit_attributes;
                }
                else if (ApplicationMode == ApplicationModeEnum.AddAttributes)
                {
                    Title = Gui.Resources.Localization.Strings.AppTitle_new_attribute;
                }
                else if (ApplicationMode == ApplicationModeEnum.AttributeSets)
                {
                    Title = Gui.Resources.Localization.Strings.AppTitle_edit_attribute_sets;
                }
                
                //============================================================
                //   Check whether adding to all marked records is deactivated
                //============================================================
                string szProperty = "DeactivateAddMarkedAttributes";
                string sBool;

                // The flag is resolved in this order: if the permission item is not defined at
                // all, adding to marked records stays allowed; if the current user is granted it,
                // adding is turned off; otherwise a private user property of the same name
                // decides. For example, a string property "True" is lowered to "true" and turns
                // the feature off.
                if (dbNewSession.Permissions.IsItem(szProperty) == false)
                {
                    _bDeactivateAddMarkedAttributes = false;
                }
                else if (dbNewSession.Users.CurrentUser.get_IsPermitted(szProperty) == true)
                {
                    _bDeactivateAddMarkedAttributes = true;
                }
                else if (dbNewSession.Users.CurrentUser.PrivateProperties.IsItem(szProperty) == true)
                {
                    object obj = dbNewSession.Users.CurrentUser.PrivateProperties[szProperty].Value;
                    // Only bool and string values are read; a bool's ToString gives "True", which
                    // lowers to "true". Any other type leaves the feature on.
                    if (obj.GetType() == typeof(bool) || obj.GetType() == typeof(string))
                    {
                        sBool = obj.ToString().ToLower();
                        if (sBool == "true" || sBool == "wahr")
                        {
                            _bDeactivateAddMarkedAttributes = true;
                        }
                        else
                        {
                            _bDeactivateAddMarkedAttributes = false;
                        }
                    }
                    else
                    {
                        _bDeactivateAddMarkedAttributes = false;
                    }
                }
                else
                {
                    _bDeactivateAddMarkedAttributes = false;
                }
                // The work lambda returns either the new repository or the exception it caught, so
                // the callback tells success from failure by the runtime type of a single object.
                BackgroundTaskManager.RunBackgroundTask<object>(() =>
                {
                    try
                    {
                        return new DbRepository(this._orgData, dbNewSession, initialState);
                    }
                    catch (Exception ex)
                    {
                        return ex;
                    }
                },
                (result) =>
                {
                    // The callback may not run on the UI thread, so all control access is
                    // marshalled through the Dispatcher.
                    this.Dispatcher.BeginInvoke(new Action(() =>
                    {
                        try
                        {
                            // Only objects whose exact type is Exception or COMException match
                            // here. Any other result that is not exactly a DbRepository, including
                            // other exception types, falls into the next branch with its generic
                            // message.
                            if (result.GetType() == typeof(Exception) || result.GetType() == typeof(System.Runtime.InteropServices.COMException))
                            {
                                this.StatusInfo = Gui.Resources.Localization.Strings.StatusInfo_LoadingError;
                                ErrorWindow.ShowErrorWindow((Exception)result, System.Windows.Window.GetWindow(this));
                                this.Close();
                            }
                            else if (result.GetType() != typeof(DbRepository))
                            {
                                this.StatusInfo = Gui.Resources.Localization.Strings.StatusInfo_LoadingError;
                                ErrorWindow.ShowErrorWindow("Database repository error", "Cannot create database repository", "", this, ErrorWindow.MessageTypeEnum.Error);
                                this.Close();
                            }
                            else
                            {
                                _repository = result as DbRepository;
                                // The progress handler is attached here, before any save can
                                // start, so that repository calls made from DoWork can report
                                // progress within a single value.
                                _repository.UpdateProgress += new EventHandler<UpdateProgressEventArgs>(_repository_UpdateProgress);
                                Title = _repository.ParentRecordInfo + " - " + Title;

                                // Add mode starts from an empty list; only Edit mode reads the
                                // values already on the record.
                                IList<AttributeValue> currentAttributeValues = new List<AttributeValue>();
                                if (ApplicationMode == ApplicationModeEnum.EditAttributes)
                                {
                                    currentAttributeValues = _repository.GetCurrentAttributeValues();
                                }

                                // The record's values are folded into groups and handed with the
                                // repository to the tree view model.
                                IList<Group> groupsInRecord = GetAttributeValuesInGroups(currentAttributeValues);

                                _allAttributesViewModel = new MainViewModel(_repository, groupsInRecord);
                                AttributesViewModel = _allAttributesViewModel;
                                tvwAttributes.DataContext = AttributesViewModel;

                                // An ObservableCollection lets the grid follow later adds,
                                // removals and row replacements.
                                _currentAttValues = new ObservableCollection<AttributeValue>(currentAttributeValues);
                                dgCurrentValues.ItemsSource = _currentAttValues;
                                // With no preset record id the first row is selected. With an id,
                                // the value whose AddedId matches is selected; if none matches, no
                                // row is selected.
                                dgCurrentValues.SelectedIndex = -1;
                                if (string.IsNullOrEmpty(_repository.SelectedRecordId))
                                {
                                    dgCurrentValues.SelectedIndex = 0;
                                }
                                else
                                {
                                    AttributeValue selectedAttribute = _currentAttValues
                                        .Where(p => p.AddedId == _repository.SelectedRecordId)
                                        .FirstOrDefault();
                                    if (selectedAttribute != null)
                                    {
                                        dgCurrentValues.SelectedItem = selectedAttribute;
                                    }
                                }

                                // In Add and Edit modes the "<AllAttributes>" pseudo-set heads the
                                // list so the user can switch back to the full tree; AttributeSets
                                // mode shows only stored sets.
                                IList<AttributeSet> attributeSetlist = new List<AttributeSet>();
                                if (ApplicationMode == ApplicationModeEnum.AddAttributes
                                    || ApplicationMode == ApplicationModeEnum.EditAttributes)
                                {
                                    attributeSetlist.Add(new AttributeSet("<AllAttributes>", string.Empty));
                                }

                                IList<AttributeSet> databaseSetlist = _repository.GetAttributeSetList();
                                // dgSets lists only the database sets, without the pseudo-set, for
                                // the add-set-values button.
                                dgSets.ItemsSource = databaseSetlist;

                                attributeSetlist = attributeSetlist.Concat(databaseSetlist).ToList();
                                _attributeSetList = new BindingList<AttributeSet>(attributeSetlist);
                                cmbAttributeSets.ItemsSource = _attributeSetList;

                                // Selecting index 0 raises SelectionChanged and so runs LoadSet.
                                // In AttributeSets mode with no stored sets, a "<NewSet>"
                                // placeholder is created so there is something to edit.
                                cmbAttributeSets.SelectedIndex = 0;
                                if (ApplicationMode == ApplicationModeEnum.AttributeSets
                                    && _attributeSetList.Count == 0)
                                {
                                    NewSet_Executed(this, null);
                                }

                                if (ApplicationMode == ApplicationModeEnum.AddAttributes
                                    || ApplicationMode == ApplicationModeEnum.EditAttributes)
                                {
                                    // Saved tab and set choices are restored only in the record
                                    // modes. This runs after the default selection above, so a
                                    // saved set replaces it.
                                    LoadApplicationAdjustments();
                                }

                                this.Cursor = Cursors.Arrow;
                                this.StatusInfo = Gui.Resources.Localization.Strings.StatusInfo_Ready;
                                // Marks the load complete; NewSet_CanExecute waits for this.
                                _appLoaded = true;
                            }
                        }
                        catch (Exception ex)
                        {
                            this.StatusInfo = Gui.Resources.Localization.Strings.StatusInfo_LoadingError;
                            ErrorWindow.ShowErrorWindow(ex, System.Windows.Window.GetWindow(this));
                            this.Close();
                        }
                    }));
                });
            }
            catch (Exception ex)
            {
                // Catches failures in the synchronous part, such as InitializeComponent or reading
                // the permission flag.
                this.StatusInfo = Gui.Resources.Localization.Strings.StatusInfo_LoadingError;
                ErrorWindow.ShowErrorWindow(ex, System.Windows.Window.GetWindow(this));
                this.Close();
            }
        }

        #region Options
        /// <summary>
        /// Progress bar value change
        /// </summary>
        /// <param name="sender">Object generated the event</param>
        /// <param name="e">Event argument</param>
        private void _backgroundWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // The bar's value is a fraction, so the percentage is divided by 100; for example 37
            // becomes 0.37.
            sbProgress.Value = (double)e.ProgressPercentage / 100;
        }

        /// <summary>
        /// At completion handler
        /// </summary>
        /// <param name="sender">Object generated the event</param>
        /// <param name="e">Event argument</param>
        private void _backgroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Remove attribute from the list
            for (int i = 0; i < _currentAttValues.Count; i++)
            {
                // Rows flagged IsRemoved by DoWork are dropped here on the UI thread. After
                // RemoveAt the next item moves into index i, so i is stepped back to check it. For
                // example, with flags [R, R, x], both removed rows are caught and only x remains.
                if (_currentAttValues[i].IsRemoved == true)
                {
                    _currentAttValues.RemoveAt(i);
                    i--;
                }
            }

            // Undoes the disabling done in Apply. AddToAllMarkedRecords is cleared so that the
            // next plain Apply does not act on marked records.
            tvwAttributes.IsEnabled = true;
            gridAttributes.IsEnabled = true;
            this.AddToAllMarkedRecords = false;

            // If DoWork threw, the error is shown and the handler stops here: there is no summary,
            // no host refresh and no close.
            if (e.Error != null)
            {
                ErrorWindow.ShowErrorWindow(e.Error, System.Windows.Window.GetWindow(this));
                this.StatusInfo = Gui.Resources.Localization.Strings.Label_CompletedWithErrors;
                sbProgress.Value = 0;
                return;
            }

            Results result = e.Result as Results;
            int failedRecordCount = 0;
            // The summary is only built while the window is still loaded; e.Result is the Results
            // object built by DoWork.
            if (result != null && this.IsLoaded == true)
            {
                // The text lists each failed value label, followed by its failed records indented
                // with a tab; failedRecordCount sums those records. For example, two values with 2
                // and 1 failed records report 3.
                if (result.FailedAttributeList.Count > 0)
                {
                    StringBuilder sb = new StringBuilder();
                    foreach(var item in result.FailedAttributeList)
                    {
                        sb.AppendLine(item.AttributeValue);
                        foreach(var failedRecord in item.FailedRecords)
                        {
                            sb.AppendLine("\t" + failedRecord);
                        }
                        failedRecordCount += item.FailedRecords.Count;
                    }
                    ErrorWindow.ShowErrorWindow(
                        Gui.Resources.Localization.Strings.Info_NotAllAttributesAdded,
                        Gui.Resources.Localization.Strings.Info_FollowingAttributesAvailable,
                        sb.ToString(),
                        System.Windows.Window.GetWindow(this),
                        ErrorWindow.MessageTypeEnum.Info);
                }

                // The status line joins four formatted pieces in a fixed order: deleted, added,
                // updated, failed.
                this.StatusInfo = string.Format(Gui.Resources.Localization.Strings.Status_Deleted, result.DeletetCount)
                    + string.Format(Gui.Resources.Localization.Strings.Status_Added, result.AddedCount)
                    + string.Format(Gui.Resources.Localization.Strings.Status_Updated, result.UpdatedCount)
                    + string.Format(Gui.Resources.Localization.Strings.Status_Failed, failedRecordCount);
            }

            sbProgress.Value = 0;
            // The host is refreshed after every save, and once more when anything was deleted.
            _orgData.Refresh();
            if (result.DeletetCount > 0)
            {
                _orgData.Refresh();
            }
            // Closing waits for this point so that the save finishes first; only Apply(true) sets
            // the flag.
            if (_closeAtCompletion == true)
            {
                Close();
            }
        }

        /// <summary>
        /// Background work
        /// </summary>
        /// <param name="sender">Object generated the event</param>
        /// <param name="e">Event argument</param>
        private void _backgroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            // Runs on the worker thread and walks _currentAttValues in place. Each value takes at
            // most one action, tested in this order: a stored value marked for removal is removed,
            // a new value is added, and a dirty value is updated. A flag is cleared only when the
            // repository reports a count above zero, so values that failed keep their flags and
            // are sent again on the next Apply.
            Results result = new Results();

            if (_currentAttValues.Count > 0)
            {
                // The count covers every row, including unchanged ones, so the progress bar also
                // advances for rows that need no call.
                _attributeCount = _currentAttValues.Count;
                foreach (AttributeValue att in _currentAttValues)
                {
                    Results res = null;
                    // Removal is tested first, so a stored value marked for removal is removed
                    // even if it is also dirty.
                    if (att.IsAdded == true && att.RemoveRequired == true)
                    {
                        res = _repository.RemoveAttribute(att);
                        if (res.DeletetCount > 0)
                        {
                            // Only flagged here; the row is taken out of the bound collection
                            // later in the completion handler, on the UI thread.
                            att.IsRemoved = true;
                        }
                    }
                    else if (att.IsNew == true)
                    {
                        // AddToAllMarkedRecords is passed through, so the same add can target
                        // every marked record rather than only the current one.
                        res = _repository.AddAttribute(att, AddToAllMarkedRecords);
                        if (res.AddedCount > 0)
                        {
                            att.IsNew = false;
                            att.IsDirty = false;
                            att.IsAdded = true;
                        }
                    }
                    else if (att.IsDirty == true)
                    {
                        res = _repository.UpdateAttribute(att);
                        if (res.UpdatedCount > 0)
                        {
                            att.IsDirty = false;
                        }
                    }
                    if (res != null)
                    {
                        // Failed records are labelled as group, attribute and value, followed by
                        // the validity period. For example, group Color, attribute Main and value
                        // Red with no dates become "Color - Main - Red <" + Label_NoPeriod + ">".
                        if (res.FailedAttributeRecords.FailedRecords.Count > 0)
                        {
                            res.FailedAttributeRecords.AttributeValue
                                = att.Attribute.Group.Name + " - " + att.Attribute.Name
                                + " - " + att.Name + DateToTextConverter(att.ValidFrom, att.ValidTo);
                        }
                        // res stays null when the value needed no action, so nothing is merged for
                        // unchanged rows.
                        result.Merge(res);
                    }
                    _attributeProgress++;
                    UpdateProgress();
                }
            }
            // Handed to the completion handler as e.Result.
            e.Result = result;
        }
        /// <summary>
        /// Gets or sets view model of attributes
        /// </summary>
        public MainViewModel AttributesViewModel
        {
            get
            {
                return _attributesViewModel;
            }
            set
            {
                // PropertyChanged is raised only when the value actually changes; the other
                // bindable properties below follow the same rule.
                if (_attributesViewModel != value)
                {
                    _attributesViewModel = value;
                    this.OnPropertyChanged("AttributesViewModel");
                }
            }
        }
        private MainViewModel _attributesViewModel = null;

        /// <summary>
        /// Gets or sets selected attribute
        /// </summary>
        public AttributeValue SelectedAttribute
        {
            get
            {
                return _selectedAttribute;
            }
            set
            {
                if (_selectedAttribute != value)
                {
                    _selectedAttribute = value;
                    this.OnPropertyChanged("SelectedAttribute");
                }
            }
        }

        /// <summary>
        /// Holds the row last selected in either grid. PositionComboBoxes reads it,
        /// UpdateSelectedAttributeValue copies dates, memo, ids and flags from it, and
        /// RemoveAttribute acts on it.
        /// </summary>
        private AttributeValue _selectedAttribute = null;

        /// <summary>
        /// Gets or sets status info
        /// </summary>
        public string StatusInfo
        {
            get
            {
                return _statusInfo;
            }
            set
            {
                if (_statusInfo != value)
                {
                    _statusInfo = value;
                    this.OnPropertyChanged("StatusInfo");
                }
            }
        }

        /// <summary>
        /// Text bound to the status bar and updated at each load and save step.
        /// </summary>
        private string _statusInfo = null;

        /// <summary>
        /// Gets or sets additional status info
        /// </summary>
        public string AdditionalStatusInfo
        {
            get
            {
                return _additionalStatusInfo;
            }
            set
            {
                if (_additionalStatusInfo != value)
                {
                    _additionalStatusInfo = value;
                    this.OnPropertyChanged("AdditionalStatusInfo");
                }
            }
        }
        private string _additionalStatusInfo = null;

        /// <summary>
        /// Gets or sets the application mode
        /// </summary>
        public ApplicationModeEnum ApplicationMode { get; set; }

        /// <summary>
        /// Gets or sets add to all marked records
        /// </summary>
        private bool AddToAllMarkedRecords { get; set; }

        /// <summary>
        /// Update progress handler
        /// </summary>
        /// <param name="sender">Object generated the event</param>
        /// <param name="e">Event argument</param>
        private void _repository_UpdateProgress(object sender, UpdateProgressEventArgs e)
        {
            // e.count is the progress inside the current value; UpdateProgress adds it to the
            // finished-value share.
            _recordProgress = e.count;
            UpdateProgress();
        }

        /// <summary>
        /// Occurs when the window is loaded
        /// </summary>
        /// <param name="sender">Object that fires the event</param>
        /// <param name="e">Event data</param>
        private void AttributesWindow_Loaded(object sender, RoutedEventArgs e)
        {
            // The width is written back in SaveApplicationAdjustments when the window closes.
            treeViewGrid.Width = Settings.Default.TreeViewGridWidth;
        }

        /// <summary>
        /// Occurs when the toolbar is loaded
        /// </summary>
        /// <param name="sender">Object that fires the event</param>
        /// <param name="e">Event data</param>
        private void ToolBar_Loaded(object sender, RoutedEventArgs e)
        {
            ToolBar toolBar = sender as ToolBar;
            // Hides the overflow part of the toolbar's template. FindName returns null if the
            // template has no part of that name, which the check below allows for.
            var overflowGrid = toolBar.Template.FindName("OverflowGrid", toolBar) as FrameworkElement;
            if (overflowGrid != null)
            {
                overflowGrid.Visibility = Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Occurs when the user clicks the info button
        /// </summary>
        /// <param name="sender">Object that fires the event</param>
        /// <param name="e">Event data</param>
        private void Info_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                AboutWindow about = new AboutWindow();
                // Shown modally; any error it raises is reported instead of ending the window.
                about.ShowDialog();
            }
            catch (Exception ex)
            {
                ErrorWindow.ShowErrorWindow(ex, System.Windows.Window.GetWindow(this));
            }
        }

        /// <summary>
        /// Occurs when the button in the tree view item is clicked
        /// </summary>
        /// <param name="sender">Object that fires the event</param>
        /// <param name="e">Event data</param>
        private void tvwBtnAddAttribute_Click(object sender, RoutedEventArgs e)
        {
            // The button sits inside a tree item template, so its DataContext is the item's view
            // model.
            Button button = sender as Button;
            if (button == null)
            {
                return;
            }

            // The enclosing TreeViewItem is found by walking up the visual tree, then selected.
            // Its non-public Select(bool) method is invoked through reflection, which depends on
            // that WPF member existing with one bool parameter.
            TreeViewItem tvwItem = GetVisualParent<TreeViewItem>(button);
            tvwItem.IsSelected = true;
            System.Reflection.MethodInfo selectMethod = typeof(TreeViewItem).GetMethod(
                "Select", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
            selectMethod.Invoke(tvwItem, new object[] { true });

            // The item is added exactly as for a double click, a drop or the AddAttribute command.
            AddTreeViewItemToDataGrid(button.DataContext);
        }

        /// <summary>
        /// Occurs when the user double clicks the tree view item
        /// </summary>
        /// <param name="sender">Object that fires the event</param>
        /// <param name="e">Event data</param>
        private void tvwAttributesItem_DoubleClick(object sender, MouseButtonEventArgs e)
        {
            TreeViewItem tvwItem = sender as TreeViewItem;
            if (tvwItem == null)
            {
                return;
            }
            // Parent TreeViewItems also receive a double click made on a nested item; only the
            // selected one continues, so a single double click adds a single row.
            if (!tvwItem.IsSelected)
            {
                return;
            }

            AddTreeViewItemToDataGrid(tvwItem.DataContext);
        }

        /// <summary>
        /// Occurs before closing the main window
        /// </summary>
        /// <param name="sender">Object that fires the event</param>
        /// <param name="e">Event data</param>
        private void Window_Closing(object sender, CancelEventArgs e)
        {
            // When unsaved changes exist, the prompt decides: Cancel sets e.Cancel, Yes starts a
            // save, and No goes on closing. The settings below are saved in every case, even when
            // closing is cancelled.
            this.CheckDirtyAskToSave(() =>
            {
                e.Cancel = true;
                return;
            });
            SaveApplicationAdjustments();
        }

        /// <summary>
        /// Load attribute set selected
        /// </summary>
        /// <param name="sender">Object that fires the event</param>
        /// <param name="e">Event data</param>
        private void cmbAttributeSets_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Also runs on programmatic selection changes, such as the initial SelectedIndex = 0,
            // the restored setting and the selection of a newly saved set.
            LoadSet();
        }

        /// <summary>
        /// Occurs when the current values in selection changed
        /// </summary>
        /// <param name="sender">Object that fires the event</param>
        /// <param name="e">Event data</param>
        private void dgCurrentValues_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // SelectedAttribute must be updated before PositionComboBoxes, which reads it.
            if (dgCurrentValues.SelectedItem != null)
            {
                dgCurrentValues.ScrollIntoView(dgCurrentValues.SelectedItem);
            }
            SelectedAttribute = dgCurrentValues.SelectedItem as AttributeValue;
            PositionComboBoxes();
        }

        /// <summary>
        /// Occurs when the attribute set selection changed
        /// </summary>
        /// <param name="sender">Object that fires the event</param>
        /// <param name="e">Event data</param>
        private void dgAttributeSet_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (dgAttributeSet.SelectedItem != null)
            {
                dgAttributeSet.ScrollIntoView(dgAttributeSet.SelectedItem);
            }
            // Same handling as for the record grid, but for the rows of the set being edited.
            SelectedAttribute = dgAttributeSet.SelectedItem as AttributeValue;
            PositionComboBoxes();
        }

        /// <summary>
        /// Occurs when the selection of group combo box is changed 
        /// </summary>
        /// <param name="sender">Object that fires the event</param>
        /// <param name="e">Event data</param>
        private void cmbGroups_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (cmbGroups.SelectedItem != null)
            {
                // A group whose children are not loaded yet has its selection cleared and
                // ChildrenLoaded set; the re-selection on the next line raises this handler again
                // with the children in place.
                GroupViewModel selectedGroup = (GroupViewModel)cmbGroups.SelectedItem;
                cmbAttributes.SelectedItem = null;
                if (selectedGroup.HasDummyChild)
                {
                    cmbGroups.SelectedItem = null;
                    selectedGroup.ChildrenLoaded = true;
                }
                cmbGroups.SelectedItem = selectedGroup;

                // The row is rebuilt only when a grid row is selected and the drop-down is open,
                // that is, when the user picked the group; selections made by PositionComboBoxes
                // find the drop-down closed. The drop-down is closed first because rebuilding the
                // row changes the grid selection, which sets the combo boxes again and re-enters
                // this handler. Outside AttributeSets mode the choice cascades to the first
                // attribute and first value, so the row stays a complete value; a set may keep a
                // group-only entry.
                if (dgCurrentValues.SelectedIndex > -1 || dgAttributeSet.SelectedIndex > -1)
                {
                    if (cmbGroups.IsDropDownOpen == true)
                    {
                        cmbGroups.IsDropDownOpen = false;
                        UpdateSelectedAttributeValue(ComboBoxEnum.Group);
                        if (cmbAttributes.Items.Count > 0 && ApplicationMode != ApplicationModeEnum.AttributeSets)
                        {
                            cmbAttributes.SelectedIndex = 0;
                            UpdateSelectedAttributeValue(ComboBoxEnum.Attribute);
                            if (cmbAttributeValues.Items.Count > 0)
                            {
                                cmbAttributeValues.SelectedIndex = 0;
                                UpdateSelectedAttributeValue(ComboBoxEnum.AttributeValue);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Occurs when the selection of attribute combo box is chamged
        /// </summary>
        /// <param name="sender">Object that fires the event</param>
        /// <param name="e">Event data</param>
        private void cmbAttributes_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (cmbAttributes.SelectedItem != null)
            {
                // An attribute whose children are not loaded yet has them loaded, and is then
                // re-selected the same way as a group.
                TreeViewItemViewModel selectedSubGroup = (TreeViewItemViewModel)cmbAttributes.SelectedItem;
                if (selectedSubGroup.HasDummyChild)
                {
                    cmbAttributeValues.SelectedItem = null;
                    cmbAttributes.SelectedItem = null;
                    selectedSubGroup.ChildrenLoaded = true;
                    cmbAttributes.SelectedItem = selectedSubGroup;
                }

                // Same guard as for groups: only a user pick with an open drop-down rebuilds the
                // row, and outside AttributeSets mode it cascades to the first value.
                if (dgCurrentValues.SelectedIndex > -1 || dgAttributeSet.SelectedIndex > -1)
                {
                    if (cmbAttributes.IsDropDownOpen == true)
                    {
                        cmbAttributes.IsDropDownOpen = false;
                        UpdateSelectedAttributeValue(ComboBoxEnum.Attribute);
                        if (cmbAttributeValues.Items.Count > 0 && ApplicationMode != ApplicationModeEnum.AttributeSets)
                        {
                            cmbAttributeValues.SelectedIndex = 0;
                            UpdateSelectedAttributeValue(ComboBoxEnum.AttributeValue);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Occurs when the selection of attribute value combo box is changed
        /// </summary>
        /// <param name="sender">Object that fires the event</param>
        /// <param name="e">Event data</param>
        private void cmbAttributeValues_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (dgCurrentValues.SelectedIndex > -1 || dgAttributeSet.SelectedIndex > -1)
            {
                // No cascade is needed at the value level; only a pick made with the drop-down
                // open rebuilds the row.
                if (cmbAttributeValues.IsDropDownOpen == true)
                {
                    cmbAttributeValues.IsDropDownOpen = false;
                    UpdateSelectedAttributeValue(ComboBoxEnum.AttributeValue);
                }
            }
        }

        /// <summary>
        /// Occurs when the user selected value in the date picker
        /// </summary>
        /// <param name="sender">Object that fires the event</param>
        /// <param name="e">Event data</param>
        private void dpAttributeValue_SelectedDateChanged(object sender, SelectionChangedEventArgs e)
        {
            // There is no drop-down guard for dates, so any date change with a row selected
            // rebuilds the row, including the default date that UpdateSelectedAttributeValue
            // writes into an empty picker.
            if (dgCurrentValues.SelectedIndex > -1 || dgAttributeSet.SelectedIndex > -1)
            {
                UpdateSelectedAttributeValue(ComboBoxEnum.AttributeValue);
            }
        }

        /// <summary>
        /// Occurs when a key is pressed in the data grid
        /// </summary>
        /// <param name="sender">Object that fires the event</param>
        /// <param name="e">Event data</param>
        private void dg_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Delete)
            {
                // The Delete key goes through the same toggle-or-remove logic as the
                // RemoveAttribute command, with null event data.
                RemoveAttribute_Executed(sender, null);
            }
        }

        /// <summary>
        /// Add set value button click
        /// </summary>
        /// <param name="sender">Object generated the event</param>
        /// <param name="e">Event argument</param>
        private void btnAddSetValues_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Copies in the values of the set selected in dgSets. A value similar to one
                // already in the list is not added; instead the existing row's IsInList is set on
                // and off again. The set's own AttributeValue objects are added, not copies.
                foreach (AttributeValue value in (dgSets.SelectedItem as AttributeSet).AttributeValues)
                {
                    var existingAtt = _currentAttValues.Where(p => p.IsSimilar(value)).FirstOrDefault();
                    if (existingAtt == null)
                    {
                        _currentAttValues.Add(value);
                    }
                    else
                    {
                        existingAtt.IsInList = true;
                        existingAtt.IsInList = false;
                    }
                }

                // If nothing was selected before, the first row is selected so the combo boxes
                // follow it.
                if (dgCurrentValues.SelectedItem == null && _currentAttValues.Count > 0)
                {
                    dgCurrentValues.SelectedIndex = 0;
                }
            }
            catch (Exception ex)
            {
                ErrorWindow.ShowErrorWindow(ex, System.Windows.Window.GetWindow(this));
            }
        }

        /// <summary>
        /// Update selected sttribute value
        /// </summary>
        /// <param name="comboBox">Combo box which is the base for updating</param>
        private void UpdateSelectedAttributeValue(ComboBoxEnum comboBox)
        {
            // The selected row is not edited in place. A new AttributeValue is built from the
            // combo box selections, to the depth given by comboBox, and then receives dates, memo,
            // stored ids and state flags from the old row. It replaces the old row at the same
            // index.
            AttributeValue newAttValue = null;
            int i;
            GroupViewModel selectedGroup = (GroupViewModel)cmbGroups.SelectedItem;
            AttributeViewModel selectedAttribute = (AttributeViewModel)cmbAttributes.SelectedItem;

            if (comboBox == ComboBoxEnum.Group)
            {
                // A fresh Group copy is made, so the row never shares a Group object with the
                // combo box view models.
                newAttValue = new AttributeValue(new DataModel.Attribute(
                    new Group(
                        selectedGroup.Group.Name,
                        selectedGroup.Group.Id,
                        selectedGroup.Group.Process,
                        selectedGroup.Group.WorkflowId,
                        selectedGroup.Group.WorkflowName,
                        selectedGroup.Group.Position,
                        selectedGroup.Group.Oid
                    )));
            }
            else if (comboBox == ComboBoxEnum.Attribute)
            {
                newAttValue = new AttributeValue(new DataModel.Attribute(
                    selectedAttribute.Attribute.Name,
                    selectedAttribute.Attribute.Id,
                    new Group(
                        selectedGroup.Group.Name,
                        selectedGroup.Group.Id,
                        selectedGroup.Group.Process,
                        selectedGroup.Group.WorkflowId,
                        selectedGroup.Group.WorkflowName,
                        selectedGroup.Group.Position,
                        selectedGroup.Group.Oid
                    ),
                    selectedAttribute.Attribute.Process,
                    selectedAttribute.Attribute.WorkflowId,
                    selectedAttribute.Attribute.WorkflowName,
                    selectedAttribute.Attribute.Position,
                    selectedAttribute.Attribute.Oid
                ));
            }
            else if (comboBox == ComboBoxEnum.AttributeValue)
            {
                // A visible date picker means the attribute takes a date, not an entry from the
                // value list.
                if (dpAttributeValue.Visibility != Visibility.Visible)
                {
                    AttributeValueViewModel selectedValue = (AttributeValueViewModel)cmbAttributeValues.SelectedItem;
                    newAttValue = new AttributeValue(selectedValue.Value.Name, selectedValue.Value.Id,
                        selectedValue.Value.Memo, selectedValue.Value.ValidFrom, selectedValue.Value.ValidTo, new DataModel.Attribute(selectedAttribute.Attribute.Name,
                        selectedAttribute.Attribute.Id, new Group(selectedGroup.Group.Name, selectedGroup.Group.Id,
                        selectedGroup.Group.Process, selectedGroup.Group.WorkflowId, selectedGroup.Group.WorkflowName,
                        selectedGroup.Group.Position, selectedGroup.Group.Oid),
                        selectedAttribute.Attribute.Process, selectedAttribute.Attribute.WorkflowId, selectedAttribute.Attribute.WorkflowName,
                        selectedAttribute.Attribute.Position, selectedAttribute.Attribute.Oid), 
                        selectedValue.Value.Process,
                        selectedValue.Value.WorkflowId, selectedValue.Value.WorkflowName,
                        selectedValue.Value.Position, selectedValue.Value.Oid);
                }
                else
                {
                    // An empty picker is set to today, so the value name always holds a date.
                    if (dpAttributeValue.SelectedDate == null)
                    {
                        dpAttributeValue.SelectedDate = DateTime.Now;
                    }

                    // A date value is named by the short date text of the chosen day in the
                    // current culture, with id "0" and empty workflow fields.
                    newAttValue = new AttributeValue(
                        name: dpAttributeValue.SelectedDate.Value.ToShortDateString(),
                        id: "0",
                        memo: string.Empty,
                        validFrom: null,
                        validTo: null,
                        attribute: new DataModel.Attribute(selectedAttribute.Attribute.Name,
                        selectedAttribute.Attribute.Id, new Group(selectedGroup.Group.Name, selectedGroup.Group.Id,
                        selectedGroup.Group.Process, selectedGroup.Group.WorkflowId, selectedGroup.Group.WorkflowName,
                        selectedGroup.Group.Position, selectedGroup.Group.Oid), 
                        selectedAttribute.Attribute.Process, selectedAttribute.Attribute.WorkflowId, selectedAttribute.Attribute.WorkflowName,
                        selectedAttribute.Attribute.Position, selectedAttribute.Attribute.Oid),
                        process: string.Empty,
                        workflowId: string.Empty,
                        workflowName: string.Empty,
                        position: 0,
                        oid: selectedAttribute.Attribute.Oid);
                }
            }
            // IsDirty is set, but IsNew is copied below and DoWork tests IsNew first, so a row
            // that was never saved is still added, with its new content.
            newAttValue.IsDirty = true;
            newAttValue.ValidFrom = SelectedAttribute.ValidFrom;
            newAttValue.ValidTo = SelectedAttribute.ValidTo;
            newAttValue.Memo = SelectedAttribute.Memo;

            // The stored ids keep pointing at the record's existing entry, so a later update
            // changes that entry instead of creating another one.
            newAttValue.AddedId = SelectedAttribute.AddedId;
            newAttValue.AddedOid = SelectedAttribute.AddedOid;
            newAttValue.IsAdded = SelectedAttribute.IsAdded;
            newAttValue.IsNew = SelectedAttribute.IsNew;
            newAttValue.IsNewInSet = SelectedAttribute.IsNewInSet;
            newAttValue.WorkflowResponsible = SelectedAttribute.WorkflowResponsible;

            // RemoveAt followed by Insert makes the bound collection report the swap so the grid
            // shows the new object. SelectedIndex is set again because removing the selected row
            // clears the selection; this re-runs the grid selection handler and
            // PositionComboBoxes.
            if (ApplicationMode == ApplicationModeEnum.AttributeSets)
            {
                i = dgAttributeSet.SelectedIndex;
                _selectedSet.AttributeValues.RemoveAt(i);
                _selectedSet.AttributeValues.Insert(i, newAttValue);
                dgAttributeSet.SelectedIndex = i;
            }
            else
            {
                i = dgCurrentValues.SelectedIndex;
                _currentAttValues.RemoveAt(i);
                _currentAttValues.Insert(i, newAttValue);
                dgCurrentValues.SelectedIndex = i;
            }
        }

        /// <summary>
        /// Update progress bar
        /// </summary>
        private void UpdateProgress()
        {
            // Overall progress is the finished share plus the share of the current value. For
            // example, with 4 values, 1 finished and the current one at 0.5, p = 0.5/4 + 1/4 =
            // 0.375, which is reported as 37.
            double p = _recordProgress / _attributeCount
                + (double)_attributeProgress / _attributeCount;

            if (_backgroundWorker != null && _backgroundWorker.WorkerReportsProgress == true)
            {
                // ReportProgress raises ProgressChanged through the worker's synchronization
                // context, which is how the bar gets updated from the worker thread.
                _backgroundWorker.ReportProgress((int)(p * 100));
            }
        }

        /// <summary>
        /// Converts date to string
        /// </summary>
        /// <param name="validFrom">From date</param>
        /// <param name="validTo">To date</param>
        /// <returns>String contains dates</returns>
        private string DateToTextConverter(DateTime? validFrom, DateTime? validTo)
        {
            // Builds the period suffix for failure labels in one of four forms: no period, "to"
            // only, "from" only, or "from-to". For example, only a from date gives " <" +
            // Label_From + date + ">".
            if (validFrom == null && validTo == null)
            {
                return " <" + Gui.Resources.Localization.Strings.Label_NoPeriod + ">";
            }
            else if (validFrom == null)
            {
                return " <" + Gui.Resources.Localization.Strings.Label_To + GetValueAsNullableDate(validTo) + ">";
            }
            else if (validTo == null)
            {
                return " <" + Gui.Resources.Localization.Strings.Label_From + GetValueAsNullableDate(validFrom) + ">";
            }
            else
            {
                return " <" + GetValueAsNullableDate(validFrom) + "-" + GetValueAsNullableDate(validTo) + ">";
            }
        }

        private string GetValueAsNullableDate(DateTime? value)
        {
            // Both null and the OLE Automation zero date produce an empty string, so such a date
            // shows no text at all.
            return value == null || value == DateTime.FromOADate(0) ? "" : ((DateTime)value).ToShortDateString();
        }

        /// <summary>
        /// Loads the attribute set selected
        /// </summary>
        private void LoadSet()
        {
            try
            {
                // The selection can be empty, for example when no saved set id matched; nothing is
                // loaded then.
                if (cmbAttributeSets.SelectedItem == null)
                {
                    return;
                }

                _selectedSet = (AttributeSet)cmbAttributeSets.SelectedItem;
                // In the record modes the set only filters the tree: the pseudo-set restores the
                // full model, and any other set gets a model built from its own grouped values.
                if (ApplicationMode != ApplicationModeEnum.AttributeSets)
                {
                    if (_selectedSet.Name.Equals("<AllAttributes>"))
                    {
                        AttributesViewModel = _allAttributesViewModel;
                        tvwAttributes.DataContext = AttributesViewModel;
                    }
                    else
                    {
                        var groups = GetAttributeValuesInGroups(_selectedSet.AttributeValuesExtended);
                        AttributesViewModel = new MainViewModel(groups);
                        tvwAttributes.DataContext = AttributesViewModel;
                    }
                }
                else
                {
                    // In AttributeSets mode the grid and both date pickers bind to the chosen set.
                    // The placeholder shows the localized new-set text in the name box, so saving
                    // it stores that text unless the user changes it.
                    dgAttributeSet.ItemsSource = _selectedSet.AttributeValues;
                    setValidFrom.DataContext = _selectedSet;
                    setValidTo.DataContext = _selectedSet;

                    if (_selectedSet.Name.Equals("<NewSet>"))
                    {
                        txtSetName.Text = Gui.Resources.Localization.Strings.Text_NewSet;
                    }
                    else
                    {
                        txtSetName.Text = _selectedSet.Name;
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorWindow.ShowErrorWindow(ex, System.Windows.Window.GetWindow(this));
            }
        }

        /// <summary>
        /// Save new set to database
        /// </summary>
        /// <param name="setName">Set name</param>
        /// <param name="validFrom">From date</param>
        /// <param name="validTo">To date</param>
        private void SaveSet(string setName, DateTime? validFrom, DateTime? validTo)
        {
            // SaveSet_Executed already rejects empty names before calling here.
            if (string.IsNullOrEmpty(setName))
            {
                throw new ArgumentNullException("setName", "Attribute set name is null");
            }
            // The values of the set being edited are stored under the new name; the repository
            // returns the stored set, or null on failure.
            var newSet = _repository.AddAttributeSet(setName, validFrom, validTo, _selectedSet.AttributeValues);
            if (newSet != null)
            {
                // The set being edited is kept before the list changes. If it was the "<NewSet>"
                // placeholder, it is removed and its values cleared, since the new set now holds
                // them. Selecting the new set runs LoadSet for it.
                AttributeSet savedFromSet = _selectedSet;
                _attributeSetList.Add(newSet);
                if (savedFromSet.Name.Equals("<NewSet>"))
                {
                    _attributeSetList.Remove(savedFromSet);
                    savedFromSet.AttributeValues.Clear();
                }
                StatusInfo = string.Format(Gui.Resources.Localization.Strings.StatusInfo_SetSaved, setName);
                cmbAttributeSets.SelectedItem = newSet;
            }
            else
            {
                StatusInfo = string.Format(Gui.Resources.Localization.Strings.StatusInfo_CannotSaveSet, setName);
            }
        }

        /// <summary>
        /// Delete attribute set from database
        /// </summary>
        /// <param name="attributeSet">Attribute set to be removed</param>
        private void DeleteSet(AttributeSet attributeSet)
        {
            // The entry is removed from the combo box list only when the repository reports
            // success; on failure the list stays unchanged and only the status changes.
            if (_repository.RemoveAttributeSet(attributeSet) == true)
            {
                StatusInfo = string.Format(Gui.Resources.Localization.Strings.StatusInfo_SetDeleted, attributeSet.Name);
                _attributeSetList.Remove(attributeSet);
            }
            else
            {
                StatusInfo = string.Format(Gui.Resources.Localization.Strings.StatusInfo_CannotDeleteSet, attributeSet.Name);
            }
        }

        /// <summary>
        /// Method overloade, apply action
        /// </summary>
        private void Apply()
        {
            // A save that keeps the window open.
            Apply(false);
        }

        /// <summary>
        /// Applys action
        /// </summary>
        /// <param name="closeAtComletion">Defines whether close this window after finish</param>
        private void Apply(bool closeAtComletion)
        {
            // When closing is requested with no row selected, the window closes at once and no
            // save runs.
            if (SelectedAttribute == null & closeAtComletion == true)
            {
                Close();
                return;
            }
            // The selected row is found again by Uid afterwards, since the selection can move
            // while rows are replaced or removed.
            Guid selectedAttUid = SelectedAttribute != null ? SelectedAttribute.Uid : Guid.Empty;

            // A second start while the worker is busy is ignored, matching the IsBusy tests in the
            // CanExecute handlers.
            if (_backgroundWorker.IsBusy)
            {
                return;
            }

            _closeAtCompletion = closeAtComletion;

            // Clear progress
            _attributeCount = 0;
            // The counters start from zero for each run; DoWork sets _attributeCount once it
            // starts.
            _attributeProgress = 0;
            _recordProgress = 0;

            // The tree and the grid area stay disabled while DoWork walks _currentAttValues; the
            // completion handler turns them back on.
            tvwAttributes.IsEnabled = false;
            gridAttributes.IsEnabled = false;

            // Run background operations
            this.StatusInfo = Gui.Resources.Localization.Strings.StatusInfo_PleaseWaitAttributesAreAdded;
            // Returns at once; the flag and list changes happen in DoWork, and the results arrive
            // in the completion handler.
            _backgroundWorker.RunWorkerAsync();

            // Select
            AttributeValue selectedAtt = _currentAttValues.Where(p => p.Uid == selectedAttUid).FirstOrDefault();
            // DoWork changes flags on the same objects, so each Uid still identifies its row.
            if (selectedAtt != null)
            {
                dgCurrentValues.SelectedItem = selectedAtt;
            }
        }

        /// <summary>
        /// Gets collection of groups with attribute values in the group
        /// </summary>
        /// <param name="attValues">List with attribute values</param>
        /// <returns>Collection of groups</returns>
        private IList<Group> GetAttributeValuesInGroups(IList<AttributeValue> attValues)
        {
            try
            {
                // Folds a flat value list into a group, attribute and value tree, matching by name
                // at each level. For example, (G1,A1,v1), (G1,A1,v2) and (G2,A3,v1) give two
                // groups, with G1 holding A1 and its two values.
                List<Group> groups = new List<Group>();
                // Sort the attribute values into their groups
                foreach (AttributeValue value in attValues)
                {
                    groups = UpdateGroupList(groups, value);
                }
                return groups;
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Update group list based on the attribute value
        /// </summary>
        /// <param name="groups">Group list to be updated</param>
        /// <param name="value">Attribute value used to update the list</param>
        /// <returns>Updated group list</returns>
        private List<Group> UpdateGroupList(List<Group> groups, AttributeValue value)
        {
            // Adds groups to the group list
            Group group = groups.Find(p => p.Name == value.Attribute.Group.Name);
            // The Group and Attribute objects of the first value seen at each name become the tree
            // nodes, so those objects from the input values have children appended to their own
            // lists.
            if (group == null)
            {
                group = value.Attribute.Group;
                groups.Add(group);
            }
            else if (value.Attribute.Group.IsInSet == true)
            {
                // IsInSet is only ever raised to true, so a node stays marked once any value under
                // it is in a set.
                group.IsInSet = value.Attribute.Group.IsInSet;
            }

            // Check attributes
            DataModel.Attribute attribute = group.Attributes.Find(p => p.Name == value.Attribute.Name);
            if (attribute == null)
            {
                attribute = value.Attribute;
                group.Attributes.Add(attribute);
            }
            else if (value.Attribute.IsInSet == true)
            {
                attribute.IsInSet = value.Attribute.IsInSet;
            }

            // Check attribute values
            AttributeValue att = attribute.AttributeValues.Find(p => p.Name == value.Name);
            // A value with a name already present under the attribute is not added again; only its
            // IsInSet flag is merged.
            if (att == null)
            {
                attribute.AttributeValues.Add(value);
            }
            else if (value.IsInSet == true)
            {
                att.IsInSet = value.IsInSet;
            }
            return groups;
        }

        /// <summary>
        /// Checks usaved data in attributes
        /// </summary>
        /// <param name="cancelAction">Action method</param>
        private void CheckDirtyAskToSave(Action cancelAction)
        {
            // Check dirty attributes
            bool dirty = false;
            // The record list is checked when it has rows; otherwise, in AttributeSets mode, the
            // edited set's values are checked. A row counts as unsaved if it is dirty, marked for
            // removal, new to the set, or, outside AttributeSets mode, new.
            ObservableCollection<AttributeValue> attributes = new ObservableCollection<AttributeValue>();
            if (_currentAttValues != null && _currentAttValues.Count > 0)
            {
                attributes = _currentAttValues;
            }
            else if (ApplicationMode == ApplicationModeEnum.AttributeSets
                && _selectedSet != null && _selectedSet.AttributeValues.Count > 0)
            {
                attributes = _selectedSet.AttributeValues;
            }

            foreach (AttributeValue attValue in attributes)
            {
                // Check attribute is dirty or new or have to be removed
                if (attValue.IsDirty == true
                    || ((attValue.IsNew == true && ApplicationMode != ApplicationModeEnum.AttributeSets)
                    || attValue.RemoveRequired == true || attValue.IsNewInSet == true))
                {
                    dirty = true;
                    break;
                }
            }
            if (dirty == true)
            {
                // The caption is the title cut to 50 characters, followed by "..."; for example,
                // an 80-character title shows its first 50 characters.
                int titleLength = Title.Length;
                if (titleLength > 50)
                {
                    titleLength = 50;
                }
                MessageBoxResult result = MessageBox.Show(Gui.Resources.Localization.Strings.Msg_SaveChanges,
                    Title.Substring(0, titleLength) + "...", MessageBoxButton.YesNoCancel);
                // Yes starts the save that fits the mode, Cancel runs the caller's action, and No
                // does nothing, so the caller simply goes on.
                if (result == MessageBoxResult.Yes)
                {
                    if (ApplicationMode == ApplicationModeEnum.AttributeSets)
                    {
                        SaveSet_Executed(null, null);
                    }
                    else
                    {
                        Apply();
                    }
                }
                else if (result == MessageBoxResult.Cancel)
                {
                    cancelAction();
                }

                return;
            }
        }

        /// <summary>
        /// Get visual parent
        /// </summary>
        /// <typeparam name="T">Element type</typeparam>
        /// <param name="referencedVisual">Reference visual</param>
        /// <returns>Visual element</returns>
        private static T GetVisualParent<T>(Visual referencedVisual) where T : Visual
        {
            // Starts with the element itself and climbs until the runtime type equals T exactly,
            // so a subclass of T is not matched. It returns null when no such ancestor exists.
            Visual parent = referencedVisual;
            while (parent != null && parent.GetType() != typeof(T))
            {
                parent = VisualTreeHelper.GetParent(parent) as Visual;
            }
            VisualTreeHelper.GetParent(referencedVisual);
            return parent as T;
        }

        /// <summary>
        /// Adds tree view item to data grid
        /// </summary>
        /// <param name="treeViewItem">Tree view item to be added</param>
        private void AddTreeViewItemToDataGrid(object treeViewItem)
        {
            // Accepts a tree view model. Values are accepted in every mode, while attributes and
            // groups are accepted only in AttributeSets mode, because a set may hold a whole group
            // or attribute; anything else is ignored. Fresh Group, Attribute and AttributeValue
            // copies are built so grid rows never share objects with the tree.
            if (treeViewItem == null)
            {
                return;
            }

            AttributeValue attributeValue = null;
            // The checks compare exact runtime types, so subclasses of these view models are
            // ignored.
            if (treeViewItem.GetType() == typeof(AttributeValueViewModel))
            {
                AttributeValueViewModel model = treeViewItem as AttributeValueViewModel;
                Group group = new Group(
                    model.Value.Attribute.Group.Name,
                    model.Value.Attribute.Group.Id,
                    model.Value.Attribute.Group.Process,
                    model.Value.Attribute.Group.WorkflowId,
                    model.Value.Attribute.Group.WorkflowName,
                    model.Value.Attribute.Group.Position,
                    model.Value.Attribute.Group.Oid);
                DataModel.Attribute attribute = new DataModel.Attribute(
                    model.Value.Attribute.Name,
                    model.Value.Attribute.Id,
                    group,
                    model.Value.Attribute.Process,
                    model.Value.Attribute.WorkflowId,
                    model.Value.Attribute.WorkflowName,
                    model.Value.Attribute.Position,
                    model.Value.Attribute.Oid);
                // A "<DatePickerControl>" value takes its text from the picked date; with no date
                // picked it defaults to today, as in the value combo box.
                string attValue = model.Value.Name == "<DatePickerControl>" ? (model.DateValue ?? DateTime.Now).Date.ToShortDateString() : model.Value.Name;
                attributeValue = new AttributeValue(
                    attValue,
                    model.Value.Id,
                    model.Value.Memo,
                    model.Value.ValidFrom,
                    model.Value.ValidTo,
                    attribute,
                    model.Value.Process,
                    model.Value.WorkflowId,
                    model.Value.WorkflowName,
                    model.Value.Position,
                    model.Value.Oid,
                    model.Value.WorkflowResponsible,
                    model.Value.WorkflowResponsibleList);
                // ValueType is not a constructor argument, so it is copied separately.
                attributeValue.ValueType = model.Value.ValueType;
            }
            else if (treeViewItem.GetType() == typeof(AttributeViewModel) && ApplicationMode == ApplicationModeEnum.AttributeSets)
            {
                AttributeViewModel model = treeViewItem as AttributeViewModel;
                Group group = new Group(
                    model.Attribute.Group.Name,
                    model.Attribute.Group.Id,
                    model.Attribute.Group.Process,
                    model.Attribute.Group.WorkflowId,
                    model.Attribute.Group.WorkflowName,
                    model.Attribute.Group.Position,
                    model.Attribute.Group.Oid);
                DataModel.Attribute attribute = new DataModel.Attribute(
                    model.Attribute.Name,
                    model.Attribute.Id,
                    group,
                    model.Attribute.Process,
                    model.Attribute.WorkflowId,
                    model.Attribute.WorkflowName,
                    model.Attribute.Position,
                    model.Attribute.Oid);
                attributeValue = new AttributeValue(attribute);
            }
            else if (treeViewItem.GetType() == typeof(GroupViewModel) && ApplicationMode == ApplicationModeEnum.AttributeSets)
            {
                GroupViewModel model = treeViewItem as GroupViewModel;
                Group group = new Group(
                    model.Group.Name,
                    model.Group.Id,
                    model.Group.Process,
                    model.Group.WorkflowId,
                    model.Group.WorkflowName,
                    model.Group.Position,
                    model.Group.Oid);
                DataModel.Attribute attribute = new DataModel.Attribute(group);
                attributeValue = new AttributeValue(attribute);
            }
            if (attributeValue == null)
            {
                return;
            }

            // Checks selected attribute value exist in the list
            if (ApplicationMode == ApplicationModeEnum.AddAttributes || ApplicationMode == ApplicationModeEnum.EditAttributes)
            {
                attributeValue.IsNew = true;            // All attribute from the view model are new
                attributeValue.IsDirty = false;
                // Similar rows already in the list are not replaced: each has IsInList set on and
                // off, and the new row is appended as well. ToList fixes the matches before the
                // Add.
                foreach (var item in _currentAttValues.Where(p => p.IsSimilar(attributeValue)).ToList())
                {
                    item.IsInList = true;
                    item.IsInList = false;
                }
                _currentAttValues.Add(attributeValue);
                // Selecting the new row moves the combo boxes onto it through the grid's selection
                // handler.
                dgCurrentValues.SelectedItem = attributeValue;
            }
            else if (ApplicationMode == ApplicationModeEnum.AttributeSets)
            {
                // IsNewInSet makes removal take the row out at once, and makes the unsaved-changes
                // check count it.
                attributeValue.IsNewInSet = true;
                foreach (var item in _selectedSet.AttributeValues.Where(p => p.IsSimilar(attributeValue)).ToList())
                {
                    item.IsInList = true;
                    item.IsInList = false;
                }
                _selectedSet.AttributeValues.Add(attributeValue);
                dgAttributeSet.SelectedItem = attributeValue;
            }
        }

        /// <summary>
        /// Position combo boxes according to the selected attribute element
        /// </summary>
        private void PositionComboBoxes()
        {
            // The combo boxes are matched by name at each level, stopping at the first level
            // without a match. Setting cmbGroups.SelectedItem runs its handler at once, which
            // clears the attribute selection, so the attribute is chosen only afterwards. Every
            // drop-down is closed here, so the handlers do not rebuild the row.
            if (SelectedAttribute == null)
            {
                return;
            }

            // Group
            GroupViewModel group = null;
            foreach (object item in cmbGroups.Items)
            {
                if (((GroupViewModel)item).GroupName.Equals(SelectedAttribute.Attribute.Group.Name))
                {
                    group = ((GroupViewModel)item);
                    break;
                }
            }
            cmbGroups.SelectedItem = group;
            if (group == null)
            {
                return;
            }

            // Attribute
            AttributeViewModel attribute = null;
            foreach (object item in cmbAttributes.Items)
            {
                if (((AttributeViewModel)item).AttributeName.Equals(SelectedAttribute.Attribute.Name))
                {
                    attribute = ((AttributeViewModel)item);
                    break;
                }
            }
            cmbAttributes.SelectedItem = attribute;
            if (attribute == null)
            {
                return;
            }

            // Attribute value
            AttributeValueViewModel attValue = null;
            foreach (object item in cmbAttributeValues.Items)
            {
                if (((AttributeValueViewModel)item).AttributeValueName.Equals(SelectedAttribute.Name))
                {
                    attValue = ((AttributeValueViewModel)item);
                    break;
                }
            }
            cmbAttributeValues.SelectedItem = attValue;
        }

        /// <summary>
        /// Save application adjustment
        /// </summary>
        private void SaveApplicationAdjustments()
        {
            // Store last selected set
            AttributeSet selectedSet = cmbAttributeSets.SelectedItem as AttributeSet;
            // Stores the chosen set's id, or null when none is chosen, for
            // LoadApplicationAdjustments to restore.
            if (selectedSet != null)
            {
                Settings.Default.SelectedSetId = selectedSet.Id;
            }
            else
            {
                Settings.Default.SelectedSetId = null;
            }

            Settings.Default.IsSetTabSelected = AttributeSetsTabItem.IsSelected;
            Settings.Default.WindowGeometry = WindowGeometry.GeometryToString(this);
            Settings.Default.TreeViewGridWidth = treeViewGrid.Width;
            // Writes the user settings, including window geometry and tree width; called when the
            // window closes.
            Settings.Default.Save();
        }

        /// <summary>
        /// Load application adjustments
        /// </summary>
        private void LoadApplicationAdjustments()
        {
            // A saved id with no matching set gives a null selection, and LoadSet then does
            // nothing.
            AttributeSetsTabItem.IsSelected = Settings.Default.IsSetTabSelected;
            if (!string.IsNullOrEmpty(Settings.Default.SelectedSetId))
            {
                cmbAttributeSets.SelectedItem = _attributeSetList.Where(p => p.Id == Settings.Default.SelectedSetId).FirstOrDefault();
            }
        }

        /// <summary>
        /// Performs the Apply action
        /// </summary>
        /// <param name="sender">Object that raises the event</param>
        /// <param name="e">Event data</param>
        private void ApplyAttributes_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                // The same command saves the set in AttributeSets mode and the record's values
                // otherwise.
                if (ApplicationMode == ApplicationModeEnum.AttributeSets)
                {
                    SaveSet_Executed(sender, e);
                }
                else
                {
                    Apply();
                }
            }
            catch (Exception ex)
            {
                ErrorWindow.ShowErrorWindow(ex, System.Windows.Window.GetWindow(this));
            }
        }

        /// <summary>
        /// Perform a check to see if the Apply action cna happen
        /// </summary>
        /// <param name="sender">Object that raises the event</param>
        /// <param name="e">Event data</param>
        private void ApplyAttributes_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // In AttributeSets mode the command needs a set with at least one value. In the record
            // modes it needs at least one row and an idle worker.
            if (ApplicationMode == ApplicationModeEnum.AttributeSets)
            {
                if (_selectedSet != null && ApplicationMode == ApplicationModeEnum.AttributeSets)
                {
                    e.CanExecute = _selectedSet.AttributeValues.Count > 0;
                }
                else
                {
                    e.CanExecute = false;
                }
            }
            else
            {
                e.CanExecute = _currentAttValues.Count > 0
                    && (ApplicationMode == ApplicationModeEnum.AddAttributes
                        || ApplicationMode == ApplicationModeEnum.EditAttributes)
                    && _backgroundWorker.IsBusy == false;
            }
        }

        /// <summary>
        /// Performs the Apply To All Marked action
        /// </summary>
        /// <param name="sender">Object that raises the event</param>
        /// <param name="e">Event data</param>
        private void ApplyToAllMarked_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                // DoWork reads this flag on each add; the completion handler clears it again.
                this.AddToAllMarkedRecords = true;
                Apply();
            }
            catch (Exception ex)
            {
                ErrorWindow.ShowErrorWindow(ex, System.Windows.Window.GetWindow(this));
            }
        }

        /// <summary>
        /// Perform a check to see if the Apply To All Marked action can happen
        /// </summary>
        /// <param name="sender">Object that raises the event</param>
        /// <param name="e">Event data</param>
        private void ApplyToAllMarked_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // The permission flag read in the constructor overrides every other condition.
            e.CanExecute = _bDeactivateAddMarkedAttributes == true
                ? false
                : _currentAttValues.Count > 0
                    && (ApplicationMode == ApplicationModeEnum.AddAttributes
                        || ApplicationMode == ApplicationModeEnum.EditAttributes)
                    && _backgroundWorker.IsBusy == false;
        }

        /// <summary>
        /// Performs the UseSet action
        /// </summary>
        /// <param name="sender">Object that raises the event</param>
        /// <param name="e">Event data</param>
        private void UseSet_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                // Like the add-set-values button, but it copies from the set chosen in the combo
                // box. Rows already present get the IsInList toggle instead of a duplicate, and
                // the set's own objects are added, not copies.
                foreach (AttributeValue value in _selectedSet.AttributeValues)
                {
                    var existingAtt = _currentAttValues.Where(p => p.IsSimilar(value)).FirstOrDefault();
                    if (existingAtt == null)
                    {
                        _currentAttValues.Add(value);
                    }
                    else
                    {
                        existingAtt.IsInList = true;
                        existingAtt.IsInList = false;
                    }
                }

                // If nothing was selected before, the first row is selected so the combo boxes
                // follow it.
                if (dgCurrentValues.SelectedItem == null && _currentAttValues.Count > 0)
                {
                    dgCurrentValues.SelectedIndex = 0;
                }
            }
            catch (Exception ex)
            {
                ErrorWindow.ShowErrorWindow(ex, System.Windows.Window.GetWindow(this));
            }
        }

        /// <summary>
        /// Perform a check to see if the UseSet action can happen
        /// </summary>
        /// <param name="sender">Object that raises the event</param>
        /// <param name="e">Event data</param>
        private void UseSet_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            if (_selectedSet != null)
            {
                // A set with no values, or a running save, disables this command.
                e.CanExecute = _selectedSet.AttributeValues.Count > 0 && _backgroundWorker.IsBusy == false;
            }
            else
            {
                e.CanExecute = false;
            }
        }

        /// <summary>
        /// Performs the SaveSet action
        /// </summary>
        /// <param name="sender">Object that raises the event</param>
        /// <param name="e">Event data</param>
        private void SaveSet_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                // The selected set row is remembered by Uid so it can be selected again in
                // whichever set ends up chosen.
                Guid selectedAttUid = SelectedAttribute != null ? SelectedAttribute.Uid : Guid.Empty;
                string setName = txtSetName.Text;
                DateTime? validFrom = setValidFrom.SelectedDate;
                DateTime? validTo = setValidTo.SelectedDate;
                if (string.IsNullOrEmpty(setName))
                {
                    MessageBox.Show(Gui.Resources.Localization.Strings.Msg_EnterSetName, Gui.Resources.Localization.Strings.MsgTitle_SaveSet);
                    txtSetName.Focus();
                    return;
                }
                // Names are compared with ==, which is ordinal and case-sensitive; for example
                // "Colors" does not match "colors", so it saves a new set. A match updates only
                // the set's validity dates through the repository.
                var existingSetList = _attributeSetList.Where(p => p.Name == setName).FirstOrDefault();
                if (existingSetList != null)
                {
                    try
                    {
                        // The inner catch turns any update failure into a status message rather
                        // than an error window.
                        var updatedSet = _repository.UpdateAttributeSet(existingSetList, setValidFrom.SelectedDate, setValidTo.SelectedDate);
                        if (updatedSet != null)
                        {
                            StatusInfo = string.Format(Gui.Resources.Localization.Strings.StatusInfo_SetSaved, existingSetList.Name);
                            // The updated set replaces the old entry at the same index, which
                            // keeps the list order; selecting it then runs LoadSet.
                            int i = _attributeSetList.IndexOf(existingSetList);
                            _attributeSetList.Remove(existingSetList);
                            _attributeSetList.Insert(i, updatedSet);
                            cmbAttributeSets.SelectedItem = updatedSet;
                        }
                        else
                        {
                            StatusInfo = string.Format(Gui.Resources.Localization.Strings.StatusInfo_CannotSaveSet, existingSetList.Name);
                        }
                    }
                    catch
                    {
                        StatusInfo = string.Format(Gui.Resources.Localization.Strings.StatusInfo_CannotSaveSet, existingSetList.Name);
                    }
                }
                else
                {
                    // A name with no match creates a new set from the values being edited.
                    SaveSet(setName, validFrom, validTo);
                }

                // Reads the set selected after saving; the outer catch reports any exception
                // raised here.
                var selectedValue = (cmbAttributeSets.SelectedItem as AttributeSet).AttributeValues.Where(p => p.Uid == selectedAttUid).FirstOrDefault();
                if (selectedValue != null)
                {
                    dgAttributeSet.SelectedItem = selectedValue;
                }
            }
            catch (Exception ex)
            {
                ErrorWindow.ShowErrorWindow(ex, System.Windows.Window.GetWindow(this));
            }
        }

        /// <summary>
        /// Perform a check to see if the SaveSet action can happen
        /// </summary>
        /// <param name="sender">Object that raises the event</param>
        /// <param name="e">Event data</param>
        private void SaveSet_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Same condition as the Apply command in AttributeSets mode.
            if (_selectedSet != null && ApplicationMode == ApplicationModeEnum.AttributeSets)
            {
                e.CanExecute = _selectedSet.AttributeValues.Count > 0;
            }
            else
            {
                e.CanExecute = false;
            }
        }

        /// <summary>
        /// Perform a check to see if the DeleteSet action can happen
        /// </summary>
        /// <param name="sender">Object that raises the event</param>
        /// <param name="e">Event data</param>
        private void DeleteSet_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // The check returns false while the combo box field is still null.
            if (cmbAttributeSets == null)
            {
                e.CanExecute = false;
                return;
            }

            AttributeSet attSet = (AttributeSet)cmbAttributeSets.SelectedItem;
            // Only a selected set that is not the pseudo-set and has a non-empty Oid can be
            // deleted.
            if (attSet != null && !attSet.Name.Equals("<AllAttributes>") && !string.IsNullOrEmpty(attSet.Oid))
            {
                e.CanExecute = true;
            }
            else
            {
                e.CanExecute = false;
            }
        }

        /// <summary>
        /// Performs the DeleteSet action
        /// </summary>
        /// <param name="sender">Object that raises the event</param>
        /// <param name="e">Event data</param>
        private void DeleteSet_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                AttributeSet selectedAttSet = (AttributeSet)cmbAttributeSets.SelectedItem;
                // Nothing is deleted unless the user answers Yes.
                if (MessageBox.Show(string.Format(Gui.Resources.Localization.Strings.Msg_AskDeleteSet,
                    selectedAttSet.Name), Gui.Resources.Localization.Strings.MsgTitle_DeleteSet, MessageBoxButton.YesNo) == MessageBoxResult.Yes)
                {
                    DeleteSet(selectedAttSet);
                }
            }
            catch (Exception ex)
            {
                ErrorWindow.ShowErrorWindow(ex, System.Windows.Window.GetWindow(this));
            }
        }

        /// <summary>
        /// Perform a check to see if the Reset action can happen
        /// </summary>
        /// <param name="sender">Object that raises the event</param>
        /// <param name="e">Event data</param>
        private void Reset_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Needs at least one row in the record list and an idle worker.
            e.CanExecute = _currentAttValues != null && _currentAttValues.Count > 0 && _backgroundWorker.IsBusy == false;
        }

        /// <summary>
        /// Performs the Reset action
        /// </summary>
        /// <param name="sender">Object that raises the event</param>
        /// <param name="e">Event data</param>
        private void Reset_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                // Pending flags and unsaved rows are discarded: the repository's current values
                // replace the list in every mode, and the grid is rebound to the new collection.
                _currentAttValues = new ObservableCollection<AttributeValue>(_repository.GetCurrentAttributeValues());
                dgCurrentValues.ItemsSource = _currentAttValues;
            }
            catch (Exception ex)
            {
                ErrorWindow.ShowErrorWindow(ex, System.Windows.Window.GetWindow(this));
            }
        }

        /// <summary>
        /// Perform a check to see if the ShowLinkedRecord action can happen
        /// </summary>
        /// <param name="sender">Object that raises the event</param>
        /// <param name="e">Event data</param>
        private void ShowLinkedRecord_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Available only in the record modes, and only while no save is running.
            e.CanExecute = (ApplicationMode == ApplicationModeEnum.AddAttributes || ApplicationMode == ApplicationModeEnum.EditAttributes)
                && _backgroundWorker.IsBusy == false;
        }

        /// <summary>
        /// Performs the ShowLinkedRecord action
        /// </summary>
        /// <param name="sender">Object that raises the event</param>
        /// <param name="e">Event data</param>
        private void ShowLinkedRecord_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                _repository.ShowLinkedRecord();
            }
            catch (Exception ex)
            {
                ErrorWindow.ShowErrorWindow(ex, System.Windows.Window.GetWindow(this));
            }
        }

        /// <summary>
        /// Perform a check to see if the AddAttribute action can happen
        /// </summary>
        /// <param name="sender">Object that raises the event</param>
        /// <param name="e">Event data</param>
        private void AddAttribute_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Needs a selected tree item; AddTreeViewItemToDataGrid still ignores item kinds the
            // mode does not accept.
            e.CanExecute = tvwAttributes.SelectedItem != null;
        }

        /// <summary>
        /// Performs the AddAttribute action
        /// </summary>
        /// <param name="sender">Object that raises the event</param>
        /// <param name="e">Event data</param>
        private void AddAttribute_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                AddTreeViewItemToDataGrid(tvwAttributes.SelectedItem);
            }
            catch (Exception ex)
            {
                ErrorWindow.ShowErrorWindow(ex, System.Windows.Window.GetWindow(this));
            }
        }

        /// <summary>
        /// Perform a check to see if the RemoveAttribute action can happen
        /// </summary>
        /// <param name="sender">Object that raises the event</param>
        /// <param name="e">Event data</param>
        private void RemoveAttribute_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            bool canExecute = false;
            // AttributeSets mode depends on the set grid's selection, while the record modes
            // depend on SelectedAttribute.
            if (ApplicationMode == ApplicationModeEnum.AttributeSets)
            {
                if (dgAttributeSet != null && dgAttributeSet.SelectedItem != null)
                {
                    canExecute = true;
                }
            }
            else
            {
                if (SelectedAttribute != null)
                {
                    canExecute = true;
                }
            }
            e.CanExecute = canExecute;
        }

        /// <summary>
        /// Performs the RemoveAttribute action
        /// </summary>
        /// <param name="sender">Object that raises the event</param>
        /// <param name="e">Event data</param>
        private void RemoveAttribute_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                // A row already stored (IsAdded) toggles RemoveRequired, so the removal runs at
                // the next Apply and a second removal undoes it. A row never stored is taken out
                // of the list at once.
                if (ApplicationMode == ApplicationModeEnum.AddAttributes
                    || ApplicationMode == ApplicationModeEnum.EditAttributes)
                {
                    if (SelectedAttribute.IsAdded == true
                        && SelectedAttribute.RemoveRequired == false)
                    {
                        SelectedAttribute.RemoveRequired = true;
                    }
                    else if (SelectedAttribute.IsAdded == true
                        && SelectedAttribute.RemoveRequired == true)
                    {
                        SelectedAttribute.RemoveRequired = false;
                    }
                    else
                    {
                        _currentAttValues.Remove(SelectedAttribute);
                    }
                }
                else if (ApplicationMode == ApplicationModeEnum.AttributeSets)
                {
                    AttributeValue att = dgAttributeSet.SelectedItem as AttributeValue;
                    // In a set, a row added in this session is removed at once; a stored row
                    // toggles RemoveRequired instead.
                    if (att.IsNewInSet == true)
                    {
                        _selectedSet.AttributeValues.Remove(att);
                    }
                    else if (att.RemoveRequired == false)
                    {
                        att.RemoveRequired = true;
                    }
                    else
                    {
                        att.RemoveRequired = false;
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorWindow.ShowErrorWindow(ex, System.Windows.Window.GetWindow(this));
            }
        }

        /// <summary>
        /// Perform a check to see if the NewSet action can happen
        /// </summary>
        /// <param name="sender">Object that raises the event</param>
        /// <param name="e">Event data</param>
        private void NewSet_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Only in AttributeSets mode, and only after loading has finished.
            e.CanExecute = ApplicationMode == ApplicationModeEnum.AttributeSets && _appLoaded;
        }

        /// <summary>
        /// Performs the NewSet action
        /// </summary>
        /// <param name="sender">Object that raises the event</param>
        /// <param name="e">Event data</param>
        private void NewSet_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                // The placeholder goes at index 0; SaveSet removes it after saving.
                _attributeSetList.Insert(0, new AttributeSet("<NewSet>", string.Empty));
                // Selecting index 0 runs LoadSet on the placeholder, which shows the new-set name
                // text.
                cmbAttributeSets.SelectedIndex = 0;
            }
            catch (Exception ex)
            {
                ErrorWindow.ShowErrorWindow(ex, System.Windows.Window.GetWindow(this));
            }
        }
        #endregion

        /// <summary>
        /// Refresh view when a property is changed
        /// </summary>
        /// <param name="propertyName">Property name which is changed</param>
        public event PropertyChangedEventHandler PropertyChanged;
        private void OnPropertyChanged(string propertyName)
        {
            // The handler is raised on the calling thread, so properties bound to the UI must be
            // set on the UI thread.
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        #region Drag event handler
        /// <summary>
        /// Starts drag operation for tree view node
        /// </summary>
        /// <param name="sender">Object that fires the event</param>
        /// <param name="e">Event data</param>
        private void tvwAttributes_MouseMove(object sender, MouseEventArgs e)
        {
            TreeViewItem item = sender as TreeViewItem;
            // A drag starts only from a selected item with the left button held. It carries the
            // item's view model, which the drop handler gets back by type.
            if (item != null && e.LeftButton == MouseButtonState.Pressed && item.IsSelected)
            {
                DragDrop.DoDragDrop(item, item.DataContext, DragDropEffects.Copy);
            }
        }

        /// <summary>
        /// Checks the drop target for dragging operation
        /// </summary>
        /// <param name="sender">Object that fires the event</param>
        /// <param name="e">Event data</param>
        private void dataGrid_DragOver(object sender, DragEventArgs e)
        {
            e.Effects = DragDropEffects.None;
            // Accepts the same kinds as AddTreeViewItemToDataGrid: values in every mode, and
            // attributes or groups only in AttributeSets mode.
            if (e.Data.GetDataPresent(typeof(AttributeValueViewModel))
                || ((e.Data.GetDataPresent(typeof(AttributeViewModel)) || e.Data.GetDataPresent(typeof(GroupViewModel)))
                && ApplicationMode == ApplicationModeEnum.AttributeSets))
            {
                e.Effects = DragDropEffects.Copy | DragDropEffects.Move;
            }
        }

        /// <summary>
        /// Drops the dragging operation on the target
        /// </summary>
        /// <param name="sender">Object that fires the event</param>
        /// <param name="e">Event data</param>
        private void dataGrid_Drop(object sender, DragEventArgs e)
        {
            DataGrid targetDataGrid = sender as DataGrid;
            if (targetDataGrid != null && e.Data.GetDataPresent(typeof(AttributeValueViewModel))
                || ((e.Data.GetDataPresent(typeof(AttributeViewModel)) || e.Data.GetDataPresent(typeof(GroupViewModel)))
                    && ApplicationMode == ApplicationModeEnum.AttributeSets))
            {
                // The data is tried as a value, then an attribute, then a group, and whichever is
                // found goes through the same add path as a click or a double click.
                object item = e.Data.GetData(typeof(AttributeValueViewModel));
                if (item == null)
                {
                    item = e.Data.GetData(typeof(AttributeViewModel));
                }
                if (item == null)
                {
                    item = e.Data.GetData(typeof(GroupViewModel));
                }
                AddTreeViewItemToDataGrid(item);
            }
        }
        #endregion
    }
}
