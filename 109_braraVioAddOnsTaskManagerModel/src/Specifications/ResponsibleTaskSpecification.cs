using System;

namespace braraVio.AddOns.TaskManager.Model.Specifications
{
    /// <summary>
    /// Task is visible for me (ct = I am responsible/with me as creator or group member) 
    /// and not completed.
    /// </summary>
    public class ResponsibleTaskSpecification : CompositeTaskSpecification
    {
        /// <summary>
        /// Selects tasks where the user is responsible, is the creator, or belongs to the
        /// responsible group.
        /// </summary>
        public User User { get; private set; }

        public ResponsibleTaskSpecification(User user)
        {
            if (user == null) throw new ArgumentNullException(nameof(user));

            this.User = user;
        }

        public override void Build(IQueryBuilder builder)
        {
            builder.AddResponsibleEquals(this.User);
        }

        public override bool IsSatisfiedBy(ITask task)
        {
            var isResponsible = false;

            // Skips the check when both names are empty, so the user is never matched through two
            // empty users.
            if (!string.IsNullOrEmpty(task.Responsible.Name) || !string.IsNullOrEmpty(task.CreatedBy.Name))
            {
                isResponsible = task.Responsible.Equals(this.User) || task.CreatedBy.Equals(this.User) ;
                }

            //If the user is not the responsible directly, check if he/she is a member of the group
            if (!isResponsible)
            {
                // The group check runs only when the task has a named responsible group.
                if (!string.IsNullOrEmpty(task.ResponsibleGroup.Name))
                    foreach (var group in this.User.Groups)
                        if (task.ResponsibleGroup.Equals(group))
                        {
                            isResponsible = true;
                            break;
                        }
            }

            return isResponsible;
        }

        public override bool IsSatisfiedBy(IAlarm alarm)
        {
            var isResponsible = false;

            // Alarms have no group fallback.
            if (!string.IsNullOrEmpty(alarm.Responsible.Name) || !string.IsNullOrEmpty(alarm.CreatedBy.Name))
                isResponsible = alarm.Responsible.Equals(this.User) || alarm.CreatedBy.Equals(this.User);

            return isResponsible;
        }
    }
}
