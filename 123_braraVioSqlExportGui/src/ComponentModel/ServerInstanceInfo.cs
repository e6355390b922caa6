namespace braraVio.SqlExport.Gui.ComponentModel
{
    /// <summary>
    /// A SQL Server instance that the server search found (or a line of information in the list).
    /// </summary>
    public class ServerInstanceInfo
    {
        public string ServerName { get; set; }

        public string InstanceName { get; set; }

        public string Version { get; set; }

        public string Info { get; set; }

        /// <summary>
        /// The name to connect to: server\instance, or the server alone for a default instance.
        /// </summary>
        public override string ToString()
            => Info ?? (string.IsNullOrEmpty(InstanceName) ? ServerName : ServerName + @"\" + InstanceName);
    }
}
