using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace braraVio.AddOns.TaskManager.Model
{
    /// <summary>
    /// Task workflow states; members are declared in the order the enum is listed, so values run
    /// from NotStarted as 0 to ReadyMade as 6.
    /// </summary>
    public enum Status
    {
        NotStarted,
        Acknowledged,
        InProgress,
        InWaiting,
        Deferred,
        Complete,
        ReadyMade,
        // The spellings of 100's repositories and 084's delegation, by meaning; Prepare and
        // Unclassified (an alarm without a status) have no counterpart.
        Prepare,
        Unclassified,
        Completed = Complete,
        Accepted = Acknowledged,
        Waiting = InWaiting,
        NeedsAction = NotStarted
    }

    /// <summary>
    /// Buckets a date relative to today; negative values lie in the past, positive in the future,
    /// and CurrentWeek is 0, so ordering by value sorts buckets chronologically.
    /// </summary>
    public enum DateGroup
    {
        Older = -4,
        LastMonth = -3,
        CurrentMonthStart = -2,
        LastWeek = -1,
        CurrentWeek = 0,
        NextWeek = 1,
        CurrentMonthEnd = 2,
        NextMonth = 3,
        Later = 4
    }

    /// <summary>
    /// Common contract shared by tasks and alarms, covering data, per-field enablement flags and
    /// what the current user is allowed to do.
    /// </summary>
    public interface IAbstractTask
    {
        Guid Id { get; }
        string Subject { get; set; }
        User Responsible { get; set; }
        string ResponsibleMemberName { get; }
        string ResponsibleMemberFullName { get; }
        User CreatedBy { get; set; }
        DateTime? StartDate { get; set; }
        DateTime? EndDate { get; set; }
        double Duration { get; set; }
        int DurationHours { get; set; }
        int DurationMinutes { get; set; }
        string Description { get; set; }
        /// <summary>
        /// Held as text rather than the Status enum, so values come from GetStatusItems.
        /// </summary>
        string Status { get; set; }
        /// <summary>
        /// Held as text; the choices come from GetPriorityList.
        /// </summary>
        string Importance { get; set; }
        int DoneInPercent { get; set; }
        RecordLink LinkedRecord { get; set; }
        bool Remind { get; set; }
        DateTime? RemindTime { get; set; }
        string TaskType { get; set; } // Alarm tables define the category also (in IAlarm) therefore not used there. In that case 'CategoryPersistVarName' has to be added to the IAlarm UI layout
        string Category { get; set; }
        DateTime? ModifiedOn { get; }
        string CategoryPersistVarName { get; }

        event PropertyChangedEventHandler PropertyChanged;

        bool IsDirty { get; }
        bool IsNew { get; }
        /// <summary>
        /// Settable, so the overdue state is stored on the task rather than worked out from EndDate
        /// here.
        /// </summary>
        bool IsOverdue { get; set; }
        bool IsNewInList { get; set; }        
        bool IsDelegated { get; set; }
        /// <summary>
        /// Derived from the date, read-only, and one of the DateGroup buckets.
        /// </summary>
        DateGroup StartDateGrouping { get; }
        DateGroup EndDateGrouping { get; }
        /// <summary>
        /// Links an occurrence to the task it recurs from.
        /// </summary>
        Guid RecurringParentId { get; set; }

        /// <summary>
        /// Choice lists are read through the given repository, so callers pass it in rather than
        /// the task holding one.
        /// </summary>
        IList<string> GetPriorityList(IPersistVarRepository persistVarRepository);
        IList<Category> GetCategoryList(IPersistVarRepository persistVarRepository); // Alarm tables has to implement AbstractTask::GetPersistVar(Alarm::CategoryPersistVarName);, Task tables has to overwrite
        /// <summary>
        /// The status choices may depend on the responsible user passed in.
        /// </summary>
        IList<string> GetStatusItems(IPersistVarRepository persistVarRepository, User responsible);
        IEnumerable<int> GetPercentItems();

        /// <summary>
        /// Returns the reloaded instance, which callers should use in place of this one.
        /// </summary>
        IAbstractTask Refresh(IAlarmRepository alarmRepository, ITaskRepository taskRepository, Filter filter);
        void Update(IAlarmRepository alarmRepository, ITaskRepository taskRepository);        

        // Gets whether the current user can delete the task
        bool CanUserDelete { get; }
        // Gets whether the current user can update the task
        bool CanUserUpdate { get; }
        // Gets whether the current user can delegate the task
        bool CanUserDelegate { get; }
        // Gets whether the current user can duplicate the task
        bool CanUserDuplicate { get; }
        // Gets whether the current user can transfer
        // the task to a person with an Outlook profile
        bool CanUserTransferToOutlook { get; }
        // Gets whether the current user can link the task to task to a different record
        bool CanUserLinkToRecord { get; }
        // Gets whether the current user can repeat the task        
        bool CanUserRepeat { get; }
        /// <summary>
        /// Per-field flags telling the editor which inputs to enable.
        /// </summary>
        bool IsResponsibleUserEnabled { get; }
        bool IsResponsibleGroupEnabled { get; }
        bool IsDoneByEnabled { get; }
        bool IsTaskTypeEnabled { get; }    // Alarm tables define the category also (in IAlarm) therefore not used there. In that case 'CategoryPersistVarName' has to be added to the IAlarm UI layout
        bool IsCategoryEnabled { get; }
        bool IsCategorySingle { get; }
        bool IsStartDateEnabled { get; }
        bool IsEndDateEnabled { get; }
        bool IsDurationEnabled { get; }
        bool IsRemindEnabled { get; }
        bool IsRemindDateEnabled { get; }
        bool IsDescriptionEnabled { get; }
        bool IsSubjectEnabled { get; }
        bool IsStatusEnabled { get; }
        bool IsCompleteEnabled { get; }
        bool IsImportanceEnabled { get; }
        bool IsRecordLinkEnabled { get; }

    }
}
