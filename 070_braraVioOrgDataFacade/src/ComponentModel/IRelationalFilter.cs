/*
 * Settings that limit a search to relations of a topmost table record, optionally to marked ones
 * only.
 */
namespace braraVio.OrgDataFacade.ComponentModel {
	using braraVio.Interop.DbServer;

	public interface IRelationalFilter {
		bool IsEnabled { get; set; }

		int SqlUserMarksCookie { get; set; }

		bool OnlyMarkedRelations { get; set; }

		int TopmostRecordNo { get; set; }

		string TopmostTable { get; set; }
	}
}
