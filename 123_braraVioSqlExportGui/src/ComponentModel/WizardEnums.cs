namespace braraVio.SqlExport.Gui.ComponentModel
{
    /// <summary>
    /// The wizard's pages, in their order: the view model steps forward and back by their values.
    /// </summary>
    public enum AvailableTabItems
    {
        OrgDatabase,
        SqlDatabase,
        Options,
        Metadata,
        Export
    }

    /// <summary>
    /// Where the tested braraVio database keeps its records: not known yet, on SQL Server, or in its own
    /// file (the key storage).
    /// </summary>
    public enum OrgDbServerMode
    {
        Unknown,
        Sql,
        SqlCe
    }

    /// <summary>
    /// How the program logs in to SQL Server.
    /// </summary>
    public enum AuthenticationMode
    {
        Windows,
        SqlServer
    }

    /// <summary>
    /// A SQL Server on this computer or one named in the network.
    /// </summary>
    public enum SqlServerMode
    {
        Local,
        Network
    }

    /// <summary>
    /// The local SQL Server's instance: the Express edition's (.\SQLEXPRESS) or the default one.
    /// </summary>
    public enum SqlServerInstanceMode
    {
        ExpressEdition,
        StandardInstance
    }

    /// <summary>
    /// What the export does, as the options page offers it; the view model turns it into the engine's
    /// export options.
    /// </summary>
    public enum ExtraOptions
    {
        ExportFromOdb,
        ExportFromSql,
        ExportMakeConsistent,
        ExportStructureOnly,
        ExecuteScriptsOnly
    }

    /// <summary>
    /// How a consistency run treats existing tables: reuse them, rebuild their indexes, or rebuild them.
    /// </summary>
    public enum StructureExportMode
    {
        Fast,
        ForceReindex,
        ForceNoReuse
    }
}
