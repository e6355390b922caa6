/*
 * A user control that edits a date as separate year, month and day parts, with a popup editor
 * toggled by ExpandEditorCommand. Changing MonthPart recomputes MaxDays from the current year and
 * month, and changing MaxDays rebuilds AvailableDays as the range 1 to MaxDays. YearPart and
 * DayPart changes trigger nothing, so changing the year alone leaves MaxDays as it was until the
 * month changes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using braraVio.Common.Windows.Input;

namespace braraVio.Shared.Windows.Controls.Input
{
	/// <summary>
	/// Interaction logic for DateEdit.xaml
	/// </summary>
	public partial class DateEdit : UserControl
	{
		#region Public Properties

		/// <summary>
		/// Defaults such as DateTime.Now.Day are evaluated once, when the type registers its
		/// properties, not once for each instance.
		/// </summary>
		public static readonly DependencyProperty DayPartProperty = DependencyProperty.Register("DayPart",
																					typeof(int),
																					typeof(DateEdit),
																					new PropertyMetadata(System.DateTime.Now.Day, (sender, args) =>
																					{
																					}));

		/// <summary>
		/// The default is the day count of the month that was current at registration, for example
		/// 29 for February in a leap year.
		/// </summary>
		public static readonly DependencyProperty MaxDaysProperty = DependencyProperty.Register("MaxDays",
																				typeof(int),
																				typeof(DateEdit),
																				new PropertyMetadata(System.DateTime.DaysInMonth(System.DateTime.Now.Year, System.DateTime.Now.Month), (sender, args) =>
																				{
																					if (sender is DateEdit dateEdit && args.NewValue is int maxDays)
																					{
																						// AvailableDays raises no change notification, so a
																						// binding reads the new range only when it is
																						// evaluated again.
																						dateEdit.AvailableDays = Enumerable.Range(1, maxDays);
																					}
																				}));

		public static readonly DependencyProperty MaxValueProperty = DependencyProperty.Register("MaxValue",
																				typeof(DateTime),
																				typeof(DateEdit),
																				new PropertyMetadata(DateTime.MaxValue));

		public static readonly DependencyProperty MinValueProperty = DependencyProperty.Register("MinValue",
																				typeof(DateTime),
																				typeof(DateEdit),
																				new PropertyMetadata(DateTime.MinValue));

		public static readonly DependencyProperty MonthPartProperty = DependencyProperty.Register("MonthPart",
																					typeof(int),
																					typeof(DateEdit),
																					new PropertyMetadata(System.DateTime.Now.Month, (sender, args) =>
																					{
																						if (sender is DateEdit dateEdit && args.NewValue is int month)
																						{
																							// Uses the new month together with the current
																							// YearPart. For example, month 2 gives 29 in a leap
																							// year and 28 otherwise, and month 4 gives 30. A
																							// month outside 1 to 12 makes DaysInMonth throw.
																							dateEdit.MaxDays = System.DateTime.DaysInMonth(dateEdit.YearPart, dateEdit.MonthPart);
																						}
																					}));

		public static readonly DependencyProperty YearPartProperty = DependencyProperty.Register("YearPart",
																					typeof(int),
																					typeof(DateEdit),
																					new PropertyMetadata(System.DateTime.Now.Year, (sender, args) =>
																					{
																					}));

		public static readonly DependencyProperty IsPopupVisibleProperty = DependencyProperty.Register("IsPopupVisible",
																					typeof(bool),
																					typeof(DateEdit),
																					new PropertyMetadata(true));

		public static readonly DependencyProperty ValueProperty = DependencyProperty.Register("Value",
																					typeof(DateTime),
																					typeof(DateEdit),
																					new PropertyMetadata(DateTime.Now));

		public IEnumerable<int> AvailableDays { get; set; }

		public IEnumerable<int> AvailableMonths { get; set; }

		public int DayPart
		{
			get { return (int)GetValue(DayPartProperty); }
			set { SetValue(DayPartProperty, value); }
		}

		public int MaxDays
		{
			get { return (int)GetValue(MaxDaysProperty); }
			set { SetValue(MaxDaysProperty, value); }
		}

		public DateTime MaxValue
		{
			get { return (DateTime)GetValue(MaxValueProperty); }
			set { SetValue(MaxValueProperty, value); }
		}

		public DateTime MinValue
		{
			get { return (DateTime)GetValue(MinValueProperty); }
			set { SetValue(MinValueProperty, value); }
		}

		public int MonthPart
		{
			get { return (int)GetValue(MonthPartProperty); }
			set { SetValue(MonthPartProperty, value); }
		}

		public int YearPart
		{
			get { return (int)GetValue(YearPartProperty); }
			set { SetValue(YearPartProperty, value); }
		}

		public bool IsPopupVisible
		{
			get { return (bool)GetValue(IsPopupVisibleProperty); }
			set { SetValue(IsPopupVisibleProperty, value); }
		}

		public DateTime Value
		{
			get { return (DateTime)GetValue(ValueProperty); }
			set { SetValue(ValueProperty, value); }
		}

		public ICommand ExpandEditorCommand { get; }

		#endregion Public Properties

		#region Constructors

		public DateEdit()
		{
			InitializeComponent();
			// The command and the day range are created before DataContext is set last, so
			// bindings that resolve against this control find both already in place.
			ExpandEditorCommand = new RelayCommand(Execute_ExpandEditorCommand);
			// Built here from the default MaxDays, because a change callback does not run for a
			// default value.
			AvailableDays = Enumerable.Range(1, MaxDays);
			DataContext = this;
		}

		#endregion Constructors

		#region Private Methods

		private void Execute_ExpandEditorCommand(object obj)
		{
			// Toggles the popup and copies its new open state into IsPopupVisible.
			EditorPopup.IsOpen = !EditorPopup.IsOpen;
			IsPopupVisible = EditorPopup.IsOpen;
		}

		#endregion Private Methods
	}
}
