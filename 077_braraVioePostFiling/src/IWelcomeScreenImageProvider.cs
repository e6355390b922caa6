/*
 * Supplies two images, one for the search bar and one for direct filing.
 */
using System.Windows.Media;

namespace braraVio.ePost.Filing
{
    public interface IWelcomeScreenImageProvider
    {
        ImageSource SearchBarImage { get; }
        ImageSource DirectFileImage { get; }
	}
}
