/*
 * Tags a class or interface with a Guid, given directly or as text parsed by Guid.Parse, which
 * throws on malformed text.
 */
using System;

namespace braraVio.Data.Contracts.ComponentModel
{
	[AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface)]
	public class MetadataClassAttribute: Attribute
	{
		public Guid Guid { get; set; }

		public MetadataClassAttribute(string guid)
		{
			Guid = Guid.Parse(guid);
		}
		public MetadataClassAttribute(Guid guid)
		{
			Guid = guid;
		}
	}
}
