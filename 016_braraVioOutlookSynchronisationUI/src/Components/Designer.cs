/*
 * Reports design mode when the designer flag is set, when no application exists, or when the
 * running application is exactly the base Application type rather than a subclass.
 */
using System.ComponentModel;
using System.Windows;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Components
{
	public static class Designer
	{
		public static bool IsInDesignMode(DependencyObject element)
		{
			return DesignerProperties.GetIsInDesignMode(element) ||
				Application.Current == null || Application.Current.GetType() == typeof(Application);
		}
	}
}
