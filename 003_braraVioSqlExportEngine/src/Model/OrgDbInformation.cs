using braraVio.Interop.DbServer;

namespace braraVio.SqlExport.Engine.Model
{
    /// <summary>
    /// Describes a set of information on the source database.
    /// </summary>
    public class OrgDbInformation
    {
        #region Constructors
        /// <summary>
        /// Initializes a new instance of the <see cref="OrgDbInformation"/> class.
        /// </summary>
        /// <param name="isValidDatabase">
        /// if set to <c>true</c> then the database is a valid braraVio-Database; otherwise it isn't accepted
        /// to export it.
        /// </param>
        public OrgDbInformation(bool isValidDatabase)
        {
            // This is the only place the flag is set, because the property has no setter, so it
            // stays fixed for the life of the instance. The subset lists and TableType are not set
            // here. The lists stay null and TableType keeps its default until a caller assigns
            // them.
            this.IsValidDatabase = isValidDatabase;
        } 
        #endregion

        #region Properties
        /// <summary>
        /// Gets a value indicating whether [is valid database].
        /// </summary>
        /// <value><c>true</c> if [is valid database]; otherwise, <c>false</c>.</value>
        public bool IsValidDatabase { get; }

        /// <summary>
        /// Gets or sets the set of tables (oid's) which should be exported; this list is formatted like
        /// "oid1;oid2;...oidn".
        /// <para>The information is used when exporting a specific subset of tables only.</para>
        /// </summary>
        /// <value>The table oid list.</value>
        public string TableOidList { get; set; }

        /// <summary>
        /// Gets or sets the type of the table (see also <see cref="OrgDbTableTypesEnum"/>) classifying the
        /// table set which should be exported.
        /// </summary>
        /// <value>The type of the table.</value>
        public OrgDbTableTypesEnum TableType { get; set; }

        /// <summary>
        /// Gets or sets the set of tenants (oid's) which should be exported; this list is formatted like
        /// "oid1;oid2;...oidn".
        /// <para>The information is used when exporting a specific subset of tenants only.</para>
        /// </summary>
        /// <value>The tenant oid list.</value>
        public string TenantOidList { get; set; }

        /// <summary>
        /// Gets or sets the set of users (oid's) which should be exported; this list is formatted like
        /// "oid1;oid2;...oidn".
        /// <para>The information is used when exporting a specific subset of users only.</para>
        /// </summary>
        /// <value>The user oid list.</value>
        public string UserOidList { get; set; } 
        #endregion
    }
}
