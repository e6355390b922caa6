// Stand-in for WPF's System.Windows.MessageBox (PresentationFramework; Mono has no WPF): a host
// without a screen shows the box's caption and text on the error output; the box answers as one
// closed without a choice does (OK for a box with only OK, No for Yes/No, else Cancel).
namespace System.Windows
{
    public enum MessageBoxButton { OK = 0, OKCancel = 1, YesNoCancel = 3, YesNo = 4 }

    public enum MessageBoxImage { None = 0, Error = 16, Question = 32, Warning = 48, Information = 64 }

    public enum MessageBoxResult { None = 0, OK = 1, Cancel = 2, Yes = 6, No = 7 }

    public static class MessageBox
    {
        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon)
        {
            Console.Error.WriteLine("[" + icon + "] " + caption + Environment.NewLine + messageBoxText);
            return button switch
            {
                MessageBoxButton.OK => MessageBoxResult.OK,
                MessageBoxButton.YesNo => MessageBoxResult.No,
                _ => MessageBoxResult.Cancel
            };
        }
    }
}
