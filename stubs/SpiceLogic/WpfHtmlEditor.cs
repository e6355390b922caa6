// Stand-in for SpiceLogic.WpfHtmlEditor.WpfHtmlEditor (commercial WPF HTML editor, not served): the
// vendor's control edits HTML in an embedded browser, which is not rebuilt. This plain control holds
// the HTML source in a text box: BodyHtml is its text, the plain text is the HTML without its tags,
// the clipboard commands act on the text box; the toolbars, dialogs, table and alignment services
// are there with the members the project calls and change nothing.
using System;
using System.Net;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using SpiceLogic.HtmlEditorControl.Domain.BOs;
using SpiceLogic.HtmlEditorControl.Domain.BOs.Entities.SpellCheck;

namespace SpiceLogic.WpfHtmlEditor
{
    public class WpfHtmlEditor : UserControl
    {
        private readonly TextBox _source = new TextBox { AcceptsReturn = true, TextWrapping = TextWrapping.Wrap };

        public WpfHtmlEditor()
        {
            Toolbar1 = new ToolBar();
            Toolbar2 = new ToolBar();
            ToolbarFooter = new ToolBar();
            var panel = new DockPanel();
            DockPanel.SetDock(Toolbar1, Dock.Top);
            DockPanel.SetDock(Toolbar2, Dock.Top);
            DockPanel.SetDock(ToolbarFooter, Dock.Bottom);
            panel.Children.Add(Toolbar1);
            panel.Children.Add(Toolbar2);
            panel.Children.Add(ToolbarFooter);
            panel.Children.Add(_source);
            base.Content = panel;
            _source.TextChanged += (s, e) => HtmlChanged?.Invoke(this, EventArgs.Empty);
            _source.ContextMenuOpening += (s, e) => ContextMenuShowing?.Invoke(this, new EditorEventArgs.ContextMenuShowingEventArgs());
            Editor = new EditorCommands(_source);
            Selection = new EditorSelection(_source);
            StateQuery = new EditorStateQuery(_source);
        }

        public event EventHandler HtmlChanged;

        // Raised before the editor's context menu opens.
        public event EventHandler<EditorEventArgs.ContextMenuShowingEventArgs> ContextMenuShowing;

        public string BodyHtml
        {
            get => _source.Text;
            set => _source.Text = value ?? string.Empty;
        }

        public new EditorContent Content => new EditorContent(this);

        public EditorModes EditorMode
        {
            // Only two modes ever come back here: setting WYSIWYG_Design or HTML_Source leaves the
            // text box editable, and both read back as HTML_Source, while the SpiceLogic editor
            // reports the mode that was set.
            get => _source.IsReadOnly ? EditorModes.ReadOnly_Preview : EditorModes.HTML_Source;
            set => _source.IsReadOnly = value == EditorModes.ReadOnly_Preview;
        }

        public string DefaultFontFamily { get; set; }
        public string DefaultFontSizeInPt { get; set; }
        public ContextMenu EditorContextMenuStrip { get => _source.ContextMenu; set => _source.ContextMenu = value; }
        public ToolBar Toolbar1 { get; }
        public ToolBar Toolbar2 { get; }
        public ToolBar ToolbarFooter { get; }
        public ToolbarItemOverrider ToolbarItemOverrider { get; } = new ToolbarItemOverrider();
        public SpellCheckOptions SpellCheckOptions { get; } = new SpellCheckOptions();
        public DialogFactory Dialog { get; } = new DialogFactory();
        public EditorStateQuery StateQuery { get; }
        public EditorFormatting Formatting { get; } = new EditorFormatting();
        public EditorCommands Editor { get; }
        public EditorSelection Selection { get; }
    }

    public class EditorContent
    {
        private readonly WpfHtmlEditor _editor;
        internal EditorContent(WpfHtmlEditor editor) { _editor = editor; }

        public TableAuthoringService TableAuthoringService { get; } = new TableAuthoringService();

        /// <summary>The text of the HTML: breaks and paragraph ends become line breaks, the other tags go, entities are decoded.</summary>
        public string GetFormattedPlainText()
        {
            // Only <br>, </p> and </div> become line breaks here, so list items, table rows and
            // headings just lose their tags: "<li>a</li><li>b</li>" gives "ab", where the
            // SpiceLogic editor's formatted text keeps such blocks on separate lines.
            var html = Regex.Replace(_editor.BodyHtml, @"<br\s*/?>|</p>|</div>", "\r\n", RegexOptions.IgnoreCase);
            return WebUtility.HtmlDecode(Regex.Replace(html, "<[^>]*>", string.Empty));
        }
    }

    /// <summary>
    /// Every table edit does nothing in this stub and leaves BodyHtml unchanged, whereas the
    /// SpiceLogic service changes the selected table.
    /// </summary>
    public class TableAuthoringService
    {
        public void InsertRow(InsertPositions position) { }
        public void DeleteRow() { }
        public void InsertColumn(InsertPositions position) { }
        public void DeleteColumn() { }
        public void MergeSelectedCells() { }
    }

    public class ToolbarItemOverrider
    {
        public ToolbarItems ToolbarItems { get; } = new ToolbarItems();
        public void OnImageButtonClicked(object sender, RoutedEventArgs e) { }
        public void OnHyperLinkButtonClicked(object sender, RoutedEventArgs e) { }
        public void OnTableCellEditingClicked(object sender, RoutedEventArgs e) { }
        public void OnTableModifyButtonClicked(object sender, RoutedEventArgs e) { }
        public void OnYouTubeVideoInsertButtonClicked(object sender, RoutedEventArgs e) { }
    }

    /// <summary>
    /// These buttons are created but placed on no toolbar and wired to nothing, so hiding or
    /// restyling them changes nothing on screen, unlike the SpiceLogic control, where they are the
    /// editor's own toolbar buttons.
    /// </summary>
    public class ToolbarItems
    {
        public Button BodyStyle { get; } = new Button();
        public Button Cut { get; } = new Button();
        public Button Copy { get; } = new Button();
        public Button Paste { get; } = new Button();
        public Button PasteFromMSWord { get; } = new Button();
        public Button Italic { get; } = new Button();
        public Button Bold { get; } = new Button();
        public Button Underline { get; } = new Button();
        public Button FormatReset { get; } = new Button();
        public Button Undo { get; } = new Button();
        public Button Redo { get; } = new Button();
        public Button Print { get; } = new Button();
        public Button SpellCheck { get; } = new Button();
        public Button Search { get; } = new Button();
        public Button HighlightColor { get; } = new Button();
        public Button FontColor { get; } = new Button();
        public Button Hyperlink { get; } = new Button();
        public Button Image { get; } = new Button();
        public Button YouTubeVideo { get; } = new Button();
        public Button Table { get; } = new Button();
        public Button Symbol { get; } = new Button();
        public Button HorizontalRule { get; } = new Button();
        public Button OrderedList { get; } = new Button();
        public Button UnOrderedList { get; } = new Button();
        public Button AlignLeft { get; } = new Button();
        public Button AlignCenter { get; } = new Button();
        public Button AlignRight { get; } = new Button();
        public Button Outdent { get; } = new Button();
        public Button Indent { get; } = new Button();
        public Button StrikeThrough { get; } = new Button();
        public Button SuperScript { get; } = new Button();
        public Button Subscript { get; } = new Button();
        public Button WYSIWYGDesign { get; } = new Button();
        public Button HTMLSourceEdit { get; } = new Button();
        public Button HtmlPreview { get; } = new Button();
        public Button New { get; } = new Button();
        public Button Open { get; } = new Button();
        public Button Save { get; } = new Button();
    }

    public class SpellCheckOptions
    {
        public SpellCheckerEngineTypes SpellChecker { get; set; }
        public DictionaryFile DictionaryFile { get; } = new DictionaryFile();
        public string NHunspellDllFolderPath { get; set; }
        public string CompleteAlertMessage { get; set; }
        public string DeleteText { get; set; }
        public string DeleteDuplicateText { get; set; }
        public string IgnoreAllText { get; set; }
        public string IgnoreText { get; set; }
        public string WaitAlertMessage { get; set; }
        public string AddToDictionaryText { get; set; }
        public string MessageIfDialogInvokedInNonWYSISYGMode { get; set; }
    }

    public class DictionaryFile
    {
        public string DictionaryFilePath { get; set; }
        public string AffixFilePath { get; set; }
        public bool EnableUserDictionary { get; set; }
    }

    /// <summary>The factories of the editor's dialogs; the editor calls them when a toolbar button asks for a dialog.</summary>
    public class DialogFactory
    {
        public Func<Window> CreateImageDialogMethod { get; set; }
        public Func<Window> CreateHyperlinkDialogMethod { get; set; }
        public Func<Window> CreateSearchDialogMethod { get; set; }
        public Func<Window> CreateSpellcheckerDialogMethod { get; set; }
        public Func<Window> CreateTableCellDialogMethod { get; set; }
        public Func<Window> CreateTableDialogMethod { get; set; }
        public Func<Window> CreateSymbolDialogMethod { get; set; }
        public Func<Window> CreateStyleBuilderDialogMethod { get; set; }
        public Func<Window> CreateYouTubeVideoInsertDialogMethod { get; set; }
        public Window TableCellDialog => CreateTableCellDialogMethod?.Invoke();
    }

    /// <summary>What the caret stands on: the source text box holds no tables, images, links or videos.</summary>
    public class EditorStateQuery
    {
        private readonly TextBox _source;
        internal EditorStateQuery(TextBox source) { _source = source; }
        public bool CanCopy() => _source.SelectionLength > 0;
        public bool CanCut() => !_source.IsReadOnly && _source.SelectionLength > 0;
        public bool CanDelete() => CanCut();
        public bool CanPaste() => !_source.IsReadOnly && Clipboard.ContainsText();
        public bool IsYouTubeVideo() => false;
        public bool IsImage() => false;
        public bool IsHyperLink() => false;
        public bool IsActiveOrAncestorElementHyperLink() => false;
        public bool IsTable() => false;
        public bool IsTableCell() => false;
        public bool CanMergeTableCells() => false;
        /// <summary>
        /// Always null in this stub, whereas the SpiceLogic editor hands out the HTML element at
        /// the selection in design mode.
        /// </summary>
        public mshtml.IHTMLElement GetActiveHtmlElement() => null;
    }

    /// <summary>
    /// Alignment calls leave the text as it is, where the SpiceLogic editor aligns the selected
    /// block.
    /// </summary>
    public class EditorFormatting
    {
        public void AlignLeft() { }
        public void AlignCenter() { }
        public void AlignRight() { }
        public void RemoveAlignment() { }
    }

    public class EditorCommands
    {
        private readonly TextBox _source;
        internal EditorCommands(TextBox source) { _source = source; }
        public void Cut() => _source.Cut();
        public void Copy() => _source.Copy();
        public void Paste() => _source.Paste();
        public void Delete() => _source.SelectedText = string.Empty;
    }

    public class EditorSelection
    {
        private readonly TextBox _source;
        internal EditorSelection(TextBox source) { _source = source; }
        public void SelectAll() => _source.SelectAll();
    }
}

namespace SpiceLogic.WpfHtmlEditor.EditorEventArgs
{
    public class ContextMenuShowingEventArgs : EventArgs
    {
    }
}

namespace SpiceLogic.HtmlEditorControl.Domain.BOs
{
    public enum EditorModes
    {
        WYSIWYG_Design,
        HTML_Source,
        ReadOnly_Preview,
        Readonly = ReadOnly_Preview
    }

    public enum InsertPositions
    {
        Before_,
        After_
    }
}

namespace SpiceLogic.HtmlEditorControl.Domain.BOs.Entities.SpellCheck
{
    public enum SpellCheckerEngineTypes
    {
        NHunspell50
    }
}

namespace mshtml
{
    using System.Runtime.InteropServices;

    /// <summary>The MSHTML element interface that the editor's state query hands out.</summary>
    [ComImport, Guid("3050F1FF-98B5-11CF-BB82-00AA00BDCE0B")]
    public interface IHTMLElement
    {
        string tagName { get; }
        IHTMLElement parentElement { get; }
        string innerHTML { get; set; }
        string outerHTML { get; set; }
    }
}
