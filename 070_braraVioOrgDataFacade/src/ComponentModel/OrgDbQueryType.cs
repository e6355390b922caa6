/*
 * Chooses how search terms match: normally, as whole words, or with wildcards; each value is a
 * serialized enum member.
 */
namespace braraVio.OrgDataFacade.ComponentModel {
	using System.ComponentModel.DataAnnotations;
	using System.ComponentModel.DataAnnotations.Schema;
	using System.Runtime.Serialization;

	[DataContract]
	public enum OrgDbQueryType {
		[EnumMember]
		Normal = 0, // 0x00000000
		[EnumMember]
		WholeWords = 1, // 0x00000001
		[EnumMember]
		WildCards = 2, // 0x00000002
	}
}
