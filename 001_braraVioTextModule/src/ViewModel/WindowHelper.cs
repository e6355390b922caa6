using braraVio.TextModule;
using braraVio.TextModule.Model;
using braraVio.TextModule.ViewModel;
using braraVio.Interop.DbServer;
using System;
using System.Windows;
using braraVio.TextModule.Returns;

namespace braraVio.TextModule.ViewModel
{
    /// <summary>
    /// Diese Klasse öffnen das Windows-Fenster
    /// </summary>
    public class WindowHelper
    {
        #region Methoden
        /// <summary>
        /// Öffnet das Windos-Fenster
        /// </summary>
        /// <param name="orgDb">Die Datenbank</param>
        /// <returns>String</returns>
        public string CreateTextModuleWindow(braraVio.Interop.DbServer.Database orgDb)
        {
            string returnValue = string.Empty;

            try
            {
                ViewModule viewModel = null;

                // Marshals to the UI thread. The TextModule is created and shown on the UI thread.
                Application.Current.Dispatcher.Invoke(() =>
                {
                    TextModule textModule = new TextModule(orgDb);
                    viewModel = textModule.DataContext as ViewModule;
                    Element element = new Element();
                    // Blocks until the window closes through Insert, Exit or the close box. After
                    // Exit, SelectedItem_TextModule is null.
                    textModule.ShowDialog();

                    element = (textModule.DataContext as ViewModule).SelectedItem_TextModule;

                    if (element != null)
                    {
                        // Closing with the close box keeps the selection, so its text is returned
                        // here just as with Insert.
                        returnValue = element.Text;
                    }
                });

                // This check runs after the dialog has closed, on the calling thread, and contacts
                // the database again.
                if (viewModel.IsFeatureCodeValid == false)
                {
                    // Ohne FeatureCode wird nur Klartext zurückgegeben
                    // Durchsucht den HTML-Code nach HTML-Tags und entfernt diese
                    // Ursache: Nicht alle Email-Server verkraften auch nur ein HTML-Tag im Body
                    returnValue = viewModel.PlainText;
                }

                return returnValue;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        public TextModuleInfo CreateTextModuleWindowObj(braraVio.Interop.DbServer.Database orgDb)
        {
            TextModuleInfo returnValue = new TextModuleInfo();

            // Here the window is both created and shown on the UI thread.
            Application.Current.Dispatcher.Invoke(() =>
            {
                TextModule textModule = new TextModule(orgDb);
                textModule.ShowDialog();

                ViewModule vm = textModule.DataContext as ViewModule;

                if (vm != null)
                {
                    returnValue.IsFeatureCodeValid = vm.IsFeatureCodeValid;

                    if (vm.IsFeatureCodeValid)
                    {
                        // With the licence feature, HTMLText gets the raw snippet text. Without
                        // it, HTMLText gets the stripped text, so callers can always use HTMLText.
                        returnValue.HTMLText = textModule.Text;
                    }
                    else
                    {
                        returnValue.HTMLText = textModule.PlainText;
                    }

                    returnValue.PlainText = textModule.PlainText;
                }
                // The window is already closed at this point, because ShowDialog only returns
                // after closing.
                textModule.Close();
            });

            return returnValue;
        }
        #endregion Methoden
    }
}
