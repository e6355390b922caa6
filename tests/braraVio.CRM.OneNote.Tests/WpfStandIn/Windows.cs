// Test-only stand-in for WPF (PresentationFramework), which Mono does not have: the window and
// control types of 079's option and error windows, so that its repository, which holds those
// windows, loads and runs below them. Nothing is drawn; a message box writes its text to the
// error output and answers as a box closed without a choice.
namespace System.Windows
{
    public enum MessageBoxButton { OK = 0, OKCancel = 1, YesNoCancel = 3, YesNo = 4 }

    public enum MessageBoxImage { None = 0, Error = 16, Question = 32, Warning = 48, Information = 64 }

    public enum MessageBoxResult { None = 0, OK = 1, Cancel = 2, Yes = 6, No = 7 }

    public static class MessageBox
    {
        /// <summary>The texts shown, for the test to read.</summary>
        public static readonly System.Collections.Generic.List<string> Shown = new System.Collections.Generic.List<string>();

        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon)
        {
            Shown.Add(messageBoxText);
            Console.Error.WriteLine("[" + icon + "] " + caption + Environment.NewLine + messageBoxText);
            return MessageBoxResult.None;
        }
    }

    public class Window
    {
    }
}

namespace System.Windows.Controls
{
    public class Button { }
    public class CheckBox { }
    public class DatePicker { }
    public class DockPanel { }
    public class Expander { }
    public class GroupBox { }
    public class Image { }
    public class ListBox { }
    public class RadioButton { }
    public class TextBlock { }
    public class TextBox { }
}
