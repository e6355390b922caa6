/*
 * Chooses a WPF data template by item type: a FilingObserver gets ObserverTemplate, an
 * ErrorContext gets ErrorAnWarningTemplate, and anything else falls back to the base selector.
 */
using System.Windows;
using System.Windows.Controls;
using braraVio.ePost.Filing.Contexts;

namespace braraVio.ePost.Filing.UI
{
	public sealed class FilingTemplateSelector : DataTemplateSelector
	{
		public override DataTemplate SelectTemplate(object item, DependencyObject container)
		{
			// FilingObserver is checked first, so an item of both types gets the observer
			// template.
			if (item is FilingObserver) return ObserverTemplate;
			if (item is ErrorContext) return ErrorAnWarningTemplate;

			return base.SelectTemplate(item, container);
		}

		public DataTemplate ObserverTemplate { get; set; }

		public DataTemplate ErrorAnWarningTemplate { get; set; }
	}
}
