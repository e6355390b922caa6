using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using braraVio.Data.Contracts.ComponentModel;

namespace braraVio.Data.Contracts.Diagnostics
{
	/// <summary>
	/// A <see cref="OrgDataException"/> thrown when an entity couldn't be saved because it is underspecified (missing some required attributes.
	/// </summary>
	[Serializable]
	[ComVisible(true)]
	public class EntityValidationException: OrgDataException
	{
		#region Fields

		/// <summary>
		/// Every constructor creates a list, so Add never runs against a null collection.
		/// </summary>
		public ICollection<ValidationError> Errors { get; }

		#endregion

		#region Methods

		/// <summary>
		/// Lets a thrower gather more errors after construction, before throwing.
		/// </summary>
		public void Add(ValidationError error)
		{
			Errors.Add(error);
		}
		#endregion
		
		public EntityValidationException() : base(message: "Validation FAILED!") 
		{
			Errors = new List<ValidationError>();
		}

		public EntityValidationException(string message) : base(message: message) 
		{
			Errors = new List<ValidationError>();
		}

		/// <summary>
		/// Starts the list with the given error, which may be null; it is not checked.
		/// </summary>
		public EntityValidationException(ValidationError error) : base(message: "Validation FAILED!") 
		{
			Errors = new List<ValidationError>{error};
		}

		public EntityValidationException(string message, ValidationError error) : base(message: message) 
		{
			Errors = new List<ValidationError>{error};
		}
	}

	/// <summary>
	/// Container class to hold a specific validation error of a *single* property (of an entity) 
	/// </summary>
	public class ValidationError
	{
		/// <summary>
		/// Describes one failed property; nothing here checks or requires any of the fields.
		/// </summary>
		public string ClassName { get; set; }
		public string Message { get; set; }
		public Guid ObjectId { get; set; }
		public string PropertyName { get; set; }
		public ValidationError() { }
	}
}
