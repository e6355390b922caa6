/*
 * Exception recording a table name and a property value alongside the usual message and inner
 * exception. Every public constructor stores both values, and the overloads differ only in what
 * they pass to the base Exception.
 */
using System;

namespace braraVio.AddOns.TaskManager.Model.Exceptions
{
    [Serializable]
    public class AlarmDefinitionCreationException : Exception
    {
        public string TableName { get; private set; }
        public string PropertyValue { get; private set; }

        /// <summary>
        /// With no message given, the base Exception supplies its generic default text.
        /// </summary>
        public AlarmDefinitionCreationException(string tableName, string propertyValue)
        {
            TableName = tableName;
            PropertyValue = propertyValue;
        }

        public AlarmDefinitionCreationException(string tableName, string propertyValue, string message)
            : base(message)
        {
            TableName = tableName;
            PropertyValue = propertyValue;
        }

        public AlarmDefinitionCreationException(string tableName, string propertyValue, string message, Exception inner)
            : base(message, inner)
        {
            TableName = tableName;
            PropertyValue = propertyValue;
        }

        /// <summary>
        /// Only base state is restored here, since nothing serializes the two properties, so
        /// TableName and PropertyValue come back null after deserialization.
        /// </summary>
        protected AlarmDefinitionCreationException(
          System.Runtime.Serialization.SerializationInfo info,
          System.Runtime.Serialization.StreamingContext context)
            : base(info, context) { }
    }
}
