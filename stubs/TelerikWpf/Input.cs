// Stand-in for Telerik's input controls (Telerik.Windows.Controls.Input): the date-time picker as a
// plain WPF date picker whose value is a nullable date and time, and the masked text box as a
// plain text box.
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")]
[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls.GridView")]
[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Data")]

namespace Telerik.Windows.Controls
{
    public enum InputMode { DatePicker, TimePicker, DateTimePicker }

    public class RadDateTimePicker : DatePicker
    {
        public static readonly DependencyProperty SelectedValueProperty = DependencyProperty.Register("SelectedValue", typeof(DateTime?), typeof(RadDateTimePicker),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((RadDateTimePicker)d).SelectedDate = (DateTime?)e.NewValue));
        public static readonly DependencyProperty InputModeProperty = DependencyProperty.Register("InputMode", typeof(InputMode), typeof(RadDateTimePicker), new PropertyMetadata(InputMode.DateTimePicker));

        public RadDateTimePicker()
        {
            SelectedDateChanged += (sender, e) => { if (SelectedValue != SelectedDate) SelectedValue = SelectedDate; };
        }

        public DateTime? SelectedValue
        {
            get => (DateTime?)GetValue(SelectedValueProperty);
            set => SetValue(SelectedValueProperty, value);
        }

        public InputMode InputMode
        {
            get => (InputMode)GetValue(InputModeProperty);
            set => SetValue(InputModeProperty, value);
        }

        /// <summary>Raised when the picked value changes (the date picker's own change event).</summary>
        public event SelectionChangedEventHandler SelectionChanged
        {
            add => AddHandler(SelectedDateChangedEvent, value);
            remove => RemoveHandler(SelectedDateChangedEvent, value);
        }
    }

    /// <summary>A text box whose value is its text (no mask is applied).</summary>
    public class RadMaskedTextBox : TextBox
    {
        public object Value
        {
            get => string.IsNullOrEmpty(Text) ? null : Text;
            set => Text = value?.ToString() ?? "";
        }
    }
}
