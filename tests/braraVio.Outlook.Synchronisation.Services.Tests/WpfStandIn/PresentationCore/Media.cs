// Stand-in for WPF (PresentationCore), which Mono does not have: the image type that the filing
// elements hold for their icon (an image source, a bitmap); no image is drawn here.
namespace System.Windows.Media
{
    public abstract class ImageSource
    {
    }
}

namespace System.Windows.Media.Imaging
{
    public abstract class BitmapSource : ImageSource
    {
    }

    public class BitmapImage : BitmapSource
    {
    }
}
