/*
 * A user control that lists permissions from an ISecurityDataFacade, fetched lazily from
 * ComponentFactory, and keeps the selected index in step with PermissionObjectId. On
 * initialization it sets IsBusy, rebuilds ItemsSource sorted by display name, with an optional "No
 * permission required" entry first, selects the entry for the current id, and then clears IsBusy.
 * Later id changes are applied through the property's change callback.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using braraVio.Common.ComponentModel;
using braraVio.Security.Contracts;

namespace braraVio.Shared.Windows.Components
{
	/// <summary>
	/// Interaction logic for PermissionSelector.xaml
	/// </summary>
	public partial class PermissionSelector : UserControl
	{
		#region Private Fields

		private ISecurityDataFacade _securityFacade;

		#endregion Private Fields

		#region Public Fields

		public static readonly DependencyProperty IsBusyProperty = DependencyProperty.Register(nameof(IsBusy),
											typeof(bool),
											typeof(PermissionSelector),
											new PropertyMetadata(false, (sender, args) =>
											{
											}));

		public static readonly DependencyProperty PermissionObjectIdProperty = DependencyProperty.Register(nameof(PermissionObjectId),
											typeof(Guid?),
											typeof(PermissionSelector),
											new PropertyMetadata(default(Guid?), (sender, args) =>
											{
												var selector = sender as PermissionSelector;
												if (selector == null) return;
												if (args.NewValue == null) {
													selector.Selector.SelectedIndex = 0;//Always the "No permission required" entry when no object id is provided!
												}
												else if (args.NewValue is Guid permissionObjectId) {
													// An id with no matching entry gives null from
													// FirstOrDefault and -1 from IndexOf, which clears
													// the selection; this also happens while ItemsSource
													// is still empty before the first load.
													var selectorEntry = selector.ItemsSource.FirstOrDefault(p => p.ItemObjectId.HasValue && p.ItemObjectId.Value == permissionObjectId);
													int selectorIndex = selector.ItemsSource.IndexOf(selectorEntry);
													selector.Selector.SelectedIndex = selectorIndex;
												}
											}));

		public static readonly DependencyProperty ShowNoPermissionRequiredProperty = DependencyProperty.Register(nameof(ShowNoPermissionRequired),
											typeof(bool),
											typeof(PermissionSelector),
											new PropertyMetadata(true));

		#endregion Public Fields

		#region Public Properties

		public bool IsBusy
		{
			get { return (bool)GetValue(IsBusyProperty); }
			set { SetValue(IsBusyProperty, value); }
		}

		public Guid? PermissionObjectId
		{
			get { return (Guid?)GetValue(PermissionObjectIdProperty); }
			set { SetValue(PermissionObjectIdProperty, value); }
		}

		public bool ShowNoPermissionRequired
		{
			get { return (bool)GetValue(ShowNoPermissionRequiredProperty); }
			set { SetValue(ShowNoPermissionRequiredProperty, value); }
		}

		#endregion Public Properties

		#region Private Methods

		/// <summary>
		/// Loads the list first and only then applies PermissionObjectId again, because a value set
		/// earlier found an empty list and selected index -1. The finally block clears IsBusy even
		/// when loading throws.
		/// </summary>
		private async void PermissionSelector_OnInitialized(object sender, EventArgs args)
		{
			try {
				Dispatcher.Invoke(() => SetCurrentValue(IsBusyProperty, true));
				await ReloadPermissionsAsync();
				if (PermissionObjectId == null) {
					Selector.SelectedIndex = 0;
				}
				else {
					var selectorEntry = ItemsSource.FirstOrDefault(p => p.ItemObjectId == PermissionObjectId);
					int selectorIndex = ItemsSource.IndexOf(selectorEntry);
					Selector.SelectedIndex = selectorIndex;
				}
			}
			finally {
				Dispatcher.Invoke(() => SetCurrentValue(IsBusyProperty, false));
			}
		}

		private async Task ReloadPermissionsAsync()
		{
			// With no facade registered the list stays as it is, which is empty on the first load.
			if (SecurityFacade == null) return;
			// The fetch is awaited before anything is cleared, so the old entries remain until new
			// data has arrived.
			var permissions = (await SecurityFacade.GetPermissionsAsync(false, false)).OrderBy(o => o.DisplayName);
			ItemsSource.Clear();
			// The optional entry carries a null id, which matches the null branch of
			// PermissionObjectId.
			if (ShowNoPermissionRequired) {
				ItemsSource.Add(new PermissionSelectorItem { DisplayName = "- " + Properties.Resources.Text_NoPermissionRequired + " -", ItemObjectId = null });
			}
			foreach (var p in permissions) {
				ItemsSource.Add(new PermissionSelectorItem { DisplayName = p.DisplayName, ItemObjectId = p.ObjectId });
			}
		}

		#endregion Private Methods

		#region Public Properties

		/// <summary>
		/// A plain List with no change notification, cleared and refilled in place rather than
		/// replaced.
		/// </summary>
		public IList<PermissionSelectorItem> ItemsSource { get; } = new List<PermissionSelectorItem>();

		/// <summary>
		/// Resolved on first use and then cached. A null result is not cached, so while no service
		/// is registered every access asks ComponentFactory again.
		/// </summary>
		private ISecurityDataFacade SecurityFacade => _securityFacade ?? (_securityFacade = ComponentFactory.HasService<ISecurityDataFacade>() ? ComponentFactory.GetService<ISecurityDataFacade>() : null);

		#endregion Public Properties

		#region Constructors

		public PermissionSelector()
		{
			DataContext = this;
			InitializeComponent();
		}

		#endregion Constructors
	}

	/// <summary>
	/// An entry in the selector; a null ItemObjectId marks the no-permission entry.
	/// </summary>
	public class PermissionSelectorItem
	{
		#region Public Properties

		public string DisplayName { get; set; }

		public Guid? ItemObjectId { get; set; }

		#endregion Public Properties
	}
}
