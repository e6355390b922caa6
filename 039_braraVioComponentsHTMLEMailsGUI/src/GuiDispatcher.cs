using System.Windows;
using System.Runtime.InteropServices;
using log4net;
using log4net.Config;
using System.Reflection;
using System.IO;
using System;
using braraVio.Components.HTMLEMails.Setting;

namespace braraVio.Components.HTMLEMails.GUI
{
    using Interop = braraVio.Interop.DbServer;

    /// <summary>
    /// GUI entry point for communication between the host application and HTMLEMails_GUI.dll 
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("DE477C58-8DFB-434A-82EA-5B530AEB1A4C")]
    [ComDefaultInterface(typeof(IAccountConfiguration))]
    [ComVisible(true)]
    [ProgId("braraVio.Components.HTMLEMails.GUI.GuiDispatcher")]
    public class GuiDispatcher : IAccountConfiguration
    {
        /// <summary>
        /// The log4net configuration file is expected next to this assembly, whatever the host's
        /// working directory is.
        /// </summary>
        private static readonly FileInfo _logConfigFileInfo =
            new FileInfo(Path.GetDirectoryName(Assembly.GetAssembly(typeof(GuiDispatcher)).Location) + "\\HTMLEMails_GUI.config");

        private static readonly ILog _logger =
            LogManager.GetLogger(MethodBase.GetCurrentMethod()?.DeclaringType);
        /// <summary>
        /// Opens a new window to quick serial Email
        /// </summary>
        /// <param name="orgDB"></param>
        /// <param name="template"></param>
        /// <param name="mailAccount"></param>
        /// <param name="activeTable"></param>
        /// <param name="activeField"></param>
        public void ShowQuickSerialMailDialog(Interop.Database orgDB, Template template, Account mailAccount, string activeTable, string activeField)
        {
            // Errors are logged and rethrown to the caller here, while the Configure methods below
            // only log them and return normally.
            try
            {
                var dialog = new SerialMailDialog(orgDB, template, mailAccount, activeTable, activeField);
                dialog.ShowDialog();
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                throw;
            }
        }
        /// <summary>
        /// Öffnet ein neues Fenster zur Konfiguration des Sender-Accounts für den Tenant.
        /// </summary>
        public void ConfigureTenantAccount(Interop.Database odb)
        {
            try
            {
                // Each entry point configures log4net itself, because a COM host gives this
                // assembly no startup of its own. ConfigureAndWatch also reloads the file when it
                // changes.
                XmlConfigurator.ConfigureAndWatch(_logConfigFileInfo);
                _logger.Debug("Configuring tenant account");
                // The tenant account is configured with no user, as "Tenant", and with CSTM off.
                var dialog = new AccountDialog("Tenant", odb, null, false);
                dialog.ShowDialog();
            }
            catch (Exception ex)
            {
                // The error is logged but not rethrown, so a failing dialog never surfaces to the
                // COM caller.
                _logger.Error(ex);
            }

        }

        /// <summary>
        /// Opens a new window to configure user account
        /// </summary>
        /// <param name="odb"></param>
        /// <param name="user"></param>
        /// <param name="isCstm"></param>
        public void ConfigureUserAccount(Interop.Database odb, Interop.User user, bool isCstm = false)
        {
            try
            {
                XmlConfigurator.ConfigureAndWatch(_logConfigFileInfo);
                _logger.Debug("Configuring user account");
                var dialog = new AccountDialog("User", odb, user, isCstm);
                dialog.ShowDialog();
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
            }
        }

        /// <summary>
        /// Opens a new window to configure user settings
        /// </summary>
        /// <param name="odb"></param>
        /// <param name="user"></param>
        public void ConfigureUserSettings(Interop.Database odb, Interop.User user)
        {
            try
            {
                XmlConfigurator.ConfigureAndWatch(_logConfigFileInfo);
                _logger.Debug("Configuring user account");
                var dialog = new UserSettingDialog(odb, user);
                dialog.ShowDialog();
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
            }
        }

        /// <summary>
        /// Opens a new window to configure users accounts
        /// </summary>
        /// <param name="odb"></param>
        public void ConfigureUsersAccounts(Interop.Database odb)
        {
            try
            {
                XmlConfigurator.ConfigureAndWatch(_logConfigFileInfo);
                _logger.Debug("Configuring users accounts");
                var dialog = new UsersAccountsDialog(odb);
                dialog.ShowDialog();
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
            }
        }

    }
}
