using System;
using braraVio.Licensing.Contracts.ComponentModel;

namespace braraVio.Licensing.Contracts
{
	/// <summary>
	/// The description of a licence as the licence descriptor catalogue holds it.
	/// </summary>
	public interface ILicenseDescriptor
	{
		Guid ObjectId { get; }
		string Name { get; }
		string ShortName { get; }
		LicenseType LicenseType { get; }
		string Version { get; }
		string Comment { get; }
		bool HasExpirationDate { get; }
		bool HasMaxUsers { get; }
		bool HasMaxUsersConcurrent { get; }
		DateTime? RetiryDate { get; }
	}
}
