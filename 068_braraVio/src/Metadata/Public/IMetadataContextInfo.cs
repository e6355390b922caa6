/*
 * Exposes two read-only Guid identifiers, one for the database instance and one for the security
 * instance.
 */
using System;
using braraVio.Data.Contracts;
using braraVio.Common.Contracts;
using braraVio.Common.Contracts.Json;
using braraVio.Metadata.Contracts;
using braraVio.Security.Contracts;

namespace braraVio.Metadata.Public
{
	public interface IMetadataContextInfo
	{
		Guid DatabaseInstanceId { get; }
		Guid SecurityInstanceId { get; }
	}
}
