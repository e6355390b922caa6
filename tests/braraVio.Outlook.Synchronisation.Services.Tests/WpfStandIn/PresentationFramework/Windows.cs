// Stand-in for WPF (PresentationFramework), which Mono does not have: only what the Outlook sync
// engine reaches below its windows. No WPF application runs (Application.Current is null, as in an
// add-in before its WPF part starts), and a message box writes its text to the error output and
// answers as a box closed without a choice does.
namespace System.Windows
{
    public enum MessageBoxButton { OK = 0, OKCancel = 1, YesNoCancel = 3, YesNo = 4 }
    public enum MessageBoxImage { None = 0, Hand = 16, Stop = 16, Error = 16, Question = 32, Exclamation = 48, Warning = 48, Asterisk = 64, Information = 64 }
    public enum MessageBoxResult { None = 0, OK = 1, Cancel = 2, Yes = 6, No = 7 }
    [Flags] public enum MessageBoxOptions { None = 0, DefaultDesktopOnly = 0x20000, RightAlign = 0x80000, RtlReading = 0x100000, ServiceNotification = 0x200000 }

    public static class MessageBox
    {
        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon, MessageBoxResult defaultResult, MessageBoxOptions options)
        {
            Console.Error.WriteLine($"[{icon}] {caption}{Environment.NewLine}{messageBoxText}");
            return button == MessageBoxButton.OK ? MessageBoxResult.OK : button == MessageBoxButton.YesNo ? MessageBoxResult.No : MessageBoxResult.Cancel;
        }
    }

    public class Application
    {
        public static Application Current => null;
        public Threading.Dispatcher Dispatcher => Threading.Dispatcher.CurrentDispatcher;
    }
}

namespace System.Windows.Media.Animation
{
    /// <summary>The filing pane's fill animation; nothing is animated here.</summary>
    public class Storyboard
    {
    }
}
