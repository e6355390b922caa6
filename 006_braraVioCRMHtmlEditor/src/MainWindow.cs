/*
 * Hosts an HTML editor control in a dialog window that edits one text value and hands the result
 * back to its owner. The constructors normalise the incoming text and store it in Value, which,
 * like every other property here, lives in HtmlEditorControl rather than in the window. Apply
 * copies the editor content into Value and raises ValueChanged, and Cancel restores the editor
 * from Value. Any other close goes through the Closing handler, which asks whether to save a dirty
 * editor. The _closeWindow flag lets both buttons bypass that prompt, and WindowClosed reports the
 * editor's change flag once the window is gone.
 */
using System;

using System.Windows;

using System.Windows.Controls;

using System.Windows.Input;

using braraVio.CRM.HtmlEditor.Localization;



namespace braraVio.CRM.HtmlEditor

{

    /// <summary>

    /// Interaktionslogik für "MainWindow.xaml"

    /// </summary>

    public partial class MainWindow

    {

        #region Constructor

    

        /// <summary>

        /// Initializes a new instance of the <see cref="MainWindow"/> class.

        /// </summary>

        /// <param name="htmlDocument">The HTML document.</param>

        public MainWindow(string htmlDocument)

        {

            try

            {

                InitializeComponent();

                // The native window handle exists only from SourceInitialized on, so hiding the
                // minimize and maximize boxes has to wait for this event.
                SourceInitialized += (x, y) => this.HideMinimizeAndMaximizeButtons();

                if (string.IsNullOrWhiteSpace(htmlDocument))

                {

                    Value = string.Empty;

                }

                else if (!htmlDocument.Contains("<HTML>") && htmlDocument.Contains("\r\n"))

                {

                    // Text without an uppercase <HTML> tag but with CRLF breaks is treated as
                    // plain text, so each break survives as HTML: "a\r\nb" becomes "a<BR>" plus a
                    // newline plus "b". The check is case-sensitive, so a lowercase <html> tag
                    // does not match.
                    Value = htmlDocument.Replace("\r\n", "<BR>" + Environment.NewLine);

                }

                else

                {

                    Value = htmlDocument;

                }



                // Caption is still unset when this constructor runs, so the title falls back to
                // the localized editor title here.
                Title = string.IsNullOrWhiteSpace(Caption) ? Strings.Titel_TextEditor : Caption;

                CancelButton.Content = Strings.Cancel;

                // Set only after every step above succeeded; an exception skips it, so it stays
                // false and callers can tell the window is not usable.
                InitializationCompleted = true;

            }

            catch (Exception ex)

            {

                ErrorWindow.ShowErrorWindow(ex, null);

                this.Close();

            }

        }



        /// <summary>

        /// Initializes a new instance of the <see cref="MainWindow"/> class.

        /// </summary>

        /// <param name="htmlDocument">The HTML document.</param>

        /// <param name="windowTitle">The window title.</param>

        public MainWindow(string htmlDocument, string windowTitle)

            : this(htmlDocument)

        {

            // The chained constructor already set Title while Caption was null, so the title is
            // computed again once Caption holds the given window title.
            Caption = windowTitle;

            Title = string.IsNullOrWhiteSpace(Caption) ? Strings.Titel_TextEditor : Caption;

        }

        #endregion



        #region RoutedEvents

        private void ApplyButton_Click(object sender, RoutedEventArgs e)

        {

            try

            {

                // In plain-text mode the content is always written back, even when the editor
                // reports no change; otherwise an unchanged editor leaves Value alone and raises
                // no event.
                if (this.HTMLwasChanged || this.IsPlainText)

                {

                    // Plain-text mode stores the formatted plain text, while HTML mode stores the
                    // editor's body HTML.
                    Value = this.IsPlainText ? HtmlEditorControl.Wpfhtmleditor.Content.GetFormattedPlainText() : HtmlEditorControl.Wpfhtmleditor.BodyHtml;

                    this.ContentTextValue = HtmlEditorControl.Wpfhtmleditor.Content.GetFormattedPlainText(); // must be herer after setting Value

                    if (this.ValueChanged != null)

                    {

                        this.ValueChanged(this, EventArgs.Empty);

                    }

                }



                // Marks the close as intended so MainWindow_Closing returns without showing the
                // save prompt.
                _closeWindow = true;

                this.Close();

            }

            catch (Exception ex)

            {

                ErrorWindow.ShowErrorWindow(ex, this);

            }

        }



        private void CancelButton_Click(object sender, RoutedEventArgs e)

        {

            try

            {

                if (this.HTMLwasChanged)

                {

                    // Reverts the editor to the last stored Value; in plain-text mode the body is
                    // then set a second time from the plain text extracted from it.
                    HtmlEditorControl.Wpfhtmleditor.BodyHtml = Value;

                    this.ContentTextValue = HtmlEditorControl.Wpfhtmleditor.Content.GetFormattedPlainText(); // must be herer after setting Value

                    if (this.IsPlainText)

                    {

                        HtmlEditorControl.Wpfhtmleditor.BodyHtml = this.ContentTextValue;

                    }



                    // Cleared so that WindowClosed reports the editor as unchanged.
                    this.HTMLwasChanged = false;

                }



                _closeWindow = true;

                this.Close();

            }

            catch (Exception ex)

            {

                ErrorWindow.ShowErrorWindow(ex, this);

            }

        }



        private void MainWindow_Closing(object sender, System.ComponentModel.CancelEventArgs e)

        {

            // Apply and Cancel have already dealt with the content, so their closes skip the
            // prompt; Escape, the title-bar close button and any other Close call fall through to
            // it.
            if (this._closeWindow)

            {

                return;

            }



            try

            {

                CheckDirtyAskToSave(() =>

                {

                    // Choosing Cancel in the prompt keeps the window open by cancelling this
                    // close.
                    e.Cancel = true;

                });

            }

            catch (Exception ex)

            {

                ErrorWindow.ShowErrorWindow(ex, this);

            }

        }



        private void MainWindow_OnClosed(object sender, EventArgs e)

        {

            if (this.WindowClosed != null)

            {

                // Passes the editor's change flag as it stands when the window is gone; Cancel and
                // a No answer clear it before this point.
                this.WindowClosed(this, this.HTMLwasChanged);

            }

        }



        /// <summary>

        /// Checks the dirty ask to save.

        /// </summary>

        /// <param name="cancelAction">The cancel action.</param>

        private void CheckDirtyAskToSave(Action cancelAction)

        {

            // Nothing to ask when the editor is unchanged, so the close proceeds without a dialog.
            if (!this.HTMLwasChanged)

            {

                return;

            }



            // Yes is the default button, so pressing Enter saves.
            var dialogResult = System.Windows.MessageBox.Show(Strings.MsgBox_SaveChanges, Strings.Titel_TextEditor,

                MessageBoxButton.YesNoCancel, MessageBoxImage.Warning, MessageBoxResult.Yes);

            switch (dialogResult)

            {

                // Yes saves exactly as Apply does: store the content, refresh the plain text, then
                // raise ValueChanged.
                case MessageBoxResult.Yes:

                    Value = this.IsPlainText ? HtmlEditorControl.Wpfhtmleditor.Content.GetFormattedPlainText() : HtmlEditorControl.Wpfhtmleditor.BodyHtml;

                    this.ContentTextValue = HtmlEditorControl.Wpfhtmleditor.Content.GetFormattedPlainText();   // must be herer after setting Value

                    if (this.ValueChanged != null)

                    {

                        this.ValueChanged(this, EventArgs.Empty);

                    }



                    break;

                case MessageBoxResult.Cancel:

                    cancelAction();

                    break;

                // No discards the edits the same way CancelButton_Click does, restoring the editor
                // from Value.
                case MessageBoxResult.No:

                    HtmlEditorControl.Wpfhtmleditor.BodyHtml = Value;

                    this.ContentTextValue = HtmlEditorControl.Wpfhtmleditor.Content.GetFormattedPlainText(); // must be herer after setting Value

                    if (this.IsPlainText)

                    {

                        HtmlEditorControl.Wpfhtmleditor.BodyHtml = this.ContentTextValue;

                    }



                    this.HTMLwasChanged = false;

                    break;

            }

        }



        private void Window_KeyUp(object sender, KeyEventArgs e)

        {

            // Escape closes through the normal path, so unsaved edits still raise the save prompt.
            if (e.Key == Key.Escape)

            {

                this.Close();

            }

        }

        #endregion



        #region Properties

        /// <summary>
        /// None of these properties hold state of their own: each get and set is forwarded to
        /// HtmlEditorControl.
        /// </summary>
        public string DefaultFontFamily

        {

            get { return HtmlEditorControl.DefaultFontFamily; }

            set { this.HtmlEditorControl.DefaultFontFamily = value; }

        }



        public string DefaultFontSizeInPt

        {

            get { return HtmlEditorControl.DefaultFontSizeInPt; }

            set { this.HtmlEditorControl.DefaultFontSizeInPt = value; }

        }



        public bool HTMLwasChanged

        {

            get { return HtmlEditorControl.HTMLwasChanged; }

            set { HtmlEditorControl.HTMLwasChanged = value; }

        }



        public bool IsPlainText

        {

            get { return HtmlEditorControl.IsPlainText; }

            set { HtmlEditorControl.IsPlainText = value; }

        }



        // ReSharper disable once UnusedAutoPropertyAccessor.Global

        public bool IsReadOnly

        {

            get { return HtmlEditorControl.IsReadOnly; }

            set { HtmlEditorControl.IsReadOnly = value; }

        }



        public string ContentTextValue

        {

            get { return HtmlEditorControl.ContentTextValue; }

            set { HtmlEditorControl.ContentTextValue = value; }

        }



        /// <summary>
        /// The committed content: set from the constructor input, updated by Apply or a Yes answer,
        /// and used to restore the editor on Cancel or No.
        /// </summary>
        public string Value

        {

            get { return HtmlEditorControl.Value; }

            set { HtmlEditorControl.Value = value; }

        }

        #endregion



        #region Constants and Fields

        /// <summary>
        /// Set by Apply and Cancel just before Close so the Closing handler skips the prompt;
        /// nothing resets it.
        /// </summary>
        private bool _closeWindow;

        #endregion



        /// <summary>
        /// Raised after Value was updated from the editor, either by Apply or by a Yes answer in
        /// the save prompt.
        /// </summary>
        public event EventHandler<EventArgs> ValueChanged;



        /// <summary>

        /// Occurs when [window closed] is raised, when the window is closing.

        /// <para><c>true</c> if data within the HTML control was changed, otherwise <c>false</c>.</para>

        /// </summary>

        public event EventHandler<bool> WindowClosed;



        /// <summary>
        /// Set by the two-argument constructor; when null or blank, the localized editor title is
        /// used instead.
        /// </summary>
        public string Caption { get; set; }

        

        public bool InitializationCompleted { get; }

    }

}
