// Stand-in for WPF's PresentationCore (Mono has no WPF): elements, routed events, media and input
// types as the parts touch them when they run below their windows: the type of 004's
// Attachment.Icon and of 035's document entries' Image (a mail's attachment list or a record's
// document list exists only if it loads), the Loaded event of the launcher's views (048), the
// filing elements' icons of the Outlook sync engine (021), and what the Outlook add-in's (046) and
// the ePost filing's (077) views and view models create. Nothing is drawn: there is no screen, no
// visual tree above an element and no window handle; an image is kept, not decoded.
// Compiled against WPF's WindowsBase (reference assembly): at run time it works on Mono's own
// WindowsBase (beside CrmHost and most tests) as on the stand-in stubs/WindowsBase (beside
// OutlookHost and the tests of 046 and 077).
using System.IO;

namespace System.Windows
{
    public enum Visibility { Visible = 0, Hidden = 1, Collapsed = 2 }

    [Flags]
    public enum DragDropEffects { None = 0, Copy = 1, Move = 2, Link = 4, Scroll = int.MinValue, All = -2147483641 }

    public struct FontWeight
    {
        private readonly int _weight;
        internal FontWeight(int weight) { _weight = weight; }
        public static bool operator ==(FontWeight left, FontWeight right) => left._weight == right._weight;
        public static bool operator !=(FontWeight left, FontWeight right) => left._weight != right._weight;
        public override bool Equals(object obj) => obj is FontWeight other && other == this;
        public override int GetHashCode() => _weight;
    }

    public delegate void RoutedEventHandler(object sender, RoutedEventArgs e);

    public class RoutedEventArgs : EventArgs
    {
        public bool Handled { get; set; }
    }

    public class UIPropertyMetadata : PropertyMetadata
    {
        public UIPropertyMetadata() { }
        public UIPropertyMetadata(object defaultValue) : base(defaultValue) { }
        public UIPropertyMetadata(PropertyChangedCallback propertyChangedCallback) : base(propertyChangedCallback) { }
        public UIPropertyMetadata(object defaultValue, PropertyChangedCallback propertyChangedCallback) : base(defaultValue, propertyChangedCallback) { }
    }

    public class UIElement : Media.Visual
    {
        public Visibility Visibility { get; set; }
        public event Input.MouseEventHandler MouseEnter;
        public event Input.MouseEventHandler MouseLeave;
        public void InvalidateVisual() { }
    }

    /// <summary>The text that a copy command puts on the clipboard (no desktop clipboard here).</summary>
    public static class Clipboard
    {
        internal static string Text { get; private set; }
        public static void SetText(string text) => Text = text;
    }

    public sealed class DataObject
    {
    }

    public abstract class PresentationSource : Threading.DispatcherObject
    {
        public abstract Media.Visual RootVisual { get; set; }
    }
}

namespace System.Windows.Input
{
    public delegate void MouseEventHandler(object sender, MouseEventArgs e);

    public class MouseEventArgs : RoutedEventArgs
    {
    }

    /// <summary>Asks the commands to tell whether they can run; no input arrives here to suggest it.</summary>
    public static class CommandManager
    {
        public static event EventHandler RequerySuggested { add { } remove { } }
    }
}

namespace System.Windows.Interop
{
    /// <summary>The WPF window of a native window handle: no window has a handle here.</summary>
    public class HwndSource : PresentationSource
    {
        public override Media.Visual RootVisual { get; set; }
        public static HwndSource FromHwnd(IntPtr hwnd) => null;
    }

    public static class Imaging
    {
        public static Media.Imaging.BitmapSource CreateBitmapSourceFromHIcon(IntPtr icon, Int32Rect sourceRect, Media.Imaging.BitmapSizeOptions sizeOptions) => new Media.Imaging.BitmapImage();
    }
}

namespace System.Windows.Media
{
    public class Visual : DependencyObject
    {
    }

    /// <summary>The visual tree: an element created in code has no parent.</summary>
    public static class VisualTreeHelper
    {
        public static DependencyObject GetParent(DependencyObject reference) => null;
    }

    public struct Color
    {
        public byte A, R, G, B;
        public static Color FromArgb(byte a, byte r, byte g, byte b) => new Color { A = a, R = r, G = g, B = b };
    }

    public static class Colors
    {
        public static Color Gray => Color.FromArgb(255, 128, 128, 128);
    }

    public abstract class Brush : Freezable
    {
    }

    public sealed class SolidColorBrush : Brush
    {
        public SolidColorBrush(Color color) { Color = color; }
        public Color Color { get; }
        protected override Freezable CreateInstanceCore() => new SolidColorBrush(Color);
    }

    public abstract class ImageSource : Freezable
    {
    }
}

namespace System.Windows.Media.Imaging
{
    public abstract class BitmapSource : ImageSource
    {
    }

    /// <summary>An image read from a stream or a URI; it is kept, not decoded.</summary>
    public class BitmapImage : BitmapSource
    {
        public BitmapImage() { }
        public BitmapImage(Uri uriSource) { UriSource = uriSource; }
        public Stream StreamSource { get; set; }
        public Uri UriSource { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
        protected override Freezable CreateInstanceCore() => new BitmapImage();
    }

    public class BitmapSizeOptions
    {
        public static BitmapSizeOptions FromEmptyOptions() => new BitmapSizeOptions();
    }
}
