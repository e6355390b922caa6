using System;
using Autofac;

namespace braraVio.Data.Common
{
	/// <summary>
	/// The EventArgs class for scoped events.
	/// </summary>
	public class ScopeEventArgs: EventArgs
	{
		/// <summary>
		/// The lifetime scope the event refers to, stored exactly as given to the constructor.
		/// </summary>
		public ILifetimeScope EffectedScope { get; }
		public ScopeEventArgs(ILifetimeScope scope)
		{
			EffectedScope = scope;
		}
	}
}
