// Stand-in for the "Dialog Customization" dialogs that come with the SpiceLogic WPF HTML editor
// (vendor sample code, not in the repo): plain windows that the editor's dialog factories create.
using System.Windows;
using SpiceLogic.WpfHtmlEditor;

namespace Dialog_Customization.Dialogs
{
    public class ImageDialog : Window { }
    public class HyperLinkDialog : Window { }
    public class SearchWindow : Window { }
    public class SpellCheckerDialog : Window { public SpellCheckOptions Options { get; set; } }
    public class TableCellPropertiesDialog : Window { }
    public class TablePropertiesDialog : Window { public TablePropertiesDialog(Window tableCellDialog) { TableCellDialog = tableCellDialog; } public Window TableCellDialog { get; } }
    public class SymbolDialog : Window { }
    public class YouTubeVideoInsertDialog : Window { }
}

namespace Dialog_Customization.Dialogs.StyleBuilder
{
    public class WinStyleBuilder : Window { }
}
