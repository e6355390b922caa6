using System;
using System.ComponentModel;
using System.Linq;

namespace braraVio.AddOns.TaskManager.Model
{
    /// <summary>
    /// Provides an alarm, i.e. a task to be done and so an alarm bell to ring.
    /// </summary>
    [Serializable]
    public class Alarm : IAlarm, IAbstractTask, INotifyPropertyChanged
    {
        #region Constructor

        /// <summary>
        /// Creates a new instance of an alarm.
        /// </summary>
        public Alarm()
            : this(DateTime.Now)
        {
        }

        /// <summary>
        /// Creates a new instance of an alarm.
        /// </summary>
        /// <param name="modifiedOn">Modified on as defined in the SQL-Server as datetime.</param>
        public Alarm(DateTime? modifiedOn)
        {
            // The string is compared by TaskType consumers to tell a plain alarm from a periodical
            // task, and Equals compares it, so changing it makes otherwise identical alarms
            // unequal.
            TaskType = "Alarm";
            IsCategorySingle = true;

            // Setting ModifiedOn raises PropertyChanged, so every freshly constructed alarm starts
            // with IsDirty already true.
            ModifiedOn = modifiedOn;
        }

        /// <summary>
        /// Creates a new instance of an alarm containing all alarm settings.
        /// </summary>
        /// <param name="canUserUpdate">Whether to enable user to update alarm after its creation.</param>
        /// <param name="canUserDelegate">Whether to enable user to delegate alarm.</param>
        /// <param name="isResponsibleUserEnabled">Whether to enable responsible user selection.</param>
        /// <param name="isCategoryEnabled">Whether to enable category selection.</param>
        /// <param name="isEndDateEnabled">Whether to enable to define end date.</param>
        /// <param name="isRemindDateEnabled">Whether to enable to define remind date.</param>
        /// <paramref name="modifiedOn"/>
        public Alarm(bool canUserUpdate, bool canUserDelegate, bool isResponsibleUserEnabled, bool isCategoryEnabled,
                     bool isEndDateEnabled, bool isRemindDateEnabled, bool isDescriptionEnabled,
                     bool isSubjectEnabled, bool isCompleteEnabled, bool isImportanceEnabled,
                     bool isDurationEnabled, bool isStatusEnabled, bool isRecordLinkEnabled, DateTime? modifiedOn) :
                     this(modifiedOn)
        {
            // Only this constructor sets the permission and enable flags; the shorter constructors
            // leave all of them false, including CanUserDelete, CanUserDuplicate and the other
            // flags with no parameter here.
            CanUserUpdate = canUserUpdate;
            CanUserDelegate = canUserDelegate;
            
            IsResponsibleUserEnabled = isResponsibleUserEnabled;
            IsCategoryEnabled = isCategoryEnabled;
            IsEndDateEnabled = isEndDateEnabled;
            IsRemindDateEnabled = isRemindDateEnabled;
            IsDescriptionEnabled = isDescriptionEnabled;
            IsSubjectEnabled = isSubjectEnabled;
            IsCompleteEnabled = isCompleteEnabled;
            // Importance, subject and the other enable flags are stored only; within this class
            // only IsStatusEnabled and IsRemindDateEnabled change setter behaviour.
            IsImportanceEnabled = isImportanceEnabled;
            IsDurationEnabled = isDurationEnabled;
            IsStatusEnabled = isStatusEnabled;
            IsRecordLinkEnabled = isRecordLinkEnabled;
        }

        #endregion
        
        #region Properties

        /// <summary>
        /// Gets ID.
        /// </summary>
        public Guid Id { get; private set; }

        /// <summary>
        /// If an recurring event, set the Id of the recurring parent.
        /// This is used to group the alarm items with others of the same series instance.
        /// </summary>
        public Guid RecurringParentId { get; set; }

        private string _subject;
        /// <summary>
        /// Gets or sets the subject.
        /// </summary>
        public String Subject
        {
            get { return _subject; }
            set
            {
                if (_subject != value)
                {
                    _subject = value;
                    OnPropertyChanged("Subject");
                }
            }
        }

        private User _responsible;
        /// <summary>
        /// Gets or sets the responsible user.
        /// </summary>
        public User Responsible
        {
            get { return _responsible; }
            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }

                // User is compared by reference or by its own operator here; a different instance
                // that compares unequal refreshes both name fields and raises the event even for
                // the same person.
                if (_responsible != value)
                {
                    _responsible = value;
                    // The two name setters throw on null, so a User whose Name or FullName is null
                    // makes this assignment fail after _responsible has already been replaced.
                    this.ResponsibleMemberName = value.Name;
                    this.ResponsibleMemberFullName = value.FullName;
                    OnPropertyChanged("Responsible");
                }
            }
        }

        private string _responsibleMemberName;
        /// <summary>
        /// Gets the mandant specific loginname of the responsible user.
        /// </summary>
        /// <remarks>ResponsibleName has a special handling to avoid recursion and empty responsibles.
        /// Only the setting of Responsible will fire the PropertyChanged, that will avoid sending e-mail notifications in ResponsibleName case</remarks>
        public String ResponsibleMemberName
        {
            get { return _responsibleMemberName; }
            private set
            {
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }

                // Raises only its own property name; listeners watching "Responsible" are the ones
                // that react to a change of owner, the name change is a side effect.
                if (_responsibleMemberName != value)
                {
                    _responsibleMemberName = value;
                    OnPropertyChanged("ResponsibleMemberName");
                }
            }
        }
        
        private string _responsibleMemberFullName;
        /// <summary>
        /// Gets the mandant specific full name of the responsible user.
        /// </summary>
        public string ResponsibleMemberFullName
        {
            get { return _responsibleMemberFullName; }
            private set
            {
                if (value == null) throw new ArgumentNullException("value");
				if (_responsibleMemberFullName != value)
                {
                    _responsibleMemberFullName = value;
					
                    OnPropertyChanged("ResponsibleMemberFullName");
                }
            }
        }

        private User _createdBy;
        /// <summary>
        /// Gets or sets the user this alarm was created by.
        /// </summary>
        public User CreatedBy
        {
            get { return _createdBy; }
            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }

                if (_createdBy != value)
                {
                    _createdBy = value;
                    OnPropertyChanged("CreatedBy");
                }
            }
        }

        /// <summary>
        /// Gets or sets the type of the alarm.
        /// </summary>
        /// <remarks>Either AbstractTask for periodical or plain Alarm.</remarks>
        public string TaskType { get; set; }

        private string _category;
        /// <summary>
        /// Gets or sets the category.
        /// </summary>
        public String Category
        {
            get { return _category; }
            set
            {
                // Null and empty are treated as the same value, so switching between them neither
                // stores the new value nor raises an event; the field keeps whichever of the two
                // it already held.
                if (_category != value && !(String.IsNullOrEmpty(_category) && String.IsNullOrEmpty(value)))
                {
                    _category = value;
                    OnPropertyChanged("Category");
                }
            }
        }

        /// <summary>
        /// Gets the varname where the category value is stored thru merchant.
        /// </summary>
        public String CategoryPersistVarName
        {
            // Must match the name GetCategoryList reads categories from, otherwise the stored
            // category value and the offered list come from different settings.
            get { return "lt_AktivitaetenTyp"; }
        }

        private DateTime? _startDate;
        /// <summary>
        /// Gets or sets the start date.
        /// </summary>
        public DateTime? StartDate
        {
            get { return _startDate; }
            set
            {
                if (_startDate != value)
                {
                    // The grouping is computed against DateTimes, whose bounds are fixed once per
                    // process by its static constructor, so a long-running process groups dates
                    // relative to the day it started.
                    _startDate = value;
                 
                    // Set StartDateGrouping
                    if (StartDate >= DateTimes.CurrentWeekStart && StartDate <= DateTimes.CurrentWeekEnd)
                    {
                        StartDateGrouping = DateGroup.CurrentWeek;
                    }
                    else if (StartDate >= DateTimes.LastWeekStart && StartDate < DateTimes.CurrentWeekStart)
                    {
                        StartDateGrouping = DateGroup.LastWeek;
                    }
                    else if (StartDate > DateTimes.CurrentWeekEnd && StartDate <= DateTimes.NextWeekEnd)
                    {
                        StartDateGrouping = DateGroup.NextWeek;
                    }
                    else if (StartDate >= DateTimes.CurrentMonthStart && StartDate < DateTimes.LastWeekStart)
                    {
                        StartDateGrouping = DateGroup.CurrentMonthStart;
                    }
                    else if (StartDate > DateTimes.NextWeekEnd && StartDate <= DateTimes.CurrentMonthEnd)
                    {
                        StartDateGrouping = DateGroup.CurrentMonthEnd;
                    }
                    else if (StartDate >= DateTimes.LastMonthStart && StartDate < DateTimes.CurrentMonthStart)
                    {
                        StartDateGrouping = DateGroup.LastMonth;
                    }
                    else if (StartDate > DateTimes.CurrentMonthEnd && StartDate <= DateTimes.NextMonthEnd)
                    {
                        StartDateGrouping = DateGroup.NextMonth;
                    }
                    else if (StartDate < DateTimes.LastMonthStart)
                    {
                        StartDateGrouping = DateGroup.Older;
                    }
                    else if (StartDate > DateTimes.NextMonthEnd)
                    {
                        StartDateGrouping = DateGroup.Later;
                    }
                    
                    OnPropertyChanged("StartDate");
                }
            }
        }

        private DateTime? _endDate;
        /// <summary>
        /// Gets or sets the end date.
        /// </summary>
        public DateTime? EndDate
        {
            get { return _endDate; }
            set
            {
                // A null value is ignored entirely, so EndDate can never be cleared once set
                // through this setter.
                if (value.HasValue)
                {
                    if (_endDate != value)
                    {
                        // The field is written before the grouping and the remind-time logic run,
                        // because both read EndDate back through the getter.
                        _endDate = value;

                        // Set EndDateGrouping
                        if (EndDate >= DateTimes.CurrentWeekStart && EndDate <= DateTimes.CurrentWeekEnd)
                        {
                            EndDateGrouping = DateGroup.CurrentWeek;
                        }
                        else if (EndDate >= DateTimes.LastWeekStart && EndDate < DateTimes.CurrentWeekStart)
                        {
                            EndDateGrouping = DateGroup.LastWeek;
                        }
                        else if (EndDate > DateTimes.CurrentWeekEnd && EndDate <= DateTimes.NextWeekEnd)
                        {
                            EndDateGrouping = DateGroup.NextWeek;
                        }
                        else if (EndDate >= DateTimes.CurrentMonthStart && EndDate < DateTimes.LastWeekStart)
                        {
                            EndDateGrouping = DateGroup.CurrentMonthStart;
                        }
                        else if (EndDate > DateTimes.NextWeekEnd && EndDate <= DateTimes.CurrentMonthEnd)
                        {
                            EndDateGrouping = DateGroup.CurrentMonthEnd;
                        }
                        else if (EndDate >= DateTimes.LastMonthStart && EndDate < DateTimes.CurrentMonthStart)
                        {
                            EndDateGrouping = DateGroup.LastMonth;
                        }
                        else if (EndDate > DateTimes.CurrentMonthEnd && EndDate <= DateTimes.NextMonthEnd)
                        {
                            EndDateGrouping = DateGroup.NextMonth;
                        }
                        else if (EndDate < DateTimes.LastMonthStart)
                        {
                            EndDateGrouping = DateGroup.Older;
                        }
                        else if (EndDate > DateTimes.NextMonthEnd)
                        {
                            EndDateGrouping = DateGroup.Later;
                        }

                        OnPropertyChanged("EndDate");

                        // Set some fields to their default!
                        RemindTime = value.Value.AddMinutes(-PreAlarm);
                        Remind = true;

                        // Set overdue
                        IsOverdue = EndDate < DateTime.Now && DoneInPercent < 100;
                    }
                }
            }
        }

        private double _duration;
        /// <summary>
        /// Gets or sets the duration in hours.
        /// </summary>
        public double Duration
        {
            get { return _duration; }
            set
            {
                if (_duration != value)
                {
                    _duration = value;
                    OnPropertyChanged("Duration");

                    // Hours and minutes are written to the fields directly rather than through
                    // their setters, which would call back into Duration and loop.
                    _durationHours = (int)Math.Truncate(value);
                    OnPropertyChanged("DurationHours");

                    // Convert.ToInt32 rounds to nearest (banker's rounding), so 1.999 hours gives
                    // 1 hour and 60 minutes, not 2 hours 0 minutes. Example: 2.75 gives 2 hours
                    // and 45 minutes.
                    _durationMinutes = Convert.ToInt32((value * 60) - (DurationHours * 60));
                    OnPropertyChanged("DurationMinutes");
                }
            }
        }

        private int _durationHours;
        /// <summary>
        /// Gets or sets the hour part of the duration.
        /// </summary>
        public int DurationHours
        {
            get { return _durationHours; }
            set
            {
                if (_durationHours != value)
                {
                    _durationHours = value;
                    OnPropertyChanged("DurationHours");

                    // Keeps the fractional part: with Duration 1.5, setting DurationHours to 3
                    // gives Duration 3.5. The Duration setter then rewrites both parts, which are
                    // already equal, so no loop.
                    Duration = value + (Duration % 1);
                }
            }
        }

        private int _durationMinutes;
        /// <summary>
        /// Gets or sets the minute part of the duration.
        /// </summary>
        public int DurationMinutes
        {
            get { return _durationMinutes; }
            set
            {
                if (_durationMinutes != value)
                {
                    _durationMinutes = value;
                    OnPropertyChanged("DurationMinutes");

                    // Example: DurationHours 2 and minutes 30 give Duration 2.5. Values of 60 or
                    // more are accepted, and the Duration setter then splits them, e.g. 90 minutes
                    // with 1 hour gives 2 hours 30 minutes.
                    Duration = DurationHours + (((double)value) / 60);
                }
            }
        }

        private string _description;
        /// <summary>
        /// Gets or sets the description.
        /// </summary>
        public String Description
        {
            get { return _description; }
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
        /// Not serialized, so a deserialized alarm reports IsDirty false until the next property
        /// change.
        /// </summary>
        [NonSerialized] private bool _isDirty;
        private string _status;
        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="Alarm"/> is dirty.
        /// </summary>
        public bool IsDirty
        {
            get { return _isDirty; }
            private set { _isDirty = value; }
        }

        /// <summary>
        /// Gets a value indicating whether the alarm is new.
        /// </summary>
        public bool IsNew
        {
            // Always false for this class.
            get { return false; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the status should change.
        /// </summary>
        public string Status
        {
            get { return _status; }
            set
            {
                if (_status != value)
                {
                    _status = value;
                    OnPropertyChanged("Status");
                    
                    // Status and DoneInPercent are kept in step only when the status field is
                    // disabled; with it enabled, any status string is stored and DoneInPercent is
                    // left as it is. The inner assignment calls back into Status, which is already
                    // equal, so it stops there.
                    if (!IsStatusEnabled && (value == TaskManager.Model.Status.NotStarted.ToString() && DoneInPercent != 0))
                    {
                        DoneInPercent = 0;
                    }
                    else if (!IsStatusEnabled && (value == TaskManager.Model.Status.Complete.ToString() && DoneInPercent != 100))
                    {
                        DoneInPercent = 100;
                    }
                }
            }
        }

        private string _importance;
        /// <summary>
        /// Gets or sets the importance.
        /// </summary>
        public string Importance
        {
            get { return _importance; }
            set
            {
                // Null is stored as an empty string, so Importance never reads back as null once
                // set.
                if (value == null) value = string.Empty;
                
                if (_importance != value)
                {
                    _importance = value;
                    OnPropertyChanged("Importance");
                }
            }
        }

        private int _doneInPercent;
        /// <summary>
        /// Gets or sets a value indicating whether the alarm is done.
        /// </summary>
        public int DoneInPercent
        {
            get { return _doneInPercent; }
            set
            {
                // Only 0 and 100 are allowed, matching GetPercentItems; any other value throws
                // before any field changes.
                switch (value)
                {
                    case 0:
                    case 100:
                        if (_doneInPercent != value)
                        {
                            _doneInPercent = value;
                            OnPropertyChanged("DoneInPercent");

                            if (value == 0 && Status != Model.Status.NotStarted.ToString() && !IsStatusEnabled)
                            {
                                Status = Model.Status.NotStarted.ToString();
                            }
                            else if (value == 100 && Status != Model.Status.Complete.ToString() && !IsStatusEnabled)
                            {
                                Status = Model.Status.Complete.ToString();
                            }

                            // Recomputed here as well as in EndDate, so completing an overdue
                            // alarm clears IsOverdue. A null EndDate gives false.
                            IsOverdue = value < 100 && EndDate < DateTime.Now;
                            
                        }
                        break;
                    
                    default:
                        throw new ArgumentOutOfRangeException("value", value, "The value of DoneInPercent must be 0 or 100.");
                }
            }
        }

        private RecordLink _linkedRecord;
        /// <summary>
        /// Gets or sets the linked record.
        /// </summary>
        public RecordLink LinkedRecord
        {
            get { return _linkedRecord; }
            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }

                // A repeated value that still differs in Description also counts as a change.
                // Reading _linkedRecord.Description throws when no link has been set yet and the
                // new value compares equal to null.
                if (_linkedRecord != value || (_linkedRecord.Description != value.Description))
                {
                    _linkedRecord = value;
                    OnPropertyChanged("LinkedRecord");
                }
            }
        }

        /// <summary>
        /// Instructs the Alarm Manager to check for Reminder
        /// </summary>
        public bool Remind { get; set; }

        private DateTime? _remindTime;
        /// <summary>
        /// Gets or sets the remind date.
        /// </summary>
        public DateTime? RemindTime
        {
            get { return _remindTime; }
            set
            {
                if (_remindTime != value)
                {
                    _remindTime = value;
                    // A null EndDate or null value makes the comparison false, so neither EndDate
                    // nor RemindTime is adjusted then.
                    if ((EndDate < value))
                    {
                        // Without an editable remind date, a remind time past the end pushes
                        // EndDate later by PreAlarm minutes, e.g. remind 11:00 with PreAlarm 15
                        // gives EndDate 11:15.
                        if (!IsRemindDateEnabled) // Means global RemindTime is not enabled.
                        {
                            // If reminder is not enabled, RemindTime should be before EndDate.
                            EndDate = value.Value.AddMinutes(PreAlarm);
                        }
                        else
                        {
                            // If reminder was changed explicitly. we should disable PreAlarm to avoid mixing it.
                            _preAlarm = 0;
                            // EndDate then recomputes RemindTime as EndDate minus 0, i.e. equal to
                            // this value, closing the recursion.
                            EndDate = value;
                        }
                    }
                    else if (!IsRemindDateEnabled && (EndDate - value) != null && ((EndDate - value).Value.TotalHours >= 24))
                    {
                        // If end date is more than 24 hours, set remind time to it is round 24 hours before.
                        // Also, if User wants to reminded eahrlier, he/she can enable reminder settings.
                        _remindTime = EndDate.Value.AddMinutes(-1439);
                    }
                    OnPropertyChanged("RemindTime");
                }
            }
        }

        private int _preAlarm;
        /// <summary>
        /// Gets or sets how long the users should be ramindet before alarm goot off.
        /// </summary>
        public int PreAlarm
        {
            get { return _preAlarm; }
            set
            {
                if (_preAlarm != value)
                {
                    _preAlarm = value;
                    OnPropertyChanged("PreAlarm");

                    // Without an end date the lead time is only stored and the reminder time is
                    // left unchanged.
                    if (EndDate != null)
                    {
                        RemindTime = EndDate.Value.AddMinutes(-value);
                        Remind = true;
                    }
                }
            }
        }

        private bool _isOverdue;
        /// <summary>
        /// Gets or sets a value indicating whether the alarm is overdue or not.
        /// </summary>
        public bool IsOverdue
        {
            get { return _isOverdue; }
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
        /// Set to true if it is a newly created alarm and false otherwise.
        /// </summary>
        /// <remarks>IsNewInList has to be set to false when loading all alarms anew, otherwise sorting won't work :-(</remarks>
        public bool IsNewInList { get; set; }

        /// <summary>
        /// Get or sets value indicating whether the alarm was delegated to the user.
        /// </summary>
        public bool IsDelegated { get; set; }

        /// <summary>
        /// Gets the date group the start date belongs to.
        /// </summary>
        public DateGroup StartDateGrouping { get; private set; }

        /// <summary>
        /// Gets the date group the end date belongs to.
        /// </summary>
        public DateGroup EndDateGrouping { get; private set; }

        /// <summary>
        /// Gets whether user can delete alarm or not.
        /// </summary>
        public bool CanUserDelete { get; private set; }

        /// <summary>
        /// Gets whether user can update alarm or not.
        /// </summary>
        public bool CanUserUpdate { get; private set; }

        /// <summary>
        /// Gets whether user can delegate alarm or not.
        /// </summary>
        public bool CanUserDelegate { get; private set; }

        /// <summary>
        /// Gets whether user can duplicate alarm or not.
        /// </summary>
        public bool CanUserDuplicate { get; private set; }

        /// <summary>
        /// Gets whether user can transfer alarm to Outlook or not.
        /// </summary>
        public bool CanUserTransferToOutlook { get; private set; }

        /// <summary>
        /// Defines whether user can link a record to the current alarm.
        /// </summary>
        public bool CanUserLinkToRecord { get; private set; }

        /// <summary>
        /// Gets whether user can create/change a recurring alarm.
        /// </summary>
        public bool CanUserRepeat { get; private set; }

        /// <summary>
        /// Gets whether responsible user is enabled or not. (Ladehemmung)
        /// </summary>
        public bool IsResponsibleUserEnabled { get; private set; }

        /// <summary>
        /// Gets whether responsible group is enabled or not. Only for compatibility with merchant task manager.
        /// </summary>
        public bool IsResponsibleGroupEnabled { get; private set; }

        /// <summary>
        /// Gets whether the done by field is enabled or not. Only for compatibility with merchant task manager.
        /// </summary>
        public bool IsDoneByEnabled { get; private set; }

        /// <summary>
        /// Gets whether the task type field is enabled or not. Only for compatibility with merchant task manager.
        /// </summary>
        public bool IsTaskTypeEnabled { get; private set; }

        /// <summary>
        /// Whether to enable category edit or not. (Ladehemmung)
        /// </summary>
        public bool IsCategoryEnabled { get; private set; }

        /// <summary>
        /// Whether a category may have multiple values or just a single one.
        /// </summary>
        public bool IsCategorySingle { get; private set; }

        /// <summary>
        /// Gets whether the start date is enabled or not. Only for compatibility with merchant task manager. 
        /// </summary>
        public bool IsStartDateEnabled { get; private set; }

        /// <summary>
        /// Gets whether end date edit is enabled or not. User can use date time picker in Tasks view. (Ladehemmung)
        /// </summary>
        public bool IsEndDateEnabled { get; private set; }

        /// <summary>
        /// Gets whether duration edit is enabled or not.
        /// </summary>
        public bool IsDurationEnabled { get; private set; }

        /// <summary>
        /// Gets whether Remind edit is enabled or not. Only for compatibility with merchant task manager.
        /// </summary>
        public bool IsRemindEnabled { get; private set; }

        /// <summary>
        /// Gets whether RemindDate edit is enabled or not. User can use date time picker in Tasks view. (Ladehemmung)
        /// </summary>
        public bool IsRemindDateEnabled { get; private set; }

        /// <summary>
        /// Gets whether description edit is enabled or not. (Ladehemmung).
        /// </summary>
        public bool IsDescriptionEnabled { get; private set; }

        /// <summary>
        /// Gets whether subject edit is enabled or not. (Ladehemmung)
        /// </summary>
        public bool IsSubjectEnabled { get; private set; }

        /// <summary>
        /// Gets whether the task status is enabled or not. (Ladehemmung)
        /// </summary>
        public bool IsStatusEnabled { get; private set; }

        /// <summary>
        /// Gets whether complete field is enabled or not. (Ladehemmung)
        /// </summary>
        /// <remarks>OutlookTask creation relies on it!!!</remarks>
        public bool IsCompleteEnabled { get; private set; }

        /// <summary>
        /// Gets whether importance is enabled or not. (Ladehemmung)
        /// </summary>
        public bool IsImportanceEnabled { get; private set; }

        /// <summary>
        /// Gets whether recordlink edit is enabled or not. (Ladehemmung)
        /// </summary>
        public bool IsRecordLinkEnabled { get; private set; }

        /// <summary>
        /// Gets the dbField of ResponsibleUser so the client can differentiate between ResponsibleUser and ResponsibleGroup.
        /// </summary>
        public string ResponsibleUserField { get; set; }

        /// <summary>
        /// Gets the dbField of Category.
        /// </summary>
        public string CategoryField { get; set; }

        /// <summary>
        /// Gets the dbField of EndDate so the client can differentiate between date and time as the limit for alarm reaching.
        /// </summary>
        public string EndDateField { get; set; }

        /// <summary>
        /// Gets the dbField of PreAlarm so the client predefines PreAlarm.
        /// </summary>
        public string PreAlarmField { get; set; }

        /// <summary>
        /// Gets the dbField of Description.
        /// </summary>
        public string DescriptionField { get; set; }

        /// <summary>
        /// Gets the dbField of Subject.
        /// </summary>
        public string SubjectField { get; set; }

        /// <summary>
        /// Gets the dbField of Status.
        /// </summary>
        public string StatusField { get; set; }

        /// <summary>
        /// Gets the dbField of Complete/DoneInPercent.
        /// </summary>
        public string CompleteField { get; set; }

        /// <summary>
        /// Gets the dbField of Importance.
        /// </summary>
        public string ImportanceField { get; set; }

        /// <summary>
        /// Gets the dbField of Duration.
        /// </summary>
        public string DurationField { get; set; }

        #endregion

        #region INotifyPropertyChanged

        /// <summary>
        /// Occurs when a property value changes.
        /// </summary>
        [field: NonSerialized]
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises the PropertyChanged event.
        /// </summary>
        /// <param name="propertyName">The name of the property that has changed.</param>
        private void OnPropertyChanged(string propertyName)
        {
            // Any raised change marks the alarm dirty, including changes made by the constructors
            // and by internal recalculation.
            IsDirty = true;
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        #endregion

        #region IAlarm

        /// <summary>
        /// Gets or sets the persist var name of the priority.
        /// </summary>
        public string PriorityPersistVarName { get; set; }

        /// <summary>
        /// Gets a list of all priority.
        /// </summary>
        /// <returns></returns>
        public System.Collections.Generic.IList<string> GetPriorityList(IPersistVarRepository persistVarRepo)
        {
            // Returns null rather than an empty list when no setting name is configured; callers
            // must handle both.
            if(string.IsNullOrEmpty(PriorityPersistVarName))
            {
                return null;
            }

            var prioritys = persistVarRepo.GetPersistVar(PriorityPersistVarName);
            
            // Adds the alarm's own value to the repository's list so a value no longer configured
            // still shows; this mutates whatever list the repository returned.
            if (!prioritys.Contains(Importance))
            {
                prioritys.Add(Importance);
            }
            
            return prioritys;
        }

        /// <summary>
        /// Gets a list of all available categories.
        /// </summary>
        /// <returns></returns>
        public System.Collections.Generic.IList<Category> GetCategoryList(IPersistVarRepository persistVarRepo)
        {
            // Uses the same setting name as CategoryPersistVarName.
            var categories = persistVarRepo.GetCategories("lt_AktivitaetenTyp");

            if(!string.IsNullOrWhiteSpace(Category))
            {
                // Matching ignores case and surrounding whitespace of the alarm's category; the
                // stored category names are not trimmed.
                var existingCategory =
                    categories.Where(p => p.Name.ToLower() == Category.Trim().ToLower()).FirstOrDefault();
                if (existingCategory != null)
                {
                    existingCategory.IsChecked = true;
                }
                else
                {
                    // A category unknown to the stored list is added unchecked-as-known (isInList
                    // false) but marked checked so it still appears selected.
                    categories.Add(new Category(Category.Trim(), false, true));
                }
            }

            return categories;
        }

        /// <summary>
        /// Gets or sets the persist var name of the status.
        /// </summary>
        public string StatusPersistVarName { get; set; }

        /// <summary>
        /// Gets a list of all available status values.
        /// </summary>
        /// <param name="persistVarRepo"></param>
        /// <param name="responsible"></param>
        /// <returns></returns>
        public System.Collections.Generic.IList<string> GetStatusItems(IPersistVarRepository persistVarRepo, User responsible)
        {
            if (string.IsNullOrEmpty(StatusPersistVarName))
            {
                // Falls back to exactly the two statuses that DoneInPercent maps to 0 and 100.
                return new System.Collections.Generic.List<string>
                           {
                               Model.Status.NotStarted.ToString(), Model.Status.Complete.ToString()
                           };
            }

            var loadStatusItems = persistVarRepo.GetPersistVar(StatusPersistVarName);
            if (!string.IsNullOrEmpty(Status) && !loadStatusItems.Contains(Status))
                loadStatusItems.Add(Status);
               
            return loadStatusItems;
        }

        /// <summary>
        /// Gets a list of all available percentages.
        /// </summary>
        /// <returns></returns>
        public System.Collections.Generic.IEnumerable<int> GetPercentItems()
        {
            return new System.Collections.Generic.List<int>() {0, 100};
        }

        /// <summary>
        /// Refreshes Alarm from DB.
        /// </summary>
        /// <param name="alarmRepository"></param>
        /// <param name="taskRepository"></param>
        /// <param name="filter"></param>
        /// <returns></returns>
        public IAbstractTask Refresh(IAlarmRepository alarmRepository, ITaskRepository taskRepository, Filter filter)
        {
            // The task repository is not used; alarms are always reloaded through the alarm
            // repository.
            return Refresh(alarmRepository, filter);
        }

        /// <summary>
        /// Refreshes Alarm from DB. For compatibility with AbstractTask.
        /// </summary>
        /// <param name="alarmRepository"></param>
        /// <param name="filter"></param>
        /// <returns></returns>
        public IAlarm Refresh(IAlarmRepository alarmRepository, Filter filter)
        {
            // Returns a new instance; this object is not changed by the refresh.
            return alarmRepository.GetById(this.Id, filter);
        }

        /// <summary>
        /// Updates the alarm with the current alarm property settings to the data store.
        /// </summary>
        /// <param name="alarmRepository">The alarm repository.</param>
        /// <param name="taskRepository"></param>
        public void Update(IAlarmRepository alarmRepository, ITaskRepository taskRepository)
        {
            Update(alarmRepository);
        }

        /// <summary>
        /// Updates the alarm with the current alarm property settings to the data store.
        /// </summary>
        /// <param name="alarmRepository">The alarm repository.</param>
        public void Update(IAlarmRepository alarmRepository)
        {
            alarmRepository.Update(this);
        }
        
        private DateTime? _modifiedOn;
        /// <summary>
        /// Gets or ses the modified on property.
        /// </summary>
        /// <remarks>Modified on is the last modifation date taken directly over from the database. It will be used in the update method
        /// to track optimistic concurrency exception.</remarks>
        public DateTime? ModifiedOn 
        {  
            get { return _modifiedOn; }
            private set
            {
                if (_modifiedOn != value)
                {
                    _modifiedOn = value;
                    // Raising the event here also sets IsDirty, including during construction.
                    OnPropertyChanged("ModifiedOn");
                }
            }
        }

        #endregion

        #region IEquatable<IAlarm>

        /// <summary>
        /// Determines whether the specified <see cref="T:System.Object"/> is equal to the current <see cref="T:System.Object"/>.
        /// </summary>
        /// <returns>
        /// true if the specified object  is equal to the current object; otherwise, false.
        /// </returns>
        /// <param name="obj">The <see cref="T:System.Object"/> to compare with the current object. </param>
        /// <exception cref="T:System.NullReferenceException">
        /// The <paramref name="obj"/> parameter is null.
        /// </exception><filterpriority>2</filterpriority>
        public override bool Equals(object obj)
        {
            var u = obj as Alarm;
            if (u == null)
            {
                return false;
            }

            return Equals(u);
        }

        /// <summary>
        /// Serves as the default hash function. 
        /// </summary>
        /// <returns>
        /// A hash code for the current <see cref="T:System.Object"/>.
        /// </returns>
        /// <filterpriority>2</filterpriority>
        public override int GetHashCode()
        {
            // Equals compares content but the hash is the object's identity hash, so two equal
            // alarms can hash differently and hash-based lookups by value do not find them.
            return base.GetHashCode();
        }

        /// <summary>
        /// Determines if the compared IAlarm object does contain the same content as the current one.
        /// </summary>
        /// <param name="other"></param>
        /// <returns></returns>
        private bool Equals(Alarm other)
        {
            if (!Id.Equals(other.Id)) return false;
            if (Description != other.Description) return false;
            if (!DoneInPercent.Equals(other.DoneInPercent)) return false;
            if (!EndDate.Equals(other.EndDate)) return false;
            if (Subject != other.Subject) return false;
            // Importance is compared only when this side is non-null, so a null Importance on this
            // alarm matches any value on the other.
            if (Importance != null && !Importance.Equals(other.Importance)) return false;
            // Responsible, CreatedBy and LinkedRecord are compared null-safely, so an unset value
            // equals only another unset value.
            if (!object.Equals(Responsible, other.Responsible)) return false;
            if (!object.Equals(CreatedBy, other.CreatedBy)) return false;
            if (Status != other.Status) return false;
            if (TaskType != other.TaskType) return false;
            if (Category != other.Category) return false;
            if (!object.Equals(LinkedRecord, other.LinkedRecord)) return false;
            if (!Remind.Equals(other.Remind)) return false;
            if (!RemindTime.Equals(other.RemindTime)) return false;
            if (!IsOverdue.Equals(other.IsOverdue)) return false;

            return true;
        }

        #endregion

        #region ToString

        /// <summary>
        /// Returns a <see cref="T:System.String"/> that represents the current <see cref="T:System.Object"/>.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.String"/> that represents the current <see cref="T:System.Object"/>.
        /// </returns>
        /// <filterpriority>2</filterpriority>
        public override string ToString()
        {
            return string.Format("Alarm: Id {0}, IsDirty {1}, IsNew {2}, Responsible {3}, LinkedRecord {4}",
                                 Id, IsDirty, IsNew, Responsible, LinkedRecord);
        }

        #endregion
    }
}
