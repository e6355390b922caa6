/*
 * Edits the list of string values stored under one name in a persist-variable repository. The
 * whole list is written back only when the user saves. Initialize must run after construction: it
 * loads the list, drops null entries, copies the rest into an observable collection and binds the
 * window to itself. Routed-command handlers add, replace, remove, sort and move entries, based on
 * the list-box selection and the text box. Their CanExecute partners enable each command only when
 * that selection or text is valid. Cancel closes without writing, so all edits stay in memory
 * until Save.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media.Animation;

using braraVio.AddOns.TaskManager.Model;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
    /// <summary>
    /// Window to edit persist variable.
    /// </summary>
    public partial class EditPersistVarWindow : Window, INotifyPropertyChanged
    {
        private static readonly log4net.ILog Logger = log4net.LogManager.GetLogger(typeof(TaskDetails));

        /// <summary>
        /// These hold the repository and the variable name that Save writes back to. Both are null
        /// until Initialize runs.
        /// </summary>
        private IPersistVarRepository _persistVarRepository;
        private string _pvName;

        public EditPersistVarWindow()
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Create EditPersistVarWindow instance");
            }

            InitializeComponent();
        }

        public void Initialize(IPersistVarRepository persistVarkRepository, string pvName)
        {
            // With no title given, the variable name is also used as the window title.
            Initialize(persistVarkRepository, pvName, pvName);
        }

        public void Initialize(IPersistVarRepository persistVarkRepository, string pvName, string title)
        {
            _persistVarRepository = persistVarkRepository;
            _pvName = pvName;

            // This is the only read from the repository. Later changes by others to the same
            // variable are not reloaded while the window is open.
            PersistVarValues = ConvertIListToObservColl(_persistVarRepository.GetPersistVar(_pvName));

            DataContext = this;

            this.Title = title;
        }

        private ObservableCollection<string> _persistVarValues;
        /// <summary>
        /// The setter raises PropertyChanged only when a different collection is assigned. Sort
        /// relies on this to rebind the list box to its new collection.
        /// </summary>
        public ObservableCollection<string> PersistVarValues
        {
            get { return _persistVarValues; }
            set
            {
                if (_persistVarValues != value)
                {
                    _persistVarValues = value;
                    OnPropertyChanged("PersistVarValues");
                }
            }
        }

        /// <summary>
        /// Copies the list and skips null entries, so the result can be shorter than the input. For
        /// example, a, null, b becomes a, b.
        /// </summary>
        private ObservableCollection<string> ConvertIListToObservColl(IList<string> list)
        {
            ObservableCollection<string> result = new ObservableCollection<string>();
            foreach (var x in list) 
            {
                if (x != null)
                {
                    result.Add(x.ToString());
                }
            }
            return result;
        }

        /// <summary>
        /// Copies the selected entry into the text box so it can be edited and then replaced or
        /// added. With no selection, SelectedItem is null and the resulting exception is shown in
        /// the error window.
        /// </summary>
        private void GetEditValue()
        {
            try
            {
                txtValue.Text = listBoxValues.SelectedItem.ToString();
            }
            catch (Exception ex)
            {
                Logger.Error("GetEditValue: Exception at get value to edit", ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        private void listBoxValues_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            // The double-click only loads a value when an entry is selected, which avoids the
            // error path in GetEditValue.
            if (listBoxValues.SelectedItems.Count > 0)
            {
                GetEditValue();
            }
        }

        private void btnSave_Click(object sender, RoutedEventArgs e)
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.DebugFormat("Entry btnSave_Click. Saving persist var {0}.", _pvName);
            }

            try
            {
                // The whole edited collection is handed over, replacing the stored values. If this
                // throws, the window stays open and the edits remain.
                _persistVarRepository.SetPersistVar(_pvName, PersistVarValues);

                Close();
            }
            catch (Exception ex)
            {
                Logger.Error("btnSave_Click: Exception at save persist var " + _pvName, ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Entry btnCancel_Click.");
            }

            try
            {
                Close();
            }
            catch (Exception ex)
            {
                Logger.Error("btnCancel_Click: Exception at cloasing 'Edit persist var " + _pvName + "' window", ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        #region Command Functions

        private void GetValue_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            GetEditValue();
        }

        private void GetValue_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // This covers a CanExecute query that arrives before the named list box field has been
            // assigned.
            if (listBoxValues == null)
            {
                e.CanExecute = false;
                return;
            }

            e.CanExecute = listBoxValues.SelectedItems.Count > 0;
        }

        private void ReplaceValue_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                // The new text is inserted before the selected entry, and RemoveAt reads
                // SelectedIndex again afterwards. This relies on the selection having moved with
                // its item. For example, with a, b, c and b selected at index 1, inserting x gives
                // a, x, b, c; b then sits at index 2, and removing it gives a, x, c.
                PersistVarValues.Insert(listBoxValues.SelectedIndex, txtValue.Text);
                PersistVarValues.RemoveAt(listBoxValues.SelectedIndex);
            }
            catch (Exception ex)
            {
                Logger.Error("ReplaceValue_Executed: Exception at replacing value.", ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        private void ReplaceValue_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            if (listBoxValues == null)
            {
                e.CanExecute = false;
                return;
            }

            // Replace needs both a selected entry and non-empty text.
            e.CanExecute = listBoxValues.SelectedItems.Count > 0 &&
                           !String.IsNullOrEmpty(txtValue.Text);
        }

        private void AddValue_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                // New text is always appended at the end. Duplicates are not checked for.
                PersistVarValues.Add(txtValue.Text);
            }
            catch (Exception ex)
            {
                Logger.Error("AddValue_Executed: Exception by adding new value to the list.", ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        private void AddValue_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = !String.IsNullOrEmpty(txtValue.Text);
        }

        private void RemoveValue_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                // Removes the entry at the selected index. The RemoveValue_CanExecute handler
                // enables this only while something is selected.
                PersistVarValues.RemoveAt(listBoxValues.SelectedIndex);
            }
            catch (Exception ex)
            {
                Logger.Error("RemoveValue_Executed: Exception by removing value from the list.", ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        private void RemoveValue_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            if (listBoxValues == null)
            {
                e.CanExecute = false;
                return;
            }

            e.CanExecute = listBoxValues.SelectedItems.Count > 0;
        }

        private void SortValues_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                // Sorts ignoring case by comparing upper-case forms in the current culture. For
                // example, b, A, c becomes A, b, c. Entries whose upper-case forms are equal keep
                // their order because orderby is stable.
                var sortedList = from x in PersistVarValues
                                 orderby x.ToUpper() ascending
                                 select x;

                // This assigns a new collection rather than reordering in place, and the setter's
                // notification rebinds the list.
                PersistVarValues = ConvertIListToObservColl(sortedList.ToArray());
            }
            catch (Exception ex)
            {
                Logger.Error("SortValues_Executed: Exception by sorting values in the list.", ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        private void SortValues_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // PersistVarValues is null until Initialize runs.
            if (PersistVarValues == null)
            {
                e.CanExecute = false;
                return;
            }

            e.CanExecute = PersistVarValues.Count > 0;
        }

        private void UpValue_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                // Moves the selected entry up by one; for example, index 2 moves to 1.
                // UpValue_CanExecute keeps the index above 0, so the target is never -1.
                PersistVarValues.Move(listBoxValues.SelectedIndex, listBoxValues.SelectedIndex - 1);
            }
            catch (Exception ex)
            {
                Logger.Error("UpValue_Executed: Exception by moving value up in the list.", ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        private void UpValue_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = false;

            if (listBoxValues == null) { return; }

            // The first entry cannot move up.
            if (listBoxValues.SelectedItems.Count > 0 && listBoxValues.SelectedIndex > 0)
            {
                e.CanExecute = true;
            }
        }

        private void DownValue_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                // Moves the selected entry down by one. DownValue_CanExecute stops this on the
                // last entry, where the target would be past the end.
                PersistVarValues.Move(listBoxValues.SelectedIndex, listBoxValues.SelectedIndex + 1);
            }
            catch (Exception ex)
            {
                Logger.Error("DownValue_Executed: Exception by moving value down in the list.", ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        private void DownValue_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = false;

            if (listBoxValues == null) { return; }

            // Allowed only when the selection is not the last item. For example, with 3 items,
            // indexes 0 and 1 qualify.
            if (listBoxValues.SelectedItems.Count > 0 && listBoxValues.SelectedIndex < listBoxValues.Items.Count - 1)
            {
                e.CanExecute = true;
            }
        }

        #endregion

        #region INotifyPropertyChanged Members

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises the event that tells bindings a property on this window now holds a new value.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
        #endregion
    }
}
