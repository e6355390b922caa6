/*
 * Class-only attribute holding a table name given to its constructor.
 */
using System;

namespace braraVio.OrgDataFacade.ComponentModel
{
	[AttributeUsage(AttributeTargets.Class)]
	public class OrgDataTableAttribute : Attribute
	{
		public string Name { get; set; }

		public OrgDataTableAttribute(string name)
		{
			Name = name;
		}
	}
}
