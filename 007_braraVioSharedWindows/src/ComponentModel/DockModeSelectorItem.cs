/*
 * Pairs a display name with a WPF Dock value, for lists where a docking side is chosen.
 */
using System.Windows.Controls;

namespace braraVio.Shared.Windows.ComponentModel
{
	public class DockModeSelectorItem
	{
		#region Public Properties

		public string DisplayName { get; set; }

		public Dock DockMode { get; set; }

		#endregion Public Properties

		#region Constructors

		public DockModeSelectorItem()
		{
		}

		public DockModeSelectorItem(string displayName, Dock dockMode)
		{
			DisplayName = displayName;
			DockMode = dockMode;
		}

		#endregion Constructors
	}
}
