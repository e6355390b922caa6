/*
 * Four read-only boolean settings covering hidden records, deletion after archiving, storing
 * messages as documents and auto-positioning.
 */
namespace braraVio.ePost.Filing
{
	public interface ISettingsProvider
	{
		bool ShowHiddenRecords { get; }
		bool DeleteAfterArchiving { get; }
		bool StoreMessageAsDocument { get; }
		bool IsAutoPositionEnabled { get; }
	}
}
