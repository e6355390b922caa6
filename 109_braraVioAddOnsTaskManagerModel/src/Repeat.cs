/*
 * Holds a recurring-task schedule (repeat type, interval, weekdays, monthly mode and end rule) and
 * turns it into a readable summary and next dates. Every setter funnels through OnPropertyChanged,
 * which marks the object dirty and also raises Summary and NextTask, since both are recomputed
 * from the fields. RepeatEndDate is the anchor the patterns are read from: its day, month and
 * weekday ordinal drive the monthly and yearly cases. RepeatCount and LastTaskDate are mutually
 * exclusive end limits, and RepeatEnd reads and sets them as one choice. GetNextTaskDate advances
 * one occurrence at a time, and NextTask calls it once from a start point.
 */
using braraVio.AddOns.TaskManager.Model.Resources.Globalization;
using System;
using System.ComponentModel;
using System.Globalization;
using System.Xml.Serialization;
using System.Linq;


namespace braraVio.AddOns.TaskManager.Model
{
    public class Repeat : INotifyPropertyChanged
    {
        /// <summary>
        /// The RepeatBy initializer sets DayOfMonth, whose setter also clears DayOfWeek. Initialize
        /// has to run after both children are assigned so its handlers attach to these instances.
        /// </summary>
        public Repeat()
        {
            RepeatOn = new Weekdays();
            RepeatBy = new RepeatBy
            {
                DayOfMonth = true
            };
            Initialize();
            // Assigning the children through their setters raised change events and set IsDirty,
            // so it is cleared last to leave a new instance clean.
            IsDirty = false;
        }

        #region Properties

        private RepeatType _repeatType;
        /// <summary>
        /// Selects the branch Summary, NextTask and GetNextTaskDate take; On_weekdays, Every_M_W_F
        /// and Every_T_T fix the days and ignore RepeatEvery when the next date is computed.
        /// </summary>
        public RepeatType RepeatType
        {
            get { return _repeatType; }
            set
            {
                // Equal values return early, so no event fires and IsDirty stays unchanged; the
                // same guard appears in every setter.
                if (_repeatType == value)
                    return;

                _repeatType = value;
                OnPropertyChanged("RepeatType");
            }
        }

        private int _repeatEvery;
        /// <summary>
        /// Interval in days, weeks, months or years depending on RepeatType; RepeatEnd raises 0 to
        /// 1 when it picks a date limit, but nothing else bounds it.
        /// </summary>
        public int RepeatEvery
        {
            get { return _repeatEvery; }
            set
            {
                if (_repeatEvery == value)
                    return;

                _repeatEvery = value;
                OnPropertyChanged("RepeatEvery");
            }
        }

        private Weekdays _repeatOn;
        public Weekdays RepeatOn
        {
            get { return _repeatOn; }
            set
            {
                // Initialize subscribes only to the instance held when it runs, so a replacement
                // assigned here does not forward its own changes until Initialize is called again.
                if (_repeatOn == value)
                    return;

                _repeatOn = value;
                OnPropertyChanged("RepeatOn");
            }
        }

        private RepeatBy _repeatBy;
        public RepeatBy RepeatBy
        {
            get { return _repeatBy; }
            set
            {
                if (_repeatBy == value)
                    return;

                _repeatBy = value;
                OnPropertyChanged("RepeatBy");
            }
        }

        /// <summary>
        /// Summary and GetNextTaskDate never read this value; DurationInDays derives it from
        /// RepeatEndDate.
        /// </summary>
        private DateTime _repeatStartDate;
        public DateTime RepeatStartDate
        {
            get { return _repeatStartDate; }
            set
            {
                if (_repeatStartDate == value)
                    return;

                _repeatStartDate = value;
                OnPropertyChanged("RepeatStartDate");
            }
        }

        /// <summary>
        /// Anchor of the pattern: monthly and yearly summaries and next dates take its day, month
        /// and weekday ordinal, and NextTask starts from it when RepeatInfo is null.
        /// </summary>
        private DateTime _repeatEndDate;
        public DateTime RepeatEndDate
        {
            get { return _repeatEndDate; }
            set
            {
                if (_repeatEndDate == value)
                    return;

                _repeatEndDate = value;
                OnPropertyChanged("RepeatEndDate");
                // The count is cleared and RepeatCount and RepeatEnd are raised so bound views
                // see that it was dropped.
                _repeatCount = 0;
                OnPropertyChanged("RepeatCount");
                OnPropertyChanged("RepeatEnd");
            }
        }

        /// <summary>
        /// Span that fixes RepeatStartDate relative to RepeatEndDate.
        /// </summary>
        private int _durationInDays;
        public int DurationInDays
        {
            get { return _durationInDays; }
            set
            {
                if (_durationInDays == value)
                    return;
                else
                    _durationInDays = value;
                OnPropertyChanged("DurationInDays");


                // Counts back from RepeatEndDate: an end on the 10th with DurationInDays 3 gives a
                // start on the 7th. The assignment goes through the RepeatStartDate setter, so
                // that raises its own event. Changing RepeatEndDate later does not move the start.
                RepeatStartDate = RepeatEndDate.AddDays(-this._durationInDays);
            }
        }

        /// <summary>
        /// Inclusive last date an occurrence may fall on; GetNextTaskDate returns null past it, and
        /// null means no date limit.
        /// </summary>
        private DateTime? _lastTaskDate;
        public DateTime? LastTaskDate
        {
            get { return _lastTaskDate; }
            set
            {
                if (_lastTaskDate == value)
                    return;

                _lastTaskDate = value;
                OnPropertyChanged("LastTaskDate");

                // A date limit and a count limit exclude each other, so setting either clears the
                // other. Setting this one to null therefore clears both and leaves RepeatEnd at
                // Never.
                _repeatCount = 0;
                OnPropertyChanged("RepeatCount");
                OnPropertyChanged("RepeatEnd");
            }
        }

        /// <summary>
        /// Number of occurrences before the series ends, with zero meaning no count limit;
        /// GetNextTaskDate does not check it.
        /// </summary>
        private int _repeatCount;
        public int RepeatCount
        {
            get { return _repeatCount; }
            set
            {
                if (_repeatCount == value)
                    return;

                _repeatCount = value;
                OnPropertyChanged("RepeatCount");
                // The field is written directly so the LastTaskDate setter does not clear the
                // count that was just set.
                _lastTaskDate = null;
                OnPropertyChanged("LastTaskDate");
                OnPropertyChanged("RepeatEnd");
            }
        }
        #endregion

        #region UI Helpers (Read Only)
        /// <summary>
        /// Concatenates localized Strings fragments in the order pattern, days, end rule; a
        /// RepeatType without a case yields an empty pattern part.
        /// </summary>
        [XmlIgnore]
        public string Summary
        {
            get
            {
                string result = string.Empty;

                switch (RepeatType)
                {
                    case RepeatType.Daily:
                        // An interval of 1 uses the plain wording; otherwise the interval fills
                        // the format, so RepeatEvery 3 gives the every-N-days text with 3.
                        result = RepeatEvery == 1 ? Strings.Summary_Daily : string.Format(Strings.Summary_EveryNDays, RepeatEvery);
                        break;
                    case RepeatType.On_weekdays:
                        result = Strings.Summary_Weekly + Strings.On_an + Strings.Summary_WorkDays;
                        break;
                    case RepeatType.Every_M_W_F:
                        result = Strings.Summary_Weekly + Strings.On_am + Strings.Summary_MWF;
                        break;
                    case RepeatType.Every_T_T:
                        result = Strings.Summary_Weekly + Strings.On_am + Strings.Summary_TT;
                        break;
                    case RepeatType.Every_week:
                        result = RepeatEvery == 1 ? Strings.Summary_Weekly : string.Format(Strings.Summary_EveryNWeeks, RepeatEvery);
                        // Named sets of days are checked before single days so they get a group
                        // phrase instead of a list.
                        if (RepeatOn.Equals(Weekdays.AllDays))
                        {
                            result += Strings.On_an + Strings.Summary_allDays;
                        }
                        else if (RepeatOn.Equals(Weekdays.WorkDays))
                        {
                            result += Strings.On_an + Strings.Summary_WorkDays;
                        }
                        else if (RepeatOn.Equals(Weekdays.Weekend))
                        {
                            result += Strings.On_am + Strings.Summary_weekend;
                        }
                        else
                        {
                            // Each chosen day is appended, Monday to Sunday, as the current
                            // culture's day name plus ", ", and the Substring drops the trailing
                            // separator.
                            result += Strings.On_am;
                            if (RepeatOn.Monday)
                                result += CultureInfo.CurrentCulture.DateTimeFormat.GetDayName(DayOfWeek.Monday) + ", ";
                            if (RepeatOn.Tuesday)
                                result += CultureInfo.CurrentCulture.DateTimeFormat.GetDayName(DayOfWeek.Tuesday) + ", ";
                            if (RepeatOn.Wednesday)
                                result += CultureInfo.CurrentCulture.DateTimeFormat.GetDayName(DayOfWeek.Wednesday) + ", ";
                            if (RepeatOn.Thursday)
                                result += CultureInfo.CurrentCulture.DateTimeFormat.GetDayName(DayOfWeek.Thursday) + ", ";
                            if (RepeatOn.Friday)
                                result += CultureInfo.CurrentCulture.DateTimeFormat.GetDayName(DayOfWeek.Friday) + ", ";
                            if (RepeatOn.Saturday)
                                result += CultureInfo.CurrentCulture.DateTimeFormat.GetDayName(DayOfWeek.Saturday) + ", ";
                            if (RepeatOn.Sunday)
                                result += CultureInfo.CurrentCulture.DateTimeFormat.GetDayName(DayOfWeek.Sunday) + ", ";
                            result = result.Substring(0, result.Length - 2);
                        }

                        break;
                    case RepeatType.Every_month:
                        result = RepeatEvery == 1 ? Strings.Summary_MonthlyOn : string.Format(Strings.Summary_EveryNMonthsOn, RepeatEvery);

                        if (RepeatBy.DayOfMonth)
                        {
                            // Day-of-month mode appends the anchor's day number followed by a
                            // period.
                            result = string.Format("{0}{1}.", result, RepeatEndDate.Day);
                        }
                        else if (RepeatBy.DayOfWeek)
                        {
                            // Counts how many 7-day steps back from RepeatEndDate stay in its
                            // month, which is the weekday's ordinal in the month. For the 15th,
                            // steps of 0, 7 and 14 days stay and 21 leaves, so week is 3 (third);
                            // days 29 to 31 give 5, reported as last.
                            var week = 0;
                            for (int currentMonth = RepeatEndDate.Month; RepeatEndDate.Month == currentMonth; week++, currentMonth = RepeatEndDate.AddDays(-week * 7).Month)
                            {
                                //do nothing
                            }
                            switch (week)
                            {
                                case 1:
                                    result += Strings.Summary_first;
                                    break;
                                case 2:
                                    result += Strings.Summary_second;
                                    break;
                                case 3:
                                    result += Strings.Summary_third;
                                    break;
                                case 4:
                                    result += Strings.Summary_forth;
                                    break;
                                case 5:
                                    result += Strings.Summary_last;
                                    break;
                            }
                            result += CultureInfo.CurrentCulture.DateTimeFormat.GetDayName(RepeatEndDate.DayOfWeek);
                        }
                        break;
                    case RepeatType.Every_year:
                        result = RepeatEvery == 1 ? Strings.Summary_YearlyOn : string.Format(Strings.Summary_EveryNYearsOn, RepeatEvery);
                        // Yearly text ends with the anchor's day and month, written as day.month.
                        result = string.Format("{0}{1}.{2}", result, RepeatEndDate.Day, RepeatEndDate.Month);
                        break;
                }

                // LastTaskDate has a value in the OnExactDate branch, because RepeatEnd reports
                // OnExactDate only when it does.
                if (RepeatEnd == RepeatEndEnum.AfterFewAppearances)
                {
                    result += string.Format(Strings.Summary_times, RepeatCount);
                }
                else if (RepeatEnd == RepeatEndEnum.OnExactDate)
                {
                    result += Strings.Summary_to + LastTaskDate.Value.Date.ToLongDateString();
                }
                return result;
            }
        }

        /// <summary>
        /// Returns the next occurrence as a long date in the current culture, or an empty string
        /// when GetNextTaskDate gives null. With no RepeatInfo it steps one period back from
        /// RepeatEndDate so the anchor itself can come out first; otherwise it continues from
        /// LastDueDate.
        /// </summary>
        [XmlIgnore]
        public string NextTask
        {
            get
            {
                DateTime? currentDate = null;
                if (RepeatInfo == null)
                {
                    if (RepeatType == RepeatType.Every_month)
                    {
                        currentDate = GetNextTaskDate(RepeatEndDate.AddMonths(-RepeatEvery));
                    }
                    else if (RepeatType == RepeatType.Every_year)
                    {
                        currentDate = GetNextTaskDate(RepeatEndDate.AddYears(-RepeatEvery));
                    }
                    else if (RepeatType == RepeatType.Daily)
                    {
                        currentDate = GetNextTaskDate(RepeatEndDate.AddDays(-RepeatEvery));
                    }
                    else
                    {
                        // Weekly-style types step back 7*(RepeatEvery-1)+1 days, which is 1 day
                        // when RepeatEvery is 1 and 8 when it is 2, so the search starts before
                        // the anchor.
                        currentDate = GetNextTaskDate(RepeatEndDate.AddDays(-(7 * (RepeatEvery - 1) + 1)));
                    }
                }
                else
                {
                    currentDate = GetNextTaskDate(RepeatInfo.LastDueDate);
                }

                if (currentDate.HasValue)
                {
                    return currentDate.Value.Date.ToLongDateString();
                }
                else
                {
                    return string.Empty;
                }
            }
        }

        /// <summary>
        /// A positive count takes precedence over a date; with neither limit set the result is
        /// Never.
        /// </summary>
        [XmlIgnore]
        public RepeatEndEnum RepeatEnd
        {
            get
            {
                if (RepeatCount > 0)
                    return RepeatEndEnum.AfterFewAppearances;
                else if (LastTaskDate.HasValue)
                    return RepeatEndEnum.OnExactDate;
                else
                    return RepeatEndEnum.Never;
            }
            // Writes the fields directly instead of using the RepeatCount and LastTaskDate
            // setters, and raises all three names once at the end. Choosing a limit fills a
            // default: 10 appearances, or a date 10 periods after RepeatEndDate.
            set
            {
                if (RepeatEnd == value)
                    return;

                if (value == RepeatEndEnum.Never)
                {
                    _repeatCount = 0;
                    _lastTaskDate = null;
                }
                else if (value == RepeatEndEnum.AfterFewAppearances)
                {
                    _lastTaskDate = null;
                    _repeatCount = 10;
                }
                else if (value == RepeatEndEnum.OnExactDate)
                {
                    _repeatCount = 0;

                    // An interval of 0 would put the default date on RepeatEndDate itself, so it
                    // is raised to 1 first, which also raises RepeatEvery.
                    if (RepeatEvery == 0)
                        RepeatEvery = 1;

                    // Example: Daily with RepeatEvery 2 and RepeatEndDate on the 1st of a 31-day
                    // month gives the 21st; the weekly types add 70 days per interval.
                    if (RepeatType == RepeatType.Daily)
                        _lastTaskDate = RepeatEndDate.AddDays(10 * RepeatEvery);
                    else if (
                        RepeatType == RepeatType.Every_M_W_F
                        || RepeatType == RepeatType.Every_T_T
                        || RepeatType == RepeatType.Every_week
                        || RepeatType == RepeatType.On_weekdays
                        )
                        _lastTaskDate = RepeatEndDate.AddDays(7 * 10 * RepeatEvery);
                    else if (RepeatType == RepeatType.Every_month)
                        _lastTaskDate = RepeatEndDate.AddMonths(10 * RepeatEvery);
                    else if (RepeatType == RepeatType.Every_year)
                        _lastTaskDate = RepeatEndDate.AddYears(10 * RepeatEvery);
                }
                OnPropertyChanged("RepeatCount");
                OnPropertyChanged("LastTaskDate");
                OnPropertyChanged("RepeatEnd");
            }
        }

        /// <summary>
        /// Not serialized and set from outside; when present, NextTask continues from its
        /// LastDueDate instead of RepeatEndDate.
        /// </summary>
        [XmlIgnore]
        public RepeatInfo RepeatInfo { get; set; }
        #endregion

        #region Public Methods
        /// <summary>
        /// Forwards changes inside RepeatOn and RepeatBy as changes of this object, which marks it
        /// dirty and refreshes Summary and NextTask. It attaches to the instances held at the time
        /// of the call, and each call adds another subscription.
        /// </summary>
        public void Initialize()
        {
            RepeatOn.PropertyChanged += new PropertyChangedEventHandler(RepeatOn_PropertyChanged);
            RepeatBy.PropertyChanged += new PropertyChangedEventHandler(RepeatBy_PropertyChanged);
        }

        /// <summary>
        /// Clears the flag directly, raising no event.
        /// </summary>
        public void ResetDirtyFlag()
        {
            _isDirty = false;
        }

        /// <summary>
        /// Computes the occurrence after lastTaskDate for the current RepeatType, then applies only
        /// the inclusive LastTaskDate limit; RepeatCount is not consulted. Returns null for a type
        /// without a case, for Every_week with no selected days, or when the result passes
        /// LastTaskDate.
        /// </summary>
        public DateTime? GetNextTaskDate(DateTime lastTaskDate)
        {
            DateTime currentDate;
            switch (RepeatType)
            {
                case RepeatType.Daily:
                    currentDate = lastTaskDate.AddDays(RepeatEvery);
                    break;
                // Fixed-day types move one day at a time to the next allowed weekday, so a Friday
                // goes to the following Monday.
                case RepeatType.On_weekdays:
                    currentDate = lastTaskDate.AddDays(1);
                    while (currentDate.DayOfWeek == DayOfWeek.Saturday || currentDate.DayOfWeek == DayOfWeek.Sunday)
                        currentDate = currentDate.AddDays(1);
                    break;
                case RepeatType.Every_M_W_F:
                    // Skipping weekends, Tuesdays and Thursdays leaves Monday, Wednesday and
                    // Friday; a Wednesday advances to Friday.
                    currentDate = lastTaskDate.AddDays(1);
                    while (
                        currentDate.DayOfWeek == DayOfWeek.Saturday
                        || currentDate.DayOfWeek == DayOfWeek.Sunday
                        || currentDate.DayOfWeek == DayOfWeek.Tuesday
                        || currentDate.DayOfWeek == DayOfWeek.Thursday
                        )
                        currentDate = currentDate.AddDays(1);
                    break;
                case RepeatType.Every_T_T:
                    currentDate = lastTaskDate.AddDays(1);
                    while (currentDate.DayOfWeek != DayOfWeek.Tuesday && currentDate.DayOfWeek != DayOfWeek.Thursday)
                        currentDate = currentDate.AddDays(1);
                    break;
                case RepeatType.Every_week:
                    // Steps back to the nearest selected weekday, so that is the position the loop
                    // continues from. If SelectedWeekdays is empty, there is no next date.
                    if (!RepeatOn.SelectedWeekdays.Any())
                        return null;
                    while (RepeatOn.SelectedWeekdays.IndexOf(lastTaskDate.DayOfWeek) < 0)
                        lastTaskDate = lastTaskDate.AddDays(-1);
                    // DayOfWeek counts Sunday as 0, so weeks run Sunday to Saturday, and First and
                    // Last are used as the earliest and latest chosen days. At or past the last
                    // one it jumps to the Sunday RepeatEvery weeks ahead, then forward to the
                    // first chosen day: Monday and Thursday every 2 weeks, from a Thursday, adds
                    // 14-4 days to a Sunday, then 1 for Monday.
                    if (lastTaskDate.DayOfWeek >= RepeatOn.SelectedWeekdays.Last())
                        currentDate = lastTaskDate.AddDays(7 * RepeatEvery - (int)lastTaskDate.DayOfWeek).AddDays((int)RepeatOn.SelectedWeekdays.First());
                    else
                        currentDate = lastTaskDate.AddDays((int)RepeatOn.SelectedWeekdays[RepeatOn.SelectedWeekdays.IndexOf(lastTaskDate.DayOfWeek) + 1] - (int)lastTaskDate.DayOfWeek);
                    break;
                case RepeatType.Every_month:
                    if (RepeatBy.DayOfMonth)
                    {
                        // For anchor days 29 to 31 the target is the anchor day, or the month's
                        // last day if the month is shorter. It is recomputed from the anchor each
                        // time because AddMonths clamps to the month end, and a date clamped to
                        // the 28th would stay on the 28th in later months.
                        if (RepeatEndDate.Day > 28)
                        {
                            currentDate = new DateTime(lastTaskDate.AddMonths(RepeatEvery).Year, lastTaskDate.AddMonths(RepeatEvery).Month, 1);
                            var days = 1;
                            // Walks back from the month's last day until it is not past the anchor
                            // day: anchor 30 in a 31-day month stops on the 30th after two steps,
                            // and a 28-day month stops on the 28th at once.
                            while (currentDate.AddMonths(1).AddDays(-days).Day > RepeatEndDate.Day)
                            {
                                days++;
                            }
                            currentDate = currentDate.AddMonths(1).AddDays(-days);
                        }
                        else
                            currentDate = lastTaskDate.AddMonths(RepeatEvery);
                    }
                    else
                    {
                        // Day-of-week mode uses the same ordinal count as Summary, so a second
                        // Tuesday gives week 2 and days 29 to 31 give 5, meaning last.
                        var week = 0;
                        var day = RepeatEndDate.DayOfWeek;
                        for (int currentMonth = RepeatEndDate.Month; RepeatEndDate.Month == currentMonth; week++, currentMonth = RepeatEndDate.AddDays(-week * 7).Month)
                        {
                            //do nothing
                        }
                        currentDate = new DateTime(lastTaskDate.AddMonths(RepeatEvery).Year, lastTaskDate.AddMonths(RepeatEvery).Month, 1);
                        // Ordinals 1 to 4 take the first matching weekday of the target month and
                        // add whole weeks, so week 2 adds 7 days.
                        if (week < 5)
                        {
                            while (currentDate.DayOfWeek != day)
                                currentDate = currentDate.AddDays(1);

                            currentDate = currentDate.AddDays(7 * (week - 1));
                        }
                        else
                        {
                            // Ordinal 5 starts at the target month's last day and walks back to
                            // the weekday, so it always stays in that month.
                            currentDate = currentDate.AddMonths(1).AddDays(-1);
                            while (currentDate.DayOfWeek != day)
                            {
                                currentDate = currentDate.AddDays(-1);
                            }
                        }
                    }
                    break;
                case RepeatType.Every_year:
                    currentDate = lastTaskDate.AddYears(RepeatEvery);
                    break;
                default:
                    return null;
            }
            // The limit is inclusive: a date equal to LastTaskDate is still returned.
            if (!LastTaskDate.HasValue || currentDate <= LastTaskDate.Value)
                return currentDate;
            else
                return null;
        }

        #endregion

        #region Private Methods
        /// <summary>
        /// Re-raises a child change under this object's property name, which also marks it dirty
        /// and raises Summary and NextTask.
        /// </summary>
        void RepeatOn_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged("RepeatOn");
        }

        void RepeatBy_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged("RepeatBy");
        }
        #endregion

        #region INotifyPropertyChanged properties and methods
        /// <summary>
        /// Set by OnPropertyChanged and cleared only by the constructor and ResetDirtyFlag; not
        /// serialized.
        /// </summary>
        private bool _isDirty;
        [XmlIgnore]
        public bool IsDirty
        {
            get { return _isDirty; }
            private set { _isDirty = value; }
        }

        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Every change marks the object dirty, even with no subscribers, and also raises Summary
        /// and NextTask because both read almost every field.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            IsDirty = true;
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
                PropertyChanged(this, new PropertyChangedEventArgs("Summary"));
                PropertyChanged(this, new PropertyChangedEventArgs("NextTask"));
            }
        }
        #endregion
    }
}
