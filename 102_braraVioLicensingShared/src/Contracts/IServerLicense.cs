using System;

namespace braraVio.Licensing.Contracts
{
	/// <summary>
	/// A licence as the licence store keeps it: short name, writable checksum and download stamp.
	/// </summary>
	public interface IServerLicense : ILicense
	{
		string ShortName { get; }
		new string Checksum { get; set; }
		DateTime LastDownload { get; set; }
	}
}
