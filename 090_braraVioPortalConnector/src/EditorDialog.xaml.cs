/*
 * Dialog for creating or editing an org database instance. It resolves its own view model and, in
 * edit mode, copies the given instance into a new model so that edits never touch the caller's
 * object. It closes itself once the view model raises InstanceSaved, and callers read the edited
 * model through GetResult.
 */
using Autofac;
using braraVio.Common.Diagnostics;
using log4net;
using braraVio.DataConnect.Data;
using System.Windows;
using braraVio.PortalConnector.ViewModel;
using braraVio.PortalConnector.Extensions;
using braraVio.PortalConnector.Model;

namespace braraVio.PortalConnector
{
	/// <summary>
	/// Interaction logic for EditorDialog.xaml
	/// </summary>
	public partial class EditorDialog
	{
		public EditDialogViewModel ViewModel { get; private set; }

		public static readonly DependencyProperty HeaderProperty = DependencyProperty.Register("Header", typeof(string), typeof(EditorDialog), new PropertyMetadata("Editor Dialog"));

		public EditorDialog(Window owner, string title, bool isEditMode, IOrgDbInstance orgDbInstance)
		{
			Owner = owner;
			Title = title;
			DataContext = ViewModel = Application.Current.Container().Resolve<EditDialogViewModel>();
			ViewModel.IsEditMode = isEditMode;
			// In create mode orgDbInstance is never read, so null is accepted; in edit mode a null
			// instance throws here.
			ViewModel.OrgDbInstance = isEditMode
				? new OrgDbInstanceModel
				{
					IsDisabled = orgDbInstance.IsDisabled,
					OdbPath = orgDbInstance.OdbPath,
					Name = orgDbInstance.Name,
					Oid = orgDbInstance.Oid,
					UniqueId = orgDbInstance.UniqueId,
					ServerVersion = orgDbInstance.ServerVersion
				}
				: new OrgDbInstanceModel();

			InitializeComponent();

			// The save event reuses the cancel handler to close, so DialogResult becomes true only
			// if the view model's Saved is set by then.
			ViewModel.InstanceSaved += (sender, e) => CancelButton_OnClick(sender, null);
		}

		internal OrgDbInstanceModel GetResult() => ViewModel.OrgDbInstance;

		private void EditorDialog_OnUnloaded(object sender, RoutedEventArgs e)
		{
			if (DataContext is EditDialogViewModel viewModel)
			{
				viewModel.Dispose();
			}
		}

		private void CancelButton_OnClick(object sender, RoutedEventArgs e)
		{
			// A plain cancel leaves DialogResult unset, which ShowDialog reports as false.
			if (ViewModel.Saved)
			{
				DialogResult = true;
			}
			Close();
		}

		// A PasswordBox's password cannot be bound, so it is handed to the view model here.
		private void PasswordBox_OnPasswordChanged(object sender, RoutedEventArgs e)
		{
			ViewModel.Password = PasswordBox.Password;
		}
	}
}
