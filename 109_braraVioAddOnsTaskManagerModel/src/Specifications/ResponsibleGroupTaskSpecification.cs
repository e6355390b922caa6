using System;

namespace braraVio.AddOns.TaskManager.Model.Specifications
{
    /// <summary>
    /// Task is the group's responsibility (ct = user + group), but the group's leader needs to perform it.
    /// </summary>
    public class ResponsibleGroupTaskSpecification : CompositeTaskSpecification
    {
        /// <summary>
        /// ShowUserTasks is false unless the two-argument constructor is used.
        /// </summary>
        public Group Group { get; private set; }
        public bool ShowUserTasks { get; private set; }

        public ResponsibleGroupTaskSpecification(Group group, bool showUserTasks)
            : this(group)
        {
            ShowUserTasks = showUserTasks;
        }

        public ResponsibleGroupTaskSpecification(Group group)
        {
            if (group == null) throw new ArgumentNullException(nameof(group));

            Group = group;
        }

        public override void Build(IQueryBuilder builder)
        {
            builder.AddResponsibleEquals(Group);
        }

        public override bool IsSatisfiedBy(ITask task)
        {
            var userFlag = false;
            var groupFlag = false;

            if (ShowUserTasks)
            {
                //Check if the responsible is a member of the specified group
                if (Group.Users.Contains(task.Responsible))
                    userFlag = true;
            }

            // A group without a name never matches, even if the filter group is empty too.
            if (task.ResponsibleGroup != null)
            {
                if (!string.IsNullOrEmpty(task.ResponsibleGroup.Name))
                    groupFlag = task.ResponsibleGroup.Equals(Group);
            }

            return userFlag || groupFlag;
        }

        public override bool IsSatisfiedBy(IAlarm alarm)
        {
            //Check if the responsible is a member of the specified group
            return ShowUserTasks && Group.Users.Contains(alarm.Responsible);
        }
    }
}
