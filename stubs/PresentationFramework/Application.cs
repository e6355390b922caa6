// Stand-in for WPF's Application and resources (PresentationFramework; Mono has no WPF): there is
// no current application until one is created (the Outlook add-in creates its own, and it is the
// current one from then on; 035's database manager and the Outlook sync engine find none); XAML is
// not read here (LoadComponent leaves a component, such as the launcher's views, as its constructor
// made it, and a loaded dictionary is empty), and no pack resource is found.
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
