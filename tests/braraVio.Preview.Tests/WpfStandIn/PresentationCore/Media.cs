// Stand-in for WPF (PresentationCore), which Mono does not have: the type that 035's document
// entries name in their Image property. No image is made.
namespace System.Windows.Media
{
    public abstract class ImageSource
    {
    }
}
