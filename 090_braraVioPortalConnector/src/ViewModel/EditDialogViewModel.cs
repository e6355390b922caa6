/*
 * A view model for a dialog that creates or edits a database instance entry, tests it, and saves
 * it through a resolved IInteractionService. The user picks an ODB file with the file chooser and
 * enters a name and credentials, then runs the test command. The test queries a local COM server
 * for its version and asks the service to check the instance, which sets IsValidInstance. The save
 * command is enabled only when IsValidInstance is true and the required fields are filled. A
 * successful save copies the service-assigned UniqueId back and raises InstanceSaved. Outcomes are
 * reported to the user through Message.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Input;
using Autofac;
using log4net;
using Microsoft.Win32;
using braraVio.Common.Diagnostics;
using braraVio.Common.Interop;
using braraVio.Common.Windows.Input;
using braraVio.DataConnect.Data;
using braraVio.DataConnect.Model;
using braraVio.Interop.DbServer;
using braraVio.PortalConnector.Contracts;
using braraVio.PortalConnector.Contracts.Model;
using braraVio.PortalConnector.Extensions;
using braraVio.PortalConnector.Model;
using braraVio.PortalConnector.Properties;
using braraVio.Web.Public;

namespace braraVio.PortalConnector.ViewModel
{
    public class EditDialogViewModel : Common.Windows.ComponentModel.ViewModelBase, IDisposable
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(EditDialogViewModel));

        /// <summary>
        /// Both commands are stored as dependency properties instead of plain fields, so the base
        /// class must be a DependencyObject for the GetValue and SetValue calls below to work.
        /// </summary>
        public static readonly DependencyProperty SaveInstanceCommandProperty = DependencyProperty.Register(
            "SaveInstanceCommand", typeof(ICommand), typeof(EditorDialog),
            new FrameworkPropertyMetadata(null));

        public static readonly DependencyProperty TestInstanceCommandProperty = DependencyProperty.Register(
            "TestInstanceCommand", typeof(ICommand), typeof(EditorDialog),
            new FrameworkPropertyMetadata(null));

        /// <summary>
        /// This lifetime scope is opened in the constructor and released by Dispose; the commands
        /// open their own short-lived scopes per call.
        /// </summary>
        private Autofac.ILifetimeScope Scope { get; set; }

        private string _caption;
        private string _header;
        private IOrgDbInstance _instance;
        private bool _isDisposed = false;
        private bool _isEditMode;
        private bool _isValidInstance;
        private string _message;
        private string _password;
        private string _username;

        /// <summary>
        /// The constructor needs Application.Current and its container, so it only works inside a
        /// running application. Only the save command gets a can-execute predicate; the test and
        /// file chooser commands can always run.
        /// </summary>
        public EditDialogViewModel()
        {
            Scope = Application.Current.Container().BeginLifetimeScope();

            SaveInstanceCommand = new RelayCommand(ExecuteSaveInstanceCommand, CanExecuteSaveInstanceCommand);
            TestInstanceCommand = new RelayCommand(ExecuteTestInstanceCommand);
            ShowFileChooserDialog = new RelayCommand(ExecuteShowFileChoserDialog);
        }

        public event EventHandler InstanceSaved;

        /// <summary>
        /// The event is invoked with a new EventArgs and a null-conditional check, so saving works
        /// even when no handler is attached.
        /// </summary>
        private void OnInstanceSaved()
        {
            InstanceSaved?.Invoke(this, new EventArgs());
        }

        /// <summary>
        /// Saved is set only after the service reports OK and is never reset, so it stays true once
        /// any save has succeeded.
        /// </summary>
        public bool Saved { get; private set; }

        public string Caption
        {
            get { return _caption; }
            set
            {
                _caption = value;
                OnPropertyChanged("Caption");
            }
        }

        public string Header
        {
            get { return _header; }
            set
            {
                _header = value;
                OnPropertyChanged("Header");
            }
        }

        /// <summary>
        /// The getter casts with "as", so it returns null if the stored instance is not an
        /// OrgDbInstanceModel. The setter accepts only that type, so within this class the value is
        /// always the model or null.
        /// </summary>
        public OrgDbInstanceModel OrgDbInstance
        {
            get { return _instance as OrgDbInstanceModel; }
            set
            {
                _instance = value;
                OnPropertyChanged("OrgDbInstance");
            }
        }

        public bool IsEditMode
        {
            get { return _isEditMode; }
            set
            {
                _isEditMode = value;
                OnPropertyChanged("IsEditMode");
            }
        }

        public bool IsValidInstance
        {
            get { return _isValidInstance; }
            set
            {
                _isValidInstance = value;
                OnPropertyChanged("IsValidInstance");
            }
        }

        /// <summary>
        /// Equal values return early, so setting the same text again does not raise
        /// PropertyChanged.
        /// </summary>
        public string Message
        {
            get { return _message; }
            set
            {
                if (value == _message)
                {
                    return;
                }

                _message = value;
                OnPropertyChanged("Message");
            }
        }

        public string Password
        {
            get { return _password; }
            set
            {
                _password = value;
                OnPropertyChanged("Password");
            }
        }

        public ICommand ShowFileChooserDialog { get; private set; }

        public ICommand SaveInstanceCommand
        {
            get { return (ICommand) GetValue(SaveInstanceCommandProperty); }
            set { SetValue(SaveInstanceCommandProperty, value); }
        }

        public ICommand TestInstanceCommand
        {
            get { return (ICommand) GetValue(TestInstanceCommandProperty); }
            set { SetValue(TestInstanceCommandProperty, value); }
        }

        public string Username
        {
            get { return _username; }
            set
            {
                _username = value;
                OnPropertyChanged("Username");
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// The _isDisposed guard makes repeated Dispose calls do nothing. The scope is released
        /// only on the explicit dispose path, not when isDisposing is false.
        /// </summary>
        protected void Dispose(bool isDisposing)
        {
            if (_isDisposed)
            {
                return;
            }

            if (isDisposing && Scope != null)
            {
                Scope.Dispose();
            }

            _isDisposed = true;
        }

        /// <summary>
        /// All four conditions must hold. In this class IsValidInstance is set by the test command,
        /// so saving normally requires a successful test first. Null-conditional access makes a
        /// missing OrgDbInstance count as an empty name or path instead of throwing.
        /// </summary>
        private bool CanExecuteSaveInstanceCommand(object o)
        {
            return IsValidInstance && !string.IsNullOrEmpty(OrgDbInstance?.Name) &&
                   !string.IsNullOrEmpty(OrgDbInstance?.OdbPath) && !string.IsNullOrEmpty(Username);
        }

        /// <summary>
        /// The service receives a new OrgDbInstance built from the model together with the entered
        /// credentials. The result's ErrorCode decides which message is shown.
        /// </summary>
        private void ExecuteSaveInstanceCommand(object o)
        {
            _logger.Debug("ExecuteSaveInstanceCommand");

            try
            {
                Message = Resources.Message_EntryBeingSaved;
                using (var scope = Application.Current.Container().BeginLifetimeScope())
                {
                    var service = scope.Resolve<IInteractionService>();
                    _logger.Debug("Calling WCF service: SaveOrgDbInstance");
                    var result = service.SaveOrgDbInstance(
                        new OrgDbInstance(OrgDbInstance), Username, Password);

                    // On success the model takes over the UniqueId from the returned instance, so
                    // later saves of the same model carry that identifier. The event is raised
                    // last, after Saved and the identifier are set.
                    if (result.ErrorCode == ServiceConnectErrorCode.OK)
                    {
                        Message = Resources.Message_EntrySaved;
                        Saved = true;
                        OrgDbInstance.UniqueId = result.Instance.UniqueId;
                        OnInstanceSaved();
                    }
                    else
                    {
                        _logger.Warn(
                            $"FAILED saving the ODB instance; error code = {result.ErrorCode}!");
                        // A failure message is made of a generic prefix, a newline and then one
                        // case-specific text. Each += goes through the Message setter again. For
                        // example, a DuplicateName result appends the duplicate-name text
                        // formatted with the current Name.
                        Message = Resources.Message_FailedSavingEntry + Environment.NewLine;
                        switch (result.ErrorCode)
                        {
                            case ServiceConnectErrorCode.DuplicateName:
                                Message += string.Format(Resources.Error_DuplicateName, OrgDbInstance.Name);
                                break;
                            case ServiceConnectErrorCode.AuthenticationFailure:
                                Message += Resources.Error_Authentication;
                                break;
                            case ServiceConnectErrorCode.OrgPropertiesFileNotFound:
                                Message += Resources.Error_OrgPropertiesFileNotFound;
                                break;
                            case ServiceConnectErrorCode.DatabaseForbidden:
                                Message += Resources.Error_DatabaseForbidden;
                                break;
                            case ServiceConnectErrorCode.OdbFileNotFound:
                                Message += Resources.Message_NoOdbFile;
                                break;
                            case ServiceConnectErrorCode.OdbConnectionStringFault:
                                Message += Resources.Error_OdbConnectionString;
                                break;
                            default:
                                Message += Resources.Message_UnknownErrorAdmin;
                                break;
                        }
                    }
                }
            }
            catch (TimeoutException ex)
            {
                _logger.Warn(ex, "TimeoutException while waiting for an answer from the service");
                Message = Resources.Warning_TimeoutAndRestartApplication;
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "Failed saving an instance to the database!");
                Message = Resources.Message_FailedSavingEntry;
            }
        }

        /// <summary>
        /// The dialog starts in the OrgDB folder under the common application data folder only if
        /// that folder exists; otherwise the default starting location is used.
        /// </summary>
        private void ExecuteShowFileChoserDialog(object o)
        {
            var filterString = Resources.OrgDbFileFilter;

            var initialDirectory = System.IO.Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "OrgDB");
            var dlg = new OpenFileDialog
            {
                Filter = filterString,
                Multiselect = false,
                Title = "Bitte wählen Sie eine braraVio Datenbank (ODB-Datei) aus"
            };

            if (System.IO.Directory.Exists(initialDirectory))
            {
                dlg.InitialDirectory = initialDirectory;
            }

            var result = dlg.ShowDialog(Application.Current.MainWindow);

            // ShowDialog returns a nullable bool, so the path is taken only on an explicit
            // confirmation; cancelling or closing the dialog leaves OdbPath unchanged.
            if (result == true)
            {
                OrgDbInstance.OdbPath = dlg.FileName;
            }
        }

        /// <summary>
        /// The COM object is created from a fixed class ID and cast to Server. The outer
        /// try/finally releases it whether the inner block succeeds or catches an exception.
        /// </summary>
        private void ExecuteTestInstanceCommand(object o)
        {
            Message = "";
            Server dbServer = null;
            try
            {
                try
                {
                    dbServer = (Server) Activator.CreateInstance(
                        Marshal.GetTypeFromCLSID(new Guid("0AD0BB7F-3E3B-416F-B252-1A916BC5CB52")));
                    var ver = dbServer.Version;
                    // Only the first dot-separated segment of the version is stored; for example
                    // "12.3.4" becomes "12". An empty or null version leaves ServerVersion as it
                    // was before.
                    if (!string.IsNullOrEmpty(ver))
                    {
                        var verArray = ver.Split('.');
                        OrgDbInstance.ServerVersion = verArray[0];
                    }

                    // A missing Oid is generated before the service call, so the instance sent to
                    // TestInstance always carries a non-empty Oid.
                    if (OrgDbInstance.Oid == Guid.Empty)
                    {
                        OrgDbInstance.Oid = Guid.NewGuid();
                    }

                    // The local check requires a server version. The service result is then ANDed
                    // in, so IsValidInstance is true only if both the version check and the
                    // service test pass.
                    IsValidInstance = !string.IsNullOrEmpty(OrgDbInstance.ServerVersion);

                    using (var scope = Application.Current.Container().BeginLifetimeScope())
                    {
                        var service = scope.Resolve<IInteractionService>();
                        _logger.Debug("Calling WCF service: TestInstance");
                        var result = service.TestInstance(
                            new OrgDbInstance(OrgDbInstance), Username, Password);
                        IsValidInstance &= result.ErrorCode == ServiceConnectErrorCode.OK;

                        // Unlike a failed save, each test outcome replaces Message with exactly
                        // one text. Codes not listed here fall to the internal error text.
                        switch (result.ErrorCode)
                        {
                            case ServiceConnectErrorCode.OK:
                                Message = Resources.Message_Successful;
                                break;
                            case ServiceConnectErrorCode.AuthenticationFailure:
                                Message = Resources.Error_TestFailedAuthentication;
                                break;
                            case ServiceConnectErrorCode.DatabaseForbidden:
                                Message = Resources.Error_TestFailedAccess;
                                break;
                            case ServiceConnectErrorCode.OdbFileNotFound:
                                Message = Resources.Error_TestFileNotFound;
                                break;
                            case ServiceConnectErrorCode.DatabaseNotFound:
                                Message = Resources.Error_TestNoDatabase;
                                break;
                            case ServiceConnectErrorCode.DatabaseInUse:
                                Message = Resources.Error_DatabaseInUse;
                                break;
                            case ServiceConnectErrorCode.DuplicateName:
                                Message = string.Format(Resources.Error_DuplicateName, OrgDbInstance.Name);
                                break;
                            default:
                                Message = Resources.Error_InternalError;
                                break;
                        }
                    }
                }
                catch (Exception ex)
                {
                    _logger.Error(ex, "Failed testing the OrgDB connection on {0}!", OrgDbInstance.OdbPath);
                    Message = Resources.Error_InternalError;
                }
            }
            finally
            {
                // The COM object is released only if it was created, and the local reference is
                // then cleared.
                if (dbServer != null)
                {
                    dbServer.ReleaseIfComObject(false);
                }

                dbServer = null;
            }
        }
    }
}
