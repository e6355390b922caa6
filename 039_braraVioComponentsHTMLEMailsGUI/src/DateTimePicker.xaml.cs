/*
 * Provides a date-and-time picker whose text box holds the chosen value as text, written in the
 * "dd.MM.yyyy HH:mm" form. Picking a day in the calendar, or pressing the save button, combines
 * that day with the hour and minute combo boxes and writes the result to the text box. The current
 * time of day is used instead when either box has no selection, or when the chosen time on today's
 * date has already passed. SelectedDateTime reads its value back by parsing that text, and its
 * setter writes the text and both combo boxes. The control is its own data context, so bindings
 * resolve against its own properties.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;
using System.ComponentModel;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Media.Imaging;
using System.Windows.Interop;
using System.Windows.Media.Animation;

namespace braraVio.Components.HTMLEMails.GUI
{
    /// <summary>
    /// Interaction logic for DateTimePicker.xaml
    /// </summary>
    public partial class DateTimePicker : UserControl, INotifyPropertyChanged
    {
        /// <summary>
        /// Backing value for SelectedDateTime; every read overwrites it with what is parsed from
        /// the text box, so the text is the real source of the value.
        /// </summary>
        DateTime _selectedDateTime = DateTime.Now;
        public DateTimePicker()
        {
            InitializeComponent();
            DataContext = this;
            CalDisplay.SelectedDatesChanged += CalDisplay_SelectedDatesChanged;
            var calImaage = Properties.Resources.Cal24;
            // Black pixels of the resource icon become transparent before it is converted for WPF
            // display.
            calImaage.MakeTransparent(System.Drawing.Color.Black);
            CalIco.Source = ConvertGDI_To_WPF(calImaage);
            
            BitmapSource ConvertGDI_To_WPF(Bitmap bm)
            {
                // Wraps the GDI+ bitmap's HBITMAP in a WPF BitmapSource; freezing makes it
                // immutable, so it can be shared across threads.
                BitmapSource result = Imaging.CreateBitmapSourceFromHBitmap(
                bm.GetHbitmap(), IntPtr.Zero, Int32Rect.Empty,
                BitmapSizeOptions.FromEmptyOptions());
                result.Freeze();
                return result;
            }
        }


        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Returns the numbers from min to max inclusive as strings: max 23 gives "0" through "23",
        /// which is 24 entries, while a max below min gives an empty list.
        /// </summary>
        List<string> BuildNumericItems(int max, int min = 0)
        {
            var list = new List<string>();
            for (int i = min; i <= max; i++)
            {
                list.Add(i.ToString());
            }
            return list;
        }

        public void SetColor(string hexValue)
        {
            // The hex string, such as "#FF0000", is parsed by BrushConverter, and the cast expects
            // the result to be a SolidColorBrush.
            DateDisplay.Foreground = (SolidColorBrush)(new BrushConverter().ConvertFrom(hexValue));
        }

        private void OnPropertyChanged(string property)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(property));
        }

        /// <summary>
        /// A new list is built on every read: hours run 0 to 23 and minutes 0 to 59, without
        /// leading zeros.
        /// </summary>
        public List<string> HourItems
        {
            get
            {
                return this.BuildNumericItems(23);
            }
        }
        public List<string> MinuteItems
        {
            get
            {
                return this.BuildNumericItems(59);
            }
        }

        public DateTime SelectedDateTime
        {
            get
            {
                // The fixed invariant format is tried first; any other text, such as the culture's
                // "g" form written by the setter, falls back to Convert.ToDateTime, which parses
                // with the current culture and throws if that fails too.
                if (!DateTime.TryParseExact(this.DateDisplay.Text, "dd.MM.yyyy HH:mm", CultureInfo.InvariantCulture, DateTimeStyles.None, out _selectedDateTime))
                    _selectedDateTime = Convert.ToDateTime(this.DateDisplay.Text);
                return _selectedDateTime;
            }
            set
            {
                _selectedDateTime = value;
                // Uses the culture's general short date/time pattern, not the fixed format that
                // the calendar handler writes.
                this.DateDisplay.Text = _selectedDateTime.ToString("g");
                this.cboHours.Text = _selectedDateTime.Hour.ToString();
                this.cboMinutes.Text = _selectedDateTime.Minute.ToString();
            }
        }

        /// <summary>
        /// SelectedDate.Value is read without a check, so a date must be selected whenever this
        /// runs.
        /// </summary>
        void CalDisplay_SelectedDatesChanged(object sender, EventArgs e)
        {

            // Keeps the calendar toggle checked while the text is rebuilt; only SaveTime_Click
            // unchecks it.
            this.PopUpCalendarButton.IsChecked = true;
            // Without both an hour and a minute selected, the current time of day fills in the
            // time.
            if ((cboHours.SelectedIndex == -1) || (cboMinutes.SelectedIndex == -1))
            {
                var withoutTime = CalDisplay.SelectedDate.Value.Date + DateTime.Now.TimeOfDay;
                this.DateDisplay.Text = withoutTime.ToString("dd.MM.yyyy HH:mm");
                return;
            }
            // Hours "9" and minutes "5" give "9:5", which TimeSpan.Parse reads as 09:05.
            var selectedTime =  TimeSpan.Parse(this.cboHours.Text + ":" + this.cboMinutes.Text);
            // On today's date a time already past is replaced by the current time: at 14:30,
            // choosing 09:00 yields today at 14:30.
            if (CalDisplay.SelectedDate.Value.Date == DateTime.Today.Date)
            {
                var timeOfDay = DateTime.Now.TimeOfDay;
                if (selectedTime.CompareTo(timeOfDay) < 0)
                {
                    var withoutTime = CalDisplay.SelectedDate.Value.Date + DateTime.Now.TimeOfDay;
                    this.DateDisplay.Text = withoutTime.ToString("dd.MM.yyyy HH:mm");
                    return;
                }

            }

            var value = CalDisplay.SelectedDate.Value.Date + selectedTime;
            this.DateDisplay.Text = value.ToString("dd.MM.yyyy HH:mm");
        }

        private void SaveTime_Click(object sender, RoutedEventArgs e)
        {
            // Reruns the calendar handler only when a date, hour and minute are all chosen, so
            // that combo box changes reach the text; the toggle is unchecked either way.
            if (CalDisplay.SelectedDate.HasValue && cboHours.SelectedIndex != -1 && cboMinutes.SelectedIndex != -1)
            {
                CalDisplay_SelectedDatesChanged(SaveTime, EventArgs.Empty);
            }


            this.PopUpCalendarButton.IsChecked = false;
        }
    }
}
