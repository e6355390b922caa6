using System;

namespace braraVio.Desktop.Design.Contracts.ComponentModel
{
	/// <summary>
	/// The kind of a layout element (column ElementType of org.LayoutElements).
	/// </summary>
	public enum LayoutElementType : short
	{
		Label,
		Textbox,
		CheckBox,
		OptionsSelector,
		LookupList,
		DateTimeSelector,
		ActionButton,
		ActiveXElement,
		Border,
		TabControl,
		TabItem,
		Document,
		Template,
		WorkspaceColumn
	}

	/// <summary>
	/// How a navigation of an entity is loaded.
	/// </summary>
	public enum LoadModes
	{
		Explicit,
		Async
	}

	/// <summary>
	/// Names the store object an entity class is kept in.
	/// </summary>
	[AttributeUsage(AttributeTargets.Class)]
	public sealed class EntityAttribute : Attribute
	{
		public string SchemaName { get; set; }
		public string NativeTypeName { get; set; }
	}

	/// <summary>
	/// Marks a navigation to one related entity, reached through a foreign key property.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property)]
	public class NavigationAttribute : Attribute
	{
		public string ForeignKey { get; set; }
		public string PrimaryKey { get; set; }
		public Type ContextType { get; set; }
	}

	/// <summary>
	/// A navigation property that is loaded on its own.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property)]
	public sealed class NavigationPropertyAttribute : NavigationAttribute
	{
		public LoadModes LoadMode { get; set; }
	}

	/// <summary>
	/// Marks a navigation to a list of related entities.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property)]
	public sealed class NavigationListAttribute : Attribute
	{
		public Type ContextType { get; set; }
		public LoadModes LoadMode { get; set; }
	}

	/// <summary>
	/// Marks a list whose entries are owned by the property named in Reference.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property)]
	public sealed class ContainmentAttribute : Attribute
	{
		public string Reference { get; set; }
	}

	/// <summary>
	/// The lowest version of the store that holds the property, and the value it has below it.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property)]
	public sealed class MinimumVersionAttribute : Attribute
	{
		public MinimumVersionAttribute(int major, int minor, int build)
		{
			Version = new Version(major, minor, build);
		}

		public Version Version { get; }
		public object DefaultValue { get; set; }
	}

	/// <summary>
	/// Serializes the property under the given name.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property)]
	public sealed class JsonIncludeAttribute : Attribute
	{
		public JsonIncludeAttribute(string name)
		{
			Name = name;
		}

		public string Name { get; }
	}

	/// <summary>
	/// Leaves the property out of the serialized form.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property)]
	public sealed class JsonIgnoreAttribute : Attribute
	{
	}
}
