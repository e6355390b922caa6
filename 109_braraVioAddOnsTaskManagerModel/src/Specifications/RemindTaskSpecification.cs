/*
 * Accepts a task or alarm only when its Remind flag is set, and asks the query builder for the
 * same condition by passing true.
 */
namespace braraVio.AddOns.TaskManager.Model.Specifications
{
    /// <summary>
    /// Task or alarm has a reminder set.
    /// </summary>
    public class RemindTaskSpecification : CompositeTaskSpecification
    {
        public override void Build(IQueryBuilder builder)
        {
            builder.AddRemindEquals(true);
        }

        public override bool IsSatisfiedBy(ITask task)
        {
            return task.Remind;
        }

        public override bool IsSatisfiedBy(IAlarm alarm)
        {
            return alarm.Remind;
        }       
    }
}
