/*
 * A XAML markup extension that looks up a resource by key in the running application's resources
 * and returns whatever it finds.
 */
using System;
using System.Windows;
using System.Windows.Markup;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Markup
{
    [MarkupExtensionReturnType(typeof(object))]
    public sealed class ApplicationResource: MarkupExtension
    {
        #region Constructors

        public ApplicationResource(object pResourceKey)
        {
            ResourceKey = pResourceKey;
        }
        #endregion

        #region Properties
        [ConstructorArgument("ResourceKey")]
        public object ResourceKey { get ; set; }
        #endregion

        #region Methods

        public override object ProvideValue(IServiceProvider serviceProvider)
        {
            if (ResourceKey == null)
            {
                return null;
            }

            // TryFindResource returns null instead of throwing when the key is absent, so a
            // missing key and a null key both yield null.
            return Application.Current.TryFindResource(ResourceKey);
        }
        #endregion
    }
}
