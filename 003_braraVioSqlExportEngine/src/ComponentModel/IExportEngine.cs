/*
 * Contract for the engine that performs the export. It is set up with the internal
 * ExportOptionsInternal flags rather than the public enum, lets callers set Success, and offers
 * OptionsToRunnerOptions to turn a given set of internal options into those used for the run.
 */
using System.Threading.Tasks;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Interop.DbServer;

namespace braraVio.SqlExport.Engine.ComponentModel;

public interface IExportEngine : INotifyUserMessage
{
	string ConnectionString { get; set; }

	bool IsProtocolEnabled { get; set; }

	ExportOptionsInternal Options { get; set; }

	Database SourceOrgDb { get; set; }

	string SourceOrgDbPath { get; set; }

	string SourceSqlDatabase { get; set; }

	bool Success { get; set; }

	string TargetSqlDatabase { get; set; }

	string Password { get; set; }

	string UserName { get; set; }

	ExportOptionsInternal OptionsToRunnerOptions(ExportOptionsInternal newOptions);

	Task RunAsync();

	void Run();
}
