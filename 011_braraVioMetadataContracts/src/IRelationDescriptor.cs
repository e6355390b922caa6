using System;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// An entity wrapper for a relation descriptor.
    /// </summary>
    public interface IRelationDescriptor : IDataEntityBase, IDataModificationInfo, IDataCreationInfo
    {
        /// <summary>
        /// Gets the object reference to the child index.
        /// </summary>
        /// <value>The child index.</value>
        IIndexDescriptor DetailIndex
        {
            get; set;
        }

        /// <summary>
        /// Gets the DB object id of the index referenced by the DetailIndex. This property is only appropriate when the DetailIndex property is loaded.
        /// </summary>
        /// <value>The child index object id.</value>
        Guid DetailIndexObjectId
        {
            // Per its summary, only meaningful once DetailIndex is loaded.
            get;
        }

        /// <summary>
        /// Gets the object reference to the object defining the Child Table.
        /// </summary>
        /// <value>The child table.</value>
        ITableDescriptor DetailTable
        {
            get; set;
        }

        /// <summary>
        /// Gets the DB object id of the table referenced by the DetailTable. This property is only appropriate when the DetailTable property is loaded.
        /// </summary>
        /// <value>The child table object id.</value>
        Guid DetailTableObjectId
        {
            // Same rule: valid only once DetailTable is loaded.
            get;
        }

        /// <summary>
        /// Includes any comments entered by the database developer.
        /// </summary>
        /// <value>The comment.</value>
        [EditableProperty]
        string Comment
        {
            get; set;
        }

        /// <summary>
        /// Gets the object reference to the parent index.
        /// </summary>
        /// <value>The parent index.</value>
        IIndexDescriptor MasterIndex
        {
            get; set;
        }

        /// <summary>
        /// Gets the DB object id of the index referenced by the MasterIndex. This property is only appropriate when the MasterIndex property is loaded.
        /// </summary>
        /// <value>The parent index object id.</value>
        Guid MasterIndexObjectId
        {
            // Valid only once MasterIndex is loaded.
            get;
        }

        /// <summary>
        /// Gets the parent table object reference of the relation descriptor.
        /// </summary>
        /// <value>The parent table.</value>
        ITableDescriptor MasterTable
        {
            get; set;
        }

        /// <summary>
        /// Gets the DB object id of the table referenced by the MasterTable. This property is only appropriate when the MasterTable property is loaded.
        /// </summary>
        /// <value>The parent table object id.</value>
        Guid MasterTableObjectId
        {
            // Valid only once MasterTable is loaded.
            get;
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is primary.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance is primary; otherwise, <c>false</c>.
        /// </value>
        [EditableProperty]
        bool IsPrimary
        {
            // Editable flag marking the primary relation.
            get; set;
        }

        /// <summary>
        /// Gets the properties.
        /// </summary>
        /// <value>The properties.</value>
        new IDataProperties Properties
        {
            get;
        }

        #region Title Properties

        /// <summary>
        /// Gets or sets the static title.
        /// </summary>
        /// <value>The static title of the relation descriptor.</value>
        [EditableProperty]
        string StaticTitle
        {
            get; set;
        }

        /// <summary>
        /// Gets the title.
        /// </summary>
        /// <value>The title of the relation descriptor.</value>
        string Title
        {
            get;
        }

        /// <summary>
        /// Edited with the expression editor; Title itself stays read-only.
        /// </summary>
        [EditableProperty("braraVio.Design.Controls.PropertyControls.ExpressionPropertyEditor")]
        string TitleExpression
        {
            get; set;
        }

        #endregion
    }
}
