using System;
using System.Windows;
using braraVio.CRM.HtmlEditor.Localization;

namespace braraVio.CRM.HtmlEditor
{
    /// <summary>
    /// Shows an error of the editor window in a message box, over the owner window when there is one.
    /// </summary>
    internal static class ErrorWindow
    {
        internal static void ShowErrorWindow(Exception ex, Window owner)
        {
            if (owner == null)
            {
                MessageBox.Show(ex.Message, Strings.Titel_TextEditor, MessageBoxButton.OK, MessageBoxImage.Error);
            }
            else
            {
                MessageBox.Show(owner, ex.Message, Strings.Titel_TextEditor, MessageBoxButton.OK, MessageBoxImage.Error);
            }
        }
    }
}
