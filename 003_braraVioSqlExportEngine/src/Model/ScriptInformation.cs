namespace braraVio.SqlExport.Engine.Model
{
    /// <summary>
    /// Describes the information of a SQL script, which were retrieved during prepare phase prior to export.
    /// </summary>
    public class ScriptInformation
    {
        #region Properties
        /// <summary>
        /// Gets or sets the name of the script (file) as detected.
        /// </summary>
        /// <value>The name of the script.</value>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the path of the script (file) as detected.
        /// </summary>
        /// <value>The path of the script.</value>
        public string Path { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this script has been selected to be executed at the target
        /// database.
        /// </summary>
        /// <value><c>true</c> if this script has been selected; otherwise, <c>false</c>.</value>
        public bool IsSelected { get; set; }
        #endregion
    }
}
