/*
 * Holds the options for a task list and turns them into a composite task specification. Every
 * guarded setter first raises FilterChanging through CancelPropertyChanging, where a handler can
 * veto the change. It then stores the value and raises FilterChanged, and last raises
 * PropertyChanged whether or not anything changed. GetSpecification reads the current state and
 * chains conditions with And, and FilterDescription builds display text from the same state.
 * SaveFilterSettings and LoadFilterSettings copy a subset of the options to and from application
 * settings, and loading goes through the same guarded setters.
 */
using System;
using System.ComponentModel;
using braraVio.AddOns.TaskManager.Model.EventArguments;
using braraVio.AddOns.TaskManager.Model.Properties;
using braraVio.AddOns.TaskManager.Model.Resources.Globalization;
using braraVio.AddOns.TaskManager.Model.Specifications;
 
namespace braraVio.AddOns.TaskManager.Model
{
    [Serializable]
    public class Filter : INotifyPropertyChanged
    {
        /// <summary>
        /// The event backing fields are left out of serialization, so subscribers are never written
        /// out and a deserialized filter starts with no handlers attached.
        /// </summary>
        [field: NonSerialized]
        public event EventHandler<EventArgs> FilterChanged;
        [field: NonSerialized]
        public event EventHandler<FilterChangingEventArgs> FilterChanging;
 
        /// <summary>
        /// Starts with user and group tasks shown, completed and delegated tasks hidden, and the
        /// user-defined date at today's midnight. No handler can be attached yet, so none of these
        /// setters can be vetoed.
        /// </summary>
        public Filter()
        {
            ShowUserTasks = true;
            ShowCompletedTasks = false;
            ShowGroupTasks = true;
            ShowDelegatedTasks = false;
            UpcomingTasksUserDefDate = DateTime.Now.Date;
        }
 
        private bool _showUserTasks;
        public bool ShowUserTasks
        {
            get
            {
                return _showUserTasks;
            }
            // Private setter: outside code flips this through ToggleShowUserTasks, or sets it
            // indirectly through ShowRemindTasksOnly and LoadFilterSettings.
            private set
            {
                // A change is applied only when the value differs and no FilterChanging handler
                // sets Cancel. The PropertyChanged call below runs either way, so a repeated or
                // vetoed set still notifies listeners, who then see the value that was kept.
                if (_showUserTasks != value && !CancelPropertyChanging())
                {
                    _showUserTasks = value;
                    OnFilterChanged();
                }
                OnPropertyChanged("ShowUserTasks");
            }
        }
 
        private bool _showCompletedTasks;
        public bool ShowCompletedTasks
        {
            get
            {
                return _showCompletedTasks;
            }
            private set
            {
                if (_showCompletedTasks != value && !CancelPropertyChanging())
                {
                    _showCompletedTasks = value;
                    OnFilterChanged();
                }
                OnPropertyChanged("ShowCompletedTasks");
            }
        }
 
        private bool _showGroupTasks;
        public bool ShowGroupTasks
        {
            get
            {
                return _showGroupTasks;
            }
            private set
            {
                if (_showGroupTasks != value && !CancelPropertyChanging())
                {
                    _showGroupTasks = value;                 
                    OnFilterChanged();
                }
                OnPropertyChanged("ShowGroupTasks");
            }
        }
 
        private bool _showDelegatedTasks;
        public bool ShowDelegatedTasks
        {
            get 
            { 
                return _showDelegatedTasks; 
            }
            private set
            {
                if (_showDelegatedTasks != value && !CancelPropertyChanging())
                {
                    _showDelegatedTasks = value;
                    OnFilterChanged();
                }
                OnPropertyChanged("ShowDelegatedTasks");
            }
        }
  
        private int _showUpcomingTasks;
        public int ShowUpcomingTasks
        {
            get 
            { 
                return _showUpcomingTasks; 
            }
            set
            {
                // Unlike the four task flags, this setter is public, but it is guarded the same
                // way.
                if (_showUpcomingTasks != value && !CancelPropertyChanging())
                {
                    _showUpcomingTasks = value;
                    OnFilterChanged();
                }
 
                // The mode flags are recomputed from the stored field, not from value, so a vetoed
                // change re-derives them from the old number. Exactly one flag ends up true: -1
                // gives Today, 7 NextWeek, 30 NextMonth, 0 All, and any other number UserDef. For
                // example, 14 sets UpcomingTasksUserDef.
                UpcomingTasksAll = false;
                UpcomingTasksToday = false;
                UpcomingTasksNextWeek = false;
                UpcomingTasksNextMonth = false;
                UpcomingTasksUserDef = false;
 
                if (_showUpcomingTasks == -1)
                {
                    UpcomingTasksToday = true;
                }
                else if (_showUpcomingTasks == 7)
                {
                    UpcomingTasksNextWeek = true;
                }
                else if (_showUpcomingTasks == 30)
                {
                    UpcomingTasksNextMonth = true;
                }
                else if (_showUpcomingTasks != 0)
                {
                    UpcomingTasksUserDef = true;
                }
                else
                {
                    UpcomingTasksAll = true;
                }

                // A positive n gives today plus n days, and a negative n gives today plus n+1
                // days, so -1 yields today. For example, 7 set on a Monday gives the next Monday
                // at midnight. For 0 the previous date is left as it is.
                if (_showUpcomingTasks > 0)
                    UpcomingTasksUserDefDate = DateTime.Now.AddDays(_showUpcomingTasks).Date;
                else if (_showUpcomingTasks < 0)
                    UpcomingTasksUserDefDate = DateTime.Now.AddDays(_showUpcomingTasks + 1).Date;

                OnPropertyChanged("ShowUpcomingTasks");
            }
        }
        /// <summary>
        /// These flags and the date are written only by the ShowUpcomingTasks setter and raise no
        /// events of their own.
        /// </summary>
        public bool UpcomingTasksAll { get; private set; }
        public bool UpcomingTasksToday { get; private set; }
        public bool UpcomingTasksNextWeek { get; private set; }
        public bool UpcomingTasksNextMonth { get; private set; }
        public bool UpcomingTasksUserDef { get; private set; }
        public DateTime UpcomingTasksUserDefDate { get; private set; }
        /// <summary>
        /// A plain stored number with no link to ShowUpcomingTasks; only save and load touch it in
        /// this class.
        /// </summary>
        public int UpcomingTasksUserDefValue { get; set; }
 
        private User _showForResponsibleUser;
        public User ShowForResponsibleUser
        {
            get 
            {
                return _showForResponsibleUser; 
            }
            set
            {
                if (_showForResponsibleUser != value && !CancelPropertyChanging())
                {
                    // The responsible user and the responsible group exclude each other. A named
                    // group is reset to Group.EmptyGroup() by writing the field directly, so no
                    // events fire for the group itself.
                    if (ShowForResponsibleGroup != null && !string.IsNullOrEmpty(ShowForResponsibleGroup.Name))
                    {
                        _showForResponsibleGroup = Group.EmptyGroup();
                    }
                    _showForResponsibleUser = value;
                    OnFilterChanged();
                }
                OnPropertyChanged("ShowForResponsibleUser");
            }
        }
 
        private Group _showForResponsibleGroup;
        public Group ShowForResponsibleGroup
        {
            get 
            { 
                return _showForResponsibleGroup; 
            }
            set
            {
                // Group defines no == operator, so != compares references. Assigning a new Group
                // with the same name therefore still counts as a change.
                if (_showForResponsibleGroup != value && !CancelPropertyChanging())
                {
                    // This mirrors the user setter: a named user is reset to User.EmptyUser()
                    // through the field, without events.
                    if (ShowForResponsibleUser != null && !string.IsNullOrEmpty(ShowForResponsibleUser.Name))
                    {
                        _showForResponsibleUser = User.EmptyUser();
                    }
                    _showForResponsibleGroup = value;
                    OnFilterChanged();
                }
                OnPropertyChanged("ShowForResponsibleGroup");
            }
        }

        private string _showForSpecifiedCategories;
        public string ShowForSpecifiedCategories
        {
            get
            {
                return _showForSpecifiedCategories;
            }
            set
            {
                // The values are compared with Task.CategoriesEquals rather than string equality,
                // so values it treats as equal raise neither FilterChanging nor FilterChanged.
                if (!Task.CategoriesEquals(_showForSpecifiedCategories, value) && !CancelPropertyChanging())
                {
                    _showForSpecifiedCategories = value;
                    OnFilterChanged();
                }
                OnPropertyChanged("ShowForSpecifiedCategories");
            }
        }

        /// <summary>
        /// True only while FilterChanging handlers run inside CancelPropertyChanging.
        /// </summary>
        public bool IsFilterChanging { get; private set; }

        private bool _showRemindTasksOnly;
        public bool ShowRemindTasksOnly
        {
            get
            {
                return _showRemindTasksOnly;
            }
            set
            {
                // The value is stored without the guard or any event. Setting true forces user,
                // group and completed tasks on and delegated tasks off through their guarded
                // setters, and a handler can veto each of these. Setting false leaves the four
                // flags as they are.
                _showRemindTasksOnly = value;
                if (value)
                {
                    ShowUserTasks = true;
                    ShowGroupTasks = true;
                    ShowCompletedTasks = true;
                    ShowDelegatedTasks = false;
                }
            }
        }

        public int ReminderCheckPeriod { get; set; }

        #region INotifyPropertyChanged Members
 
        [field: NonSerialized]
        public event PropertyChangedEventHandler PropertyChanged;
 
        /// <summary>
        /// Raises PropertyChanged with an empty property name, which under the
        /// INotifyPropertyChanged convention signals that all properties may have changed.
        /// </summary>
        public void OnPropertyChanged(string name)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(string.Empty));
        }
 
        #endregion
 
        /// <summary>
        /// Called only after a new value has actually been stored.
        /// </summary>
        private void OnFilterChanged()
        {
            if (FilterChanged != null)
                FilterChanged(this, EventArgs.Empty);
        }
 
        /// <summary>
        /// Starts from a responsible-group specification when a named group is set, and otherwise
        /// from a responsible-user one. It then narrows that with And for the remind-only mode, for
        /// each hidden kind of task and for a nonzero upcoming window.
        /// </summary>
        public CompositeTaskSpecification GetSpecification()
        {
            CompositeTaskSpecification specification = null;
            if (ShowForResponsibleGroup != null && !string.IsNullOrEmpty(ShowForResponsibleGroup.Name))
            {
                specification = new ResponsibleGroupTaskSpecification(ShowForResponsibleGroup, ShowUserTasks);
            }
            if (specification == null)
            {
                specification = new ResponsibleTaskSpecification(ShowForResponsibleUser);
            }

            if (ShowRemindTasksOnly)
            {
                specification = specification.And(new RemindTaskSpecification());
            }

            if (!ShowUserTasks)
            {
                specification = specification.And(new UserTaskSpecification(ShowForResponsibleUser));
            }
            // The group condition is added only when both group and delegated tasks are hidden.
            // When only group tasks are hidden, ShowGroupTasks is passed into the delegated
            // condition instead.
            if (!ShowGroupTasks && !ShowDelegatedTasks)
            {
                specification = specification.And(new GroupTaskSpecification());
            }
            if (!ShowDelegatedTasks)
            {
                specification = specification.And(new DelegatedTaskSpecification(ShowForResponsibleUser, ShowGroupTasks));
            }
            if (!ShowCompletedTasks)
            {
                specification = specification.And(new NotCompleteTaskSpecification(ShowForResponsibleUser));
            }

            if (ShowUpcomingTasks != 0)
            {
                specification = specification.And(new UpcomingTaskSpecification(ShowUpcomingTasks));
            }

            // The category condition is always added, whatever ShowForSpecifiedCategories holds,
            // including null or an empty string.
            specification = specification.And(new CategoryTaskSpecification(ShowForSpecifiedCategories, Strings.Category_None));
 
            return specification;
        }
 
        /// <summary>
        /// The toggles are the public way to flip the four flags that have private setters. Each
        /// goes through the guarded setter, so a FilterChanging handler can leave the flag
        /// unchanged.
        /// </summary>
        public void ToggleShowUserTasks()
        {
            ShowUserTasks = !ShowUserTasks;
        }
 
        public void ToggleShowCompletedTasks()
        {
            ShowCompletedTasks = !ShowCompletedTasks;
        }
 
        public void ToggleShowGroupTasks()
        {
            ShowGroupTasks = !ShowGroupTasks;
        }
 
        public void ToggleShowDelegatedTasks()
        {
            ShowDelegatedTasks = !ShowDelegatedTasks;
        }
 
        public string FilterDescription
        {
            get
            {
                string userTasks;
                string completedTasks;
                string groupTasks;
                string delegatedTasks;
                string showResponsible = string.Empty;
 
                if (ShowUserTasks)
                {
                    userTasks = Strings.FilterDescription_ShowUserTasks;
                }
                else
                {
                    userTasks = Strings.FilterDescription_NotShowUserTasks;
                }
 
                if (ShowGroupTasks)
                {
                    groupTasks = Strings.FilterDescription_ShowGroupTasks;
                }
                else
                {
                    groupTasks = Strings.FilterDescription_NotShowGroupTasks;
                }
 
                if (ShowCompletedTasks)
                {
                    completedTasks = Strings.FilterDescription_ShowCompletedTasks;
                }
                else
                {
                    completedTasks = Strings.FilterDescription_NotShowCompletedTasks;
                }
 
                if (ShowDelegatedTasks)
                {
                    delegatedTasks = Strings.FilterDescription_ShowDelegatedTasks;
                }
                else
                {
                    delegatedTasks = Strings.FilterDescription_NotShowDelegatedTasks;
                }
 
                // A named group takes precedence. Otherwise the user's FullName is appended, which
                // requires ShowForResponsibleUser to be non-null.
                if (ShowForResponsibleGroup != null && !string.IsNullOrEmpty(ShowForResponsibleGroup.Name))
                {
                    showResponsible = Strings.FilterDescription_ShowForResponsibleGroup + ShowForResponsibleGroup.Name;
                }
                if (string.IsNullOrEmpty(showResponsible))
                {
                    showResponsible = Strings.FilterDescription_ShowForResponsibleUser + ShowForResponsibleUser.FullName;
                }
 
                // The parts are joined in a fixed order (user, group, completed, delegated,
                // responsible) with no separator added here.
                return userTasks + groupTasks + completedTasks + delegatedTasks + showResponsible;
            }
        }
 
        /// <summary>
        /// Each call creates fresh arguments, so an earlier veto never carries over. The method
        /// returns false when no handler is attached.
        /// </summary>
        private bool CancelPropertyChanging()
        {
            IsFilterChanging = true;
            var e = new FilterChangingEventArgs();
            if (FilterChanging != null)
                FilterChanging(this, e);
            IsFilterChanging = false;
            return e.Cancel;
        }
 
        /// <summary>
        /// Persists only these seven values. The responsible user or group, ShowRemindTasksOnly and
        /// ReminderCheckPeriod are not written.
        /// </summary>
        public void SaveFilterSettings()
        {
            Settings.Default.ShowCompletedTasks = ShowCompletedTasks;
            Settings.Default.ShowDelegatedTasks = ShowDelegatedTasks;
            Settings.Default.ShowUserTasks = ShowUserTasks;
            Settings.Default.ShowGroupTasks = ShowGroupTasks;
            Settings.Default.ShowForSpecifiedCategories = ShowForSpecifiedCategories;
            Settings.Default.ShowUpcomingTasks = ShowUpcomingTasks;
            Settings.Default.UpcomingTasksUserDefValue = UpcomingTasksUserDefValue;
            Settings.Default.Save();
        }
 
        /// <summary>
        /// Loading goes through the setters, so each loaded value can fire FilterChanging and
        /// FilterChanged or be vetoed. ShowUpcomingTasks re-derives its mode flags and date, and
        /// UpcomingTasksUserDefValue is set last without events.
        /// </summary>
        public void LoadFilterSettings()
        {
            ShowCompletedTasks = Settings.Default.ShowCompletedTasks;
            ShowDelegatedTasks = Settings.Default.ShowDelegatedTasks;
            ShowUserTasks = Settings.Default.ShowUserTasks;
            ShowGroupTasks = Settings.Default.ShowGroupTasks;
            ShowForSpecifiedCategories = Settings.Default.ShowForSpecifiedCategories;
            ShowUpcomingTasks = Settings.Default.ShowUpcomingTasks;
            UpcomingTasksUserDefValue = Settings.Default.UpcomingTasksUserDefValue;
        }
    }
}
