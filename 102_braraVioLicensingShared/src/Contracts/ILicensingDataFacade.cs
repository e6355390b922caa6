/*
 * Declares the licence store's operations: reading licences, properties and property groups,
 * checking and assigning seats per licence model, listing a licence's users, registering security
 * contexts and saving elements. The store can be released either synchronously or asynchronously.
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
	/// The licence store: licences, seat assignments, registered security contexts and properties.
	/// </summary>
	public interface ILicensingDataFacade : IDisposable, IAsyncDisposable
	{
		Task<InvalidLicenseReason> AssignLicenseAsync(Guid licenseObjectId, Guid userObjectId, IContextReference securityContext, LicenseModel licenseModel);
		/// <summary>
		/// The reason returned tells why a licence does not hold under the given model, in the same
		/// form as the assignment result.
		/// </summary>
		Task<InvalidLicenseReason> CheckLicenseAsync(Guid licenseObjectId, LicenseModel licenseModel);
		IEnumerable<ILicense> GetAllLicenses(Guid? userObjectId = null, bool fullGraph = true);
		Task<IDataProperty> GetPropertyByNameAsync(string name);
		IPropertyGroup GetPropertyGroup(Guid goupObjectId);
		/// <summary>
		/// The sync and async forms both return user object ids, not user entities.
		/// </summary>
		IEnumerable<Guid> GetUsersForLicense(Guid licenseObjectId, LicenseModel licenseModel);
		Task<IEnumerable<Guid>> GetUsersForLicenseAsync(Guid licenseObjectId, LicenseModel licenseModel);
		Task RegisterSecurityContextAsync(IContextReference reference, bool throwOnDuplicate = true);
		Task SaveAsync<T>(T element);
		bool ValidateUserHasAnyLicense(Guid userObjectId, LicenseModel licenseModel);
	}
}
