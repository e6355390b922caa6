using System.Windows.Input;

namespace braraVio.Components.HTMLEMails.GUI
{
    /// <summary>
    /// Shared routed commands. Windows bind them through CommandBinding to their own handlers, so
    /// the same instance gives different actions in different dialogs.
    /// </summary>
    public static class CustomCommands
    {
        /// <summary>
        /// Routed command
        /// </summary>
        public static readonly RoutedUICommand SendTestMail = new RoutedUICommand();
        /// <summary>
        /// Routed command for Save
        /// </summary>
        public static readonly RoutedUICommand Save = new RoutedUICommand();
        /// <summary>
        /// Routed command for cancel
        /// </summary>
        public static readonly RoutedUICommand Cancel = new RoutedUICommand();
        /// <summary>
        /// Routed command for Exit
        /// </summary>
        public static readonly RoutedUICommand Exit = new RoutedUICommand();
        /// <summary>
        /// Routed command for edit
        /// </summary>
        public static readonly RoutedUICommand Edit = new RoutedUICommand();
        /// <summary>
        /// Routed command for delete
        /// </summary>
        public static readonly RoutedUICommand Delete = new RoutedUICommand();
        /// <summary>
        /// Routed command for OpenAccountDialog
        /// </summary>
        public static readonly RoutedUICommand OpenAccountDialog = new RoutedUICommand();
        /// <summary>
        /// Routed command for Senden
        /// </summary>
        public static readonly RoutedUICommand Senden = new RoutedUICommand();
        /// <summary>
        /// Routed command for SetPlainTextMode
        /// </summary>
        public static readonly RoutedUICommand SetPlainTextMode = new RoutedUICommand();
        /// <summary>
        /// Routed command for SetHTMLMode
        /// </summary>
        public static readonly RoutedUICommand SetHTMLMode = new RoutedUICommand();
        /// <summary>
        /// Routed command for AddAttachment
        /// </summary>
        public static readonly RoutedUICommand AddAttachment = new RoutedUICommand();
        /// <summary>
        /// Routed command for DeleteAttachments
        /// </summary>
        public static readonly RoutedUICommand DeleteAttachments = new RoutedUICommand();
        /// <summary>
        /// Routed command for DeleteAllAttachments
        /// </summary>
        public static readonly RoutedUICommand DeleteAllAttachments = new RoutedUICommand();
        /// <summary>
        /// Routed command for ComandoMenu item
        /// </summary>
        public static readonly RoutedUICommand ShowInfo = new RoutedUICommand();
        /// <summary>
        /// Routed command for ComandoMenu item
        /// </summary>
        public static readonly RoutedUICommand ShowTextModule = new RoutedUICommand();
    }
}
