using System;

namespace braraVio.AddOns.TaskManager.Model.Specifications
{
    /// <summary>
    /// Task is personal, owned by the user (ct = user/created by) . Group will be forced with NULL!
    /// </summary>
    public class UserTaskSpecification : CompositeTaskSpecification
    {
        /// <summary>
        /// Selects tasks the user handed to another person that are still open, plus tasks with no
        /// responsible user.
        /// </summary>
        public User User { get; private set; }

        public UserTaskSpecification(User user)
        {
            if (user == null) throw new ArgumentNullException(nameof(user));

            this.User = user;
        }

        public override void Build(IQueryBuilder builder)
        {
            builder.AddResponsibleEquals(User.EmptyUser());
        }

        /// <summary>
        /// Task is filtered by 'Status' and 'DoneInPercent', 'UnReadOnly' and 'NotCompleted' now.
        /// </summary>        
        public override bool IsSatisfiedBy(ITask task)
        {
            // A task with no responsible user passes regardless of creator, group or status.
            if (task.Responsible.Equals(User.EmptyUser()))
                return true;

            // All four conditions must hold: created by the user, responsible is someone else, no
            // group, not yet ReadyMade.
            return task.CreatedBy.Equals(this.User) && 
                   !task.Responsible.Equals(this.User) && 
                    task.ResponsibleGroup.Equals(Group.EmptyGroup()) && 
                    task.Status != Status.ReadyMade.ToString();
        }

        /// <summary>
        /// Alarm is filtered by 'DoneInPercent', 'UnReadOnly' and 'NotCompleted' now.
        /// </summary>
        public override bool IsSatisfiedBy(IAlarm alarm)
        {
            // Alarms have no group or status check here.
            return alarm.Responsible.Equals(User.EmptyUser()) || (alarm.CreatedBy.Equals(this.User) && !alarm.Responsible.Equals(this.User));
        }
    }
}
