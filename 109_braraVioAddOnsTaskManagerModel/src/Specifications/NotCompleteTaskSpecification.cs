using System;

namespace braraVio.AddOns.TaskManager.Model.Specifications
{
    /// <summary>
    /// Shows all tasks, which has a status not 'Complete' and that are visible for the current user (ct). This specification is used for the 'Tasks to do'
    /// </summary>       
    public class NotCompleteTaskSpecification : CompositeTaskSpecification
    {
        /// <summary>
        /// Hides complete tasks and ReadyMade tasks that went back to their creator.
        /// </summary>
        public User User { get; private set; }

        public NotCompleteTaskSpecification(User user)
        {
            if (user == null) throw new ArgumentNullException(nameof(user));

            this.User = user;
        }

        public override void Build(IQueryBuilder builder)
        {
            builder.AddStatusEquals(Status.Complete);
        }

        public override bool IsSatisfiedBy(ITask task)
        {
            //Complete?
            if (task.Status == Status.Complete.ToString()) return false;

            // A ReadyMade task stays visible only to its creator, unless the user is neither
            // responsible nor the task unassigned.
            if (task.Status == Status.ReadyMade.ToString())
            {
                if (task.Responsible.Equals(this.User) || task.Responsible.Equals(User.EmptyUser()))
                    if (!task.CreatedBy.Equals(this.User))
                        return false;
            }

            return true;
        }
        
        public override bool IsSatisfiedBy(IAlarm alarm)
        {
            // Alarms are judged only by progress; exactly 100 counts as done.
            return alarm.DoneInPercent != 100;
        }
    }
}
