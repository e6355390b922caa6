/*
 * Property attribute holding a field name from its constructor and an optional Table that stays
 * null unless named.
 */
using System;

namespace braraVio.OrgDataFacade.ComponentModel
{
	[AttributeUsage(AttributeTargets.Property)]
	public class OrgDbFieldNameAttribute : Attribute
	{
		public string Name { get; set; } = null;
		public string Table { get; set; } = null;

		public OrgDbFieldNameAttribute(string name)
		{
			Name = name;
		}
	}
}
