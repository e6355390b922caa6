/*
 * Contract of the export engine as seen by callers: source path, SQL Server credentials and
 * database names, public ExportOptionsEnum flags, Run or RunAsync, a read-only Success flag and
 * LogMessage events.
 */
using System.Threading.Tasks;
using braraVio.Interop.DbServer;

namespace braraVio.SqlExport.Engine.ComponentModel;

public interface IEngine70
{
	string DatabasePath { get; set; }

	string DatabaseDestPath { get; }

	string UserName { get; set; }

	string Password { get; set; }

	string ConnectionString { get; set; }

	string DestSqlDatabase { get; set; }

	string SourceSqlDatabase { get; set; }

	bool Success { get; }

	bool WriteLogfile { get; set; }

	ExportOptionsEnum Options { get; set; }

	Database Database { get; set; }

	void Run();

	Task RunAsync();

	event Engine70.LogMessageEventHandler LogMessage;
}
