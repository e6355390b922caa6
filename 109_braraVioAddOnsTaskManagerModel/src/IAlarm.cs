using System;
using System.Collections.Generic;
using braraVio.AddOns.TaskManager.Model.Specifications;
using braraVio.AddOns.TaskManager.Model.EventArguments;

namespace braraVio.AddOns.TaskManager.Model
{
    /// <summary>
    /// Represents an alarm
    /// </summary>
    public interface IAlarm : IAbstractTask
    {
        /// <summary>
        /// Gets or sets the jump time in minutes (default 0)
        /// 0 means no jump, a positive/negative value is used to
        /// jump that many minutes ahead/else in time regarding
        /// the alarms end time
        /// </summary>
        int PreAlarm { get; set; }
        /// <summary>
        /// Gets or sets the name of the persistent variable containing the
        /// priorities which the alarm is displayed with
        /// </summary>
        string PriorityPersistVarName { get; set; }
    }

    /// <summary>
    /// Handles access to IAlarm data
    /// </summary>
    public interface IAlarmRepository
    {
        /// <summary>
        /// Event raised when a alarm table has been modified
        /// </summary>
        event EventHandler<AlarmTableChangedEventArgs> RefreshAlarms;

        /// <summary>
        /// retrieve alarm item by table and id
        /// </summary>
        /// <param name="tableName">Table name</param>
        ///<param name="recordOid">Persistent Oid of the object associated with the alarm</param>
        IAlarm GetByRecordOid(string tableName, string recordOid);
        /// <summary>
        /// Find a certain alarm.
        /// </summary>
        /// <param name="id">
        /// The <see cref="Guid"/> that identifies the alarm to retrieve.
        /// </param>
        /// <param name="filter">
        /// Context for retrieving certain types of alarms.
        /// </param>
        /// <returns>
        /// The <see cref="IAlarm"/> that matches the specification.
        /// </returns>
        IAlarm GetById(Guid id, Filter filter);
        /// <summary>
        /// Filter-based lookup, kept alongside the specification-based overload below.
        /// </summary>
        IList<IAlarm> GetAlarms(Filter filter);
        void Update(IAlarm task);
        /// <summary>
        /// Errors gathered while building the repository; they stay until
        /// ClearRepositoryCreationExceptions is called.
        /// </summary>
        IList<Exception> RepositoryCreationExceptions { get; }
        void ClearRepositoryCreationExceptions();
        /// <summary>
        /// Holds all alarms that are invalid, like a duplicate alarm definition.
        /// </summary>
        IList<InvalidAlarm> InvalidAlarms { get; }

        /// <summary>
        /// Detaches the repository's event handlers, so RefreshAlarms subscribers stop being
        /// notified.
        /// </summary>
        void RemoveHandlers();

        // Search your MIND along with these following lines, until you feel safe that you
        // are 100% sure you need this stuff:
        //
        // If you want to be using specifications, you have to know the following:
        // Using specifications means that we abandon a 'generic' search filter and that
        // whenever we want to create a different type of specification, we need to
        // construct a new query!
        IList<IAlarm> GetAll();

        /// <summary>
        /// Gets a collection of alarms' tasks that match a certain specification.
        /// </summary>
        /// <param name="specification">
        /// The <see cref="CompositeTaskSpecification"/> to match.
        /// </param>
        /// <returns>
        /// The <see cref="IList{T}"/> that matches the specification.
        /// </returns>
        IList<IAlarm> GetAlarms(CompositeTaskSpecification specification);

        /// <summary>
        /// Lookup by id without a Filter.
        /// </summary>
        IAlarm GetById(Guid id);
    }
}
