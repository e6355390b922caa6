/*
 * Wraps a SpiceLogic WPF HTML editor, Wpfhtmleditor, in a user control that loads an initial HTML
 * value, tracks whether the user changed it, and sets up the editor in German. When the inner
 * editor raises Loaded, three handlers run in the order they were added. The first sets the mode,
 * toolbars, German spell checking, tooltips and custom dialog factories. The second swaps in a
 * custom context menu, and the third loads Value and, for an empty body, applies default fonts
 * taken from the property, the assembly's own config file or built-in settings. Context-menu
 * handlers refresh item states from the editor's StateQuery before a menu opens, and the click
 * handlers forward to editor commands.
 */
using SpiceLogic.WpfHtmlEditor;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using SpiceLogic.HtmlEditorControl.Domain.BOs;
using SpiceLogic.WpfHtmlEditor.EditorEventArgs;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml;
using System.Xml.Linq;
using System.Xml.XPath;

namespace braraVio.CRM.HtmlEditor
{

    /// <summary>
    /// Interaction logic for HtmlEditorControl.xaml
    /// </summary>
    public partial class HtmlEditorControl : UserControl
    {

      /// <summary>
      /// InitializeComponent must run first because it creates Wpfhtmleditor, whose events are
      /// hooked next. Loaded handlers are invoked in the order they are added, so mode and
      /// localization setup come before the context menu swap and before Editor_DocumentReady loads
      /// the content.
      /// </summary>
      public HtmlEditorControl()
        {
            InitializeComponent();

            //events to support HTML CSS Style Injection and property translation
            Wpfhtmleditor.Loaded += LocalizeWpfEditor;
            Wpfhtmleditor.Loaded += ReplaceWpfHtmlEditorContextMenu;
            Wpfhtmleditor.HtmlChanged += Wpfhtmleditor_HtmlChanged;
            Wpfhtmleditor.Loaded += Editor_DocumentReady;
        }

        /// <summary>
        /// Explicit default font family, used only by SetDefaults. SetDefaults runs once on Loaded
        /// and only for an empty body, so this must be set before the editor loads. It takes
        /// precedence over the config file and the built-in setting.
        /// </summary>
        public string DefaultFontFamily { get; set; }

        /// <summary>
        /// Same precedence as DefaultFontFamily. The string is handed to the editor unparsed, e.g.
        /// "11".
        /// </summary>
        public string DefaultFontSizeInPt { get; set; }

        /// <summary>
        /// Set true by HtmlChanged and by the cut, paste and delete menu actions. It is reset to
        /// false once, after the initial content is loaded, and no code in this class clears it
        /// again.
        /// </summary>
        public bool HTMLwasChanged { get; set; }

        /// <summary>
        /// Read on Loaded. It switches the editor to HTML source mode with the toolbars hidden and
        /// replaces the loaded HTML with its formatted plain text. Changing it after load has no
        /// effect here.
        /// </summary>
        public bool IsPlainText { get; set; }

        /// <summary>
        /// Read on Loaded to select ReadOnly_Preview mode with the toolbars hidden. If IsPlainText
        /// is also set, the source mode assigned after it wins.
        /// </summary>
        public bool IsReadOnly { get; set; }
        /// <summary>
        /// Formatted plain text of Value, captured on Loaded before any plain-text replacement.
        /// </summary>
        public string ContentTextValue { get; set; }
        /// <summary>
        /// Initial HTML. It is copied into the editor body only on Loaded, so later changes to it
        /// are not shown; use HtmlText to read or write the live content.
        /// </summary>
        public string Value { get; set; }

     
      /// <summary>
      /// Passes straight through to the editor's BodyHtml, so unlike Value it reflects edits at any
      /// time.
      /// </summary>
      public string HtmlText
        {
            get
            {
                return Wpfhtmleditor.BodyHtml;
            }

            set
            {
                Wpfhtmleditor.BodyHtml = value;
            }
        }

        /// <summary>
        /// Getting converts the current content to formatted plain text on each call. Setting
        /// stores the string as body HTML as it is, the same as HtmlText does.
        /// </summary>
        public string PlainText
        {
            get
            {
                return Wpfhtmleditor.Content.GetFormattedPlainText();
            }

            set
            {
                Wpfhtmleditor.BodyHtml = value;
            }
        }




        /// <summary>
        /// Runs on Loaded after LocalizeWpfEditor and ReplaceWpfHtmlEditorContextMenu. It loads
        /// Value, snapshots its plain text, and in plain-text mode reloads the body with that text,
        /// which LocalizeWpfEditor has already put into source mode.
        /// </summary>
        private void Editor_DocumentReady(object sender,  RoutedEventArgs e)
        {
            Wpfhtmleditor.BodyHtml = this.Value;
            this.ContentTextValue = Wpfhtmleditor.Content.GetFormattedPlainText();
            if (IsPlainText)
            {
                Wpfhtmleditor.BodyHtml = this.ContentTextValue;
            }

            HTMLwasChanged = false;//nach initialem befullen noench auf false setzen, deswegen muss der event zuvor bereits registriert sein
            // An empty or whitespace-only body, e.g. from Value being null or "", is the only case
            // in which SetDefaults runs. Non-empty content is left without it.
            if (string.IsNullOrWhiteSpace(Wpfhtmleditor.BodyHtml))
            {
                this.SetDefaults();
            }
        }

        /// <summary>
        /// Only ever sets the flag; the single reset is in Editor_DocumentReady.
        /// </summary>
        private void Wpfhtmleditor_HtmlChanged(object sender, EventArgs e)
        {
            HTMLwasChanged = true;
        }

        /// <summary>
        /// Applies font family and size with the same three-step precedence: the control's
        /// property, then the assembly's config file, then Properties.Settings.Default. Example:
        /// with DefaultFontFamily null and the config holding "Arial", the editor gets "Arial";
        /// with both empty, it gets the built-in setting. The config file is loaded once per key,
        /// even when the property wins.
        /// </summary>
        private void SetDefaults()
        {

            //explicit value first, then the config file setting
            var configDefaultFontFamily = GetApplicationSetting("DefaultFontFamily");
            if (!string.IsNullOrEmpty(DefaultFontFamily))
            {
                Wpfhtmleditor.DefaultFontFamily = DefaultFontFamily;
            } else if (!string.IsNullOrEmpty(configDefaultFontFamily))
            {
                Wpfhtmleditor.DefaultFontFamily = configDefaultFontFamily;
            }
            else
            {
                //if not set and configDefaultFontFamily is null => fallback to htmleditor value
                Wpfhtmleditor.DefaultFontFamily = Properties.Settings.Default.DefaultFontFamily;
            }

            //explicit value first, then the config file setting
            var configDefaultFontSizeInPt = GetApplicationSetting("DefaultFontSizeInPt");
            if (!string.IsNullOrEmpty(DefaultFontSizeInPt))
            {
                Wpfhtmleditor.DefaultFontSizeInPt = DefaultFontSizeInPt;
            }
            else if (!string.IsNullOrEmpty(configDefaultFontSizeInPt))
            {
                Wpfhtmleditor.DefaultFontSizeInPt = configDefaultFontSizeInPt;
            }
            else
            {
                //if not set and configDefaultFontSizeInPt is null => fallback to htmleditor value
                Wpfhtmleditor.DefaultFontSizeInPt = Properties.Settings.Default.DefaultFontSizeInPt;
            }
        }

        /// <summary>
        /// Reads an applicationSettings entry straight from the executing assembly's own .config
        /// file, e.g. "braraVio.CRM.HtmlEditor.dll.config", instead of the host application's
        /// config. Only settings with serializeAs="String" are matched, and the value of the first
        /// child element is returned.
        /// </summary>
        private string GetApplicationSetting(string key, string nameSpace = "braraVio.CRM.HtmlEditor.Properties.Settings")
        {
            // Null is the "not found" result that SetDefaults falls through on.
            string result = null;
            try
            {
                // Location plus ".config" names the file next to the loaded DLL. A missing or
                // unreadable file throws and ends up as null.
                XDocument doc = XDocument.Load(Assembly.GetExecutingAssembly().Location + ".config");
                // With the default nameSpace this selects this assembly's Settings section. An
                // empty nameSpace selects the applicationSettings element itself.
                var path = string.IsNullOrEmpty(nameSpace) ? "//applicationSettings" : "//applicationSettings/" + nameSpace;
                // Each of these throws a NullReferenceException here, which the catch turns into
                // null: a missing section, a missing key, a setting inspected before the match
                // that lacks either attribute, or a matched setting with no child element.
                // Example: <setting name="DefaultFontSizeInPt"
                // serializeAs="String"><value>10</value></setting> yields "10".
                result = doc.XPathSelectElement(path).Elements().Where(w => w.Name == "setting" && w.HasAttributes && w.Attribute("serializeAs").Value == "String").Where(f => f.HasAttributes && f.Attribute("name").Value == key).Elements().FirstOrDefault().Value;
            }
            catch
            {

            }
            // Every failure path reaches this point with result still null.
            return result;
        }



        /// <summary>
        /// Installs the BodyContextMenuCustom resource as the editor's context menu on Loaded.
        /// FindResource searches this control, its ancestors and the application resources, and
        /// throws when the key is absent. The as-cast gives null when the resource is not a
        /// ContextMenu, and then the editor's own menu stays.
        /// </summary>
        private void ReplaceWpfHtmlEditorContextMenu(object sender, System.Windows.RoutedEventArgs e)
        {   
            var contextMenu = this.FindResource("BodyContextMenuCustom") as ContextMenu;

            
            if (contextMenu == null)
            {
                return;
            }

            Wpfhtmleditor.EditorContextMenuStrip = contextMenu;
        }

        private void LocalizeWpfEditor(object sender, System.Windows.RoutedEventArgs e)
        {
   

            try
            {
                // If Toolbar1 is null the whole method returns, so no mode switch, spell checking,
                // tooltips or dialog factories are set up.
                if (Wpfhtmleditor.Toolbar1 == null)
                {
                    return;
                }

                //WYSIWYG
                if (this.IsReadOnly || this.IsPlainText)
                {
                    // Both flags may be set; the second assignment then leaves HTML_Source as the
                    // mode.
                    if (this.IsReadOnly)
                    {
                        Wpfhtmleditor.EditorMode = EditorModes.ReadOnly_Preview;
                    }

                    if (this.IsPlainText)
                    {
                        Wpfhtmleditor.EditorMode = EditorModes.HTML_Source;
                    }

                    // Toolbars are hidden alike for read-only and plain-text use.
                    Wpfhtmleditor.Toolbar1.Visibility = Visibility.Collapsed;
                    Wpfhtmleditor.Toolbar2.Visibility = Visibility.Collapsed;
                    Wpfhtmleditor.ToolbarFooter.Visibility = Visibility.Collapsed;
                }
                

                // The document style button is hidden in every mode, though it still gets a
                // tooltip below.
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.BodyStyle.Visibility = Visibility.Collapsed;

                //dictionary
                Wpfhtmleditor.SpellCheckOptions.SpellChecker = SpiceLogic.HtmlEditorControl.Domain.BOs.Entities.SpellCheck.SpellCheckerEngineTypes.NHunspell50;
                // Dictionary and native library paths are built from the parent of the application
                // base directory. Example: base C:\App\bin\ gives
                // C:\App\bin\..\Shared\CRM.Net\HtmlEditor\NHunDictionary_DE\de_DE_frami.dic.
                // Path.Combine keeps the ".." segment, and the file system resolves it to
                // C:\App\Shared\....
                Wpfhtmleditor.SpellCheckOptions.DictionaryFile.DictionaryFilePath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, @"..", @"Shared\CRM.Net\HtmlEditor\NHunDictionary_DE\de_DE_frami.dic");
                Wpfhtmleditor.SpellCheckOptions.DictionaryFile.AffixFilePath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, @"..", @"Shared\CRM.Net\HtmlEditor\NHunDictionary_DE\de_DE_frami.aff");
                Wpfhtmleditor.SpellCheckOptions.NHunspellDllFolderPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, @"..", @"Shared\CRM.Net\HtmlEditor");
                // Only the bundled German dictionary and affix files are used; the user dictionary
                // is turned off.
                Wpfhtmleditor.SpellCheckOptions.DictionaryFile.EnableUserDictionary = false;

                // From here on, the texts are the German captions and messages the spell checker
                // shows.
                Wpfhtmleditor.SpellCheckOptions.CompleteAlertMessage = "Rechtschreibprüfung beendet.";

                Wpfhtmleditor.SpellCheckOptions.DeleteText = "Löschen";
                Wpfhtmleditor.SpellCheckOptions.DeleteDuplicateText = "Duplikat löschen";
                Wpfhtmleditor.SpellCheckOptions.CompleteAlertMessage = "Rechtschreibprüfung beendet.";

                Wpfhtmleditor.SpellCheckOptions.IgnoreAllText = "Immer ignorieren";
                Wpfhtmleditor.SpellCheckOptions.IgnoreText = "Einmal ignorieren";
                Wpfhtmleditor.SpellCheckOptions.WaitAlertMessage = "Suche nächstes falsches Wort ..... (bitte warten)";
                Wpfhtmleditor.SpellCheckOptions.AddToDictionaryText = "Wörterbuch hinzufügen";

                Wpfhtmleditor.SpellCheckOptions.MessageIfDialogInvokedInNonWYSISYGMode = "Die Rechtschreibprüfung kann nur im WYSIWYG-Modus verwendet werden.";

                //toolTips
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.Cut.ToolTip = "Ausschneiden";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.Copy.ToolTip = "Kopieren";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.Paste.ToolTip = "Einfügen";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.PasteFromMSWord.ToolTip = "Aus MS Word einfügen";

                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.Italic.ToolTip = "Kursiv";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.Bold.ToolTip = "Fett";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.Underline.ToolTip = "Unterstrichen";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.FormatReset.ToolTip = "Formatierungen entfernen";

                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.Undo.ToolTip = "Rückgängig";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.Redo.ToolTip = "Wiederherstellen";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.Print.ToolTip = "Drucken";

                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.SpellCheck.ToolTip = "Rechtsschreibprüfung";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.Search.ToolTip = "Suchen";

                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.HighlightColor.ToolTip = "Hintergrund Schrift Farbe";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.FontColor.ToolTip = "Schriftfarbe";

                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.Hyperlink.ToolTip = "Hyperlink";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.Image.ToolTip = "Bild";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.YouTubeVideo.ToolTip = "YouTube Video einfügen";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.Table.ToolTip = "Tabelle";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.Symbol.ToolTip = "Symbole";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.HorizontalRule.ToolTip = "Horizontale Linie";

                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.OrderedList.ToolTip = "Geordnete Liste";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.UnOrderedList.ToolTip = "Ungeordnete Liste";

                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.AlignLeft.ToolTip = "Links ausrichten";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.AlignCenter.ToolTip = "Mittig ausrichten";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.AlignRight.ToolTip = "Rechts ausrichten";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.Outdent.ToolTip = "Ausrücken";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.Indent.ToolTip = "Einrücken";

                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.StrikeThrough.ToolTip = "Durchgestrichen";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.SuperScript.ToolTip = "Hochgestellt";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.Subscript.ToolTip = "Tiefgestellt";

                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.BodyStyle.ToolTip = "Dokumenten Stil";

                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.WYSIWYGDesign.ToolTip = "WYSIWYG Design Modus";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.HTMLSourceEdit.ToolTip = "HTML Quellcode Modus";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.HtmlPreview.ToolTip = "HTML Vorschau Modus";



                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.New.ToolTip = "Neu";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.Open.ToolTip = "Öffnen";
                Wpfhtmleditor.ToolbarItemOverrider.ToolbarItems.Save.ToolTip = "Speichern";

                //Dialogs Overrider 
                Wpfhtmleditor.Dialog.CreateImageDialogMethod = () => new Dialog_Customization.Dialogs.ImageDialog();
                // Each factory is a lambda, so the editor gets a new dialog instance from
                // Dialog_Customization every time it asks for one.
                Wpfhtmleditor.Dialog.CreateHyperlinkDialogMethod = () => new Dialog_Customization.Dialogs.HyperLinkDialog();
                Wpfhtmleditor.Dialog.CreateSearchDialogMethod = () => new Dialog_Customization.Dialogs.SearchWindow();
                // SpellCheckOptions is read when the dialog is created, so the German texts and
                // dictionary paths set above reach it.
                Wpfhtmleditor.Dialog.CreateSpellcheckerDialogMethod = () => new Dialog_Customization.Dialogs.SpellCheckerDialog() {Options = Wpfhtmleditor.SpellCheckOptions};
                Wpfhtmleditor.Dialog.CreateTableCellDialogMethod = () => new Dialog_Customization.Dialogs.TableCellPropertiesDialog();
                // Dialog.TableCellDialog is read each time a table dialog is built and is passed
                // to its constructor.
                Wpfhtmleditor.Dialog.CreateTableDialogMethod = () => new Dialog_Customization.Dialogs.TablePropertiesDialog(Wpfhtmleditor.Dialog.TableCellDialog);
                Wpfhtmleditor.Dialog.CreateSymbolDialogMethod = () => new Dialog_Customization.Dialogs.SymbolDialog();

                Wpfhtmleditor.Dialog.CreateStyleBuilderDialogMethod = () => new Dialog_Customization.Dialogs.StyleBuilder.WinStyleBuilder();
                Wpfhtmleditor.Dialog.CreateYouTubeVideoInsertDialogMethod = () => new Dialog_Customization.Dialogs.YouTubeVideoInsertDialog();
            }
            catch (Exception x)
            {
                // The exception is written to the console and rethrown with throw;, which keeps
                // its stack trace and lets it leave the Loaded handler.
                Console.WriteLine(x);
                throw;
            }


        }




        /// <summary>
        /// Refreshes both context menus before one opens. It first updates the plain menu's four
        /// edit items, then the custom menu's enabled, checked and visible states, each read from
        /// Wpfhtmleditor.StateQuery at that moment. Items not found by name are skipped.
        /// </summary>
        private void BodyWpfhtmleditor_OnContextMenuShowing(object sender, ContextMenuShowingEventArgs e)
        {

            this.OnPlainContextMenuShowing();

            var contextMenu = this.FindResource("BodyContextMenuCustom") as ContextMenu;


            if (contextMenu == null)
            {
                return;
            }

            // FindLogicalNode matches the element Name in the menu's logical tree, so these
            // strings must equal the names given in the resource.
            var itemDelete = LogicalTreeHelper.FindLogicalNode(contextMenu, "bodycontextMenuItem_delete") as MenuItem;
            if (itemDelete != null)
            {
                itemDelete.IsEnabled = Wpfhtmleditor.StateQuery.CanDelete();
            }

            var itemCopy = LogicalTreeHelper.FindLogicalNode(contextMenu, "bodycontextMenuItem_copy") as MenuItem;
            if (itemCopy != null)
            {
                itemCopy.IsEnabled = Wpfhtmleditor.StateQuery.CanCopy();
            }

            var itemCut = LogicalTreeHelper.FindLogicalNode(contextMenu, "bodycontextMenuItem_cut") as MenuItem;
            if (itemCut != null)
            {
                itemCut.IsEnabled = Wpfhtmleditor.StateQuery.CanCut();
            }

            var itemPaste = LogicalTreeHelper.FindLogicalNode(contextMenu, "bodycontextMenuItem_paste") as MenuItem;
            if (itemPaste != null)
            {

                itemPaste.IsEnabled = Wpfhtmleditor.StateQuery.CanPaste();
            }


            var itemYouTubeVideoProperties = LogicalTreeHelper.FindLogicalNode(contextMenu, "bodyyouTubeVideoPropertiesToolStripMenuItem") as MenuItem;
            if (itemYouTubeVideoProperties != null)
        {

                // The YouTube properties item is shown only while a YouTube video is the active
                // element.
                if (Wpfhtmleditor.StateQuery.IsYouTubeVideo())
                {
                    itemYouTubeVideoProperties.Visibility = Visibility.Visible;
                }
                else
                {
                    itemYouTubeVideoProperties.Visibility = Visibility.Collapsed;
                }
            }


            var itemImageProperties = LogicalTreeHelper.FindLogicalNode(contextMenu, "bodycontextMenuItem_imageProperties") as MenuItem;
            var  itemLinkProperties = LogicalTreeHelper.FindLogicalNode(contextMenu, "bodycontextMenuItem_linkProperties") as MenuItem;

            // The condition below checks whether the active image is the sole content of an <a>
            // element: the parent's tag, lower-cased, must be "a", and its innerHTML must equal
            // the image's outerHTML. Example: <a href="x"><img src="y"></a> matches and checks
            // both items, while <a>text <img></a> does not and falls to the else branch. ele is
            // dereferenced only after IsImage() returns true, due to && short-circuiting.
            var ele = Wpfhtmleditor.StateQuery.GetActiveHtmlElement();

            //the state of the link and image menue items get overwritten by the image href special logic, due to the fact that images needed special treatment
            if ( Wpfhtmleditor.StateQuery.IsImage() && ele.parentElement.tagName.ToLower() == "a" && ele.parentElement.innerHTML == ele.outerHTML)
            {
                //Either, or because the image could be surrounded either by the the image or the link element 
                if (itemLinkProperties != null && itemLinkProperties.IsVisible)
                {
                    // Only visible items are updated; hidden ones keep their previous check state.
                    itemLinkProperties.IsChecked = true;
                }

                if (itemImageProperties != null && itemImageProperties.IsVisible)
                {
                    itemImageProperties.IsChecked = true;
                }
               
            }
            else
            {

                if (itemLinkProperties != null && itemLinkProperties.IsVisible)
                {
                    // Outside the image-in-link case, the link item is checked for a link at or
                    // above the active element, and the image item only for an image.
                    itemLinkProperties.IsChecked = Wpfhtmleditor.StateQuery.IsActiveOrAncestorElementHyperLink();
                }

                if (itemImageProperties != null && itemImageProperties.IsVisible)
                {
                    itemImageProperties.IsChecked = Wpfhtmleditor.StateQuery.IsImage();
                }

            }

            

            var toolStripSeparator1 = LogicalTreeHelper.FindLogicalNode(contextMenu, "bodytoolStripSeparator1Context") as Separator;
            if (toolStripSeparator1 != null)
            {            
                // The separator shows for a table, a table cell or a hyperlink, and is collapsed
                // otherwise.
                toolStripSeparator1.Visibility = ((Wpfhtmleditor.StateQuery.IsTable() || Wpfhtmleditor.StateQuery.IsTableCell() || Wpfhtmleditor.StateQuery.IsHyperLink()) ? Visibility.Visible : Visibility.Collapsed);
            }

            var itemTableProperties =
                LogicalTreeHelper.FindLogicalNode(contextMenu, "bodycontextMenuItem_tableProperties") as MenuItem;
            if (itemTableProperties != null)
            {                
                // Table properties show for a table or a cell, while cell properties below show
                // only for a cell.
                itemTableProperties.Visibility = ((Wpfhtmleditor.StateQuery.IsTable() || Wpfhtmleditor.StateQuery.IsTableCell()) ? Visibility.Visible : Visibility.Collapsed);
            }

            var itemCellProperties = LogicalTreeHelper.FindLogicalNode(contextMenu, "bodycontextMenuItem_cellProperties") as MenuItem;
            if (itemCellProperties != null)
            {             
                itemCellProperties.Visibility = ( Wpfhtmleditor.StateQuery.IsTableCell()? Visibility.Visible : Visibility.Collapsed);
            }


            var itemMergeCells = LogicalTreeHelper.FindLogicalNode(contextMenu, "bodymergeCellsToolStripMenuItem") as MenuItem;
            if (itemMergeCells != null)
            {
                // Only the enabled state changes here; the merge item's visibility is left as it
                // is.
                itemMergeCells.IsEnabled = Wpfhtmleditor.StateQuery.CanMergeTableCells();              
            }




        }



        /// <summary>
        /// Updates the plain context menu, found by the BodyContextMenuPlain key, with the same
        /// four edit-command states as the custom menu; its item names carry a "plain" prefix. It
        /// returns without effect when the resource is not a ContextMenu.
        /// </summary>
        private void OnPlainContextMenuShowing()
        {
          
            var contextMenu = this.FindResource("BodyContextMenuPlain") as ContextMenu;

            if (contextMenu == null)
            {
                return;
            }

            var itemDelete = LogicalTreeHelper.FindLogicalNode(contextMenu, "plainbodycontextMenuItem_delete") as MenuItem;
            if (itemDelete != null)
            {
                itemDelete.IsEnabled = Wpfhtmleditor.StateQuery.CanDelete();
            }

            var itemCopy = LogicalTreeHelper.FindLogicalNode(contextMenu, "plainbodycontextMenuItem_copy") as MenuItem;
            if (itemCopy != null)
            {
                itemCopy.IsEnabled = Wpfhtmleditor.StateQuery.CanCopy();
            }

            var itemCut = LogicalTreeHelper.FindLogicalNode(contextMenu, "plainbodycontextMenuItem_cut") as MenuItem;
            if (itemCut != null)
            {
                itemCut.IsEnabled = Wpfhtmleditor.StateQuery.CanCut();
            }

            var itemPaste = LogicalTreeHelper.FindLogicalNode(contextMenu, "plainbodycontextMenuItem_paste") as MenuItem;
            if (itemPaste != null)
            {

                itemPaste.IsEnabled = Wpfhtmleditor.StateQuery.CanPaste();
            }
        }

        //Event-Handler for EditorContextMenuStrip-Items
        private void bodycontextMenuItem_imageProperties_Click(object sender, RoutedEventArgs e)
        {
            // Menu commands reuse the toolbar handlers through ToolbarItemOverrider, passing the
            // menu item on as sender.
            this.Wpfhtmleditor.ToolbarItemOverrider.OnImageButtonClicked(sender, e);
        }

        private void bodycontextMenuItem_linkProperties_Click(object sender, RoutedEventArgs e)
        {
            this.Wpfhtmleditor.ToolbarItemOverrider.OnHyperLinkButtonClicked(sender, e);
        }

        private void bodycontextMenuItem_cellProperties_Click(object sender, RoutedEventArgs e)
        {
            this.Wpfhtmleditor.ToolbarItemOverrider.OnTableCellEditingClicked(sender, e);

        }

        private void bodytablePropertiesToolStripMenuItem_Click(object sender, RoutedEventArgs e)
        {
            this.Wpfhtmleditor.ToolbarItemOverrider.OnTableModifyButtonClicked(sender, e);
        }

        private void bodyinsertRowBeforeToolStripMenuItem_Click(object sender, RoutedEventArgs e)
        {
            // Row and column commands call TableAuthoringService directly, and Before_ or After_
            // chooses the side of the insert.
            this.Wpfhtmleditor.Content.TableAuthoringService.InsertRow(InsertPositions.Before_);
        }

        private void bodyinsertRowAfterToolStripMenuItem_Click(object sender, RoutedEventArgs e)
        {
            this.Wpfhtmleditor.Content.TableAuthoringService.InsertRow(InsertPositions.After_);
        }

        private void bodydeleteRowToolStripMenuItem_Click(object sender, RoutedEventArgs e)
        {
            this.Wpfhtmleditor.Content.TableAuthoringService.DeleteRow();
        }

        private void bodyinsertColumnBeforeToolStripMenuItem_Click(object sender, RoutedEventArgs e)
        {
            this.Wpfhtmleditor.Content.TableAuthoringService.InsertColumn(InsertPositions.Before_);
        }

        private void bodyinsertColumnAfterToolStripMenuItem_Click(object sender, RoutedEventArgs e)
        {
            this.Wpfhtmleditor.Content.TableAuthoringService.InsertColumn(InsertPositions.After_);
        }

        private void bodydeleteColumnToolStripMenuItem_Click(object sender, RoutedEventArgs e)
        {
            this.Wpfhtmleditor.Content.TableAuthoringService.DeleteColumn();
        }

        private void bodymergeCellsToolStripMenuItem_Click(object sender, RoutedEventArgs e)
        {
            // The item is enabled only if CanMergeTableCells() was true when the menu opened.
            this.Wpfhtmleditor.Content.TableAuthoringService.MergeSelectedCells();
        }

        private void bodyyouTubeVideoPropertiesToolStripMenuItem_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            this.Wpfhtmleditor.ToolbarItemOverrider.OnYouTubeVideoInsertButtonClicked(sender, e);
        }

        private void bodycontextMenuItem_align_left_Click(object sender, RoutedEventArgs e)
        {
            // Alignment commands do not set HTMLwasChanged themselves, unlike cut, paste and
            // delete below.
            Wpfhtmleditor.Formatting.AlignLeft();
        }

        private void bodycontextMenuItem_align_center_Click(object sender, RoutedEventArgs e)
        {
            Wpfhtmleditor.Formatting.AlignCenter();
        }

        private void bodycontextMenuItem_align_right_Click(object sender, RoutedEventArgs e)
        {
            Wpfhtmleditor.Formatting.AlignRight();
        }

        private void bodycontextMenuItem_align_remove_Click(object sender, RoutedEventArgs e)
        {
            Wpfhtmleditor.Formatting.RemoveAlignment();
        }

        private void bodycontextMenuItem_cut_Click(object sender, RoutedEventArgs e)
        {
            Wpfhtmleditor.Editor.Cut();
            // Cut, paste and delete set the dirty flag directly after the editor call, in addition
            // to any HtmlChanged event.
            HTMLwasChanged = true;

        }

        private void bodycontextMenuItem_copy_Click(object sender, RoutedEventArgs e)
        {
            // Copy leaves the content unchanged, so the flag is not touched.
            Wpfhtmleditor.Editor.Copy();
        }

        private void bodycontextMenuItem_paste_Click(object sender, RoutedEventArgs e)
        {
            Wpfhtmleditor.Editor.Paste();
            HTMLwasChanged = true;
        }

        private void bodycontextMenuItem_delete_Click(object sender, RoutedEventArgs e)
        {
            Wpfhtmleditor.Editor.Delete();
            HTMLwasChanged = true;
        }

        private void bodycontextMenuItem_selectAll_Click(object sender, RoutedEventArgs e)
        {
            // Selecting all changes only the selection, not the content, so HTMLwasChanged is left
            // as it is.
            Wpfhtmleditor.Selection.SelectAll();
        }



    }


}
