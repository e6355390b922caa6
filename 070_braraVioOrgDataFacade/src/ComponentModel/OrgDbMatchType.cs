/*
 * Tells how a search reaches a field: by its text, through an index, or via a document; serialized
 * under the data contract name MatchType.
 */
namespace braraVio.OrgDataFacade.ComponentModel {
	using System.ComponentModel.DataAnnotations;
	using System.ComponentModel.DataAnnotations.Schema;
	using System.Runtime.Serialization;

	[DataContract(Name = "MatchType")]
	public enum OrgDbMatchType {
		[EnumMember]
		TextField = 0, // 0x00000000
		[EnumMember]
		Index = 1, // 0x00000001
		[EnumMember]
		Document = 2, // 0x00000002
	}
}
