/*
 * A named collection of IOrgDataProperty items with a read-only integer id.
 */
namespace braraVio.OrgDataFacade.Public
{
	using System.Collections.Generic;

    public interface IOrgDataPropertyGroup : ICollection<IOrgDataProperty>
    {
        string Name { get; set; }
        int UniqueId { get; }
    }
}
