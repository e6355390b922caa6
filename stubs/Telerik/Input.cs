// Stand-in for Telerik RadControls' input controls (Telerik.Web.UI RadTextBox, RadMaskedTextBox,
// RadDoubleBox, RadDatePicker, RadTimePicker, RadDateTimePicker, RadCalendar): plain WebControls.
// The text boxes are ASP.NET text boxes; a picker renders one text input with its date in the
// display format and reads a posted date back (empty text: no date); the calendar keeps the
// selected date and posts a picked date back.
using System;
using System.Collections.Specialized;
using System.Globalization;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    public class RadTextBox : TextBox
    {
        public string EmptyMessage { get; set; }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            if (!string.IsNullOrEmpty(EmptyMessage)) writer.AddAttribute("placeholder", EmptyMessage);
            base.AddAttributesToRender(writer);
        }
    }

    public class RadMaskedTextBox : RadTextBox
    {
        /// <summary>
        /// Neither the mask nor the prompt character is applied in this stub, so the box takes any
        /// text, while RadMaskedTextBox restricts input to the mask.
        /// </summary>
        public string Mask { get; set; }

        public string PromptChar { get; set; }

        public bool RoundNumericRanges { get; set; }

        public Style InvalidStyle { get; } = new Style();
    }

    public class RadDoubleBox : RadTextBox
    {
    }

    public class DateInput
    {
        public string DisplayDateFormat { get; set; }
    }

    public class TimeView
    {
        public TimeSpan Interval { get; set; } = new TimeSpan(1, 0, 0);

        public string TimeFormat { get; set; }
    }

    public class PopupButton
    {
        public string ToolTip { get; set; }
    }

    public class FastNavigationSettings
    {
        public string TodayButtonCaption { get; set; }

        public string CancelButtonCaption { get; set; }

        public string DateIsOutOfRangeMessage { get; set; }
    }

    public class RadDatePicker : WebControl, IPostBackDataHandler
    {
        public RadDatePicker() : base(HtmlTextWriterTag.Input) { }

        public DateTime? SelectedDate
        {
            get => (DateTime?)ViewState["SelectedDate"];
            set => ViewState["SelectedDate"] = value;
        }

        public bool EnableTyping { get; set; } = true;

        public bool ShowPopupOnFocus { get; set; }

        public DateInput DateInput { get; } = new DateInput();

        public RadCalendar Calendar { get; } = new RadCalendar();

        public PopupButton DatePopupButton { get; } = new PopupButton();

        public PopupButton TimePopupButton { get; } = new PopupButton();

        public TimeView TimeView { get; } = new TimeView();

        /// <summary>
        /// Posted dates are not checked against MinDate and MaxDate here; RadDatePicker rejects a
        /// date outside that range.
        /// </summary>
        public DateTime MinDate { get; set; }

        public DateTime MaxDate { get; set; }

        public string Skin { get; set; }

        public bool EnableEmbeddedSkins { get; set; }

        /// <summary>
        /// This is a fixed format, written and read with the invariant culture, where RadDatePicker
        /// follows the current culture's date pattern by default.
        /// </summary>
        protected virtual string DefaultFormat => "dd.MM.yyyy";

        private string Format => string.IsNullOrEmpty(DateInput.DisplayDateFormat) ? DefaultFormat : DateInput.DisplayDateFormat;

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "text");
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            writer.AddAttribute(HtmlTextWriterAttribute.Value, SelectedDate?.ToString(Format, CultureInfo.InvariantCulture) ?? string.Empty);
            base.AddAttributesToRender(writer);
        }

        public bool LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            var posted = postCollection[postDataKey];
            if (posted == null) return false;
            var before = SelectedDate;
            SelectedDate = string.IsNullOrWhiteSpace(posted)
                ? (DateTime?)null
                : DateTime.TryParseExact(posted.Trim(), Format, CultureInfo.InvariantCulture, DateTimeStyles.None, out var exact) ? exact : DateTime.Parse(posted, CultureInfo.InvariantCulture);
            return before != SelectedDate;
        }

        /// <summary>
        /// This method raises nothing, since this stub has no SelectedDateChanged event, which
        /// RadDatePicker raises when the posted date changed.
        /// </summary>
        public void RaisePostDataChangedEvent() { }
    }

    public class RadTimePicker : RadDatePicker
    {
        protected override string DefaultFormat => "HH:mm";
    }

    public class RadDateTimePicker : RadDatePicker
    {
        protected override string DefaultFormat => "dd.MM.yyyy HH:mm";
    }

    public class RadCalendar : WebControl, IPostBackEventHandler
    {
        public RadCalendar() : base(HtmlTextWriterTag.Div) { }

        public DateTime SelectedDate
        {
            get => (DateTime?)ViewState["SelectedDate"] ?? DateTime.Today;
            set => ViewState["SelectedDate"] = value;
        }

        public FastNavigationSettings FastNavigationSettings { get; } = new FastNavigationSettings();

        public event EventHandler<Calendar.SelectedDatesEventArgs> SelectionChanged;

        /// <summary>Shows the month of the selected date; each day posts itself back.</summary>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            var first = new DateTime(SelectedDate.Year, SelectedDate.Month, 1);
            for (var day = first; day.Month == first.Month; day = day.AddDays(1))
            {
                writer.AddAttribute(HtmlTextWriterAttribute.Href, Page == null ? "#" : Page.ClientScript.GetPostBackClientHyperlink(this, day.ToString("yyyy-MM-dd")));
                if (day == SelectedDate.Date) writer.AddAttribute(HtmlTextWriterAttribute.Class, "selected");
                writer.RenderBeginTag(HtmlTextWriterTag.A);
                writer.Write(day.Day);
                writer.RenderEndTag();
                writer.Write(' ');
            }
        }

        public void RaisePostBackEvent(string eventArgument)
        {
            SelectedDate = DateTime.ParseExact(eventArgument, "yyyy-MM-dd", CultureInfo.InvariantCulture);
            SelectionChanged?.Invoke(this, new Calendar.SelectedDatesEventArgs(SelectedDate));
        }
    }
}

namespace Telerik.Web.UI.Calendar
{
    public class SelectedDatesEventArgs : EventArgs
    {
        public SelectedDatesEventArgs(DateTime selectedDate) { SelectedDate = selectedDate; }

        public DateTime SelectedDate { get; }
    }
}
