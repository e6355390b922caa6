using System;
using System.ComponentModel.Composition;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using braraVio.ePost.Filing;

namespace braraVio.Outlook.Connector
{
    [Export(typeof(IWelcomeScreenImageProvider))]
    internal class WelcomeScreenImageProvider : IWelcomeScreenImageProvider
    {
        /// <summary>
        /// Each call creates a new BitmapImage from the pack URI of this assembly's embedded
        /// resource; nothing is cached.
        /// </summary>
        public ImageSource DirectFileImage
        {
            get
            {
                var image = new BitmapImage(new Uri(
                    @"pack://application:,,,/braraVio.Outlook.Connector;component/Resources/Images/direct_file.png",
                    UriKind.RelativeOrAbsolute));
                return image;
            }
        }

        public ImageSource SearchBarImage
        {
            get
            {
                var image = new BitmapImage(new Uri(
                    @"pack://application:,,,/braraVio.Outlook.Connector;component/Resources/Images/search_bar.png",
                    UriKind.RelativeOrAbsolute));
                return image;
            }
        }
    }
}
