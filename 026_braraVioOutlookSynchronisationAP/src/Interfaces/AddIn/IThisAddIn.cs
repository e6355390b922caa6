/*
 * Add-in entry points that load settings and place the add-in's pane in the active Outlook
 * explorer, whose window handle comes back as nint.
 */
namespace braraVio.Outlook.Synchronisation.API.Interfaces.AddIn
{
    public interface IThisAddIn
    {
        void LoadSettings();
        void AddPaneToActiveExplorer();
        nint GetActiveExplorerHandle();
        bool MovePaneToActiveExplorer();
        bool IsPaneInActiveExplorer();
    }
}
