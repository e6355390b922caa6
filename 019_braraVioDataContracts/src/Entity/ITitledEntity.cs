/*
 * Title data of an entity: a static title, a title expression, the Title itself, an optional title
 * object id and the title's translations.
 */
#region Using Directives

using System;

#endregion // Using Directives

namespace braraVio.Data.Contracts.Entity
{
	#region ITitledEntity

	public interface ITitledEntity
	{
		string Comment
		{ get; set; }

		string StaticTitle
		{ get; set; }

		string Title
		{ get; set; }

		string TitleExpression
		{ get; set; }

		Guid? TitleObjectId
		{ get; set; }

		ITranslationGroup TitleTranslations
		{ get; }
	}

	#endregion // ITitledEntity
}
