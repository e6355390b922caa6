namespace braraVio.SqlExport.Engine;

/// <summary>
/// Phases of a table export that are reported to listeners.
/// </summary>
public enum TableExportEventAction
{
	ExportInitializing = 0,
	ExportStarting = 1,
	ExportProgress = 2,
	ExportFinished = 3,
	ExportTerminated = 4,
	// The names that the GUI (123) gives the same actions.
	TableExportInit = ExportInitializing,
	TableExportCountAvailable = ExportStarting,
	TableExportPerform = ExportProgress,
	TableExportTableTypeExportCompleted = ExportFinished,
	TableExportCompleted = ExportTerminated
}
