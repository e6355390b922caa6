/*
 * Bit flags that combine with OR; Modify is 3, All is 31, and Read combined with Create is 5.
 */
using System;

namespace braraVio.Metadata.Public.Model
{
	[Flags]
	public enum PolicyAccessType
	{
		None = 0,
		Read = 1,
		Update = 2,
		Create = 4,
		Delete = 8,
		Execute = 16,
		Modify = Read | Update,
		All = Read | Update | Create | Delete | Execute,
	}
}
