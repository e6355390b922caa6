using System.Collections.Generic;
using System.Runtime.Serialization;
using braraVio.OrgDataFacade.ComponentModel;
using braraVio.OrgDataFacade.Public.Proxy;

namespace braraVio.OrgDataFacade.Model
{
    /// <summary>
    /// A search filter class that allows to override default filter settings
    /// </summary>
    [DataContract]
    public class SearchOptions : ISearchOptions
    {
        #region Static Fields

        /// <summary>
        /// The default search options.
        /// <para>
        /// Max records per table: 20
        /// </para>
        /// </summary>
        [DataMember]
        public static ISearchOptions Default { get; }

        #endregion Static Fields

        #region Properties

        /// <summary>
        /// Gets or sets the created by users.
        /// </summary>
        /// <value>
        /// The created by users.
        /// </value>
        [DataMember]
        public IEnumerable<string> CreatedByUsers { get; set; }

        /// <summary>
        /// Gets or sets the date filter.
        /// </summary>
        /// <value>
        /// The date filter.
        /// </value>
        [DataMember]
        public IDateFilter CreationDateFilter { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [include documents].
        /// </summary>
        /// <value>
        /// <c>true</c> if [include documents]; otherwise, <c>false</c>.
        /// </value>
        [DataMember]
        public bool IncludeDocuments { get; set; }

        /// <summary>
        /// Gets or sets the modification date filter.
        /// </summary>
        /// <value>
        /// The modification date filter.
        /// </value>
        [DataMember]
        public IDateFilter ModificationDateFilter { get; set; }

        /// <summary>
        /// Gets or sets the modified by users.
        /// </summary>
        /// <value>
        /// The modified by users.
        /// </value>
        [DataMember]
        public IEnumerable<string> ModifiedByUsers { get; set; }
        
        /// <summary>
        /// Gets or sets the max records per table.
        /// </summary>
        /// <value>
        /// The max records per table.
        /// </value>
        [DataMember]
        public int MaxRecordsPerTable { get; set; }

        /// <summary>
        /// Gets or sets the type of the query.
        /// </summary>
        /// <value>
        /// The type of the query.
        /// </value>
        [DataMember]
        public OrgDbQueryType QueryType { get; set; }

        /// <summary>
        /// Gets or sets the relational filter.
        /// </summary>
        /// <value>
        /// The relational filter.
        /// </value>
        [DataMember]
        public IRelationalFilter RelationalFilter { get; set; }

        #endregion Properties

        /// <summary>
        /// Default is a single shared mutable instance, so changes made through a concrete
        /// reference affect every user of Default.
        /// </summary>
        static SearchOptions()
        {
            // Sets only MaxRecordsPerTable. Other members keep their defaults: null collections
            // and filters, false, and the zero value of QueryType.
            Default = new SearchOptions { MaxRecordsPerTable = 20 };
        }
    }
}
