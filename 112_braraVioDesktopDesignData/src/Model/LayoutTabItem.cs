/*
 * A tab item in a layout: a layout container whose title is either fixed text or an expression.
 * Both are stored through inherited members, not in columns of their own.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Contracts.ComponentModel;


namespace braraVio.Desktop.Design.Data.Model
{
	public class LayoutTabItem : LayoutContainer, ITabItem
	{
		[NotMapped]
		public string Title
		{
			// The title is worked out by TryEvaluateText from the static text and the title
			// expression; setting it replaces only the static text.
			get => TryEvaluateText(StaticText, TitleExpression);
			set => StaticText = value;
		}

		[NotMapped]
		public string TitleExpression
		{
			get => Expression;
			set
			{
				Expression = value;
				OnPropertyChanged();
			}
		}

		public override string ToString()
		{
			return $"LayoutTabItem: {this.ObjectId} [{this.Name}] items={Count}";
		}

		public LayoutTabItem() : this(Guid.NewGuid())
		{
			ElementType = LayoutElementType.TabItem;
		}

		public LayoutTabItem(Guid objectId) : base(objectId)
		{
			ElementType = LayoutElementType.TabItem;
		}
	}
}
