/*
 * Stores a comma-separated list of editor names for a class or interface and exposes it split into
 * trimmed names.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace braraVio.Data.Contracts.ComponentModel
{
	[AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface)]
	public class HiddenPropertyEditorsAttribute: Attribute
	{
		public string Hidden { get; set; }
		public IEnumerable<string> HiddenEditors {
			get
			{
				// Null or empty text gives an empty list, not one blank entry.
				if (string.IsNullOrEmpty(Hidden)) return new List<string>();
				return Hidden.Split(',').Select(s => s.Trim()).ToList();
			} 
		}
		
		public HiddenPropertyEditorsAttribute() { }
		public HiddenPropertyEditorsAttribute(string hiddenEditors)
		{
			Hidden = hiddenEditors;
		}
	}
}
