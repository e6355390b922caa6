using System;

namespace braraVio.AddOns.TaskManager.Model.Exceptions
{
    /// <summary>
    /// Generic exception to be used when a field does not contain a certain expected data content
    /// </summary>
    [Serializable]
    public class FieldContentDoesNotMatchConditionException : Exception
    {
        /// <summary>
        /// FieldName of the field we did not match on
        /// </summary>
        public string FieldName { get; private set; }
        /// <summary>
        /// FieldName names the field whose content failed the check.
        /// </summary>
        public FieldContentDoesNotMatchConditionException(string fieldName, string message)
            : base(message)
        {
            this.FieldName = fieldName;
        }

        /// <summary>
        /// FieldName is not restored on deserialization.
        /// </summary>
        protected FieldContentDoesNotMatchConditionException(
          System.Runtime.Serialization.SerializationInfo info,
          System.Runtime.Serialization.StreamingContext context)
            : base(info, context) { }
    }
}
