/*
 * Abstracts a modal window so a usage view can get a data context and be shown as a dialog.
 */
using System.Windows;

namespace braraVio.Launcher.Contracts.Launcher.Views;
public interface IUsageView
{
    string Title { get; set; }
    bool? ShowDialog();
    object DataContext { get; set; }
}
