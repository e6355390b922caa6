/*
 * Exception carrying the Guid of a task that could not be found. It has no localized default
 * message.
 */
using System;

namespace braraVio.AddOns.TaskManager.Model.Exceptions
{
    [Serializable]
    public class TaskNotFoundException : Exception
    {
        public Guid TaskId { get; private set; }

        /// <summary>
        /// With no message given, the base Exception supplies its generic default text.
        /// </summary>
        public TaskNotFoundException(Guid id)
        {
            TaskId = id;
        }

        public TaskNotFoundException(string message, Guid id)
            : base(message)
        {
            TaskId = id;
        }

        public TaskNotFoundException(string message, Exception inner, Guid id)
            : base(message, inner)
        {
            TaskId = id;
        }

        /// <summary>
        /// TaskId isn't serialized, so it reads as Guid.Empty after deserialization.
        /// </summary>
        protected TaskNotFoundException(
          System.Runtime.Serialization.SerializationInfo info,
          System.Runtime.Serialization.StreamingContext context)
            : base(info, context) { }
    }
}
