/*
 * A user control that exposes Header, IsBusy and ItemsSource as dependency properties and uses
 * itself as DataContext, so its XAML binds directly to them.
 */
using System.Windows;
using System.Windows.Controls;
using braraVio.Shared.Windows.Properties;

namespace braraVio.Shared.Windows.Components
{
	/// <summary>
	/// Interaction logic for ErrorListDisplay.xaml
	/// </summary>
	public partial class ErrorListDisplay : UserControl
	{
		#region Public Fields

		/// <summary>
		/// The default is a localized resource string, read once when the type registers the
		/// property.
		/// </summary>
		public static readonly DependencyProperty HeaderProperty = DependencyProperty.Register(nameof(Header),
																			typeof(string),
																			typeof(ErrorListDisplay),
																			new PropertyMetadata(Properties.Resources.Header_ErrorListDefault));

		public static readonly DependencyProperty IsBusyProperty = DependencyProperty.Register(nameof(IsBusy),
																			typeof(bool),
																			typeof(ErrorListDisplay),
																			new PropertyMetadata(false));

		/// <summary>
		/// The change callback is empty, so a new ItemsSource reaches the XAML only through
		/// bindings.
		/// </summary>
		public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register(nameof(ItemsSource),
																			typeof(object),
																			typeof(ErrorListDisplay),
																			new PropertyMetadata(default(object), (sender, args) =>
																			{
																			}));

		#endregion Public Fields

		#region Public Properties

		public string Header
		{
			get { return (string)GetValue(HeaderProperty); }
			set { SetValue(HeaderProperty, value); }
		}

		public bool IsBusy
		{
			get { return (bool)GetValue(IsBusyProperty); }
			set { SetValue(IsBusyProperty, value); }
		}

		public object ItemsSource
		{
			get { return GetValue(ItemsSourceProperty); }
			set { SetValue(ItemsSourceProperty, value); }
		}

		#endregion Public Properties

		#region Constructors

		public ErrorListDisplay()
		{
			// Replaces any inherited DataContext with the control itself, so bindings declared on
			// this element resolve against the control and not against the parent's data.
			DataContext = this;
			InitializeComponent();
		}

		#endregion Constructors
	}
}
