/*
 * Exposes a native database's reading, read-only and transaction flags, its cache size, and a
 * timed shutdown.
 */
namespace braraVio.OrgDataFacade.Model {
	using braraVio.Interop.DbServer;
	using System;

	public interface IDatabase {
		bool IsLargeFile { get; set; }

		bool IsReading { get; }

		bool IsReadonly { get; }

		bool IsTransacting { get; }

		int MaxCacheSize { get; set; }

		int Shutdown(DateTime timeout, bool retainThisSession);
	}
}
