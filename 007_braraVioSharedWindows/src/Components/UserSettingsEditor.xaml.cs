/*
 * Code-behind for a user control whose constructor only loads its XAML.
 */
using System.Windows.Controls;

namespace braraVio.Shared.Windows.Components
{
	/// <summary>
	/// Interaction logic for UserSettingsEditor.xaml
	/// </summary>
	public partial class UserSettingsEditor : UserControl
	{
		#region Constructors

		public UserSettingsEditor()
		{
			InitializeComponent();
		}

		#endregion Constructors
	}
}
