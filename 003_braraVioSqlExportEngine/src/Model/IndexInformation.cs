namespace braraVio.SqlExport.Engine.Model
{
    /// <summary>
    /// Describes the information on a specific index.
    /// </summary>
    public class IndexInformation
    {
        #region Properties
        /// <summary>
        /// Gets or sets the database index name.
        /// </summary>
        /// <value>The database index name.</value>
        public string FieldName { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the index is an AutoCount index; i.e. that the count of
        /// the possible entries is retrieved using this index in the first place. 
        /// </summary>
        /// <value><c>true</c> if the index is an AutoCount index; otherwise, <c>false</c>.</value>
        public bool IsAutoCount { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the index is a unique index; this means that no duplicate
        /// values are allowed in the key fields table records.
        /// </summary>
        /// <value><c>true</c> if the index is an unique index; otherwise, <c>false</c>.</value>
        public bool IsUnique { get; set; }

        /// <summary>
        /// Gets or sets the key value type (as enumerated in
        /// <see cref="braraVio.Interop.DbServer.DbKeyValueTypesEnum" />).
        /// </summary>
        /// <value>The key value type.</value>
        public int KeyValueType { get; set; }

        /// <summary>
        /// Gets or sets the SQL name.
        /// </summary>
        /// <value>The name.</value>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the SQL expression (format, may contain placeholders).
        /// </summary>
        /// <value>The SQL expression.</value>
        public string SqlExpression { get; set; }
        #endregion
    }
}
