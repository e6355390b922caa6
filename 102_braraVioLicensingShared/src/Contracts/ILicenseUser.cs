using System;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Licensing.Contracts
{
	/// <summary>
	/// The assignment of a licence seat to a user.
	/// </summary>
	public interface ILicenseUser : IDataEntityBase
	{
		ILicense License { get; set; }
		LicenseModel LicenseModel { get; set; }
		Guid LicenseObjectId { get; set; }
		Guid SecurityInstanceId { get; set; }
		Guid UserObjectId { get; set; }
	}
}
