/*
 * Exception naming the user who holds a transaction and, optionally, that user's login time.
 * Overloads without a message use the localized Strings text.
 */
using System;
using braraVio.AddOns.TaskManager.Model.Resources.Globalization;

namespace braraVio.AddOns.TaskManager.Model.Exceptions
{
    [Serializable]
    public class OpenTransactionException : Exception
    {
        /// <summary>
        /// Evaluated once, when the type is first initialized, and shared by every instance built
        /// without an explicit message.
        /// </summary>
        private static readonly string _Message = Strings.OpenDatabaseTransactionException;

        public string TransactingUserName { get; private set; }
        /// <summary>
        /// Stays DateTime.MinValue when a constructor without loginTime is used.
        /// </summary>
        public DateTime LoginTime { get; private set; }

        public OpenTransactionException(string userName)
            : base(_Message)
        {
            TransactingUserName = userName;
        }

        public OpenTransactionException(string userName, DateTime loginTime)
            : base(_Message)
        {
            TransactingUserName = userName;
            LoginTime = loginTime;
        }

        /// <summary>
        /// Both parameters are strings, so argument order alone picks this overload over the
        /// one-argument form; passing a name first stores it as the message.
        /// </summary>
        public OpenTransactionException(string message, string userName)
            : base(message)
        {
            TransactingUserName = userName;
        }

        public OpenTransactionException(string message, string userName, DateTime loginTime)
            : base(message)
        {
            TransactingUserName = userName;
            LoginTime = loginTime;
        }

        protected OpenTransactionException(
          System.Runtime.Serialization.SerializationInfo info,
          System.Runtime.Serialization.StreamingContext context)
            : base(info, context) { }
    }
}
