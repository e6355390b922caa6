/*
 * Contracts for the design-time layout model. A data context gives the Entity Framework database
 * and the current user. Layout elements carry a position and optional size, place, font and symbol
 * data. Containers are elements that are also ordered collections of elements, so layouts nest,
 * and tab items are containers. Symbol groups are collections of symbols, and workspace columns
 * are ordered items of a workspace. Many interfaces here declare no members.
 */
using System;
using System.Data.Entity;
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.Entity;
using braraVio.Design.Contracts.ComponentModel;

namespace braraVio.Desktop.Design.Contracts
{
	public interface IDesignDataContext
	{
		/// <summary>
		/// This is the Entity Framework 6 Database of System.Data.Entity, not a type of this
		/// program.
		/// </summary>
		Database Database { get; }
		IUser CurrentUser { get; }
	}

	public interface IDesignDataProvider
	{
	}

	public interface ILayoutElement : IDataEntityBase
	{
		int Position { get; set; }

		// The place, font and symbol of the element that 103's layout export sets.
		double? Height { get; set; }
		/// <summary>
		/// The size and place are nullable, so an element can hold no value for any of them.
		/// </summary>
		double? Width { get; set; }
		double? Left { get; set; }
		double? Top { get; set; }
		string FontParserExpression { get; set; }
		bool UseStandardFont { get; set; }
		ISymbol Symbol { get; set; }
		ISymbolGroup SymbolGroup { get; set; }
		StretchMode SymbolStretchMode { get; set; }
	}

	public interface IVersionedLayout
	{
		int LayoutVersion { get; }
	}

	public interface IActionButton
	{
	}

	public interface IActiveXElement
	{
	}

	public interface IBorder
	{
	}

	public interface ICheckBox
	{
	}

	public interface IDateTimeSelector
	{
	}

	public interface ILayoutColumn : IDataEntityBase
	{
		/// <summary>
		/// A column has its own Position, because it does not derive from ILayoutElement.
		/// </summary>
		int Position { get; set; }
	}

	public interface ILayoutDocument
	{
	}

	public interface ILayoutFont
	{
		// What 103's font export copies from a font of the desktop client.
		string FontFamily { get; set; }
		double FontSize { get; set; }
		string Color { get; set; }
		int ColorValue { get; set; }
		bool IsBold { get; set; }
		bool IsItalic { get; set; }
		bool IsUnderline { get; set; }
		bool IsStandardFont { get; set; }
	}

	public interface ITabControl
	{
	}

	public interface ITabItem : ILayoutContainer
	{
	}

	public interface ILayoutLabel
	{
	}

	/// <summary>
	/// Being both an element and an ordered collection of elements, a container can sit inside
	/// another container.
	/// </summary>
	public interface ILayoutContainer : ILayoutElement, IOrderedDataCollection<ILayoutElement>
	{
	}

	public interface ILookupList
	{
	}

	public interface IOptionsSelector
	{
	}

	public interface ISymbol : IDataEntityBase
	{
	}

	public interface ISymbolGroup : IDataEntityBase, IDataCollection<ISymbol>
	{
	}

	public interface IInputField
	{
	}

	/// <summary>
	/// Position and ReferenceObjectId come from IOrderedItem&lt;IWorkspace&gt;, which ties a
	/// column's order to one workspace.
	/// </summary>
	public interface IWorkspaceColumn : IDataEntityBase, IOrderedItem<IWorkspace>
	{
		double Width { get; set; }
	}

	public interface IWorkspaceGroup
	{
	}

	public interface IWorkspaceColumnCollection : IOrderedDataCollection<IWorkspaceColumn>
	{
	}

	public interface IDataboundElement
	{
	}

	public interface IDocument
	{
	}

	public interface IPositionAware
	{
	}
}
