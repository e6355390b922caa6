/*
 * Builds a ResourceDictionary for a chosen style by pointing its Source at a relative component
 * URI inside this assembly, and System is the only style defined.
 */
using System;
using System.Windows;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
      internal class StyleClass
	{
		public enum Styles
		{
			System
		}
		public StyleClass()
		{
		}
        

		public ResourceDictionary ChangeStyle(Styles styles)
		{
            ResourceDictionary res = new ResourceDictionary();
			switch (styles)			{
				case Styles.System:
                    res.Source = new Uri("braraVio.AddOns.TaskManager.Gui.Library;component/Styles/SystemStyle.xaml", UriKind.Relative);
					break;
				// Any other value returns an empty dictionary with no Source set.
				default:
					break;
			}
			return res;
		}
	}
}
