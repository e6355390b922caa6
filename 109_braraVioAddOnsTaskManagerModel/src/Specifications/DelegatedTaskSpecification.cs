using System;

namespace braraVio.AddOns.TaskManager.Model.Specifications
{
    /// <summary>
    /// Task is delegated by me (ct = Responsible + Created By + Done By) 
    /// or delegated by me to other users (ct = Created By but the 'responsible' is another one).
    /// </summary>
    public class DelegatedTaskSpecification : CompositeTaskSpecification
    {
        public User User { get; private set; }
        public bool ShowGroupTasks { get; private set; }

        public DelegatedTaskSpecification(User user, bool showGroupTasks)
        {
            if (user == null) throw new ArgumentNullException(nameof(user));

            this.User = user;
            ShowGroupTasks = showGroupTasks;
        }

        public override void Build(IQueryBuilder builder)
        {
            builder.AddResponsibleEquals(this.User);
        }

        /// <summary>
        /// Task is filtered by 'Status' and 'DoneInPercent', 'UnReadOnly' and 'NotCompleted' now.
        /// </summary>        
        public override bool IsSatisfiedBy(ITask task)
        {
            // Flag is true when the task belongs to the user, either directly or, with
            // ShowGroupTasks, through one of the user's groups.
            var flag = false;

            // With ShowGroupTasks set, a group task not in the user's groups counts as another
            // person's even if the user is named as responsible.
            if (ShowGroupTasks && !task.ResponsibleGroup.Equals(Group.EmptyGroup()))
            {
                //Check if the group is the user's group then
                foreach (var group in this.User.Groups)
                    if (task.ResponsibleGroup.Equals(group))
                    {
                        flag = true;
                        break;
                    }
            }
            else
                flag = task.Responsible.Equals(this.User) || string.IsNullOrEmpty(task.ResponsibleMemberName);


            //Responsible has NOT to be the user?
            if (task.CreatedBy.Equals(this.User) && !flag)
            {
                //---> Show the delegated ones only when they are ready made
                return task.Status == Status.ReadyMade.ToString();                                            
            }

            return true;            
        }     

        /// <summary>
        /// Alarm is filtered by 'DoneInPercent', 'UnReadOnly' and 'NotCompleted' now.
        /// </summary>
        public override bool IsSatisfiedBy(IAlarm alarm)
        {
            //Responsible is NOT the user?
            return !alarm.CreatedBy.Equals(this.User) || alarm.Responsible.Equals(this.User);
        }
    }
}
