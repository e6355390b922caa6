/*
 * Login session on a native database: Open takes a file path, user and password, and Close ends
 * the session, optionally for one user.
 */
namespace braraVio.OrgDataFacade.Model {
	using braraVio.Interop.DbServer;
	using System;

	public interface IOrgDataSession: IDisposable {
		string OrgDbConnectionString { get; }

		Database OrgDbSession { get; }

		string Username { get; }

		void Close();

		void Close(string username);

		IOrgDataSession Open(string odbPath, string username, string password);
	}
}
