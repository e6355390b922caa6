/*
 * Profile management window bound to the main view model. A change of profile selection makes the
 * copy, share-editing and delete commands re-query whether they can run.
 */
using System.Windows;
using System.Windows.Controls;

namespace braraVio.Search.Application
{
    /// <summary>
    /// Interaction logic for ProfileWindow.xaml
    /// </summary>
    public partial class ProfileWindow : Window
    {
        public ProfileWindow(MainViewModel context)
        {
            InitializeComponent();
            this.DataContext = context;
        }
        
        private void OnSelectionChangedProfilesListView(object sender, SelectionChangedEventArgs e)
        {
            // Commands that are not a RelayCommand are skipped by the null-conditional calls.
            if (!((sender as ListView)?.DataContext is MainViewModel viewModel))
                return;
            (viewModel.CopyProfileCommand as RelayCommand)?.OnCanExecuteChanged();
            (viewModel.EditShareCommand as RelayCommand)?.OnCanExecuteChanged();
            (viewModel.DeleteProfileCommand as RelayCommand)?.OnCanExecuteChanged();
        }
    }
}
