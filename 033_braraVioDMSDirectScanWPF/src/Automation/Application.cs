/*
 * Acts as the COM-created automation object through which a calling application asks this WPF
 * program to scan a document into a database field. ScanDocumentAndSaveToDatabase checks its
 * arguments, queues the window work on the UI dispatcher and returns right away. That queued work
 * shows the main window or creates it. On creation it also hooks close handling and shutdown on
 * exit of the calling process. It then hands the field, template path and calling application to
 * the window's ViewModel.
 */
using System;
using System.Windows;
using System.Windows.Threading;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Threading.Tasks;

namespace braraVio.DMS_DirectScanWPF.Automation
{
    /// <summary>
    /// ClassInterfaceType.None generates no class interface, so COM clients reach the object only
    /// through IComAutomationProxy, the interface the factory hands out; ComSourceInterfaces
    /// declares IComAutomationProxyEvents as the event source.
    /// </summary>
    [Guid(ClassId)]
    [ProgId(ProgId)]
    [ClassInterface(ClassInterfaceType.None)]
    [ComSourceInterfaces(typeof(IComAutomationProxyEvents))]
    [ComVisible(true)]
    public sealed class Application : IComAutomationProxy, IComAutomationProxyEvents
    {
        #region "Properties"
        public const string ProgId = "braraVio.DMS_DirectScanWPFProgId";
        public const string ClassId = "D3646DBF-A7E9-4FF0-9B8E-49A2CC8DD554";
        public const string EventsId = "4EF91E4A-CC60-4A3A-A535-C2589D2E897B";
        public const string InterfaceId = "F115B1B2-9128-4B7A-9091-2881BACE388C";

        private Dispatcher _dispatcher;
        private bool _initializing;
        private bool _initialized;
        private MainWindow _mainWindow;
        #endregion

        public void ScanDocumentAndSaveToDatabase(string fullPathToTemplate, Interop.DbServer.Field orgdocField, Interop.Data.Application orgApplication)
        {
            if (fullPathToTemplate == null || orgdocField == null)
                throw new ArgumentNullException("braraVio DMS Direct Parameter(PathToTemplate,DocumentField) dürfen nicht null sein.");

            //Application.Current sollte nie null sein, weil Command Handler an die Application.Current Instanz gebunden sind
            System.Windows.Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.Background, new Action(() =>
            {
                // A non-null MainWindow means an earlier call already created it, because close
                // requests only hide the window, so it is reused as is.
                if (System.Windows.Application.Current.MainWindow != null)
                {
                    //DMS24 ist schon im Arbeitsspeicher, aber die Fensterstate ist sehr oft auf Minimized oder Visibility  Hidden,deswegen muss Windows informiert werden, 
                    //dass Arbeitsfenster um vorderste Stelle zu befördern
                    System.Windows.Application.Current.MainWindow.Activate();
                    // Setting Topmost to true and back to false lifts the window above the others
                    // once without pinning it there.
                    System.Windows.Application.Current.MainWindow.Topmost = true;
                    System.Windows.Application.Current.MainWindow.Show();
                    System.Windows.Application.Current.MainWindow.Focus();
                    System.Windows.Application.Current.MainWindow.Topmost = false;
                }
                else
                {
                    System.Windows.Application.Current.MainWindow = new MainWindow();

                    //das erste Mal nach Instanziierung des Controls
                    System.Windows.Application.Current.MainWindow.Activate();
                    System.Windows.Application.Current.MainWindow.Topmost = true;
                    System.Windows.Application.Current.MainWindow.Show();
                    System.Windows.Application.Current.MainWindow.Focus();
                    System.Windows.Application.Current.MainWindow.Topmost = false;

                    // Every branch cancels the close, so the window is only hidden and kept for
                    // the next call. With loaded image properties the user must confirm with OK
                    // before it hides, and Cancel leaves it open; without them it hides straight
                    // away. Hiding also closes the image editor and clears its properties.
                    System.Windows.Application.Current.MainWindow.Closing += ((sender, e) =>
                    {
                        var viewModel = (ViewModel)System.Windows.Application.Current.MainWindow.DataContext;
                        if (viewModel.ImageProperties != null)
                        {
                            MessageBoxResult result = MessageBox.Show("Wollen Sie Direct Scan 2.0 wirklich schließen?", "Hinweis", MessageBoxButton.OKCancel, MessageBoxImage.Exclamation);
                            if (result == MessageBoxResult.OK)
                            {
                                e.Cancel = true;
                                System.Windows.Application.Current.MainWindow.Hide();
                                viewModel.ICImgEdit.Close();
                                viewModel.ClearImgEditProperties();
                            }
                            else if (result == MessageBoxResult.Cancel)
                            {
                                e.Cancel = true;
                            }
                        }
                        else
                        {
                            e.Cancel = true;
                            System.Windows.Application.Current.MainWindow.Hide();
                            viewModel.ICImgEdit.Close();
                            viewModel.ClearImgEditProperties();
                        }
                    });
                    // Runs on a pool thread because WaitForExit blocks; once the calling process
                    // ends, Shutdown is marshalled back to the UI thread with Dispatcher.Invoke.
                    // If that process is already gone, GetProcessById throws inside the task and
                    // no shutdown is scheduled here.
                    Task.Run(() =>
                    {
                        var dmsProcess = Process.GetProcessById(orgApplication.ProcessId);
                        dmsProcess.WaitForExit();
                        System.Windows.Application.Current.Dispatcher.Invoke(() => System.Windows.Application.Current.Shutdown());
                    });
                }
                // Runs on every call, for a reused or a new window, so each request replaces the
                // target field, template path and calling application; the initial record OID is
                // read from the field's grandparent at this moment.
                var vm = (ViewModel)System.Windows.Application.Current.MainWindow.DataContext;
                vm.OrgApplication = orgApplication;
                vm.OrgDocumentField = orgdocField;
                vm.OrgFullPathToTemplate = fullPathToTemplate;
                vm.InitialOrgRecordOID = vm.OrgDocumentField.Parent.Parent.RecordOid;
            }));

        }
    }
}
