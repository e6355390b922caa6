/*
 * Property attribute holding a field name from its constructor. The optional CustomFunction stays
 * null unless set as a named argument.
 */
using System;

namespace braraVio.OrgDataFacade.ComponentModel
{
	[AttributeUsage(AttributeTargets.Property)]
	public class OrgDataInitializeFromAttribute : Attribute
	{
		public string CustomFunction { get; set; } = null;
		public string OrgDbFieldname { get; set; } = null;

		public OrgDataInitializeFromAttribute(string orgDbFieldname)
		{
			OrgDbFieldname = orgDbFieldname;
		}
	}
}
