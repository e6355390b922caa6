/*
 * Carries an ISessionInfo, fixed at construction, to event handlers.
 */
using System;

namespace braraVio.Data.Contracts.ComponentModel
{
	public class SessionInfoEventArgs : EventArgs
	{
		public ISessionInfo Info { get; }

		public SessionInfoEventArgs(ISessionInfo info)
		{
			Info = info;
		}
	}
}
