/*
 * Compares org data entities by ObjectId alone, so sets and dictionaries treat entities that share
 * an ObjectId as duplicates.
 */
using System.Collections.Generic;
using braraVio.Data.Entity.Contracts;

namespace braraVio.Data.ComponentModel
{
	public class OrgDataEntityEqualityComparer : IEqualityComparer<IOrgDataEntity>
	{
		public bool Equals(IOrgDataEntity x, IOrgDataEntity y) {
			return x.ObjectId == y.ObjectId;
		}

		public int GetHashCode(IOrgDataEntity obj) {
			return obj.ObjectId.GetHashCode();
		}
	}
}
