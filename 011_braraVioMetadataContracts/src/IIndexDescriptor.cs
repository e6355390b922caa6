using System;
using braraVio.Common.Contracts;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// An entity wrapper describing an index.
    /// </summary>
    public interface IIndexDescriptor : IDataEntityBase, IOrderedElement
    {

        /// <summary>
        /// Comment
        /// </summary>
        /// <value>The comment.</value>
        [EditableProperty]
        string Comment
        {
            // Descriptive only.
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is auto count.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance is auto count; otherwise, <c>false</c>.
        /// </value>
        [EditableProperty]
        bool IsAutoCount
        {
            get; set;
        }

        /// <summary>
        /// Is unique.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance is unique; otherwise, <c>false</c>.
        /// </value>
        [EditableProperty]
        bool IsUnique
        {
            get; set;
        }

        /// <summary>
        /// Edited with the expression editor, like the field expressions.
        /// </summary>
        [EditableProperty("braraVio.Design.Controls.PropertyControls.ExpressionPropertyEditor")]
        string ParserExpression
        {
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
        /// <value>The static title of the index descriptor.</value>
        [EditableProperty]
        string StaticTitle
        {
            get; set;
        }

        #endregion

        /// <summary>
        /// Nullable; Pattern "0-9" restricts editor input to digits.
        /// </summary>
        [EditableProperty("braraVio.Design.Controls.PropertyControls.TextPropertyEditor", Pattern = "0-9")]
        int? StringLength
        {
            get; set;
        }

        /// <summary>
        /// IsReadonly in the editor, yet the interface still exposes a setter for code.
        /// </summary>
        [EditableProperty(IsReadonly = true)]
        string SqlExpression
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the parent objectID of this entity.
        /// </summary>
        /// <value>
        /// The object ID of the table descriptor if any.
        /// </value>
        Guid TableObjectId
        {
            // No setter; an index stays with its table.
            get;
        }
        

        #region Title Properties

        /// <summary>
        /// Gets the display name for this control based on language and object ID.
        /// </summary>
        /// <value>
        /// The index descriptor title.
        /// </value>
        string Title
        {
            get;
        }

        /// <summary>
        /// A second Title Properties region; both hold title members of this index.
        /// </summary>
        [EditableProperty]
        string TitleExpression
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the object ID of the translation for the title of this entity.
        /// </summary>
        /// <value>
        /// The object ID of the title of this entity.
        /// </value>
        Guid? TitleObjectId
        {
            // Null when no translation entry is referenced.
            get; set;
        }

        /// <summary>
        /// Gets the title translations.
        /// </summary>
        /// <value>
        /// The title translations.
        /// </value>
        ITranslationGroup TitleTranslations
        {
            get;
        }

        #endregion
    }
}
