/*
 * Entity that links a tenant, by TenantObjectId, to another object by ReferenceObjectId, with a
 * flag and a read-only UniqueId.
 */
using braraVio.Data.Contracts.Entity;
using System;

namespace braraVio.Metadata.Public.Model
{
	public interface ITenantReference
		: IDataEntityBase
	{
		bool Flag { get; set; }
		Guid ReferenceObjectId { get; set; }
		ITenant Tenant { get; }
		Guid TenantObjectId { get; set; }
		long UniqueId { get; }
	}
}
