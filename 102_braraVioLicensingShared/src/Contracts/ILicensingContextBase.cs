/*
 * Declares a licensing context that adds to ILicensingContext its licences, a settable data
 * facade, assigning a licence seat to a user under a licence model, and listing a licence's users.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Licensing.Contracts
{
	/// <summary>
	/// The licensing context with its licences, seat assignment and data facade.
	/// </summary>
	public interface ILicensingContextBase : ILicensingContext
	{
		IEnumerable<ILicense> AllLicenses { get; }
		ILicensingDataFacade LicensingDataFacade { get; set; }

		Task<InvalidLicenseReason> AssignLicenseAsync(Guid licenseObjectId, Guid userObjectId, IContextReference securityContext, LicenseModel licenseModel, bool noCheck = false);
		/// <summary>
		/// Unlike the facade's method of this name, which yields user object ids, this one yields
		/// IUser objects.
		/// </summary>
		IEnumerable<IUser> GetUsersForLicense(Guid licenseObjectId, LicenseModel licenseModel);
	}
}
