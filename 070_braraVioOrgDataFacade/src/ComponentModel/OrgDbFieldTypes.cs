namespace braraVio.OrgDataFacade.ComponentModel {
	using System.ComponentModel;

	/// <summary>
	/// Numeric values are fixed; converting through OrgDbFieldTypeConverter depends on them.
	/// </summary>
	[TypeConverter(typeof(OrgDbFieldTypeConverter))]
	public enum OrgDbFieldTypes {
		Long = 0, // 0x00000000
		Double = 1, // 0x00000001
		Date = 2, // 0x00000002
		String = 3, // 0x00000003
		Bool = 4, // 0x00000004
		Document = 5, // 0x00000005
	}
}
