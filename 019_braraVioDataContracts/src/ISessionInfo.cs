/*
 * Session record of process and app domain ids, instance ids, user and subscriber, license model
 * and features, and the reasons licensing or security denied access. RequestedFeatures can only be
 * read, while MissingFeatures can be replaced.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

#region Using Directives

using braraVio.Data.Contracts.ComponentModel;

#endregion // Using Directives

namespace braraVio.Data.Contracts
{
	#region ISessionInfo

	public interface ISessionInfo
	{
		int AppDomainId
		{ get; set; }
		int ProcessId
		{ get; set; }
		/// <summary>
		/// License denial uses InvalidLicenseReason, while SecurityDenialReason below uses
		/// InvalidCredentialReason.
		/// </summary>
		InvalidLicenseReason LicenseDenialReason
		{ get; set; }
		Guid LicensingInstanceId
		{ get; set; }
		LicenseModel LicenseModel
		{ get; set; }
		Guid MetadataIntanceId
		{ get; set; }
		ICollection<string> MissingFeatures
		{ get; set; }
		ICollection<string> RequestedFeatures
		{ get; }
		Guid SecurityInstanceId
		{ get; set; }
		InvalidCredentialReason SecurityDenialReason
		{ get; set; }
		Guid SubscriberObjectId
		{ get; set; }
		Guid UserObjectId
		{ get; set; }
	}

	#endregion // ISessionInfo
}
