namespace braraVio.AddOns.TaskManager.Model.Specifications
{   
    /// <summary>
    /// Base for filters that both build a query and test tasks and alarms in memory; combine them
    /// with And.
    /// </summary>
    public abstract class CompositeTaskSpecification
    {
        #region public members

        /// <summary>
        /// Throws if other is null, through the AndTaskSpecification constructor.
        /// </summary>
        public CompositeTaskSpecification And(CompositeTaskSpecification other)
        {
            return new AndTaskSpecification(this, other);
        }
     
        public abstract void Build(IQueryBuilder builder);

        /// <summary>
        /// Task is filtered by 'Status' and 'DoneInPercent', 'UnReadOnly' and 'NotCompleted' now.
        /// </summary>        
        public abstract bool IsSatisfiedBy(ITask task);        

        /// <summary>   
        /// Alarm is filtered by 'DoneInPercent', 'UnReadOnly' and 'NotCompleted' now.
        /// </summary>
        public abstract bool IsSatisfiedBy(IAlarm alarm);       
      
        #endregion
    }
}
