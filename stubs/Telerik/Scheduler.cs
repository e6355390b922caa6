// Stand-in for Telerik RadScheduler (Telerik.Web.UI RadScheduler, Appointment and the scheduler's
// event arguments): a plain WebControl that renders the appointments of its visible range as a list.
// It binds its data source (a list of objects) to appointments through the Data...Field names,
// raising AppointmentDataBound for each. The appointments and the selected date are kept in the
// view state; the previous and next links move the selected date by one view and raise
// NavigationCommand and NavigationComplete. A click on an appointment calls the client handler that
// OnClientAppointmentClick names with the appointment's id. Its edit link opens the AdvancedEditTemplate
// for it in place of the list: a SchedulerAppointmentContainer in AdvancedEdit mode, bound to the
// appointment, FormCreated raised; the form is created again on each postback while it is open (a
// change of the week leaves it open). A command of the form raises AppointmentCommand with the
// container; its Update then raises AppointmentUpdate and closes the form. A posted move (event
// argument "Move;id;start;end", the dates in ISO form, as a drag in the browser posts it) raises
// AppointmentUpdate with the moved appointment.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    public enum SchedulerViewType
    {
        DayView,
        WeekView,
        MonthView
    }

    public enum SchedulerFormMode
    {
        Hidden,
        Insert,
        Edit,
        AdvancedInsert,
        AdvancedEdit
    }

    public enum SchedulerNavigationCommand
    {
        NavigateToPreviousPeriod,
        NavigateToNextPeriod
    }

    public class Appointment
    {
        public Appointment() { }

        public Appointment(object id, DateTime start, DateTime end, string subject)
        {
            ID = id;
            Start = start;
            End = end;
            Subject = subject;
        }

        public object ID { get; set; }

        public string Subject { get; set; }

        public DateTime Start { get; set; }

        public DateTime End { get; set; }

        public Color ForeColor { get; set; }

        /// <summary>
        /// This stub neither renders BackColor nor keeps it in view state, unlike RadScheduler,
        /// which paints the appointment's background with it.
        /// </summary>
        public Color BackColor { get; set; }

        public object DataItem { get; internal set; }

        public AttributeCollection Attributes { get; } = new AttributeCollection(new StateBag(true));
    }

    public class AppointmentCollection : IEnumerable<Appointment>
    {
        private readonly List<Appointment> _appointments = new List<Appointment>();

        public int Count => _appointments.Count;

        public Appointment this[int index] => _appointments[index];

        public Appointment FindByID(object id) => _appointments.FirstOrDefault(a => Equals(Convert.ToString(a.ID), Convert.ToString(id)));

        internal void Add(Appointment appointment) => _appointments.Add(appointment);

        internal void Clear() => _appointments.Clear();

        public IEnumerator<Appointment> GetEnumerator() => _appointments.GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class SchedulerAppointmentContainer : Control, INamingContainer, IDataItemContainer
    {
        public SchedulerAppointmentContainer(Appointment appointment, SchedulerFormMode mode)
        {
            Appointment = appointment;
            Mode = mode;
        }

        public Appointment Appointment { get; }

        public SchedulerFormMode Mode { get; }

        object IDataItemContainer.DataItem => Appointment;

        int IDataItemContainer.DataItemIndex => 0;

        int IDataItemContainer.DisplayIndex => 0;
    }

    public class SchedulerEventArgs : EventArgs
    {
        public SchedulerEventArgs(Appointment appointment) { Appointment = appointment; }

        public Appointment Appointment { get; }
    }

    public class SchedulerCancelEventArgs : SchedulerEventArgs
    {
        public SchedulerCancelEventArgs(Appointment appointment) : base(appointment) { }

        public bool Cancel { get; set; }
    }

    public class AppointmentUpdateEventArgs : SchedulerCancelEventArgs
    {
        public AppointmentUpdateEventArgs(Appointment appointment, Appointment modifiedAppointment) : base(appointment) { ModifiedAppointment = modifiedAppointment; }

        public Appointment ModifiedAppointment { get; }
    }

    public class AppointmentCommandEventArgs : EventArgs
    {
        public AppointmentCommandEventArgs(SchedulerAppointmentContainer container, string commandName)
        {
            Container = container;
            CommandName = commandName;
        }

        public SchedulerAppointmentContainer Container { get; }

        public string CommandName { get; }
    }

    public class SchedulerFormCreatedEventArgs : EventArgs
    {
        public SchedulerFormCreatedEventArgs(SchedulerAppointmentContainer container) { Container = container; }

        public SchedulerAppointmentContainer Container { get; }

        public Appointment Appointment => Container.Appointment;
    }

    public class SchedulerNavigationCommandEventArgs : EventArgs
    {
        public SchedulerNavigationCommandEventArgs(SchedulerNavigationCommand command, DateTime selectedDate)
        {
            Command = command;
            SelectedDate = selectedDate;
        }

        public SchedulerNavigationCommand Command { get; }

        public DateTime SelectedDate { get; set; }

        public bool Cancel { get; set; }
    }

    public class SchedulerNavigationCompleteEventArgs : EventArgs
    {
        public SchedulerNavigationCompleteEventArgs(SchedulerNavigationCommand command) { Command = command; }

        public SchedulerNavigationCommand Command { get; }
    }

    public class RadScheduler : WebControl, IPostBackEventHandler
    {
        private SchedulerAppointmentContainer _form;

        public RadScheduler() : base(HtmlTextWriterTag.Div) { }

        /// <summary>The client function that a click on an appointment calls with the appointment's id.</summary>
        public string OnClientAppointmentClick { get; set; }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        [TemplateContainer(typeof(SchedulerAppointmentContainer))]
        public ITemplate AdvancedEditTemplate { get; set; }

        public object DataSource { get; set; }

        public string DataKeyField { get; set; }

        public string DataSubjectField { get; set; }

        public string DataStartField { get; set; }

        public string DataEndField { get; set; }

        public SchedulerViewType SelectedView { get; set; }

        /// <summary>
        /// Nothing in this stub reads MinutesPerRow, unlike RadScheduler, where it sets how many
        /// minutes each row of the day and week views spans.
        /// </summary>
        public int MinutesPerRow { get; set; } = 30;

        public CultureInfo Culture { get; set; } = CultureInfo.CurrentCulture;

        public DateTime SelectedDate
        {
            get => (DateTime?)ViewState["SelectedDate"] ?? DateTime.Today;
            set => ViewState["SelectedDate"] = value.Date;
        }

        public DateTime VisibleRangeStart
        {
            get
            {
                switch (SelectedView)
                {
                    case SchedulerViewType.WeekView:
                        var offset = ((int)SelectedDate.DayOfWeek - (int)Culture.DateTimeFormat.FirstDayOfWeek + 7) % 7;
                        return SelectedDate.AddDays(-offset);
                    case SchedulerViewType.MonthView:
                        return new DateTime(SelectedDate.Year, SelectedDate.Month, 1);
                    default:
                        return SelectedDate;
                }
            }
        }

        /// <summary>The end of the visible range (exclusive).</summary>
        public DateTime VisibleRangeEnd => SelectedView == SchedulerViewType.MonthView ? VisibleRangeStart.AddMonths(1) : VisibleRangeStart.AddDays(SelectedView == SchedulerViewType.WeekView ? 7 : 1);

        public AppointmentCollection Appointments { get; } = new AppointmentCollection();

        public event EventHandler<SchedulerEventArgs> AppointmentDataBound;
        public event EventHandler<AppointmentCommandEventArgs> AppointmentCommand;
        /// <summary>
        /// This stub never raises AppointmentDelete, because its list has no delete link;
        /// RadScheduler raises it when the user deletes an appointment.
        /// </summary>
        public event EventHandler<SchedulerCancelEventArgs> AppointmentDelete;
        public event EventHandler<AppointmentUpdateEventArgs> AppointmentUpdate;
        public event EventHandler<SchedulerFormCreatedEventArgs> FormCreated;
        public event EventHandler<SchedulerNavigationCommandEventArgs> NavigationCommand;
        public event EventHandler<SchedulerNavigationCompleteEventArgs> NavigationComplete;

        protected override void OnDataBinding(EventArgs e)
        {
            base.OnDataBinding(e);
            if (DataSource == null) return;
            Appointments.Clear();
            foreach (var item in (IEnumerable)DataSource)
            {
                var appointment = new Appointment(
                    DataBinder.GetPropertyValue(item, DataKeyField),
                    Convert.ToDateTime(DataBinder.GetPropertyValue(item, DataStartField)),
                    Convert.ToDateTime(DataBinder.GetPropertyValue(item, DataEndField)),
                    Convert.ToString(DataBinder.GetPropertyValue(item, DataSubjectField))) { DataItem = item };
                Appointments.Add(appointment);
                AppointmentDataBound?.Invoke(this, new SchedulerEventArgs(appointment));
            }
        }

        protected override object SaveViewState()
        {
            return new object[] { base.SaveViewState(), Appointments.Select(Save).ToArray(), _form == null ? null : Save(_form.Appointment) };
        }

        protected override void LoadViewState(object savedState)
        {
            var state = (object[])savedState;
            base.LoadViewState(state[0]);
            Appointments.Clear();
            foreach (object[] saved in (object[])state[1]) Appointments.Add(Load(saved));
            ShowForm(state[2] == null ? null : Load((object[])state[2]));
        }

        private static object[] Save(Appointment a) => new object[]
        {
            Convert.ToString(a.ID), a.Subject, a.Start, a.End, a.ForeColor.ToArgb(),
            a.Attributes.Keys.Cast<string>().Select(k => new Pair(k, a.Attributes[k])).ToArray()
        };

        private static Appointment Load(object[] saved)
        {
            var appointment = new Appointment(saved[0], (DateTime)saved[2], (DateTime)saved[3], (string)saved[1]) { ForeColor = Color.FromArgb((int)saved[4]) };
            foreach (Pair attribute in (Pair[])saved[5]) appointment.Attributes[(string)attribute.First] = (string)attribute.Second;
            return appointment;
        }

        /// <summary>Shows the advanced edit form of an appointment in place of the list (none: the list).</summary>
        private void ShowForm(Appointment appointment)
        {
            Controls.Clear();
            _form = null;
            if (appointment == null) return;
            _form = new SchedulerAppointmentContainer(appointment, SchedulerFormMode.AdvancedEdit) { ID = "Form" };
            AdvancedEditTemplate?.InstantiateIn(_form);
            Controls.Add(_form);
        }

        protected override bool OnBubbleEvent(object source, EventArgs args)
        {
            if (_form == null || !(args is CommandEventArgs command)) return false;
            AppointmentCommand?.Invoke(this, new AppointmentCommandEventArgs(_form, command.CommandName));
            // Only Update closes the form here, so a Cancel command leaves it open, whereas
            // RadScheduler closes its form on Cancel.
            if (command.CommandName == "Update")
            {
                // ModifiedAppointment is a plain copy of the appointment, with nothing from the
                // form's controls read into it, unlike RadScheduler, which fills it from the
                // values bound in the template. A Cancel set by a handler is ignored and the form
                // closes anyway, whereas in RadScheduler it stops the update.
                AppointmentUpdate?.Invoke(this, new AppointmentUpdateEventArgs(_form.Appointment, Load(Save(_form.Appointment))));
                ShowForm(null);
            }
            return true;
        }

        public void RaisePostBackEvent(string eventArgument)
        {
            var parts = eventArgument.Split(';');
            if (parts[0] == "Edit")
            {
                ShowForm(Appointments.FindByID(parts[1]));
                if (_form == null) return;
                _form.DataBind();
                FormCreated?.Invoke(this, new SchedulerFormCreatedEventArgs(_form));
                return;
            }
            if (parts[0] == "Move")
            {
                var appointment = Appointments.FindByID(parts[1]);
                if (appointment == null) return;
                var moved = Load(Save(appointment));
                moved.Start = DateTime.Parse(parts[2], CultureInfo.InvariantCulture);
                moved.End = DateTime.Parse(parts[3], CultureInfo.InvariantCulture);
                // A Cancel set by a handler is ignored here and the appointment takes the new
                // times anyway, whereas RadScheduler leaves a cancelled move where it was.
                AppointmentUpdate?.Invoke(this, new AppointmentUpdateEventArgs(appointment, moved));
                appointment.Start = moved.Start;
                appointment.End = moved.End;
                return;
            }
            var command = eventArgument == "next" ? SchedulerNavigationCommand.NavigateToNextPeriod : SchedulerNavigationCommand.NavigateToPreviousPeriod;
            var sign = command == SchedulerNavigationCommand.NavigateToNextPeriod ? 1 : -1;
            var target = SelectedView == SchedulerViewType.MonthView ? SelectedDate.AddMonths(sign) : SelectedDate.AddDays(sign * (SelectedView == SchedulerViewType.WeekView ? 7 : 1));
            var args = new SchedulerNavigationCommandEventArgs(command, target);
            NavigationCommand?.Invoke(this, args);
            if (args.Cancel) return;
            SelectedDate = args.SelectedDate;
            NavigationComplete?.Invoke(this, new SchedulerNavigationCompleteEventArgs(command));
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Href, Page.ClientScript.GetPostBackClientHyperlink(this, "prev"));
            writer.RenderBeginTag(HtmlTextWriterTag.A);
            writer.Write("&lt;");
            writer.RenderEndTag();
            writer.Write(" {0:d} - {1:d} ", VisibleRangeStart, VisibleRangeEnd.AddDays(-1));
            writer.AddAttribute(HtmlTextWriterAttribute.Href, Page.ClientScript.GetPostBackClientHyperlink(this, "next"));
            writer.RenderBeginTag(HtmlTextWriterTag.A);
            writer.Write("&gt;");
            writer.RenderEndTag();
            if (_form != null)
            {
                _form.RenderControl(writer);
                return;
            }
            writer.RenderBeginTag(HtmlTextWriterTag.Ul);
            foreach (var appointment in Appointments.OrderBy(a => a.Start))
            {
                writer.AddAttribute("data-id", Convert.ToString(appointment.ID));
                if (!appointment.ForeColor.IsEmpty && appointment.ForeColor.ToArgb() != 0) writer.AddStyleAttribute(HtmlTextWriterStyle.Color, ColorTranslator.ToHtml(appointment.ForeColor));
                writer.RenderBeginTag(HtmlTextWriterTag.Li);
                // The handler gets the appointment's id as its only argument, unlike RadScheduler,
                // which calls it with the client-side scheduler object and an event arguments
                // object.
                if (!string.IsNullOrEmpty(OnClientAppointmentClick)) writer.AddAttribute(HtmlTextWriterAttribute.Onclick, OnClientAppointmentClick + "('" + HttpUtility.JavaScriptStringEncode(Convert.ToString(appointment.ID)) + "')");
                writer.RenderBeginTag(HtmlTextWriterTag.Span);
                writer.WriteEncodedText(string.Format(Culture, "{0:g} - {1:g} {2}", appointment.Start, appointment.End, appointment.Subject));
                writer.RenderEndTag();
                writer.AddAttribute(HtmlTextWriterAttribute.Href, Page.ClientScript.GetPostBackClientHyperlink(this, "Edit;" + appointment.ID));
                writer.RenderBeginTag(HtmlTextWriterTag.A);
                writer.Write("Bearbeiten");
                writer.RenderEndTag();
                writer.RenderEndTag();
            }
            writer.RenderEndTag();
        }
    }
}
