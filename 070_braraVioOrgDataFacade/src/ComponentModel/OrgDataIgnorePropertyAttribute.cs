/*
 * Marker attribute that carries no data and is allowed only on properties.
 */
using System;

namespace braraVio.OrgDataFacade.ComponentModel
{
	[AttributeUsage(AttributeTargets.Property)]
	public class OrgDataIgnorePropertyAttribute : Attribute {}
}
