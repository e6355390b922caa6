// Stand-in for WPF's System.Windows.Media.ImageSource (PresentationCore; Mono has no WPF): the type
// of 004's Attachment.Icon and of 035's document entries' Image, which must load for a mail's
// attachment list or a record's document list to exist. No image is made or drawn.
namespace System.Windows.Media
{
    public abstract class ImageSource
    {
    }
}
