// Stand-in for WPF's Application, resources and message boxes (PresentationFramework; Mono has no
// WPF): the add-in creates its application once, and it is the current one from then on; XAML is
// not read here (LoadComponent leaves a component as its constructor made it, and a loaded
// dictionary is empty), and no pack resource is found. A message box writes its caption and text
// to the error output and answers as a box closed with its default button.
using System.Collections.ObjectModel;
using System.Collections.Generic;
using System.IO;
using System.Reflection;

namespace System.Windows
{
    public enum ShutdownMode { OnLastWindowClose = 0, OnMainWindowClose = 1, OnExplicitShutdown = 2 }

    public class StartupEventArgs : EventArgs
    {
        public string[] Args { get; } = new string[0];
    }

    public class Application : Threading.DispatcherObject
    {
        public Application()
        {
            if (Current == null) Current = this;
        }

        public static Application Current { get; private set; }
        public static Assembly ResourceAssembly { get; set; }
        public ShutdownMode ShutdownMode { get; set; }
        public ResourceDictionary Resources { get; set; } = new ResourceDictionary();
        public Window MainWindow { get; set; }
        public event StartupEventHandler Startup;

        public static object LoadComponent(Uri resourceLocator) => new ResourceDictionary();
        public static void LoadComponent(object component, Uri resourceLocator) { }
        public static Resources.StreamResourceInfo GetResourceStream(Uri uriResource) => null;
        public object TryFindResource(object resourceKey) => Resources[resourceKey];
        protected virtual void OnStartup(StartupEventArgs e) => Startup?.Invoke(this, e);

        /// <summary>Ends the application; it stays the AppDomain's application, as in WPF.</summary>
        public void Shutdown()
        {
        }
    }

    public delegate void StartupEventHandler(object sender, StartupEventArgs e);

    public class ResourceDictionary : Dictionary<object, object>
    {
        public Collection<ResourceDictionary> MergedDictionaries { get; } = new Collection<ResourceDictionary>();
        public new object this[object key] { get => TryGetValue(key, out var value) ? value : null; set => base[key] = value; }
    }

    public enum MessageBoxButton { OK = 0, OKCancel = 1, YesNoCancel = 3, YesNo = 4 }
    public enum MessageBoxImage { None = 0, Hand = 16, Stop = 16, Error = 16, Question = 32, Exclamation = 48, Warning = 48, Asterisk = 64, Information = 64 }
    public enum MessageBoxResult { None = 0, OK = 1, Cancel = 2, Yes = 6, No = 7 }
    [Flags] public enum MessageBoxOptions { None = 0, DefaultDesktopOnly = 0x20000, RightAlign = 0x80000, RtlReading = 0x100000, ServiceNotification = 0x200000 }

    public static class MessageBox
    {
        public static MessageBoxResult Show(string messageBoxText) => Show(messageBoxText, "", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None, MessageBoxOptions.None);
        public static MessageBoxResult Show(Window owner, string messageBoxText) => Show(messageBoxText);
        public static MessageBoxResult Show(string messageBoxText, string caption) => Show(messageBoxText, caption, MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None, MessageBoxOptions.None);
        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button) => Show(messageBoxText, caption, button, MessageBoxImage.None, MessageBoxResult.None, MessageBoxOptions.None);
        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon) => Show(messageBoxText, caption, button, icon, MessageBoxResult.None, MessageBoxOptions.None);
        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon, MessageBoxResult defaultResult) => Show(messageBoxText, caption, button, icon, defaultResult, MessageBoxOptions.None);

        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon, MessageBoxResult defaultResult, MessageBoxOptions options)
        {
            Console.Error.WriteLine($"[{icon}] {caption}{Environment.NewLine}{messageBoxText}");
            if (defaultResult != MessageBoxResult.None) return defaultResult;
            return button == MessageBoxButton.OK ? MessageBoxResult.OK : button == MessageBoxButton.YesNo ? MessageBoxResult.No : MessageBoxResult.Cancel;
        }
    }

    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public sealed class TemplatePartAttribute : Attribute
    {
        public string Name { get; set; }
        public Type Type { get; set; }
    }
}

namespace System.Windows.Resources
{
    public class StreamResourceInfo
    {
        public Stream Stream { get; }
    }
}

namespace System.ComponentModel
{
    /// <summary>Whether an element is shown in a designer: never here.</summary>
    public static class DesignerProperties
    {
        public static bool GetIsInDesignMode(System.Windows.DependencyObject element) => false;
    }
}

namespace System.Windows.Markup
{
    // Implemented by a compiled view whose styles hold event setters.
    public interface IStyleConnector
    {
        void Connect(int connectionId, object target);
    }
}

namespace System.Windows.Media.Animation
{
    /// <summary>An animation of a view; nothing is animated here.</summary>
    public class Storyboard
    {
        public void Begin() { }
    }
}
