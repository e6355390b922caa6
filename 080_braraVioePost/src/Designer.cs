/*
 * Reports design mode when the designer flag is set, when no Application exists, or when the
 * running Application is the base class itself rather than a derived one.
 */
using System.ComponentModel;
using System.Windows;

namespace braraVio.ePost;

public static class Designer
{
    public static bool IsInDesignMode(DependencyObject element)
    {
        return DesignerProperties.GetIsInDesignMode(element) ||
               Application.Current == null || 
               Application.Current.GetType() == typeof(Application);
    }
}
