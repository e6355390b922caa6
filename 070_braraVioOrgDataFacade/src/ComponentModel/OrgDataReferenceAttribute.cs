/*
 * Carries reference metadata set through named arguments. Without AttributeUsage it may be placed
 * on any target, once per target.
 */
using System;

namespace braraVio.OrgDataFacade.ComponentModel
{
	public class OrgDataReferenceAttribute : Attribute
	{
		#region Implementation of OrgDataReferenceAttribute

		public bool IsPersistedVariable { get; set; } = false;
		public string KeyProperty { get; set; }
		public string FieldName { get; set; }
		public string SearchFieldName { get; set; }
		public string Tablename { get; set; }

		#endregion //Implementation of OrgDataReferenceAttribute
	}
}
