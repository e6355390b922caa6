/*
 * Exception carrying the Guid of a task. The single-argument constructor uses the localized
 * Strings text, and the other two take an explicit message, one of them also an inner exception.
 */
using System;
using braraVio.AddOns.TaskManager.Model.Resources.Globalization;

namespace braraVio.AddOns.TaskManager.Model.Exceptions
{
    [Serializable]
    public class TaskChangedByAnotherUserException : Exception
    {
        /// <summary>
        /// Read once at type initialization and reused by every default-message instance.
        /// </summary>
        private static readonly string _Message = Strings.TaskChangedByAnotherUserException;

        public Guid TaskId { get; private set; }

        public TaskChangedByAnotherUserException(Guid id)
            : base(_Message)
        {
            TaskId = id;
        }

        public TaskChangedByAnotherUserException(string message, Guid id)
            : base(message)
        {
            TaskId = id;
        }

        /// <summary>
        /// The id comes after message and inner here, so callers must keep that order.
        /// </summary>
        public TaskChangedByAnotherUserException(string message, Exception inner, Guid id)
            : base(message, inner)
        {
            TaskId = id;
        }

        /// <summary>
        /// TaskId isn't serialized, so it is Guid.Empty after deserialization.
        /// </summary>
        protected TaskChangedByAnotherUserException(
          System.Runtime.Serialization.SerializationInfo info,
          System.Runtime.Serialization.StreamingContext context)
            : base(info, context) { }
    }
}
