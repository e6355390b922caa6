namespace braraVio.AddOns.TaskManager.Model.Specifications
{
    /// <summary>
    /// All group's visible task are shown regardless if it is completed or delegated or unread ...
    /// </summary>
    public class GroupTaskSpecification : CompositeTaskSpecification
    {
        /// <summary>
        /// Takes no user; it selects purely on whether a responsible group is set.
        /// </summary>
        public override void Build(IQueryBuilder builder)
        {
            builder.AddResponsibleEquals(Group.EmptyGroup());
        }

        /// <summary>
        /// Task is filtered by 'Status' and 'DoneInPercent' now.
        /// </summary>        
        public override bool IsSatisfiedBy(ITask task)
        {
            // Despite the name, this keeps only tasks with no responsible group.
            return task.ResponsibleGroup.Equals(Group.EmptyGroup());
        }

        /// <summary>
        /// No filter for alarm here.
        /// </summary>
        public override bool IsSatisfiedBy(IAlarm alarm)
        {
            return true;
        }       
    }
}
