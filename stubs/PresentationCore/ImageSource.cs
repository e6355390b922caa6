// Stand-in for WPF's System.Windows.Media.ImageSource (PresentationCore; Mono has no WPF): the type
// of 004's Attachment.Icon, which must load for a mail's attachment list to exist. Nothing draws it.
namespace System.Windows.Media
{
    public abstract class ImageSource
    {
    }
}
