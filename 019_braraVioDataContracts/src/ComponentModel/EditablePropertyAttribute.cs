/*
 * Marks a property with editing metadata: an editor given either as a Type or by name, an optional
 * order, and settable label, tooltip, validation and grouping hints. Each constructor fills only
 * the editor and order it receives, and every other setting keeps its default until it is named in
 * the attribute usage.
 */
using System;

namespace braraVio.Data.Contracts.ComponentModel
{
	/// <summary>
	/// Only properties accept this attribute.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property)]
    public class EditablePropertyAttribute : Attribute
    {
        public Type Editor { get; set; }
        public string EditorName { get; set; }
        public string GroupWith { get; set; }
        /// <summary>
        /// Starts true, unlike the other flags, which default to false.
        /// </summary>
        public bool IgnoreDefaultType { get; set; } = true;
        public bool IsReadonly { get; set; }
        public bool IsRequired { get; set; }
        public string LabelFor { get; set; }
        public string LabelKey { get; set; }
        public int MaxLength { get; set; }
        public int Order { get; set; }
        public string Pattern { get; set; }
        public string ReferenceKeyName { get; set; }
        public string Replaces { get; set; }
        public string Tooltip { get; set; }
        public string TooltipKey { get; set; }
        public EditablePropertyAttribute() { }
        public EditablePropertyAttribute(Type editorType)
        {
            Editor = editorType;
        }
        public EditablePropertyAttribute(string editorName)
        {
            EditorName = editorName;
        }
        public EditablePropertyAttribute(Type editorType, int order)
        {
            Editor = editorType;
            Order = order;
        }
        public EditablePropertyAttribute(string editorName, int order)
        {
            EditorName = editorName;
            Order = order;
        }
    }
}
