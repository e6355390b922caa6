using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace braraVio.AddOns.TaskManager.Model
{
    /// <summary>
    /// Task record whose setters keep related fields in step: status with percent done, start and
    /// end dates, hours and minutes with duration, responsible user with responsible group. Every
    /// change through a setter raises PropertyChanged and marks the task dirty.
    /// </summary>
    [Serializable()]
    public class Task : ITask, IAbstractTask, INotifyPropertyChanged
    {
        private string _subject;
        private User _responsible;
        private Group _responsibleGroup;
        private string _responsibleMemberName;
        private string _responsibleMemberFullName;
        private User _createdBy;
        private User _doneBy;
        private string _taskType;
        private string _category;
        private DateTime? _startDate;
        private DateTime? _endDate;
        private double _duration;
        private int _durationHours;
        private int _durationMinutes;
        private string _description;
        private string _status;
        private string _importance;
        private int _doneInPercent;
        private RecordLink _linkedRecord;
        private bool _notNotifyTaskCompletion;
        private bool _remind;
        private DateTime? _remindTime;
        private bool _isOverdue;
        private bool _unRead;

        /// <summary>
        /// Not serialized, so a deserialized task always starts with IsDirty false whatever its
        /// state was when it was written.
        /// </summary>
        [NonSerialized]
        private bool _isDirty;



        /// <summary>
        /// Initializes a new instance of the <see cref="Task"/> class by using a specific <see cref="TaskTemplate"/> object.
        /// </summary>
        /// <param name="template">A <see cref="TaskTemplate"/> object that is used to initialize the task.</param>
        /// <param name="link">A <see cref="RecordLink"/> object that is linked with the constructed <see cref="Task"/>.</param>
        public Task(TaskTemplate template, RecordLink link) : this()
        {
            // Each setter here raises PropertyChanged and sets IsDirty; the flag is cleared at the
            // end so a task made from a template starts clean.
            Subject = template.Subject;
            // StartFromToday and Duration are counted in days from now and keep the current time
            // of day; for example, 2 and 3 give a start two days ahead and an end five days ahead.
            StartDate = DateTime.Now.AddDays(template.StartFromToday);
            EndDate = DateTime.Now.AddDays(template.StartFromToday + template.Duration);
            // Responsible is set before ResponsibleGroup, so a named template group replaces the
            // responsible user with an empty user.
            Responsible = template.Responsible;
            ResponsibleGroup = template.ResponsibleGroup;
            Importance = template.Importance.ToString();
            Category = template.Category;
            Description = template.Description;
            TaskType = template.Name;
            // Setting Remind to true already fills RemindTime with now plus one day when none is
            // set; the block below then replaces it with the template's time.
            Remind = template.Remind;
            if (Remind)
            {
                // The reminder falls at midnight of the end day, minus RemindBeforeEnd days, plus
                // the template's clock time; for example, an end on the 10th, 2 days before and
                // 09:30:00 gives the 8th at 09:30.
                RemindTime = EndDate.Value.Date.AddDays(-template.RemindBeforeEnd).AddHours(template.RemindTime.Hour).AddMinutes(template.RemindTime.Minute).AddSeconds(template.RemindTime.Second);
            }
            // Without a link the task keeps RecordLink.EmptyRecordLink from the base constructor,
            // because LinkedRecord rejects null.
            if (link != null)
            {
                LinkedRecord = link;
            }
            // Clears the dirty flag raised by the setters above, so a new task does not count as
            // changed.
            _isDirty = false;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Task"/> class using a specified responsible user and
        /// creator user among other properties initialized to their defaut values.
        /// </summary>
        /// <param name="responsible">The responsible user of the new task.</param>
        /// <param name="createdBy">The creator of the new task.</param>
        public Task(User responsible, User createdBy) : this()
        {
            // Both setters throw ArgumentNullException on null. A user with a non-empty name also
            // replaces the responsible group set by the base constructor with an empty group.
            Responsible = responsible;
            CreatedBy = createdBy;
            _isDirty = false;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Task"/> class.
        /// Note: use this constructor to ensure that all properties are initialized with valid values.
        /// </summary>
        /// <param name="modifiedOn">The date and time on which the new task was modified.</param>
        public Task(DateTime? modifiedOn)
        {
            // Importance and Status are set before DoneInPercent, so the status rules in
            // DoneInPercent see NotStarted. Because 0 equals the field's default, the
            // DoneInPercent assignment raises no change.
            Importance = Model.Importance.Normal.ToString();
            Status = Model.Status.NotStarted.ToString();
            // Responsible, ResponsibleGroup, CreatedBy, DoneBy and LinkedRecord reject null, so
            // they start as empty objects. The Equals checks and the comparisons against CreatedBy
            // rely on these never being null.
            Responsible = User.EmptyUser();
            ResponsibleGroup = Group.EmptyGroup();
            CreatedBy = User.EmptyUser();
            DoneBy = User.EmptyUser();
            LinkedRecord = RecordLink.EmptyRecordLink;
            DoneInPercent = 0;
            // StartDate is set before EndDate. At this point EndDate is still null, so the
            // StartDate setter also sets EndDate to the same day with a span of 0 days.
            StartDate = DateTime.Today;
            EndDate = DateTime.Today;
            // ModifiedOn comes only from this parameter; its setter is private.
            ModifiedOn = modifiedOn;
            NotNotifyTaskCompletion = false;
            CanUserDelete = true;
            CanUserDelegate = true;
            CanUserUpdate = true;
            CanUserDuplicate = true;
            CanUserTransferToOutlook = true;
            CanUserLinkToRecord = true;
            IsCategoryEnabled = true;
            IsDoneByEnabled = true;
            IsRemindEnabled = true;
            IsRemindDateEnabled = true;
            IsResponsibleUserEnabled = true;
            IsResponsibleGroupEnabled = true;
            IsStartDateEnabled = true;
            IsEndDateEnabled = true;
            IsDurationEnabled = true;
            IsTaskTypeEnabled = true;
            IsDescriptionEnabled = true;
            IsSubjectEnabled = true;
            IsStatusEnabled = true;
            IsCompleteEnabled = true;
            IsImportanceEnabled = true;
            IsRecordLinkEnabled = true;
            // Clears the dirty flag raised by the initial assignments.
            _isDirty = false;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Task"/> class.
        /// Note: use this constructor to ensure that all properties are initialized with valid values.
        /// </summary>
        public Task() : this(DateTime.Now) { }

        #region IAbstractTask Members

        /// <summary>
        /// Gets the Id of <see cref="Task"/>.
        /// </summary>
        /// <value>The Id of <see cref="Task"/>.</value>
        public Guid Id { get; private set; }

        /// <summary>
        /// Gets or sets the subject of <see cref="Task"/>.
        /// </summary>
        /// <value>The Subject of <see cref="Task"/>.</value>
        public string Subject
        {
            get
            {
                return _subject;
            }
            set
            {
                // Ordinal comparison: a change in case alone still counts as a change and marks
                // the task dirty.
                if (_subject != value)
                {
                    _subject = value;
                    OnPropertyChanged("Subject");
                }
            }
        }

        #endregion

        #region ITask Members

        /// <summary>
        /// Gets or sets the description of <see cref="Task"/>.
        /// </summary>
        /// <value>The Description of <see cref="Task"/>.</value>
        public string Description
        {
            get
            {
                return _description;
            }
            set
            {
                if (_description != value)
                {
                    _description = value;
                    OnPropertyChanged("Description");
                }
            }
        }

        /// <summary>
        /// Gets or sets the done percentage of <see cref="Task"/>.
        /// </summary>
        /// <value>The DoneInPercent of <see cref="Task"/>.</value>
        public int DoneInPercent
        {
            get
            {
                return _doneInPercent;
            }
            set
            {
                // Only 0 to 100 inclusive is accepted; anything else throws before the field or
                // Status is touched.
                if (value < 0 || value > 100) throw new ArgumentOutOfRangeException(nameof(value), value, "The value of DoneInPercent must be within 0 and 100.");
                if (_doneInPercent != value)
                {
                    _doneInPercent = value;
                    OnPropertyChanged("DoneInPercent");
                    // The rules below keep Status in step with the percentage. Acknowledged,
                    // Deferred and InWaiting are never changed by a percentage. The Status setter
                    // can set DoneInPercent again; each rule checks the current status first, so
                    // the two setters settle instead of looping.
                    if (value == 0 && Status != Model.Status.NotStarted.ToString() && Status != Model.Status.Acknowledged.ToString() && Status != Model.Status.Deferred.ToString() && Status != Model.Status.InWaiting.ToString())
                    {
                        Status = Model.Status.NotStarted.ToString();
                    }
                    // Any value from 1 to 99 moves the task to InProgress.
                    if (value > 0 && value < 100 && Status != Model.Status.InProgress.ToString() && Status != Model.Status.Acknowledged.ToString() && Status != Model.Status.Deferred.ToString() && Status != Model.Status.InWaiting.ToString())
                    {
                        Status = Model.Status.InProgress.ToString();
                    }
                    // At 100 the task becomes Complete only when the creator is also the
                    // responsible user or the one who did it, or when completion is not notified.
                    // This rule runs first, so the ReadyMade rule below leaves a Complete task
                    // alone.
                    if (value == 100 && (CreatedBy.Equals(Responsible) || CreatedBy.Equals(DoneBy) || NotNotifyTaskCompletion) && Status != Model.Status.Complete.ToString() && Status != Model.Status.Acknowledged.ToString() && Status != Model.Status.Deferred.ToString() && Status != Model.Status.InWaiting.ToString())
                    {
                        Status = Model.Status.Complete.ToString();
                    }
                    // At 100 in all other cases the task becomes ReadyMade.
                    if (value == 100 && Status != Model.Status.ReadyMade.ToString() && Status != Model.Status.Complete.ToString() && Status != Model.Status.Acknowledged.ToString() && Status != Model.Status.Deferred.ToString() && Status != Model.Status.InWaiting.ToString())
                    {
                        Status = Model.Status.ReadyMade.ToString();
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the end date of <see cref="Task"/>.
        /// </summary>
        /// <value>The EndDate of <see cref="Task"/>.</value>
        public DateTime? EndDate
        {
            get { return _endDate; }
            set
            {
                if (_endDate != value)
                {
                    _endDate = value;

                    // Puts the new end date into a relative group. The branches are checked in
                    // this order, and the week ranges come before the month ranges, so a date in
                    // both counts as a week. A null end date matches no branch and keeps its
                    // previous group.
                    if (_endDate >= DateTimes.CurrentWeekStart && _endDate <= DateTimes.CurrentWeekEnd)
                        EndDateGrouping = DateGroup.CurrentWeek;
                    else if (_endDate >= DateTimes.LastWeekStart && _endDate < DateTimes.CurrentWeekStart)
                        EndDateGrouping = DateGroup.LastWeek;
                    else if (_endDate > DateTimes.CurrentWeekEnd && _endDate <= DateTimes.NextWeekEnd)
                        EndDateGrouping = DateGroup.NextWeek;
                    else if (_endDate >= DateTimes.CurrentMonthStart && _endDate < DateTimes.LastWeekStart)
                        EndDateGrouping = DateGroup.CurrentMonthStart;
                    else if (_endDate > DateTimes.NextWeekEnd && _endDate <= DateTimes.CurrentMonthEnd)
                        EndDateGrouping = DateGroup.CurrentMonthEnd;
                    else if (_endDate >= DateTimes.LastMonthStart && _endDate < DateTimes.CurrentMonthStart)
                        EndDateGrouping = DateGroup.LastMonth;
                    else if (_endDate > DateTimes.CurrentMonthEnd && _endDate <= DateTimes.NextMonthEnd)
                        EndDateGrouping = DateGroup.NextMonth;
                    else if (_endDate < DateTimes.LastMonthStart)
                        EndDateGrouping = DateGroup.Older;
                    else if (_endDate > DateTimes.NextMonthEnd)
                        EndDateGrouping = DateGroup.Later;

                    // The change is raised before IsOverdue is worked out, so listeners see the
                    // new date before the overdue flag changes.
                    OnPropertyChanged("EndDate");

                    // A null end date is never overdue, because a lifted comparison with null
                    // gives false. Only Complete stops a past date from counting as overdue;
                    // ReadyMade does not.
                    IsOverdue = _endDate < DateTime.Now && Status != Model.Status.Complete.ToString();
                }
            }
        }

        /// <summary>
        /// Gets or sets the importance of <see cref="Task"/>.
        /// </summary>
        /// <value>The Importance of <see cref="Task"/>.</value>
        public string Importance
        {
            get { return _importance; }
            set
            {
                if (_importance != value)
                {
                    _importance = value;
                    OnPropertyChanged("Importance");
                }
            }
        }

        /// <summary>
        /// Gets or sets the linked record of <see cref="Task"/>.
        /// </summary>
        /// <value>The LinkedRecord of <see cref="Task"/>.</value>
        public RecordLink LinkedRecord
        {
            get
            {
                return _linkedRecord;
            }
            set
            {
                // Throws on null; an empty link is RecordLink.EmptyRecordLink.
                if (value == null) throw new ArgumentNullException(nameof(value));
                if (_linkedRecord != value)
                {
                    _linkedRecord = value;
                    OnPropertyChanged("LinkedRecord");
                }
            }
        }

        /// <summary>
        /// Gets or sets the user who created the <see cref="Task"/>.
        /// </summary>
        /// <value>The creator of <see cref="Task"/>.</value>
        public User CreatedBy
        {
            get { return _createdBy; }
            set
            {
                if (value == null) throw new ArgumentNullException(nameof(value));
                // This is a reference comparison, because == is not overloaded for User in the
                // code shown. An equal but separate User object still counts as a change.
                if (_createdBy != value)
                {
                    _createdBy = value;
                    OnPropertyChanged("CreatedBy");
                }
            }
        }

        /// <summary>
        /// Gets or sets the user who did the task. It takes part in the DoneInPercent rule that
        /// decides between Complete and ReadyMade.
        /// </summary>
        public User DoneBy
        {
            get { return _doneBy; }
            set
            {
                if (value == null) throw new ArgumentNullException(nameof(value));
                if (_doneBy != value)
                {
                    _doneBy = value;
                    OnPropertyChanged("DoneBy");
                }
            }
        }

        /// <summary>
        /// Gets or sets the task type of <see cref="Task"/>.
        /// </summary>
        /// <value>The TaskType of <see cref="Task"/>.</value>
        public string TaskType
        {
            get
            {
                return _taskType;
            }
            set
            {
                if (_taskType != value)
                {
                    _taskType = value;
                    OnPropertyChanged("TaskType");
                }
            }
        }

        /// <summary>
        /// Gets or sets the Category of <see cref="Task"/>.
        /// </summary>
        /// <value>The Category of <see cref="Task"/>.</value>
        public string Category
        {
            get
            {
                return _category;
            }
            set
            {
                // Categories are compared as semicolon-separated sets, ignoring case and blank
                // items, so "a;B" and "b; a" are treated as equal and raise no change.
                if (!CategoriesEquals(_category, value))
                {
                    _category = value;
                    OnPropertyChanged("Category");
                }
            }
        }

        /// <summary>
        /// Gets the persist var name of the Category.
        /// </summary>
        /// <value>The PersistVarName of Category.</value>
        public string CategoryPersistVarName { get { return "OSTM_lt_Kategorien"; } }

        /// <summary>
        /// Gets or sets the name of the responsible user of <see cref="Task"/>.
        /// When the user is assigned to a task, automatically the
        /// task group assigned to the task will be nulled. Each task
        /// must be assigned by a responsible user.
        /// </summary>
        /// <value>The Responsible of <see cref="Task"/>.</value>
        public User Responsible
        {
            get
            {
                return _responsible;
            }
            set
            {
                // Throws on null; an empty user is User.EmptyUser().
                if (value == null) throw new ArgumentNullException(nameof(value));
                if (_responsible != value)
                {
                    // A user with a non-empty name clears the group and takes over the member
                    // names. An empty user leaves the group and the member names as they are,
                    // which is what lets the ResponsibleGroup setter blank this field without
                    // undoing itself.
                    if (ResponsibleGroup != null && !string.IsNullOrEmpty(value.Name))
                    {
                        // The empty group has no name, so the ResponsibleGroup setter does not
                        // call back into this setter.
                        ResponsibleGroup = Group.EmptyGroup();
                        ResponsibleMemberName = value.Name;
                        ResponsibleMemberFullName = value.FullName;
                    }
                    _responsible = value;
                    OnPropertyChanged("Responsible");
                }
            }
        }

        /// <summary>
        /// Gets or sets the group responsible for the <see cref="Task"/>.
        /// When the group is assigned to a task, automatically the
        /// task responsible user assigned to the task will be nulled. Each task
        /// must be assigned by a responsible group.
        /// </summary>
        /// <value>The ResponsibleGroup of <see cref="Task"/>.</value>
        public Group ResponsibleGroup
        {
            get
            {
                return _responsibleGroup;
            }
            set
            {
                // Throws on null; an empty group is Group.EmptyGroup().
                if (value == null) throw new ArgumentNullException(nameof(value));
                if (_responsibleGroup != value)
                {
                    // A group with a non-empty name replaces the user with an empty user. Both
                    // member names then hold the group name, because a group has no full name.
                    if (Responsible != null && !string.IsNullOrEmpty(value.Name))
                    {
                        Responsible = User.EmptyUser();
                        ResponsibleMemberName = value.Name;
                        ResponsibleMemberFullName = value.Name;
                    }
                    _responsibleGroup = value;
                    OnPropertyChanged("ResponsibleGroup");
                }
            }
        }

        /// <summary>
        /// Gets the name of responsible user or responsible group of <see cref="Task"/>.
        /// If the responsible group is not empty, the readonly property will be the name of group.
        /// Otherwise, will be the username of responsible user.
        /// </summary>
        /// <value>The ResponsibleName of <see cref="Task"/>.</value>
        public string ResponsibleMemberName
        {
            get
            {
                return _responsibleMemberName;
            }
            // Set only by the responsible setters. Null throws; the empty string is allowed.
            private set
            {
                if (value == null) throw new ArgumentNullException(nameof(value));
                if (_responsibleMemberName != value)
                {
                    _responsibleMemberName = value;
                    OnPropertyChanged("ResponsibleMemberName");
                }
            }
        }

        /// <summary>
        /// Gets the full name of responsible user or responsible group of <see cref="Task"/>.
        /// If the responsible group is not empty, the readonly property will be the name of group.
        /// Otherwise, will be the full name of responsible user.
        /// </summary>
        /// <value>The ResponsibleMemberFullName of <see cref="Task"/>.</value>
        public string ResponsibleMemberFullName
        {
            get
            {
                return _responsibleMemberFullName;
            }
            private set
            {
                if (value == null) throw new ArgumentNullException(nameof(value));
                if (_responsibleMemberFullName != value)
                {
                    _responsibleMemberFullName = value;
                    OnPropertyChanged("ResponsibleMemberFullName");
                }
            }
        }

        /// <summary>
        /// Gets or sets whether the task notifies the completion.
        /// </summary>
        /// <value>The NotifyTaskCompletion of <see cref="Task"/>.</value>
        public bool NotNotifyTaskCompletion
        {
            get
            {
                return _notNotifyTaskCompletion;
            }
            set
            {
                if (_notNotifyTaskCompletion != value)
                {
                    _notNotifyTaskCompletion = value;
                    OnPropertyChanged("NotNotifyTaskCompletion");
                }
            }
        }

        /// <summary>
        /// Gets or sets the duration of <see cref="Task"/>.
        /// Note: The fixed value of DurationHours property will be duration value.
        /// </summary>
        /// <value>The Duration of <see cref="Task"/>.</value>
        public double Duration
        {
            get
            {
                return _duration;
            }
            set
            {
                if (value != _duration)
                {
                    _duration = value;
                    OnPropertyChanged("Duration");
                    // Hours are the whole part, cut toward zero. Minutes are the rest, rounded to
                    // the nearest minute with Convert.ToInt32, which rounds halves to even. For
                    // example, 2.5 gives 2 hours and 30 minutes.
                    _durationHours = (int)Math.Truncate(value);
                    OnPropertyChanged("DurationHours");
                    // The fields are written directly so that the hours and minutes setters are
                    // not called from here and do not call back into Duration.
                    _durationMinutes = Convert.ToInt32((value * 60) - (DurationHours * 60));
                    OnPropertyChanged("DurationMinutes");
                }
            }
        }

        /// <summary>
        /// Gets or sets the duration of <see cref="Task"/> in hours.
        /// </summary>
        /// <value>The DurationHours of <see cref="Task"/>.</value>
        public int DurationHours
        {
            get
            {
                return _durationHours;
            }
            set
            {
                if (value != _durationHours)
                {
                    _durationHours = value;
                    OnPropertyChanged("DurationHours");
                    // Keeps the fraction of an hour and replaces the whole hours; for example,
                    // 1.25 with hours set to 3 gives 3.25. For a negative duration, % keeps the
                    // sign of the fraction.
                    Duration = value + Duration % 1;
                }
            }
        }

        /// <summary>
        /// Gets or sets the duration of <see cref="Task"/> in minutes.
        /// </summary>
        /// <value>The DurationMinutes of <see cref="Task"/>.</value>
        public int DurationMinutes
        {
            get
            {
                return _durationMinutes;
            }
            set
            {
                if (value != _durationMinutes)
                {
                    _durationMinutes = value;
                    OnPropertyChanged("DurationMinutes");
                    // Keeps the whole hours and replaces the fraction; for example, 3 hours with
                    // minutes set to 45 gives 3.75. Minutes of 60 or more are not limited and push
                    // the duration past the next hour.
                    Duration = DurationHours + ((double)value / 60);
                }
            }
        }

        /// <summary>
        /// Gets or sets the start date of <see cref="Task"/>.
        /// </summary>
        /// <value>The StartDate of <see cref="Task"/>.</value>
        public DateTime? StartDate
        {
            get { return _startDate; }
            set
            {
                if (_startDate != value)
                {
                    // Measures the current span in whole days before the start changes; a negative
                    // span counts as 0.
                    int durationInDays = 0;
                    if (EndDate != null && StartDate != null)
                        durationInDays = (EndDate - StartDate).Value.Days;
                    if (durationInDays < 0)
                        durationInDays = 0;

                    // The field is written before grouping. The old span is already measured and
                    // is applied after the change is raised.
                    _startDate = value;

                    // Uses the same grouping as EndDate and in the same order; a null start
                    // matches no branch and keeps its previous group.
                    if (_startDate >= DateTimes.CurrentWeekStart && _startDate <= DateTimes.CurrentWeekEnd)
                        StartDateGrouping = DateGroup.CurrentWeek;
                    else if (_startDate >= DateTimes.LastWeekStart && _startDate < DateTimes.CurrentWeekStart)
                        StartDateGrouping = DateGroup.LastWeek;
                    else if (_startDate > DateTimes.CurrentWeekEnd && _startDate <= DateTimes.NextWeekEnd)
                        StartDateGrouping = DateGroup.NextWeek;
                    else if (_startDate >= DateTimes.CurrentMonthStart && _startDate < DateTimes.LastWeekStart)
                        StartDateGrouping = DateGroup.CurrentMonthStart;
                    else if (_startDate > DateTimes.NextWeekEnd && _startDate <= DateTimes.CurrentMonthEnd)
                        StartDateGrouping = DateGroup.CurrentMonthEnd;
                    else if (_startDate >= DateTimes.LastMonthStart && _startDate < DateTimes.CurrentMonthStart)
                        StartDateGrouping = DateGroup.LastMonth;
                    else if (_startDate > DateTimes.CurrentMonthEnd && _startDate <= DateTimes.NextMonthEnd)
                        StartDateGrouping = DateGroup.NextMonth;
                    else if (_startDate < DateTimes.LastMonthStart)
                        StartDateGrouping = DateGroup.Older;
                    else if (_startDate > DateTimes.NextMonthEnd)
                        StartDateGrouping = DateGroup.Later;

                    OnPropertyChanged("StartDate");

                    // Moves the end date so the span in days stays the same; for example, start on
                    // the 1st and end on the 4th, with the start moved to the 10th, gives an end
                    // on the 13th. Time of day is not kept, because the whole-day span is added to
                    // the new start. A null start leaves EndDate alone.
                    if (StartDate != null)
                        EndDate = StartDate.Value.AddDays(durationInDays);
                }
            }
        }

        /// <summary>
        /// Gets or sets the status of <see cref="Task"/>.
        /// </summary>
        /// <value>The Status of <see cref="Task"/>.</value>
        public string Status
        {
            get { return _status; }
            set
            {
                // This comparison is ordinal. Status values are compared everywhere as the names
                // of Model.Status members.
                if (_status != value)
                {
                    _status = value;
                    OnPropertyChanged("Status");
                    // Moves DoneInPercent to match the new status. The DoneInPercent setter can
                    // change Status again, but each rule there checks the current status first, so
                    // the two settle.
                    if (value == Model.Status.NotStarted.ToString() && DoneInPercent != 0)
                    {
                        DoneInPercent = 0;
                    }

                    else if (value == Model.Status.InProgress.ToString() && (DoneInPercent == 0 || DoneInPercent == 100))
                    {
                        if (DoneInPercent == 0)
                        {
                            DoneInPercent = 25;
                        }
                        else if (DoneInPercent == 100)
                        {
                            DoneInPercent = 75;
                        }
                    }

                    else if ((value == Model.Status.Complete.ToString() || value == Model.Status.ReadyMade.ToString()))
                    {
                        // Both Complete and ReadyMade force 100 and turn the reminder off. Remind
                        // = false leaves RemindTime as it is.
                        if (DoneInPercent != 100)
                        {
                            DoneInPercent = 100;
                        }

                        if (Remind)
                        {
                            Remind = false;
                        }
                    }

                    // Only Complete clears the overdue flag; a null EndDate is never overdue.
                    IsOverdue = value != Model.Status.Complete.ToString() && EndDate < DateTime.Now;
                }
            }
        }

        /// <summary>
        /// Gets or sets whether the remind is enabled.
        /// </summary>
        /// <value>The Remind value of <see cref="Task"/>.</value>
        public bool Remind
        {
            get
            {
                return _remind;
            }
            set
            {
                if (_remind != value)
                {
                    _remind = value;
                    // Switching the reminder on with no time set schedules it for one day from
                    // now. Switching it off keeps RemindTime.
                    if (value && !RemindTime.HasValue)
                    {
                        RemindTime = DateTime.Now.AddDays(1);
                    }
                    OnPropertyChanged("Remind");
                }
            }
        }

        /// <summary>
        /// Gets or sets the remind time of <see cref="Task"/>.
        /// </summary>
        /// <value>The RemindTime of <see cref="Task"/></value>
        public DateTime? RemindTime
        {
            get
            {
                return _remindTime;
            }
            set
            {
                if (_remindTime != value)
                {
                    _remindTime = value;
                    OnPropertyChanged("RemindTime");
                }
            }
        }

        /// <summary>
        /// Gets or sets whether the <see cref="Task"/> was overdue.
        /// </summary>
        /// <value>The IsOverdue of <see cref="Task"/></value>
        public bool IsOverdue
        {
            get
            {
                return _isOverdue;
            }
            set
            {
                if (_isOverdue != value)
                {
                    _isOverdue = value;
                    OnPropertyChanged("IsOverdue");
                }
            }
        }

        /// <summary>
        /// Read and unread status is not an edit: the dirty flag is saved before the change is
        /// raised and put back afterwards, so changing it alone never marks the task dirty.
        /// </summary>
        public bool UnRead
        {
            get
            {
                return _unRead;
            }
            set
            {
                if (_unRead != value)
                {
                    _unRead = value;

                    var isDirty = IsDirty;
                    OnPropertyChanged("UnRead");
                    IsDirty = isDirty;
                }
            }
        }

        /// <summary>
        /// Gets <see cref="Task"/> version.
        /// </summary>
        /// <value>The Version of <see cref="Task"/></value>
        public int Version { get; private set; }

        /// <summary>
        /// Gets or sets whether <see cref="Task"/> is new in list.
        /// </summary>
        /// <value>The True, if <see cref="Task"/> is new, otherwise False.</value>
        public bool IsNewInList { get; set; }

        /// <summary>
        /// Gets or sets whether <see cref="Task"/> is delegated.
        /// </summary>
        /// <value>The True, if <see cref="Task"/> is delegated, otherwise False.</value>
        public bool IsDelegated { get; set; }

        /// <summary>
        /// Gets the grouping criteria by StartDate of <see cref="Task"/>.
        /// </summary>
        /// <value>The StartDateGrouping of <see cref="Task"/>.</value>
        public DateGroup StartDateGrouping { get; private set; }

        /// <summary>
        /// Gets the grouping criteria by end date of <see cref="Task"/>.
        /// </summary>
        /// <value>The EndDateGrouping of <see cref="Task"/>.</value>
        public DateGroup EndDateGrouping { get; private set; }

        #endregion

        #region ITaskEditable Members

        /// <summary>
        /// Gets whether the user can delete the task.
        /// </summary>
        /// <value>True, if the user can delete the <see cref="Task"/>, otherwise False.</value>
        public bool CanUserDelete { get; private set; }

        /// <summary>
        /// Gets whether the user can update the task.
        /// </summary>
        /// <value>True, if the user can update the <see cref="Task"/>, otherwise False.</value>
        public bool CanUserUpdate { get; private set; }

        /// <summary>
        /// Gets whether the user can delegate the task.
        /// </summary>
        /// <value>True, if the user can delegate the <see cref="Task"/>, otherwise False.</value>
        public bool CanUserDelegate { get; private set; }

        /// <summary>
        /// Gets whether the user can duplicate the task.
        /// </summary>
        /// <value>True, if the user can duplicate the <see cref="Task"/>, otherwise False.</value>
        public bool CanUserDuplicate { get; private set; }

        /// <summary>
        /// Gets whether the user can transfer the task to outlook.
        /// </summary>
        /// <value>True, if the user can transfer the <see cref="Task"/> to outlook, otherwise False.</value>
        public bool CanUserTransferToOutlook { get; private set; }

        /// <summary>
        /// Gets whether the user can link the task to a recoord.
        /// </summary>
        /// <value>True, if the user can linke the <see cref="Task"/> to a record, otherwise False.</value>
        public bool CanUserLinkToRecord { get; private set; }

        #endregion

        #region ITaskStates Members

        /// <summary>
        /// Gets whether the ResponsibleUser field is enabled.
        /// </summary>
        /// <value>True, if the ResponsibleUser field is enabled, otherwise False.</value>
        public bool IsResponsibleUserEnabled { get; private set; }

        /// <summary>
        /// Gets whether the ResponsibleGroup field is enabled.
        /// </summary>
        /// <value>True, if the ResponsibleGroup field is enabled, otherwise False.</value>
        public bool IsResponsibleGroupEnabled { get; private set; }

        /// <summary>
        /// Gets whether the DoneBy field is enabled.
        /// </summary>
        /// <value>True, if the DoneBy field is enabled, otherwise False.</value>
        public bool IsDoneByEnabled { get; private set; }

        /// <summary>
        /// Gets whether the TaskType field is enabled.
        /// </summary>
        /// <value>True, if the TaskType field is enabled, otherwise False.</value>
        public bool IsTaskTypeEnabled { get; private set; }

        /// <summary>
        /// Gets whether the Category field is enabled.
        /// </summary>
        /// <value>True, if the Category field is enabled, otherwise False.</value>
        public bool IsCategoryEnabled { get; private set; }
        /// <summary>
        /// Has no setter other than the default, so it is false unless set inside this class.
        /// </summary>
        public bool IsCategorySingle { get; private set; }

        /// <summary>
        /// Gets whether the StartDate field is enabled.
        /// </summary>
        /// <value>True, if the StartDate field is enabled, otherwise False.</value>
        public bool IsStartDateEnabled { get; private set; }

        /// <summary>
        /// Gets whether the EndDate field is enabled.
        /// </summary>
        /// <value>True, if the EndDate field is enabled, otherwise False.</value>
        public bool IsEndDateEnabled { get; private set; }

        /// <summary>
        /// Gets whether the Duration field is enabled.
        /// </summary>
        /// <value>True, if the Duration field is enabled, otherwise False.</value>
        public bool IsDurationEnabled { get; private set; }

        /// <summary>
        /// Gets whether the RemindEnable field is enabled.
        /// </summary>
        /// <value>True, if the RemindEnable field is enabled, otherwise False.</value>
        public bool IsRemindEnabled { get; private set; }

        /// <summary>
        /// Gets whether the RemindTime field is enabled.
        /// </summary>
        /// <value>True, if the RemindTime field is enabled, otherwise False.</value>
        public bool IsRemindDateEnabled { get; private set; }

        /// <summary>
        /// Gets whether the Description field is enabled.
        /// </summary>
        /// <value>True, if the Description field is enabled, otherwise False.</value>
        public bool IsDescriptionEnabled { get; private set; }

        /// <summary>
        /// Gets whether the Subject field is enabled.
        /// </summary>
        /// <value>True, if the Subject field is enabled, otherwise False.</value>
        public bool IsSubjectEnabled { get; private set; }

        /// <summary>
        /// Gets whether the Status field is enabled.
        /// </summary>
        /// <value>True, if the Status field is enabled, otherwise False.</value>
        public bool IsStatusEnabled { get; private set; }

        /// <summary>
        /// Gets whether the DoneInPercent field is enabled.
        /// </summary>
        /// <value>True, if the DoneInPercent field is enabled, otherwise False.</value>
        public bool IsCompleteEnabled { get; private set; }

        /// <summary>
        /// Gets whether the Priority field is enabled.
        /// </summary>
        /// <value>True, if the Priority field is enabled, otherwise False.</value>
        public bool IsImportanceEnabled { get; private set; }

        /// <summary>
        /// Gets whether the LinkedRecord field is enabled.
        /// </summary>
        /// <value>True, if the LinkedRecord field is enabled, otherwise False.</value>
        public bool IsRecordLinkEnabled
        {
            get
            {
                return _isRecordLinkEnabled;
            }
            set
            {
                if (_isRecordLinkEnabled != value)
                {
                    _isRecordLinkEnabled = value;
                    OnPropertyChanged("IsRecordLinkEnabled");
                }
            }
        }

        #endregion

        #region IRecurringTask Members

        /// <summary>
        /// Get or sets whether the user can set periodics to the task.
        /// </summary>
        /// <value>True, if user can set periodics to the task, otherwise false.</value>
        public bool CanUserRepeat
        {
            // Always true; the setter ignores any value.
            get { return true; }
            private set { }
        }

        /// <summary>
        /// Gets or sets whether the task is recurring.
        /// </summary>
        /// <value>True, if the task is recurring, otherwise false.</value>
        public bool IsRecurring
        {
            get
            {
                return _isRecurring;
            }
            set
            {
                if (_isRecurring != value)
                {
                    _isRecurring = value;
                    OnPropertyChanged("IsRecurring");
                }
            }
        }

        /// <summary>
        /// Compared in Equals; Guid.Empty is its default value.
        /// </summary>
        public Guid RecurringParentId
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the periodic type of the task.
        /// </summary>
        /// <value>The Periodic of the task.</value>
        public Repeat RepeatPeriod
        {
            get
            {
                return _repeatPeriod;
            }
            set
            {
                // Unlike the other setters, it raises no PropertyChanged and does not mark the
                // task dirty.
                if (_repeatPeriod != value)
                {
                    _repeatPeriod = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the periodic configuration of the task.
        /// </summary>
        /// <value>The PeriodicSettings of the task.</value>
        public RepeatInfo RepeatInfo
        {
            get
            {
                return _repeatInfo;
            }
            set
            {
                if (_repeatInfo != value)
                {
                    _repeatInfo = value;
                    OnPropertyChanged("RepeatInfo");
                }
            }
        }

        public DateTime? ModifiedOn
        {
            get
            {
                return _modifiedOn;
            }
            private set
            {
                if (_modifiedOn != value)
                {
                    _modifiedOn = value;
                    OnPropertyChanged("ModifiedOn");
                }
            }
        }
        #endregion

        #region IAbstractTaskEditable Members

        /// <summary>
        /// Refreshs the current <see cref="Task"/> with the latest values obtained from a specific <see cref="TaskRepository"/>.
        /// </summary>
        /// <param name="alarmRepository">An <see cref="AlarmRepository"/> object that is used to refresh the current <see cref="Task"/>.</param>
        /// <param name="taskRepository">A <see cref="TaskRepository"/> object that is used to refresh the current <see cref="Task"/>.</param>
        /// <param name="filter"><see cref="Filter"/> for the query result.</param>
        /// <returns>An <see cref="IAbstractTask"/> instance corresponding to the refreshed <see cref="IAbstractTask"/>.</returns>
        public IAbstractTask Refresh(IAlarmRepository alarmRepository, ITaskRepository taskRepository, Filter filter)
        {
            // Neither the alarm repository nor the filter is used; only the task repository is
            // queried.
            return Refresh(taskRepository);
        }

        #endregion

        #region ITaskEditable Members

        /// <summary>
        /// Refreshs the current <see cref="Task"/> with the latest values obtained from a specific <see cref="TaskRepository"/>.
        /// </summary>
        /// <param name="taskRepository">A <see cref="TaskRepository"/> object that is used to refresh the current <see cref="Task"/>.</param>
        /// <returns>An <see cref="Task"/> instance corresponding to the refreshed <see cref="ITask"/>.</returns>
        public ITask Refresh(ITaskRepository taskRepository)
        {
            // Returns a new instance from the repository and leaves this one unchanged. The lookup
            // uses this task's Id, which is Guid.Empty while the task is new.
            return taskRepository.GetById(this.Id);
        }

        /// <summary>
        /// Updates the current <see cref="Task"/> to a specific <see cref="TaskRepository"/>.
        /// </summary>
        /// <param name="alarmRepository">An <see cref="AlarmRepository"/> object that is used to update the current <see cref="Task"/>.</param>
        /// <param name="taskRepository">A <see cref="TaskRepository"/> object that is used to update the current <see cref="Task"/>.</param>
        public void Update(IAlarmRepository alarmRepository, ITaskRepository taskRepository)
        {
            // The alarm repository is not used.
            Update(taskRepository);
        }

        /// <summary>
        /// Updates the current <see cref="Task"/> to a specific <see cref="TaskRepository"/>.
        /// </summary>
        /// <param name="taskRepository">A <see cref="TaskRepository"/> object that is used to update the current <see cref="Task"/>.</param>
        public void Update(ITaskRepository taskRepository)
        {
            // A task with an empty Id is inserted; any other task is updated. The Id setter is
            // private, so the Id does not change in the code shown.
            if (IsNew)
            {
                taskRepository.Insert(this);
            }
            else
            {
                taskRepository.Update(this);
            }
        }

        /// <summary>
        /// Gets for the <see cref="Task"/> possible priority items from a specific <see cref="PersistVarRepository"/>.
        /// </summary>
        /// <param name="persistVarRepo">A <see cref="PersistVarRepository"/> object that is used to get possible priority item list of the <see cref="Task"/> .</param>
        /// <returns>List of possible priority items <see cref="IList{String}"/>.</returns>
        public IList<string> GetPriorityList(IPersistVarRepository persistVarRepo)
        {
            // The repository is not used; the list is fixed.
            return GetPriorityList();
        }

        /// <summary>
        /// Gets for the <see cref="Task"/> possible priority items.
        /// </summary>
        /// <returns>List of possible priority items <see cref="IList{String}"/>.</returns>
        public IList<string> GetPriorityList()
        {
            return new List<string>() {
                Model.Importance.Low.ToString(),
                Model.Importance.Normal.ToString(),
                Model.Importance.High.ToString()
            };
        }

        /// <summary>
        /// Gets for the <see cref="Task"/> possible Category items from a specific <see cref="PersistVarRepository"/>.
        /// </summary>
        /// <param name="persistVarRepo">A <see cref="PersistVarRepository"/> object that is used to get possible Category item list of the <see cref="Task"/> .</param>
        /// <returns>List of possible Category items <see cref="IList{String}"/>.</returns>
        public IList<Category> GetCategoryList(IPersistVarRepository persistVarRepo)
        {
            // Adds the task's own categories to the list from the repository. Matching is by
            // trimmed name, ignoring case. A known category is checked, and an unknown non-blank
            // one is added with the flags false and true.
            var all = persistVarRepo.GetCategories();
            if (!String.IsNullOrEmpty(Category))
            {
                string[] categories = Category.Split(';');
                foreach (string cat in categories)
                {
                    var existing = all.Where(p => p.Name.ToLower() == cat.Trim().ToLower()).FirstOrDefault();
                    if (existing != null)
                    {
                        existing.IsChecked = true;
                    }
                    else if (!string.IsNullOrWhiteSpace(cat))
                    {
                        all.Add(new Category(cat.Trim(), false, true));
                    }
                }
            }
            return all;
        }

        /// <summary>
        /// Gets for the <see cref="Task"/> possible status items.
        /// </summary>
        /// <param name="persistVarRepo">A <see cref="PersistVarRepository"/> object that is used to get possible status item list of the <see cref="Task"/> .</param>
        /// <param name="responsible">A <see cref="User"/> object that is checked to be responsible of the <see cref="Task"/>.</param>
        /// <returns>List of possible status items <see cref="IList{String}"/>.</returns>
        public IList<string> GetStatusItems(IPersistVarRepository persistVarRepo, User responsible)
        {
            // The full list in display order. Depending on who the caller is, at most one of
            // ReadyMade and Complete is removed below.
            var statusItems = new List<string>();
            statusItems.Add(Model.Status.NotStarted.ToString());
            statusItems.Add(Model.Status.Acknowledged.ToString());
            statusItems.Add(Model.Status.InProgress.ToString());
            statusItems.Add(Model.Status.InWaiting.ToString());
            statusItems.Add(Model.Status.Deferred.ToString());
            statusItems.Add(Model.Status.ReadyMade.ToString());
            statusItems.Add(Model.Status.Complete.ToString());

            // && binds tighter than ||. ReadyMade is removed when the caller both created and is
            // responsible for the task, or when completion is not notified. The method returns
            // right after removing it, because the list must not be changed while it is being
            // enumerated.
            if (CreatedBy.Equals(responsible) && Responsible.Equals(responsible) || NotNotifyTaskCompletion)
            {
                foreach (string status in statusItems)
                {
                    if (status == Model.Status.ReadyMade.ToString())
                    {
                        statusItems.Remove(status);
                        return statusItems;
                    }

                }
            }

            // Complete is removed when the caller is not the creator and completion is notified.
            // Returning right away also prevents enumerating a changed list.
            if (!(CreatedBy.Equals(responsible) || NotNotifyTaskCompletion))
            {
                foreach (string status in statusItems)
                {
                    if (status == Model.Status.Complete.ToString())
                    {
                        statusItems.Remove(status);
                        return statusItems;
                    }

                }
            }

            return statusItems;
        }

        public IEnumerable<int> GetPercentItems()
        {

            // The steps offered for DoneInPercent. The setter accepts any value from 0 to 100.
            return new List<int>() { 0, 25, 50, 75, 100 };
        }

        /// <summary>
        /// Duplicates the current task.
        /// </summary>
        /// <param name="currentTask"> A <see cref="Task"/> object that is the current task.</param>
        /// <returns>A <see cref="ITask"/> instance <see cref="Task"/>.</returns>
        public ITask Duplicate(ITask currentTask)
        {
            // The copy gets an empty Id, so Update inserts it. Initializers run in order through
            // the setters, so later values can change earlier ones. StartDate moves EndDate by the
            // span that existed before, so it is set before EndDate; Status and DoneInPercent
            // adjust each other; a named group replaces the responsible user. The copy is also
            // marked dirty.
            return new Task(DateTime.Now)
            {
                Description = currentTask.Description,
                DoneInPercent = currentTask.DoneInPercent,
                StartDate = currentTask.StartDate,
                EndDate = currentTask.EndDate,
                Importance = currentTask.Importance,
                LinkedRecord = currentTask.LinkedRecord,
                Responsible = currentTask.Responsible,
                ResponsibleGroup = currentTask.ResponsibleGroup,
                CreatedBy = currentTask.CreatedBy,
                DoneBy = currentTask.DoneBy,
                Status = currentTask.Status,
                Subject = currentTask.Subject,
                TaskType = currentTask.TaskType,
                Category = currentTask.Category,
                NotNotifyTaskCompletion = currentTask.NotNotifyTaskCompletion,
                Remind = currentTask.Remind,
                RemindTime = currentTask.RemindTime,
                Duration = currentTask.Duration,
                RepeatPeriod = currentTask.RepeatPeriod
            };
        }

        /// <summary>
        /// Compares two semicolon-separated category lists as sets, ignoring case, surrounding
        /// spaces and empty items. Null and empty count as equal.
        /// </summary>
        public static bool CategoriesEquals(string categories1, string categories2)
        {
            // The empty checks do not trim, so "" and " ; " compare as unequal here, even though
            // both hold no categories.
            if (categories1 == categories2 || string.IsNullOrEmpty(categories1) && string.IsNullOrEmpty(categories2))
            {
                return true;
            }
            if (string.IsNullOrEmpty(categories1) || string.IsNullOrEmpty(categories2))
            {
                return false;
            }
            var lowercasedCategories1 = new List<string>();
            foreach (var category in categories1.Split(';'))
            {
                if (!string.IsNullOrEmpty(category.Trim()))
                {
                    lowercasedCategories1.Add(category.Trim().ToLower());
                }
            }
            var lowercasedCategories2 = new List<string>();
            foreach (var category in categories2.Split(';'))
            {
                if (!string.IsNullOrEmpty(category.Trim()))
                {
                    lowercasedCategories2.Add(category.Trim().ToLower());
                }
            }
            // The counts include duplicates. "a;a;b" against "a;b;b" passes both Contains loops
            // because the counts match.
            if (lowercasedCategories1.Count != lowercasedCategories2.Count)
            {
                return false;
            }
            foreach (var category in lowercasedCategories1)
            {
                if (!lowercasedCategories2.Contains(category))
                {
                    return false;
                }
            }
            foreach (var category in lowercasedCategories2)
            {
                if (!lowercasedCategories1.Contains(category))
                {
                    return false;
                }
            }
            return true;
        }


        #endregion

        #region Equality

        private RepeatInfo _repeatInfo;
        private Repeat _repeatPeriod;
        private bool _isRecurring;
        private DateTime? _modifiedOn;
        private bool _isRecordLinkEnabled;

        /// <summary>
        /// Compares Id and the stored fields, but not duration, repeat settings, permissions or
        /// DoneBy. Importance, Responsible and the other objects compared with Equals must not be
        /// null; the constructors and the null-throwing setters ensure this for the objects.
        /// </summary>
        private bool Equals(Task other)
        {
            if (!Id.Equals(other.Id)) return false;
            if (Description != other.Description) return false;
            if (!DoneInPercent.Equals(other.DoneInPercent)) return false;
            if (!EndDate.Equals(other.EndDate)) return false;
            if (Subject != other.Subject) return false;
            if (!StartDate.Equals(other.StartDate)) return false;
            if (!Importance.Equals(other.Importance)) return false;
            if (!Responsible.Equals(other.Responsible)) return false;
            if (!ResponsibleGroup.Equals(other.ResponsibleGroup)) return false;
            if (!CreatedBy.Equals(other.CreatedBy)) return false;
            if (Status != other.Status) return false;
            if (TaskType != other.TaskType) return false;
            if (Category != other.Category) return false;
            if (!LinkedRecord.Equals(other.LinkedRecord)) return false;
            if (!NotNotifyTaskCompletion.Equals(other.NotNotifyTaskCompletion)) return false;
            if (!Remind.Equals(other.Remind)) return false;
            if (!RemindTime.Equals(other.RemindTime)) return false;
            if (!UnRead.Equals(other.UnRead)) return false;
            if (!IsOverdue.Equals(other.IsOverdue)) return false;
            if (!RecurringParentId.Equals(other.RecurringParentId)) return false;
            return true;
        }
        #endregion

        #region INotifyPropertyChanged Members

        /// <summary>
        /// Occurs when a property value is changed.
        /// </summary>
        [field: NonSerialized]
        public event PropertyChangedEventHandler PropertyChanged;


        /// <summary>
        /// Determines whether the specified task is equal to the current.
        /// </summary>
        /// <param name="obj">The object to compare with the current.</param>
        /// <returns>True if the specified object is equal to the current, otherwise False.</returns>
        public override bool Equals(object obj)
        {
            var other = obj as Task;
            if (other == null) return false;
            return Equals(other);
        }

        /// <summary>
        /// Returns a <see cref="string"/> that represents the current <see cref="Task"/>.
        /// </summary>
        /// <returns>A <see cref="string"/> that represents the current <see cref="Task"/>.</returns>
        public override string ToString()
        {
            // Includes the dirty and new state, to help with logging.
            return string.Format("Task: Id {0}, IsDirty {1}, IsNew {2}, Responsible {3}, Responsible {4}, LinkedRecord {5}", Id, IsDirty, IsNew, Responsible, ResponsibleGroup, LinkedRecord);
        }

        /// <summary>
        /// Returns the hash code for this instance.
        /// </summary>
        /// <returns>A hash code for the current <see cref="Task"/>.</returns>
        public override int GetHashCode()
        {
            // Returns the object's own hash rather than one built from the fields Equals compares,
            // so two tasks that are equal still get different hashes in hash-based collections.
            return base.GetHashCode();
        }

        /// <summary>
        /// Returns whether <see cref="Task"/> has unsaved changes.
        /// </summary>
        /// <value>The True, if <see cref="Task"/> has unsaved changes, otherwise False.</value>
        public bool IsDirty
        {
            get { return _isDirty; }
            private set { _isDirty = value; }
        }

        /// <summary>
        /// Returns whether <see cref="Task"/> is new task.
        /// </summary>
        /// <value>The True, if <see cref="Task"/> is new, otherwise False.</value>
        public bool IsNew
        {
            get
            {
                // An empty Id marks a task that has not been stored; Update inserts it instead of
                // updating.
                return Id == Guid.Empty;
            }
        }

        private void OnPropertyChanged(string propertyName)
        {
            // Every raised change marks the task dirty, even when no listener is attached. UnRead
            // puts the earlier value back after this call.
            IsDirty = true;
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
        #endregion
    }
}
