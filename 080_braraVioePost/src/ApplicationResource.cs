/*
 * A XAML markup extension that looks up an application-level resource once, when the markup is
 * loaded.
 */
using System;
using System.Windows;
using System.Windows.Markup;

namespace braraVio.ePost;

[MarkupExtensionReturnType(typeof(object))]
public sealed class ApplicationResource : MarkupExtension
{
    [ConstructorArgument("ResourceKey")]
    public object ResourceKey { get; set; }

    public ApplicationResource(object pResourceKey)
    {
        this.ResourceKey = pResourceKey;
    }

    public override object ProvideValue(IServiceProvider serviceProvider)
    {
        if (this.ResourceKey == null)
        {
            return null;
        }

        // TryFindResource returns null rather than throwing when the key is missing. The value is
        // returned directly, not bound, so later changes to the resource are not picked up.
        return Application.Current.TryFindResource(this.ResourceKey);
    }
}
