using System;
using System.Collections.Generic;
using braraVio.AddOns.TaskManager.Model.Specifications;

namespace braraVio.AddOns.TaskManager.Model
{
    /// <summary>
    /// Values start at 0 in the order listed, so reordering changes stored numbers.
    /// </summary>
    public enum RepeatType : int
    {
        Daily, On_weekdays, Every_M_W_F, Every_T_T, Every_week, Every_month, Every_year,
        // 084's spellings, by meaning
        OnWeekdays = On_weekdays,
        EveryMWF = Every_M_W_F,
        EveryTT = Every_T_T,
        Weekly = Every_week,
        Monthly = Every_month,
        Yearly = Every_year
    }

    /// <summary>
    /// How a recurrence ends: never, after a count of occurrences, or on a fixed date.
    /// </summary>
    public enum RepeatEndEnum : int
    {
        Never, AfterFewAppearances, OnExactDate
    }

    public enum WindowLocationEnum : int
    {
        Embedded, Window,
        // 084's spellings, by meaning: the reminder embedded in the main window, or in a window of its own
        Normal = Embedded,
        Fixed = Window
    }

    /// <summary>
    /// Each value is the snooze length in minutes, e.g. Day_1 = 24 * 60 = 1440 and Week_1 = 7 *
    /// 1440 = 10080.
    /// </summary>
    public enum SnoozeTime : int
    {
        Minutes_5 = 5,
        Minutes_10 = 10,
        Minutes_15 = 15,
        Minutes_30 = 30,
        Hour_1 = 60,
        Hours_2 = 120,
        Hours_4 = 240,
        Hours_8 = 480,
        Day_1 = 1440,
        Days_2 = 2880,
        Days_3 = 4320,
        Days_4 = 5760,
        Week_1 = 10080,
        Weeks_2 = 20160,
        // 084's spellings, by meaning
        Minute10 = Minutes_10,
        TenMinutes = Minutes_10,
        Hour_2 = Hours_2,
        Hour_4 = Hours_4,
        Hour_8 = Hours_8,
        Day_2 = Days_2,
        Day_3 = Days_3,
        Day_4 = Days_4,
        Week_2 = Weeks_2
    }

    /// <summary>
    /// Explicit values so the numbers stay fixed if members are reordered.
    /// </summary>
    public enum Importance
    {
        Low = 0,
        Normal = 1,
        High = 2
    }

    /// <summary>
    /// Defines a task
    /// </summary>
    public interface ITask : IAbstractTask
    {
        /// <summary>
        /// Gets or sets the responsible group of the task
        /// </summary>
        Group ResponsibleGroup { get; set; }
        /// <summary>
        /// Gets or sets the member who set the task as done
        /// </summary>
        User DoneBy { get; set; }
        /// <summary>
        /// Gets or sets whether to notify responsible if the task is
        /// marked as completed
        /// </summary>
        bool NotNotifyTaskCompletion { get; set; }
        /// <summary>
        /// Gets the version of the current task
        /// </summary>
        int Version { get; }
        /// <summary>
        /// Gets or sets whether the task has been read by
        /// the responsible (if task is delegated)
        /// </summary>
        bool UnRead { get; set; }
        /// <summary>
        /// Create a duplicate of the given task (used for 
        /// delegating tasks)
        /// </summary>
        /// <param name="task">The task to duplicate</param>
        /// <returns>A duplicate of the given task</returns>
        ITask Duplicate(ITask task);

		/// <summary>
		/// Recurrence settings used when the task repeats.
		/// </summary>
		bool IsRecurring { get; set; }
		Repeat RepeatPeriod { get; set; }
		RepeatInfo RepeatInfo { get; set; }
    }

    /// <summary>
    /// Handles access to underlying task data
    /// </summary>
    public interface ITaskRepository
    {
        /// <summary>
        /// Filter-based lookup, kept alongside the specification overload.
        /// </summary>
        IList<ITask> GetTasks(Filter filter);

        /// <summary>
        /// Find a task.
        /// </summary>
        /// <param name="id">
        /// The <see cref="Guid"/> that identifies the task
        /// to retrieve.
        /// </param>
        /// <returns>
        /// The <see cref="ITask"/> that matches the specification.
        /// </returns>
        ITask GetById(Guid id);

        void Insert(ITask task);
        void Update(ITask task);
        void Delete(ITask task);
        void DeleteAll();
        /// <summary>
        /// Marks the task read or unread by id without loading it.
        /// </summary>
        void SetAsRead(Guid taskId);
        void SetAsUnRead(Guid taskId);

        // Search your MIND along with these following lines, until you feel safe that you
        // are 100% sure you need this stuff:
        //
        // If you want to be using specifications, you have to know the following:
        // Using specifications means that we abandon a 'generic' search filter and that
        // whenever we want to create a different type of specification, we need to
        // construct a new query!
        IList<ITask> GetAll();

        /// <summary>
        /// Gets a collection of tasks that match a certain specification.
        /// </summary>
        /// <param name="specification">
        /// The <see cref="CompositeTaskSpecification"/> to match.
        /// </param>
        /// <returns>
        /// The <see cref="IList{T}"/> that matches the specification.
        /// </returns>
        IList<ITask> GetTasks(CompositeTaskSpecification specification);

        /// <summary>
        /// Gets the number of tasks that match a certain specification.
        /// </summary>
        /// <param name="specification">
        /// The <see cref="CompositeTaskSpecification"/> to match.
        /// </param>
        /// <returns>
        /// The number of tasks that match the specification.
        /// </returns>
        int GetCountForSpecification(CompositeTaskSpecification specification);

        /// <summary>
        /// Counts every task, with no specification applied.
        /// </summary>
        int Count();
    }
}
