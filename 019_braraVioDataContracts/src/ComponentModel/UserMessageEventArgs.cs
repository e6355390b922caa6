using System;

namespace braraVio.Data.Contracts.ComponentModel
{
	public class UserMessageEventArgs : EventArgs
	{
		#region Properties
		/// <summary>
		/// Defaults to Normal when the constructor is not given a severity.
		/// </summary>
		public UserMessageSeverity Severity { get; }
		/// <summary>
		/// Message to be communicated to user. Note that UI consumers should use <see cref="UserMessageSeverity"/> for message types.
		/// </summary>
		public string Message { get; }
		#endregion
		public UserMessageEventArgs(string message, UserMessageSeverity severity = UserMessageSeverity.Normal)
		{
			Severity = severity;
			Message = message;
		}
	}
}
