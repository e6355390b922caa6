/*
 * Shows the preview in a WPF window whose DataContext is a PreviewViewModel. Windows Forms thread
 * exceptions are handled by ignoring one known focus-restore failure from WindowsFormsHost and
 * showing a ThreadExceptionDialog for the rest. A PreviewControl is refreshed once it reports
 * ready. The selected document can be dragged out of DocumentListView as a file; this relies on
 * the left-button press handler setting _start before the mouse-move handler measures distance
 * from it.
 */
using System;
using System.ComponentModel.Composition;
using System.Diagnostics.CodeAnalysis;
using System.Collections.Specialized;
using System.Reflection;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Forms;
using log4net;
using braraVio.Preview.ViewModels;
using IDataObject = System.Windows.Forms.IDataObject;
using System.Windows.Input;
using DataObject = System.Windows.Forms.DataObject;

using Point = System.Windows.Point;
using MessageBox = System.Windows.MessageBox;


namespace braraVio.Preview
{
    [SuppressMessage("Microsoft.Design", "CA1001:TypesThatOwnDisposableFieldsShouldBeDisposable")]
    public partial class MainWindow : Window, System.ComponentModel.Composition.IPartImportsSatisfiedNotification
    {
        private static readonly ILog _log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        /// <summary>
        /// Position of the last left press, or of the last started drag, relative to the window
        /// root; (0,0) until the first press.
        /// </summary>
        private Point _start;


        public MainWindow()
        {
            if (_log.IsDebugEnabled)
                _log.Debug("Entering...");

            // Unhandled exceptions from Windows Forms message handling on this thread are routed
            // to OnThreadException instead of the default Windows Forms error dialog.
            System.Windows.Forms.Application.ThreadException += OnThreadException;

            InitializeComponent();

            if (_log.IsDebugEnabled)
                _log.Debug("Leaving...");
        }

        public PreviewViewModel PreviewContext
        {
            // Write-only; the drag handler casts DataContext back to PreviewViewModel, so this
            // must be set before a drag can start.
            set { DataContext = value; }
        }

        public void OnImportsSatisfied()
        {
            // The cast throws InvalidCastException if DataContext holds some other type; null
            // passes.
            PreviewViewModel previewContext = (PreviewViewModel)DataContext;
        }

        private void OnThreadException(object sender, System.Threading.ThreadExceptionEventArgs e)
        {
            if (FailureFromFocusedChild(e.Exception))
            {
                return;
            }

            ThreadExceptionDialog dialog = new ThreadExceptionDialog(e.Exception);
            dialog.ShowDialog();
        }

        private bool FailureFromFocusedChild(Exception e)
        {
            string stackTrace = e.StackTrace;
            // All three conditions must hold; an ArgumentException from another source, or one not
            // passing through RestoreFocusedChild, still shows the dialog.
            return e is ArgumentException &&
                e.Source == "System.Windows.Forms" &&
                stackTrace.IndexOf("System.Windows.Forms.Integration.WindowsFormsHost.RestoreFocusedChild") >= 0;
        }

        /// <summary>
        /// This event must be raised, as otherwise on showing multiple documents WPF
        /// tries to show each document in the biggest available size even.
        /// When the render levels are ready, we refresh the actual control to
        /// query the renderlevels again.
        /// </summary>
        private void OnPreviewControlReady(object sender, EventArgs e)
        {
            if (_log.IsDebugEnabled)
                _log.Debug("Entering...");

            // A sender that is not a PreviewControl ends the handler without a refresh.
            PreviewControl previewControl = sender as PreviewControl;

            if (previewControl == null)
            {
                if (_log.IsDebugEnabled)
                    _log.Debug("Leaving...");
                return;
            }

            if (_log.IsInfoEnabled)
                _log.Info("Preview refresh");

            if (_log.IsDebugEnabled)
                _log.Debug("Leaving...");

            previewControl.Refresh();
        }

        private void Window_PreviewKeyDown(object sender, System.Windows.Input.KeyEventArgs e)
        {
        }

        private void DocumentListView_OnMouseMove(object sender, System.Windows.Input.MouseEventArgs e)
        {
            var mousePos = e.GetPosition(null);
            Vector diff = _start - mousePos;

            // Both axes must exceed their system minimums, so a purely horizontal move of 20
            // pixels with no vertical change starts no drag.
            if (e.LeftButton == System.Windows.Input.MouseButtonState.Pressed &&
                Math.Abs(diff.X) > SystemParameters.MinimumHorizontalDragDistance &&
                Math.Abs(diff.Y) > SystemParameters.MinimumVerticalDragDistance)
            {
                // Resetting the start point makes the next drag measure from here rather than from
                // the original press.
                _start = e.GetPosition(null);
                var selectedDocument = ((PreviewViewModel)DataContext).SelectedDocument;

                // Nothing is dragged without a selection, for an empty document, or when its
                // preview is not allowed.
                if (selectedDocument == null ||
                    selectedDocument.SizeInBytes == 0 ||
                    !selectedDocument.PreviewAllowed)
                    return;

                string savePath = selectedDocument.FilePath;
                // Documents without a file path are first written to a temporary file; internal
                // documents use their own naming method.
                if (string.IsNullOrEmpty(savePath))
                {
                    var internalVM = selectedDocument as InternalDocumentViewModel;
                    try
                    {
                        savePath = internalVM == null ? selectedDocument.SaveOnTempPath(selectedDocument.FileExtension, null, null) : internalVM.SaveOnTempPathWithUsefullName(selectedDocument.FileExtension);
                    }
                    catch (Exception ex)
                    {
                        // avoid blocking the UI Thread
                        Task.Run(() => MessageBox.Show(ex.ToString()));
                        // The message box runs on a pool thread, so this returns at once and no
                        // drag starts.
                        return;
                    }

                    // An empty temporary path also cancels the drag.
                    if (string.IsNullOrEmpty(savePath))
                        return;
                }

                var data = new DataObject();
                // The drop list holds the single path, which drop targets such as the Windows
                // shell receive as a file to copy.
                data.SetFileDropList(new StringCollection { savePath });

                // Blocks until the drop finishes or is cancelled; copy is the only effect offered.
                DragDrop.DoDragDrop(this.DocumentListView, data, System.Windows.DragDropEffects.Copy);
            }
        }

        private void DocumentListView_OnPreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Stored on the tunnelling preview event, so the point is recorded before the list
            // view handles the press itself.
            _start = e.GetPosition(null);
        }
    }
}
