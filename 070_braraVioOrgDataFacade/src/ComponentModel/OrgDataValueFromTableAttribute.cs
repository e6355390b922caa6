/*
 * Property attribute holding an optional property name that stays null unless set.
 */
using System;

namespace braraVio.OrgDataFacade.ComponentModel
{
	[AttributeUsage(AttributeTargets.Property)]
	public class OrgDataValueFromTableAttribute : Attribute
	{
		public string PropertyName { get; set; } = null;
	}
}
