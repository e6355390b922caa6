using System;
using braraVio.Common.Contracts;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// <para>This command defines a field in the Table Dictionary and specializes its use.</para>
    /// <para>Typically, a field definition must be added to dataset(s) that use this table definition. The command's main
    /// use is to create the initial field definitions to use in a dataset.</para>
    /// </summary>
    public interface IFieldDescriptor : IDataEntityBase, IOrderedElement
    {
        /// <summary>
        /// Gets or sets the optional comment describing this field.
        /// </summary>
        /// <value>The comment.</value>
        [EditableProperty]
        string Comment
        {
            // EditableProperty exposes the member to the designer's property editors.
            get; set;
        }

        /// <summary>
        /// Gets or sets the calculation or value expression, unless the No-Input flag is specified at the field.
        /// </summary>
        /// <value>The default value expression.</value>
        [EditableProperty("braraVio.Design.Controls.PropertyControls.ExpressionPropertyEditor", GroupWith = "ReadPermissionListExpression", LabelKey = "Label_DefaultValueExpression")]
        string DefaultValueExpression
        {
            // The editor attribute names its control by type name string, so renaming that control
            // silently breaks the link; GroupWith names another property by string as well.
            get; set;
        }

        /// <summary>
        /// Gets a value indicating whether this instance has lookup values.
        /// This property is a field of which there are a fixed number of entries.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance has lookup values; otherwise, <c>false</c>.
        /// </value>
        bool HasLookupValues
        {
            // Read-only and separate from LookupValues; per its summary, true when the field has a
            // fixed set of entries.
            get;
        }

        /// <summary>
        /// IgnoreDefaultType = false is set on these flags and not on most other editable members
        /// here.
        /// </summary>
        [EditableProperty(IgnoreDefaultType = false)]
        bool IsDocument
        {
            get; set;
        }

        /// <summary>
        /// LabelKey is a resource key string; it must match an existing resource entry.
        /// </summary>
        [EditableProperty(LabelKey = "Label_NoInput", IgnoreDefaultType = false)]
        bool IsNoInput
        {
            get; set;
        }

        [EditableProperty(LabelKey = "Label_NoUpdate", IgnoreDefaultType = false)]
        bool IsNoUpdate
        {
            get; set;
        }

        /// <summary>
        /// Returns true if this field is a document or a binary document (large text).
        /// </summary>
        [EditableProperty("braraVio.Design.Controls.PropertyControls.CheckBoxPropertyEditor", IsReadonly = true, Order = 100)]
        bool IsStructuredData
        {
            // Read-only; per its summary, true for a document or large-text field, so it is
            // derived and not set directly.
            get;
        }

        /// <summary>
        /// Gets or sets the persisted variable.
        /// </summary>
        /// <value>The persist variable.</value>
        IPersistedVariable LookupValues
        {
            // A persisted variable holds the fixed set of lookup entries.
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

        /// <summary>
        /// Gets or sets the expression evaluated to display an error message if the save check Expression evaluates to true.
        /// </summary>
        /// <value>The error message validation expression.</value>
        [EditableProperty("braraVio.Design.Controls.PropertyControls.ExpressionPropertyEditor")]
        string SaveCheckErrorMessageExpression
        {
            // Grouped by SaveCheckExpression naming it by string; both names must stay in step.
            get; set;
        }

        /// <summary>
        /// Gets or sets the optional Save-Check expression to be evaluated as verification of the value being saved. If
        /// the expression returns false, the save is failed and the field's error message is output.
        /// </summary>
        /// <value>The save check validation expression.</value>
        /// <remarks>
        /// The expression is evaluated after the T_CONVERT expression is evaluated (if applicable) and the value is
        /// known to be okay utilizing standard checks (length, type, and so on).
        /// </remarks>
        [EditableProperty("braraVio.Design.Controls.PropertyControls.ExpressionPropertyEditor", GroupWith = "SaveCheckErrorMessageExpression")]
        string SaveCheckExpression
        {
            // Per the remarks, it runs after conversion and standard length and type checks, so it
            // sees values that already passed those checks.
            get; set;
        }

        /// <summary>
        /// Grouped with SaveCheckExpression through a string name, so renaming either breaks the
        /// grouping.
        /// </summary>
        [EditableProperty("braraVio.Design.Controls.PropertyControls.ExpressionPropertyEditor", GroupWith = "SaveCheckExpression")]
        string SaveValueExpression
        {
            get; set;
        }

        /// <summary>
        /// The maximum length of a string property. 
        /// </summary>
        /// <value>The length of the string to store.</value>
        [EditableProperty("braraVio.Design.Controls.PropertyControls.TextPropertyEditor", Pattern = "0-9")]
        int? StringLength
        {
            // Nullable; Pattern "0-9" limits editor input to digits, so negative values cannot be
            // typed there.
            get; set;
        }

        /// <summary>
        /// Defines an optional MetaSql name - defaults to the name of the field.
        ///
        /// As with MetaSql statements, the name must begin with a letter, underscore or backslash ("_") and the subsequent
        /// characters must be a letter, digit, underscore or backslash.
        ///
        /// MetaSql name must be unique within the Table Dictionary.
        /// </summary>
        [EditableProperty]
        string SqlName
        {
            // Per its summary, defaults to the field name and must be unique within the table
            // dictionary.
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
            // No setter; the parent table is fixed once the field exists.
            get;
        }

        /// <summary>
        /// Gets the type of the field property.
        /// </summary>
        /// <value>The value type of this instance.</value>
        /// <returns>
        /// A value containing the string for the name of the Value Type of the field.
        ///
        ///  To obtain the english version of the type name independent of the current language, use lastValue() with this property.
        ///
        ///  To obtain the localized value of the type name, use last() with this property.
        /// </returns>
        PropertyType ValueType
        {
            // No setter; the type is fixed, for example when passed to IFieldDescriptors.Create.
            get;
        }

        /// <summary>
        /// Both permission references are nullable; null means no permission object is referenced.
        /// </summary>
        Guid? ReadPermissionObjectId
        {
            get; set;
        }

        Guid? UpdatePermissionObjectId
        {
            get; set;
        }

    }
}
