namespace braraVio.Design.Contracts.ComponentModel
{
	using System;

	public enum HorizontalAlignment : short
	{
		Left,
		Center,
		Right,
		Stretch
	}

	public enum VerticalAlignment : short
	{
		Top,
		Middle,
		Bottom,
		Stretch,
		Center = Middle
	}

	/// <summary>
	/// How a symbol fills its element.
	/// </summary>
	public enum StretchMode : short
	{
		Normal,
		Stretch,
		// The modes of a legacy control's symbol that 103 maps (StretchModeConverter).
		WordWrap,
		Reset,
		OriginalSize,
		None = Normal
	}

	public enum DateTimeMode : short
	{
		DateTime,
		Date,
		Time
	}

	/// <summary>
	/// An entry with a position in the ordered list of its reference.
	/// </summary>
	public interface IOrderedItem<TReference>
	{
		int Position { get; set; }
		Guid ReferenceObjectId { get; }
	}
}

namespace braraVio.Design.Contracts
{
	using braraVio.Data.Contracts.Collections;
	using braraVio.Data.Contracts.Entity;

	/// <summary>
	/// The properties of a layout entity as a collection.
	/// </summary>
	public interface ILayoutProperties : IDataCollection<IDataProperty>
	{
	}
}
