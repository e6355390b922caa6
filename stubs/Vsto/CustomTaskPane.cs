// Stand-in for the VSTO runtime's Microsoft.Office.Tools.CustomTaskPane: the side pane that an Office
// add-in shows in an Outlook explorer. The add-in keeps it and shows, hides and sizes it; the pane
// holds the add-in's control, its title and the window it was added to.
using System.Windows.Forms;

namespace Microsoft.Office.Tools
{
    public interface CustomTaskPane
    {
        bool Visible { get; set; }
        int Width { get; set; }
        string Title { get; }
        UserControl Control { get; }
        object Window { get; }
    }
}
