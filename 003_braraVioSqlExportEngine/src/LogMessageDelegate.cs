/*
 * Handler type that receives one log message as a string.
 */
namespace braraVio.SqlExport.Engine;

public delegate void LogMessageDelegate(string message);
