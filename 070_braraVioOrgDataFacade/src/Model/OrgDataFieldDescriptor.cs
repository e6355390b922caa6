using braraVio.OrgDataFacade.Public.ComponentModel;

namespace braraVio.OrgDataFacade.Model
{
    /// <summary>
    /// A implementation of the <see cref="IFieldDescriptor" /> interface.
    /// </summary>
    public class OrgDataFieldDescriptor : IFieldDescriptor
    {
        #region IFieldDescriptor Implementation

        /// <summary>
        /// Gets or sets the expression.
        /// </summary>
        /// <value>
        /// The expression.
        /// </value>
        public string Expression { get; set; }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>
        /// The name.
        /// </value>
        public string Name { get; set; }

        /// <summary>
        /// Returns a <see cref="System.String" /> that represents this instance.
        /// </summary>
        /// <returns>
        /// A <see cref="System.String" /> that represents this instance.
        /// </returns>
        public override string ToString() => $"{Name}: {Expression}";

        #endregion IFieldDescriptor Implementation
    }
}
