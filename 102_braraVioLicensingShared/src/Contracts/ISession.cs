using System;
using System.Collections.Generic;

namespace braraVio.Licensing.Contracts
{
	/// <summary>
	/// A licensed session and the app domains subscribed to it.
	/// </summary>
	public interface ISession
	{
		IEnumerable<ISessionSubscriber> Subscribers { get; }
	}

	public interface ISessionSubscriber
	{
		ISession Session { get; set; }
	}
}
