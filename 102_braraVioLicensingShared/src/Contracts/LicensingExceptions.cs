using System;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Diagnostics;

namespace braraVio.Licensing.Contracts.Diagnostics
{
	/// <summary>
	/// A licence that is missing or does not hold, with the reason.
	/// </summary>
	[Serializable]
	public class InvalidLicenseException : OrgDataException
	{
		public InvalidLicenseReason Reason { get; }

		public InvalidLicenseException(InvalidLicenseReason reason, string message) : base(message)
		{
			Reason = reason;
		}
	}

	/// <summary>
	/// A seat was asked for on a licence whose seats of that model are all taken.
	/// </summary>
	[Serializable]
	public class MaxLicenseExceededException : InvalidLicenseException
	{
		public Guid LicenseObjectId { get; }
		public LicenseModel LicenseModel { get; }

		public MaxLicenseExceededException(Guid licenseObjectId, LicenseModel licenseModel)
			: base(licenseModel == LicenseModel.Concurrent ? InvalidLicenseReason.LicensedUserConcurrentExceeded : InvalidLicenseReason.LicensedUserExceeded,
			       $"All {licenseModel} seats of license {licenseObjectId} are taken")
		{
			LicenseObjectId = licenseObjectId;
			LicenseModel = licenseModel;
		}
	}

	/// <summary>
	/// The licences could not be read or written.
	/// </summary>
	[Serializable]
	public class LicensingException : OrgDataException
	{
		public LicensingException()
		{
		}
	}
}
