using System;
using System.Runtime.InteropServices;
using System.Windows;
using braraVio.Interop.Data;
using braraVio.PrivacyCenter.View;
using braraVio.PrivacyCenter.ViewModel;

namespace braraVio.PrivacyCenter
{
    /// <summary>
    /// The Guid and ProgId are the COM registration identity the host uses to create this class.
    /// </summary>
    [Guid("B0D4CF35-942D-4E9A-AD0F-550B623515D1")]
    [ProgId("braraVio.PrivacyCenter.Application")]
    [ClassInterface(ClassInterfaceType.None)]
    public class Application : IApplication
    {
        public void ShowPrivacyCenter(Interop.Data.Application application)
        {
            // Any database whose table type is ORGDB_TABLETYPE_KS is rejected here, so only
            // SQL-based databases reach the window; the host is told to switch to SQL.
            if (application.Database.TableType == Interop.DbServer.OrgDbTableTypesEnum.ORGDB_TABLETYPE_KS)
            {
                MessageBox.Show("Datenschutz-Center funktioniert nur mit SQL-Datenbanken.\nBitte stellen Sie Ihre Datenbank auf SQL um.", "Datenbank-Typfehler", MessageBoxButton.OK, MessageBoxImage.Error);
                return;
            }

            var vm = new MainViewModel(application);
            var view = new MainWindow(vm);

            // Show is non-modal, so the window stays open after this call returns to the host.
            view.Show();
        }
    }
}
