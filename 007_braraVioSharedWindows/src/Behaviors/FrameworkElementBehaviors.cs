/*
 * Walks up the WPF visual tree from an element, itself included, and returns the first
 * FrameworkElement that matches an exact runtime type or a Name. Both searches return null once
 * they reach an ancestor that is missing or is not a FrameworkElement.
 */
using System;
using System.Windows;
using System.Windows.Media;

namespace braraVio.Shared.Windows.Behaviors
{
	/// <summary>
	/// Finds parent elements in the visual tree
	/// </summary>
	public static class FrameworkElementBehaviors
	{
		#region Public Methods

		public static FrameworkElement FindParent(this FrameworkElement element, Type parentType)
		{
			while (element != null) {
				// Only the exact type matches, so a subclass of parentType is passed over.
				if (element.GetType() == parentType) {
					return element;
				}

				element = VisualTreeHelper.GetParent(element) as FrameworkElement;
			}

			return null;
		}

		public static FrameworkElement FindParent<T>(this FrameworkElement element) where T : FrameworkElement
		{
			return FindParent(element, typeof(T));
		}

		public static FrameworkElement FindParentByName(this FrameworkElement element, string name, bool ignoreCase = false)
		{
			while (element != null) {
				// The case-sensitive comparison is tried first, and the invariant case-insensitive
				// one only when ignoreCase is true.
				if (element.Name.Equals(name) || ignoreCase && element.Name.Equals(name, StringComparison.InvariantCultureIgnoreCase)) {
					return element;
				}

				element = VisualTreeHelper.GetParent(element) as FrameworkElement;
			}

			return null;
		}

		#endregion Public Methods
	}
}
