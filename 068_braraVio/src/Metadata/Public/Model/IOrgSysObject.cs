/*
 * System object with five HasCan access flags, built-in and metadata markers, a Master of the same
 * interface type, and a settable OrgObjectType.
 */
using braraVio.Common.Contracts.Json;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Metadata.Public.Model
{
	public interface IOrgSysObject :
		IDataEntityBase, IJsonSerializable
	{
		bool HasCanCreate { get; }
		bool HasCanDelete { get; }
		bool HasCanExecute { get; }
		bool HasCanRead { get; }
		bool HasCanUpdate { get; }

		bool IsBuiltIn { get; }
		bool IsMetadata { get; }
		IOrgSysObject Master { get; }
		ComponentModel.OrgObjectType ObjectType { get; set; }
	}
}
