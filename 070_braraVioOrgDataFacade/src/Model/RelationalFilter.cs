using System.Runtime.Serialization;
using braraVio.Common.Cache;
using braraVio.OrgDataFacade.ComponentModel;
using braraVio.OrgDataFacade.Public.Proxy;

namespace braraVio.OrgDataFacade.Model
{
    /// <summary>
    /// A filter configuration class that allows to define a special filter behavior.
    /// </summary>
    [DataContract]
    public class RelationalFilter : IRelationalFilter
    {
        #region Properties

        /// <summary>
        /// Gets or sets a value indicating whether this instance is enabled.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance is enabled; otherwise, <c>false</c>.
        /// </value>
        [DataMember]
        public bool IsEnabled { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether to only include marked relations.
        /// </summary>
        /// <value>
        ///   <c>true</c> if [only marked relations]; otherwise, <c>false</c>.
        /// </value>
        [DataMember]
        public bool OnlyMarkedRelations { get; set; }

        /// <summary>
        /// Gets or sets the sql user marks cookie.
        /// </summary>
        /// <value>
        /// The sql user marks cookie.
        /// </value>
        [DataMember]
        public int SqlUserMarksCookie { get; set; }

        /// <summary>
        /// Gets or sets the topmost table.
        /// </summary>
        /// <value>
        /// The topmost table.
        /// </value>
        [DataMember]
        public string TopmostTable { get; set; }

        /// <summary>
        /// Included in data-contract serialisation together with TopmostTable.
        /// </summary>
        [DataMember]
        public int TopmostRecordNo { get; set; }
        #endregion
    }
}
