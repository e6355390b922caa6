/*
 * Limits tasks by start date and alarms by end date to a window counted in days from today. Items
 * without a date always pass, and so does a day count of zero.
 */
using System;

namespace braraVio.AddOns.TaskManager.Model.Specifications
{
    class UpcomingTaskSpecification : CompositeTaskSpecification
    {
        #region public members

        public int Days { get; private set; }

        public UpcomingTaskSpecification(int days)
        {
            Days = days;
        }

        public override void Build(IQueryBuilder builder)
        {
            builder.AddDaysNotExceeded(Days);
        }

        public override bool IsSatisfiedBy(ITask task)
        {
            //No start date?
            if (task.StartDate == null) return true;

            // Only the date part is compared. With Days 3 and today the 10th, a start on the 13th
            // passes and a start on the 14th fails.
            if (Days > 0) return task.StartDate.Value.Date <= DateTime.Today.AddDays(Days);
            // With Days -2 the cutoff is yesterday, so only items dated yesterday or earlier pass.
            if (Days < 0) return task.StartDate.Value.Date <= DateTime.Today.AddDays(Days + 1); //+ 1 -> Visible on the last displayed day too
            return true;
        }

        public override bool IsSatisfiedBy(IAlarm alarm)
        {
            //No end date?
            if (alarm.EndDate == null) return true;

            if (Days > 0) return alarm.EndDate.Value.Date <= DateTime.Today.AddDays(Days);
            if (Days < 0) return alarm.EndDate.Value.Date <= DateTime.Today.AddDays(Days + 1); //+ 1 -> Visible on the last displayed day too
            return true;
        }
        #endregion
    }
}
