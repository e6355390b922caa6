/*
 * Gathers one or more entity validation failures into a single exception. Every constructor
 * creates the Errors list, optionally seeded with one error, and Add appends more, so callers can
 * build it up before throwing.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace braraVio.Data.Public.Diagnostics
{
    /// <summary>
    /// Occures if one or more <see cref="braraVio.Data.Entity.Contracts.IOrgDataEntity" />s have failed validation.
    /// </summary>
    [Serializable]
    [ComVisible(true)]
    public class EntityValidationException : OrgDataException
    {
        public ICollection<ValidationError> Errors { get; }

        /// <summary>
        /// Appends to the list the constructor created, without checking for null or duplicate
        /// errors.
        /// </summary>
        public void Add(ValidationError error)
        {
            Errors.Add(error);
        }

        public EntityValidationException() : base(@"Validation FAILED!")
        {
            Errors = new List<ValidationError>();
        }

        public EntityValidationException(string message) : base(message)
        {
            Errors = new List<ValidationError>();
        }

        public EntityValidationException(ValidationError error) : base(@"Validation FAILED!")
        {
            Errors = new List<ValidationError>() { error };
        }

        public EntityValidationException(string message, ValidationError error) : base(message)
        {
            Errors = new List<ValidationError>() { error };
        }
    }

    /// <summary>
    /// Describes one failure: the class and property involved, the object's id and a message.
    /// </summary>
    public class ValidationError
    {
        public string ClassName { get; set; }

        public string Message { get; set; }

        public Guid ObjectId { get; set; }

        public string PropertyName { get; set; }
    }
}
