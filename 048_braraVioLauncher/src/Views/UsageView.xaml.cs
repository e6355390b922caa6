using braraVio.Launcher.Contracts.Launcher.Views;
using braraVio.Launcher.Contracts.UIInfrastructure.ViewModels;

using System.Windows;

namespace braraVio.Launcher.Views;

/// <summary>View interactions</summary>
public partial class UsageView : Window, IUsageView
{
    /// <summary>Initializes the window</summary>
    public UsageView() {
        InitializeComponent();
        // The view model is read on Loaded rather than in the constructor because the launcher
        // sets DataContext after construction, just before ShowDialog.
        Loaded += OnLoaded;
    }


    /// <summary>Called when the view has finished loading; subscribes to the view model's close request</summary>
    /// <param name="sender">The sender.</param>
    /// <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
    private void OnLoaded(object sender, RoutedEventArgs e) {
        // Without a usage view model there is no close command to hook, so the window stays open
        // until the user closes it.
        if (DataContext is not IUsageViewModel viewModel)
            return;

        viewModel.CloseCommand.RequestClose += Close;
        viewModel.RefreshCommandStates();
    }
}
