/*
 * COM surface of the export engine: a dispatch-only event interface and an IUnknown-based event
 * interface, each with one LogMessage callback, plus a dual interface with the same properties and
 * Run as IEngine70 but without RunAsync or the event. Each Guid fixes its interface's COM
 * identity, so changing one breaks clients built against it.
 */
using System.Runtime.InteropServices;
using braraVio.Interop.DbServer;

namespace braraVio.SqlExport.Engine;

[ComVisible(true)]
[Guid("ABE062AE-E73F-4F92-BACD-E36DCBF93702")]
[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
public interface Engine70_Events_Disp
{
	void LogMessage(string message);
}

[Guid("88C9184D-D07E-469C-AC24-065878042F17")]
[ComVisible(true)]
[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
public interface Engine70_Events_Dual
{
	void LogMessage(string message);
}

[Guid("ECA6A5EC-036E-49A0-AB8F-B28591A1CE22")]
[ComVisible(true)]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface _Engine70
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

	[ComVisible(true)]
	ExportOptionsEnum Options { get; set; }

	Database Database { get; set; }

	void Run();
}
