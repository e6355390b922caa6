// Stand-in for WPF's framework elements, windows and controls (PresentationFramework; Mono has no
// WPF): created by the views' constructors, holding their data context, names and resources; nothing
// is laid out or drawn, no template is applied and no item is generated. A class that holds windows
// or controls (111's Server, 079's repository, the Outlook add-in's views) loads, so its work below
// them runs; a window that is shown as a dialog (the launcher's views, 048) gets its Loaded event and
// closes at once, answering false.
using System.Collections;
using System.Globalization;

namespace System.Windows
{
    public class FrameworkPropertyMetadata : UIPropertyMetadata
    {
        public FrameworkPropertyMetadata() { }
        public FrameworkPropertyMetadata(object defaultValue) : base(defaultValue) { }
        public FrameworkPropertyMetadata(PropertyChangedCallback propertyChangedCallback) : base(propertyChangedCallback) { }
        public FrameworkPropertyMetadata(object defaultValue, PropertyChangedCallback propertyChangedCallback) : base(defaultValue, propertyChangedCallback) { }
    }

    public class FrameworkElement : UIElement
    {
        public static readonly DependencyProperty DefaultStyleKeyProperty = DependencyProperty.Register("DefaultStyleKey", typeof(object), typeof(FrameworkElement));
        // Owned by DependencyObject: Mono's WindowsBase refuses an override for the owner type, which WPF takes
        // once, as 111's Server does (a second override throws in both).
        public static readonly DependencyProperty LanguageProperty = DependencyProperty.Register("Language", typeof(object), typeof(DependencyObject));
        private object _dataContext;

        public string Name { get; set; }
        public ResourceDictionary Resources { get; set; } = new ResourceDictionary();
        public event DependencyPropertyChangedEventHandler DataContextChanged;
        public event RoutedEventHandler Loaded;

        public object DataContext
        {
            get => _dataContext;
            set
            {
                var old = _dataContext;
                _dataContext = value;
                if (!Equals(old, value)) DataContextChanged?.Invoke(this, new DependencyPropertyChangedEventArgs(null, old, value));
            }
        }

        public void BringIntoView() { }
        public virtual void OnApplyTemplate() { }

        protected void OnLoaded() => Loaded?.Invoke(this, new RoutedEventArgs());
    }

    public abstract class FrameworkTemplate
    {
        public object FindName(string name, FrameworkElement templatedParent) => null;
    }

    public class DataTemplate : FrameworkTemplate
    {
    }

    public class Window : Controls.ContentControl
    {
        // virtual, as the launcher's views implement their interface's Title through it
        public virtual string Title { get; set; }

        public bool? ShowDialog()
        {
            OnLoaded();
            return false;
        }

        public void Close()
        {
        }
    }
}

namespace System.Windows.Controls
{
    public delegate void SelectionChangedEventHandler(object sender, SelectionChangedEventArgs e);

    public class SelectionChangedEventArgs : RoutedEventArgs
    {
        public IList AddedItems { get; } = new ArrayList();
        public IList RemovedItems { get; } = new ArrayList();
    }

    public class ControlTemplate : FrameworkTemplate
    {
    }

    public class Control : FrameworkElement
    {
        public ControlTemplate Template { get; set; }
    }

    public class ContentControl : Control
    {
        public object Content { get; set; }
    }

    public class UserControl : ContentControl
    {
    }

    public class Border : FrameworkElement
    {
    }

    public class DockPanel : FrameworkElement
    {
    }

    public class TextBlock : FrameworkElement
    {
    }

    public class TextBox : Control
    {
    }

    public class DatePicker : Control
    {
    }

    public class Button : ContentControl
    {
    }

    public class CheckBox : ContentControl
    {
    }

    public class RadioButton : ContentControl
    {
    }

    public class GroupBox : ContentControl
    {
    }

    public class Expander : ContentControl
    {
    }

    public class TreeView : ItemsControl
    {
    }

    public class ListBox : Primitives.Selector
    {
    }

    public class Image : FrameworkElement
    {
        public Media.ImageSource Source { get; set; }
    }

    public class ScrollViewer : ContentControl
    {
        public void ScrollToEnd() { }
    }

    public class ItemContainerGenerator
    {
        public DependencyObject ContainerFromItem(object item) => null;
    }

    public class ItemsControl : Control
    {
        public ItemContainerGenerator ItemContainerGenerator { get; } = new ItemContainerGenerator();
    }

    public class DataGrid : Primitives.Selector
    {
    }

    public class WebBrowser : FrameworkElement
    {
        public void NavigateToString(string text) { }
    }

    public class DataTemplateSelector
    {
        public virtual DataTemplate SelectTemplate(object item, DependencyObject container) => null;
    }
}

namespace System.Windows.Controls.Primitives
{
    public class Selector : ItemsControl
    {
        public event SelectionChangedEventHandler SelectionChanged;
    }
}

namespace System.Windows.Data
{
    public interface IValueConverter
    {
        object Convert(object value, Type targetType, object parameter, CultureInfo culture);
        object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture);
    }

    public interface IMultiValueConverter
    {
        object Convert(object[] values, Type targetType, object parameter, CultureInfo culture);
        object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture);
    }

    public class Binding
    {
        public static readonly object DoNothing = new object();
    }

    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public sealed class ValueConversionAttribute : Attribute
    {
        public ValueConversionAttribute(Type sourceType, Type targetType) { }
    }
}
