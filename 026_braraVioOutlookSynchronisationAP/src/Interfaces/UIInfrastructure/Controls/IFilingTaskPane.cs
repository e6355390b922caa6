/*
 * Wraps an Office CustomTaskPane. The pane and the add-in are injected through setters, and then
 * ShowPane, HidePane, PaneWidth and IsPaneVisible drive it.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
using braraVio.Outlook.Synchronisation.API.Interfaces.AddIn;
using Microsoft.Office.Tools;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Controls
{
    public interface IFilingTaskPane : IInitializable
    {
        bool IsPaneVisible { get; }
        int PaneWidth { get; set; }

        void SetCostumTaskPane(CustomTaskPane pane);
        CustomTaskPane GetCustomTaskPane();

        void SetAddin(IThisAddIn thisAddIn);

        void ShowPane();
        void HidePane();

        /// <summary>
        /// nint is a native-sized integer that holds the active explorer's window handle.
        /// </summary>
        nint GetActiveExplorerHandle();
        void InitializeLayout();
        void NotifyLicenceMissing();
    }
}
